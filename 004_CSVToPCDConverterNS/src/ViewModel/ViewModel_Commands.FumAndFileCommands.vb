' Supplies the view model's bindable commands, each created on the first read of its property and
' cached in a backing field, so every later read returns the same object. Most commands only
' forward to methods of this class defined elsewhere and report themselves always executable; a
' few take their enabled state from a predicate or from another command. The file and folder
' commands resolve a path from the command parameter or from the application data folder and hand
' it to the Windows shell. When the file is missing, they first offer to generate the inspection
' files through the shared CSVFeaturesPresenter. The license, marking and mapping commands also
' act through CSVFeaturesPresenter, which every one of them dereferences when it runs.
Imports System.ComponentModel
Imports System.Windows
Imports CSVConverter.DataAccess.FromXMLFile
Imports CSVConverter.Viewmodel
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.BMWLib
Imports Common.CommonEnumerations
Imports Common.Localization
Imports Common.Math
Imports Common.BasisKlassen.Messaging
Imports Common.ProcessIPDFile
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.Helper
Imports Common.QuavoRioPresenter
Imports Common.MeasuredFeatures.View
Imports Common.LicenceModuls
Imports Common.PCDCommandsMVVM.Models
Imports System.Windows.Forms

Namespace ViewModel

    Partial Public Class ViewModel_Commands

        ''' <summary>
        ''' Every command property below follows the same lazy pattern: the getter builds the
        ''' command on first access and stores it in its backing field. Bindings and callers
        ''' therefore always share one instance, and the execute and can-execute lambdas are
        ''' captured only once.
        ''' </summary>
        Public ReadOnly Property Command_ShowMatchESFWithCADPanes() As RelayCommand
            Get
                ' The backing field stays Nothing until the first Get, so the command is never
                ' built before something asks for it.
                If (_Command_ShowMatchESFWithCADPanes Is Nothing) Then
                    _Command_ShowMatchESFWithCADPanes = New RelayCommand(
                   Sub() OnExecute_ShowMatchESFWithCADPanes(),
                   Function() True
                                                                     )
                End If
                Return _Command_ShowMatchESFWithCADPanes
            End Get
        End Property

        ''' <summary>
        ''' The execute action runs OnExecute_OpenLogfile and the can-execute function returns True,
        ''' so the command is enabled whenever it is bound.
        ''' </summary>
        Public ReadOnly Property Command_OpenLogfile() As RelayCommand
            Get
                If (_Command_OpenLogfile Is Nothing) Then
                    _Command_OpenLogfile = New RelayCommand(
                   Sub() OnExecute_OpenLogfile(),
                   Function() True
                                                                     )
                End If
                Return _Command_OpenLogfile
            End Get
        End Property

        Public ReadOnly Property Command_ShowSortedLists() As RelayCommand
            Get
                If (_Command_ShowSortedLists Is Nothing) Then
                    _Command_ShowSortedLists = New RelayCommand(
                   Sub() ShowSortedLists(),
                   Function() True
                                                                     )
                End If
                Return _Command_ShowSortedLists
            End Get
        End Property

        ''' <summary>
        ''' Asynchronous variant: the command wraps a function returning a Task, and the lambda
        ''' awaits the shared CSV writing routine rather than calling a Sub.
        ''' </summary>
        Public ReadOnly Property Command_WriteSelectedESFToCSVFile() As AsyncRelayCommand
            Get
                ' methodName is recomputed on every Get, but only the value captured by the lambda
                ' at first creation is ever passed to Command_WriteSelectedToCSVFile. Both values
                ' are the same, because the string depends only on the class name constant and the
                ' property name.
                Dim methodName As String = $"{ConstClassName} - {NameOf(Command_WriteSelectedESFToCSVFile)}"
                If (_Command_WriteSelectedESFToCSVFile Is Nothing) Then
                    ' The lambda awaits Command_WriteSelectedToCSVFile, so the Task the command
                    ' receives completes only after the write has finished.
                    _Command_WriteSelectedESFToCSVFile = New AsyncRelayCommand(
                   Async Function() As Task
                       'await Command
                       Await Command_WriteSelectedToCSVFile(methodName)
                   End Function,
                   Function() True
                                                                     )
                End If
                Return _Command_WriteSelectedESFToCSVFile
            End Get
        End Property

        ''' <summary>
        ''' UnmarkAllFum, MarkAllFum, UnmarkSelectedFum, MarkSelectedFum and VerifySelectedFum are
        ''' exposed through identical always-enabled commands; their selection logic lives in the
        ''' methods themselves.
        ''' </summary>
        Public ReadOnly Property Command_UnmarkAllFum() As RelayCommand
            Get
                If (_Command_UnmarkAllFum Is Nothing) Then
                    _Command_UnmarkAllFum = New RelayCommand(
                   Sub() UnmarkAllFum(),
                   Function() True
                                                                     )
                End If
                Return _Command_UnmarkAllFum
            End Get
        End Property

        Public ReadOnly Property Command_MarkAllFum() As RelayCommand
            Get
                If (_Command_MarkAllFum Is Nothing) Then
                    _Command_MarkAllFum = New RelayCommand(
                   Sub() MarkAllFum(),
                   Function() True
                                                                     )
                End If
                Return _Command_MarkAllFum
            End Get
        End Property

        Public ReadOnly Property Command_UnmarkSelectedFum() As RelayCommand
            Get
                If (_Command_UnmarkSelectedFum Is Nothing) Then
                    _Command_UnmarkSelectedFum = New RelayCommand(
                   Sub() UnmarkSelectedFum(),
                   Function() True
                                                                     )
                End If
                Return _Command_UnmarkSelectedFum
            End Get
        End Property

        Public ReadOnly Property Command_MarkSelectedFum() As RelayCommand
            Get
                If (_Command_MarkSelectedFum Is Nothing) Then
                    _Command_MarkSelectedFum = New RelayCommand(
                   Sub() MarkSelectedFum(),
                   Function() True
                                                                     )
                End If
                Return _Command_MarkSelectedFum
            End Get
        End Property

        Public ReadOnly Property Command_VerifySelectedFum() As RelayCommand
            Get
                If (_Command_VerifySelectedFum Is Nothing) Then
                    _Command_VerifySelectedFum = New RelayCommand(
                   Sub() VerifySelectedFum(),
                   Function() True
                                                                     )
                End If
                Return _Command_VerifySelectedFum
            End Get
        End Property

        ''' <summary>
        ''' The three toggle commands forward to ToggleSelectedToDISTANCE, ToggleSelectedToLAGE and
        ''' ToggleSelectedToPOSITION with no parameter, so each acts on whatever selection those
        ''' methods read.
        ''' </summary>
        Public ReadOnly Property Command_ToggleSelectedToDISTANCE() As RelayCommand
            Get
                If (_Command_ToggleSelectedToDISTANCE Is Nothing) Then
                    _Command_ToggleSelectedToDISTANCE = New RelayCommand(
                   Sub() ToggleSelectedToDISTANCE(),
                   Function() True
                                                                     )
                End If
                Return _Command_ToggleSelectedToDISTANCE
            End Get
        End Property

        Public ReadOnly Property Command_ToggleSelectedToLAGE() As RelayCommand
            Get
                If (_Command_ToggleSelectedToLAGE Is Nothing) Then
                    _Command_ToggleSelectedToLAGE = New RelayCommand(
                   Sub() ToggleSelectedToLAGE(),
                   Function() True
                                                                     )
                End If
                Return _Command_ToggleSelectedToLAGE
            End Get
        End Property

        Public ReadOnly Property Command_ToggleSelectedToPOSITION() As RelayCommand
            Get
                If (_Command_ToggleSelectedToPOSITION Is Nothing) Then
                    _Command_ToggleSelectedToPOSITION = New RelayCommand(
                   Sub() ToggleSelectedToPOSITION(),
                   Function() True
                                                                     )
                End If
                Return _Command_ToggleSelectedToPOSITION
            End Get
        End Property

        ''' <summary>
        ''' WritePCDCommandsInMarkedOrder runs without a guard; any check for an empty or missing
        ''' marked set has to happen inside that method.
        ''' </summary>
        Public ReadOnly Property Command_WritePCDCommandsInMarkedOrder() As RelayCommand
            Get
                If (_Command_WritePCDCommandsInMarkedOrder Is Nothing) Then
                    _Command_WritePCDCommandsInMarkedOrder = New RelayCommand(
                   Sub() WritePCDCommandsInMarkedOrder(),
                   Function() True
                                                                     )
                End If
                Return _Command_WritePCDCommandsInMarkedOrder
            End Get
        End Property

        ''' <summary>
        ''' Unlike most commands here, the enabled state comes from CanWritePOVectorPoints, which
        ''' the command evaluates each time its can-execute state is queried.
        ''' </summary>
        Public ReadOnly Property Command_WritePOVectorPoints() As RelayCommand
            Get
                If (_Command_WritePOVectorPoints Is Nothing) Then
                    _Command_WritePOVectorPoints = New RelayCommand(
                   Sub() WritePOVectorPoints(),
                   Function() CanWritePOVectorPoints()
                                                                     )
                End If
                Return _Command_WritePOVectorPoints
            End Get
        End Property

        Public ReadOnly Property Command_WriteFunktionsmasse() As RelayCommand
            Get
                If (_Command_WriteFunktionsmasse Is Nothing) Then
                    _Command_WriteFunktionsmasse = New RelayCommand(
                   Sub() WriteFunktionsmasse(),
                   Function() True
                                                                     )
                End If
                Return _Command_WriteFunktionsmasse
            End Get
        End Property

        ''' <summary>
        ''' Async command guarded by CanReplaceMarkedPOVectorPoints; the execute lambda awaits
        ''' ReplaceMarkedPOVectorPoints so the returned Task reflects the whole replacement.
        ''' </summary>
        Public ReadOnly Property Command_ReplaceMarkedPOVectorPoints() As AsyncRelayCommand
            Get
                If (_Command_ReplaceMarkedPOVectorPoints Is Nothing) Then
                    _Command_ReplaceMarkedPOVectorPoints = New AsyncRelayCommand(
                   Async Function() As Task
                       'await Command
                       Await ReplaceMarkedPOVectorPoints()
                   End Function,
                   Function() CanReplaceMarkedPOVectorPoints()
                                                                     )
                End If
                Return _Command_ReplaceMarkedPOVectorPoints
            End Get
        End Property


        ''' <summary>
        ''' Opens a CSV file, given as a path string in the command parameter, with the application
        ''' the shell associates with its extension.
        ''' </summary>
        Public ReadOnly Property Command_OpenCSVFile() As RelayCommand
            Get
                If (_Command_OpenCSVFile Is Nothing) Then
                    _Command_OpenCSVFile = New RelayCommand(
                        Sub(parameter)
                            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_OpenCSVFile)}"
                            Dim param As String = String.Empty

                            Try
                                'Parameter is a string in the format of "XXXXXXX.csv"

                                param = TryCast(parameter, String)

                                Dim CSVFileInfo As New IO.FileInfo(param)
                                If CSVFileInfo Is Nothing Then
                                    Exit Sub
                                End If

                                ' Missing file: in the prompt, {0} is the full path and {1} a
                                ' newline, so the path stands alone between blank lines.
                                If Not CSVFileInfo.Exists Then
                                    If (CustomMessageBox.Show(String.Format("The file{1}{1}{0}{1}{1}does not exist.{1}{1}Do you want to create an instance of the file in the application data folder and open it?", CSVFileInfo.FullName, Environment.NewLine),
                                                          "File not found",
                                                          MessageBoxButton.OKCancel, MessageBoxImage.Question) =
                                    MessageBoxResult.OK) Then
                                        Dim FileName = CSVFileInfo.Name
                                        ' The files are regenerated only when the presenter's
                                        ' create-from-comment command can execute. If it cannot,
                                        ' or the user cancels, CSVFileInfo still points at the
                                        ' missing file and the Exists check below skips the launch
                                        ' without any further message.
                                        If CSVFeaturesPresenter.AccessTheInspectionFilesComment.Command_CreateFilesFromCommentCommand.CanExecute(Nothing) Then
                                            CSVFeaturesPresenter.AccessTheInspectionFilesComment.Command_CreateFilesFromCommentCommand.Execute(Nothing)

                                            ' Only the file name is kept; the folder is replaced
                                            ' by the application data inspection folder. For
                                            ' example, a missing C:\Jobs\A.csv becomes A.csv
                                            ' inside that folder, on the assumption that the
                                            ' create command wrote it there.
                                            Dim newPath = IO.Path.Combine(CSVFeaturesPresenter.AccessTheInspectionFilesComment.GetFolderInApplicationDataToSaveInspectionFiles().FullName,
                                                                          CSVFileInfo.Name)

                                            CSVFileInfo = New IO.FileInfo(newPath)
                                        End If
                                    End If
                                End If
                                ' Checked again after the possible regeneration, so a file the
                                ' create command did not produce is never handed to the shell.
                                If CSVFileInfo.Exists Then
                                    'Open it with the associated app for editing
                                    System.Diagnostics.Process.Start(New ProcessStartInfo With {.ErrorDialog = True, .FileName = CSVFileInfo.FullName, .UseShellExecute = True})
                                End If
                            Catch ex As Exception
                                ' The message box title carries the class and command name, so the
                                ' user can tell which command failed.
                                CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                        End Sub,
                        Function() True
                                                                     )
                End If
                Return _Command_OpenCSVFile
            End Get
        End Property

        ''' <summary>
        ''' Opens a folder in the shell. The parameter may name a file, whose containing folder is
        ''' opened, or a folder, which is opened directly.
        ''' </summary>
        Public ReadOnly Property Command_OpenFolder() As RelayCommand
            Get
                If (_Command_OpenFolder Is Nothing) Then
                    _Command_OpenFolder = New RelayCommand(
                        Sub(parameter)
                            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_OpenFolder)}"
                            Dim param As String = String.Empty

                            Try
                                'Parameter is a string in the format of "XXXXXXX.csv" or XXXXXXX (only Folder)

                                param = TryCast(parameter, String)
                                ' A null, empty or non-string parameter ends the command silently
                                ' before any path object is built.
                                If String.IsNullOrEmpty(param) Then
                                    Exit Sub
                                End If

                                Dim CSVFileInfo As New IO.FileInfo(param)
                                If CSVFileInfo Is Nothing Then
                                    Exit Sub
                                End If

                                Dim folderToOpen As IO.DirectoryInfo

                                Dim helper = String.Empty
                                ' For an existing file, its containing folder is used. A folder
                                ' path makes FileInfo.Exists False, so C:\Data\Run1 falls through
                                ' to the DirectoryInfo test below and is opened as is.
                                If CSVFileInfo.Exists Then
                                    helper = CSVFileInfo.DirectoryName
                                Else
                                    folderToOpen = New IO.DirectoryInfo(param)
                                    If folderToOpen.Exists Then
                                        helper = folderToOpen.FullName
                                    Else
                                        ' Neither a file nor a folder exists: the same
                                        ' regeneration prompt as in Command_OpenCSVFile is
                                        ' offered.
                                        If (CustomMessageBox.Show(String.Format("The file{1}{1}{0}{1}{1}does not exist.{1}{1}Do you want to create an instance of the file in the application data folder and open it?", CSVFileInfo.FullName, Environment.NewLine),
                                                                                           "File not found",
                                                                                           MessageBoxButton.OKCancel, MessageBoxImage.Question) =
                                                MessageBoxResult.OK) Then
                                            Dim FileName = CSVFileInfo.Name
                                            If CSVFeaturesPresenter.AccessTheInspectionFilesComment.Command_CreateFilesFromCommentCommand.CanExecute(Nothing) Then
                                                CSVFeaturesPresenter.AccessTheInspectionFilesComment.Command_CreateFilesFromCommentCommand.Execute(Nothing)

                                                Dim newPath = IO.Path.Combine(CSVFeaturesPresenter.AccessTheInspectionFilesComment.GetFolderInApplicationDataToSaveInspectionFiles().FullName,
                                                                              CSVFileInfo.Name)

                                                CSVFileInfo = New IO.FileInfo(newPath)
                                                ' helper is set to the inspection folder even if the
                                                ' regenerated file itself does not exist, so the
                                                ' folder still opens after a successful
                                                ' create-command run.
                                                helper = CSVFileInfo.DirectoryName
                                            End If
                                        End If
                                    End If
                                End If

                                ' An empty helper means the user cancelled, the create command was
                                ' disabled, or the path could not be resolved; in each of those
                                ' cases nothing is launched.
                                If Not String.IsNullOrEmpty(helper) Then
                                    'Open it with the associated app for editing
                                    System.Diagnostics.Process.Start(New ProcessStartInfo With {.ErrorDialog = True, .FileName = helper, .UseShellExecute = True})
                                End If
                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() True
                                                                     )
                End If
                Return _Command_OpenFolder
            End Get
        End Property

        ''' <summary>
        ''' Opens the per-user settings folder: the ApplicationData special folder, then the
        ''' CompanyName and ProductName that Windows Forms reads from the entry assembly's
        ''' attributes.
        ''' </summary>
        Public ReadOnly Property Command_OpenFolderSettings() As RelayCommand
            Get
                If (_Command_OpenFolderSettings Is Nothing) Then
                    _Command_OpenFolderSettings = New RelayCommand(
                        Sub(parameter)
                            ' The path is built outside the Try, so only the existence check and
                            ' the shell launch are covered by the warning handler below.
                            Dim folderToOpen As New IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & System.Windows.Forms.Application.CompanyName & "\" & System.Windows.Forms.Application.ProductName)

                            Try
                                If folderToOpen Is Nothing Then
                                    Exit Sub
                                End If

                                ' If the settings folder has not been created yet, the command
                                ' does nothing and shows no message.
                                If folderToOpen.Exists Then
                                    'Open it with the associated app for editing
                                    System.Diagnostics.Process.Start(New ProcessStartInfo With {.ErrorDialog = True, .FileName = folderToOpen.FullName, .UseShellExecute = True})
                                End If
                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, "Command_OpenFolderSettings()", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                        End Sub,
                        Function() True
                                                                     )
                End If
                Return _Command_OpenFolderSettings
            End Get
        End Property

        ''' <summary>
        ''' Shows license details as a new workspace tab; it is enabled only while
        ''' CanShowLicenseInformation returns True.
        ''' </summary>
        Public ReadOnly Property Command_ZeigeInformationenZurLizens() As RelayCommand
            Get
                If (_Command_ZeigeInformationenZurLizens Is Nothing) Then
                    _Command_ZeigeInformationenZurLizens = New RelayCommand(
                        Sub(parameter)
                            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_ZeigeInformationenZurLizens)}"

                            Try
                                ' The three license checks run before the view is constructed;
                                ' their return values are not used in this command.
                                CSVFeaturesPresenter.IsHullAutoMessLizensePresent()
                                CSVFeaturesPresenter.IsMTAConverterLizensePresent()
                                CSVFeaturesPresenter.IsBMWConverterLizensePresent()

                                ' The view is built from the presenter's CSV and BMW license
                                ' modules, the hull license presenter, a localized title and the
                                ' PCD object of VM_PCD.
                                CSVFeaturesPresenter.LicenseInformationView = New Common.QuavoRioPresenter.ViewModel.ClsLicenceInformationView(CSVFeaturesPresenter.LicenseModuleCSV, CSVFeaturesPresenter.LicenseModuleBMW, CSVFeaturesPresenter.HullLicensePresenter, CSVFeaturesPresenter.Localize.Title.LizenzInformationen, CSVFeaturesPresenter.VM_PCD.PCD)
                                ' Each execution creates a new view and appends it to
                                ' WorkspaceView._files, so repeated clicks add further license
                                ' tabs rather than reusing one.
                                WorkspaceView._files.Add(CSVFeaturesPresenter.LicenseInformationView)
                                ' Setting IsSelected after adding the view brings the new tab to
                                ' the front.
                                CSVFeaturesPresenter.LicenseInformationView.IsSelected = True

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                        End Sub,
                        Function() CanShowLicenseInformation()
                                                                     )
                End If
                Return _Command_ZeigeInformationenZurLizens
            End Get
        End Property

        ''' <summary>
        ''' Both lambdas read SelectedComment at the moment they run, so the command always follows
        ''' the current selection in the comment list rather than the one present when it was built.
        ''' </summary>
        Public ReadOnly Property Command_Mark() As RelayCommand
            Get
                If (_Command_Mark Is Nothing) Then
                    _Command_Mark = New RelayCommand(
                   Sub() ViewModel_CSVFeatures.Mark(CSVFeaturesPresenter.CommentListPresenter.SelectedComment),
                   Function() ViewModel_CSVFeatures.CanExecuteMarkedComment(CSVFeaturesPresenter.CommentListPresenter.SelectedComment)
                                                                     )
                End If
                Return _Command_Mark
            End Get
        End Property

        ''' <summary>
        ''' Forwards execution and can-execute to the comment list presenter's unmark-all command
        ''' with a Nothing parameter, so its enabled state mirrors that command.
        ''' </summary>
        Public ReadOnly Property Command_UnMark() As RelayCommand
            Get
                If (_Command_UnMark Is Nothing) Then
                    _Command_UnMark = New RelayCommand(
                   Sub() CSVFeaturesPresenter.CommentListPresenter.UnMarkallCommentsCommand.Execute(Nothing),
                   Function() CSVFeaturesPresenter.CommentListPresenter.UnMarkallCommentsCommand.CanExecute(Nothing)
                                                                     )
                End If
                Return _Command_UnMark
            End Get
        End Property

        ''' <summary>
        ''' Mirrors the comment list presenter's mark-selected command in the same way, passing
        ''' Nothing as the parameter.
        ''' </summary>
        Public ReadOnly Property Command_MarkSelected() As RelayCommand
            Get
                If (_Command_MarkSelected Is Nothing) Then
                    _Command_MarkSelected = New RelayCommand(
                   Sub() CSVFeaturesPresenter.CommentListPresenter.MarkselectedCommentsCommand.Execute(Nothing),
                   Function() CSVFeaturesPresenter.CommentListPresenter.MarkselectedCommentsCommand.CanExecute(Nothing)
                                                                     )
                End If
                Return _Command_MarkSelected
            End Get
        End Property

        ''' <summary>
        ''' Despite its name, this command executes the presenter's mark-all-comments command and
        ''' takes its enabled state from that command.
        ''' </summary>
        Public ReadOnly Property Command_SelectAll() As RelayCommand
            Get
                If (_Command_SelectAll Is Nothing) Then
                    _Command_SelectAll = New RelayCommand(
                   Sub() CSVFeaturesPresenter.CommentListPresenter.MarkallcommentsCommand.Execute(Nothing),
                   Function() CSVFeaturesPresenter.CommentListPresenter.MarkallcommentsCommand.CanExecute(Nothing)
                                                                     )
                End If
                Return _Command_SelectAll
            End Get
        End Property

        ''' <summary>
        ''' Always enabled; the work is done in OnClickExecute_Command_MappenByKoordinaten below.
        ''' </summary>
        Public ReadOnly Property Command_MappenByKoordinaten() As RelayCommand
            Get
                If (_Command_MappenByKoordinaten Is Nothing) Then
                    _Command_MappenByKoordinaten = New RelayCommand(
                   Sub() OnClickExecute_Command_MappenByKoordinaten(),
                   Function() True
                                                                     )
                End If
                Return _Command_MappenByKoordinaten
            End Get
        End Property

        ''' <summary>
        ''' Maps the features by coordinates through a fresh ClsAutoMappenFeatures created for each
        ''' click and given the shared CSVFeaturesPresenter.
        ''' </summary>
        Private Sub OnClickExecute_Command_MappenByKoordinaten()
            Try
                ' The trace line records each invocation by method name.
                Trace.WriteLine($"{NameOf(OnClickExecute_Command_MappenByKoordinaten)}")
                Dim clsAutoMappen As New ClsAutoMappenFeatures
                ' Only exceptions thrown while this call is still running reach the Catch below;
                ' no result is read back from the mapper here.
                clsAutoMappen.FeaturesMappen_FromBackgroundWorker(CSVFeaturesPresenter)

            Catch ex As Exception
                ' Failures are shown as a warning titled with this method's name, and the
                ' exception is not rethrown.
                CustomMessageBox.Show(ex.Message, NameOf(OnClickExecute_Command_MappenByKoordinaten), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

    End Class

End Namespace
