' Exposes the change-manager, PCD-writing and file-comparison actions as lazily created
' asynchronous commands on a partial view model class, and reads the measurement program into the
' workspace. Each command builds its own trace or caption text from ConstClassName and reports
' failures in a warning message box. Most work is handed to CSVFeaturesPresenter and its child
' view models, so these members mainly decide when an action may run and in what order results
' reach the workspace. ReadMessprogrammFile shares state with the presenter through the
' IsReadMessprogrammNecessary flag and the stored Messprogramm and MessprogrammPresenter.
Option Compare Text
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Threading
Imports Common.BasisKlassen
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary
Imports Common.CommonEnumerations
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports CSVConverter.Viewmodel
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports Microsoft.WindowsAPICodePack.Shell
Imports Microsoft.WindowsAPICodePack.Shell.PropertySystem
Imports PCDLRN

Namespace ViewModel
    Partial Public Class ViewModel_Commands

#Region "PPCommands Members"
#End Region

#Region "Commands changemanager"

        Public ReadOnly Property Command_ChangeManagerVerify As AsyncRelayCommand
            Get
                ' The command is created on the first read and kept in the backing field, so every
                ' binding gets the same instance and its CanExecute delegate.
                If _Command_ChangeManagerVerify Is Nothing Then
                    _Command_ChangeManagerVerify = New AsyncRelayCommand(
                        Async Function() As Task
                            Dim procedureName As String
                            procedureName = String.Format("{0} - {1}", ConstClassName, "Command_ChangeManagerVerify")
                            Try
                                Trace.WriteLine(String.Format("{0}{0}{1}", Environment.NewLine, procedureName))
                                ' Both flags are passed as False, and the comparison itself runs
                                ' entirely inside ChangeManagerCompare.
                                Await ChangeManagerCompare.ChangeManagerCompareAsync(False, False)
                            Catch ex As OperationCanceledException
                                ' This handler must stay before the general Exception handler,
                                ' which would also match. In this order a cancelled comparison
                                ' only writes a trace line and shows no warning.
                                Trace.WriteLine(String.Format("{0} - Operation abgebrochen", procedureName))
                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, procedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Function,
                        Function() True
                    )
                End If
                Return _Command_ChangeManagerVerify
            End Get
        End Property

        Public ReadOnly Property Command_ChangeManagerUpdate As AsyncRelayCommand
            Get
                If _Command_ChangeManagerUpdate Is Nothing Then
                    _Command_ChangeManagerUpdate = New AsyncRelayCommand(
                        Async Function() As Task
                            Dim procedureName As String
                            procedureName = String.Format("{0} - {1}", ConstClassName, "Command_ChangeManagerUpdate")
                            Try
                                Trace.WriteLine(String.Format("{0}{0}{1}", Environment.NewLine, procedureName))
                                ' No separate cancellation handler exists here, so an
                                ' OperationCanceledException from the update reaches the general
                                ' handler and appears as a warning box.
                                Await ChangeManagerUpdate.ChangeManagerUpdate_Async(CSVFeaturesPresenter, Nothing)
                            Catch exce As Exception
                                CustomMessageBox.Show(exce.Message, procedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Function,
                        Function()
                            ' The command is enabled only when the presenter exists, its
                            ' marked-candidates view exists and that view holds at least one item.
                            ' For example, zero marked candidates returns False. AndAlso stops at
                            ' the first Nothing, so no null property is dereferenced.
                            If FeaturesAndOperationsPresenter IsNot Nothing AndAlso FeaturesAndOperationsPresenter.ListCollectionView_MarkedUpdateCandidates IsNot Nothing AndAlso FeaturesAndOperationsPresenter.ListCollectionView_MarkedUpdateCandidates.Count > 0 Then
                                Return True
                            Else
                                Return False
                            End If
                        End Function
                    )
                End If
                Return _Command_ChangeManagerUpdate
            End Get
        End Property

#End Region

        Public ReadOnly Property Command_WritePCDCommands As AsyncRelayCommand
            Get
                If _Command_WritePCDCommands Is Nothing Then
                    _Command_WritePCDCommands = New AsyncRelayCommand(
                Async Function() As Task
                    'Generiere die PCD-Befehle für alle markierten Features und schreibe sie in die aktive PCD-Datei
                    Dim procedureName As String
                    procedureName = String.Format("{0} - {1}", ConstClassName, "Command_WritePCDCommands")
                    Try
                        ' A new writer is built on each execution from the current presenter, so
                        ' nothing carries over between runs.
                        Dim writePCDCommands As New ClsWritePCDCommands(CSVFeaturesPresenter)
                        ' ConfigureAwait(True) resumes on the captured context, so the message box
                        ' in the handler below is shown from the caller's thread.
                        Await writePCDCommands.WritePCDCommandsAsync(False).ConfigureAwait(True)

                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, procedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
                    End Try

                End Function,
                Function()
                    ' AndAlso keeps IsPPAccessible from being read when VM_PCD is Nothing.
                    If CSVFeaturesPresenter.VM_PCD IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD.IsPPAccessible Then
                        ' The view is refreshed before Count is read, so the count reflects the
                        ' current items rather than the last applied filter. Because this runs
                        ' inside CanExecute, the refresh repeats on every re-evaluation of the
                        ' command.
                        CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.ListCollectionView_CanBeWrittenToMR.Refresh()
                        If CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.ListCollectionView_CanBeWrittenToMR.Count > 0 Then
                            Return True
                        End If
                    End If
                    Return False
                End Function
            )
                End If
                Return _Command_WritePCDCommands
            End Get
        End Property

        ''' <summary>
        ''' As an Async Sub it cannot be awaited by callers, so every exception must be caught
        ''' inside. Callers continue before the read finishes.
        ''' </summary>
        Private Async Sub ReadMessprogrammFile(Optional ByVal bNeu As Boolean = False)
            Dim message As String
            message = String.Format("{0} - {1}", ConstClassName, "Command_EinlesenMessprogrammNeu")
            Try
                Dim messprogramm As ClsMessprogramm = New ClsMessprogramm(CSVFeaturesPresenter)

                ' A new read happens only while the presenter flag is set. Otherwise the
                ' previously stored program object is reused, and the new ClsMessprogramm built
                ' above is discarded.
                If CSVFeaturesPresenter.IsReadMessprogrammNecessary Then
                    ' The change handler is attached only to a freshly read program, not to a
                    ' reused one.
                    AddHandler messprogramm.PropertyChangedInClsMessprogramm, AddressOf MessprogranmPropertyChanged

                    Dim bRes As Boolean = Await messprogramm.LeseMessprogrammAsync(True, False, Nothing).ConfigureAwait(True)
                    If bRes = False Then
                        ' On a failed read the flag stays set, so the next call reads again. The
                        ' presenter, the workspace and the closing trace line at the end are all
                        ' skipped.
                        Return
                    End If

                    ' The flag is cleared only after a successful read.
                    CSVFeaturesPresenter.IsReadMessprogrammNecessary = False
                Else
                    messprogramm = CSVFeaturesPresenter.Messprogramm
                End If

                CSVFeaturesPresenter.Messprogramm = messprogramm

                ' The presenter is created once; after a new read an existing presenter is pointed
                ' at the new program and its views are rebuilt.
                If CSVFeaturesPresenter.MessprogrammPresenter Is Nothing Then
                    CSVFeaturesPresenter.MessprogrammPresenter = New ClsAktivesMessprogrammPresenter(messprogramm)
                    Await CSVFeaturesPresenter.MessprogrammPresenter.InitializeAsync(Nothing)
                ElseIf CSVFeaturesPresenter.MessprogrammPresenter.Messprogramm IsNot messprogramm Then
                    CSVFeaturesPresenter.MessprogrammPresenter.Messprogramm = messprogramm
                    CSVFeaturesPresenter.MessprogrammPresenter.Update()
                End If

                ' The presenter is added to the workspace list only when no
                ' ClsAktivesMessprogrammPresenter is in it yet, so repeated calls do not add
                ' further entries.
                If CSVFeaturesPresenter.VM_AvalonWorkspace._files.Where(Function(f) TypeOf f Is ClsAktivesMessprogrammPresenter).FirstOrDefault Is Nothing Then
                    CSVFeaturesPresenter.VM_AvalonWorkspace._files.Add(CSVFeaturesPresenter.MessprogrammPresenter)
                End If
                CSVFeaturesPresenter.MessprogrammPresenter.IsSelected = True
                Trace.WriteLine($"{NameOf(Command_EinlesenMessprogrammNeu)} : {DateHelper.GetFormattedTime()}")
                Trace.WriteLine($"Find MessprogrammPresenter finished at : {DateHelper.GetFormattedTime()}")
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, message, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            ' This line runs after success and after a caught exception, but not after the early
            ' return on a failed read.
            Trace.WriteLine($"{NameOf(Command_EinlesenMessprogrammNeu)} Done at : {DateHelper.GetFormattedTime()}")

        End Sub

        Public ReadOnly Property Command_CompareTwoExternalInspectionFiles As AsyncRelayCommand
            Get
                If _Command_CompareTwoExternalInspectionFiles Is Nothing Then
                    _Command_CompareTwoExternalInspectionFiles = New AsyncRelayCommand(
                        Async Function() As Task
                            Dim procedureName As String
                            procedureName = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Command_CompareTwoExternalInspectionFiles")
                            Dim ofd As CommonOpenFileDialog = Nothing
                            Try
                                Trace.WriteLine(procedureName)
                                If My.Settings.sLastSelectedCompareTwoFiles = String.Empty Then
                                    Dim myDocuments As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

                                End If
                                ofd = New CommonOpenFileDialog

                                AddHandler ofd.SelectionChanged, AddressOf Dialog_SelectionChanged

                                Dim myFilter As CommonFileDialogFilter = New CommonFileDialogFilter("CSV Dateien (*.csv)", "*.csv")
                                Dim allFilesFilter As CommonFileDialogFilter = New CommonFileDialogFilter("Alle Dateien (*.*)", "*.*")
                                With ofd
                                    Dim le As DirectoryInfo

                                    ' The saved path is used as the starting folder only when it
                                    ' names an existing directory. Otherwise the dialog's default
                                    ' location applies.
                                    If Not String.IsNullOrEmpty(My.Settings.sLastSelectedCompareTwoFiles) Then
                                        le = New DirectoryInfo(My.Settings.sLastSelectedCompareTwoFiles)
                                        If le IsNot Nothing AndAlso le.Exists Then

                                            .InitialDirectory = le.FullName
                                        End If
                                    End If

                                    .EnsureFileExists = True
                                    .EnsurePathExists = True
                                    .DefaultExtension = "csv"
                                    .Filters.Add(myFilter)
                                    .Title = s_localizationService.GetString("Öffnen_ToolStripButton_Text")
                                    ' Multiselect lets both inspection files be chosen in one
                                    ' dialog.
                                    .Multiselect = True
                                    .RestoreDirectory = True

                                    ' Cancelling returns early, and the Finally block below still
                                    ' disposes the dialog.
                                    If Not ofd.ShowDialog() = CommonFileDialogResult.Ok Then
                                        Return
                                    End If

                                End With

                                ' Exactly two files are required. Selecting one or three throws,
                                ' and the handler below shows the message text as a warning.
                                If ofd.FileNames.Count() <> 2 Then
                                    Throw New Exception("Please Select 2 CSV inspection files")
                                Else
                                    ' The file names passed to the import are taken from
                                    ' _fileList.OrderedFileNames, not directly from ofd.FileNames.
                                    Dim k As String() = _fileList.OrderedFileNames
                                    Await CSVFeaturesPresenter.ImportCSV.ImportTheCSVFilesAsync(WorkspaceView, k, ENUM_OPERATION.CompareTwoExternalInspectionFiles, Nothing, Nothing).ConfigureAwait(True)
                                End If
                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, procedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Finally
                                ' The null-conditional call skips disposal when an exception
                                ' occurred before the dialog was constructed.
                                ofd?.Dispose()
                            End Try
                        End Function,
                        Function() True
                    )
                End If
                Return _Command_CompareTwoExternalInspectionFiles
            End Get
        End Property

    End Class
End Namespace
