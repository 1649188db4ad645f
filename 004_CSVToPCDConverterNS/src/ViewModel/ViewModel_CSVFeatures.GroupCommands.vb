' Builds this view model's asynchronous commands for grouping part-program content, attaching
' workplanes, removing structure labels and importing a CSV chosen from the recent-file list. Each
' command property creates its AsyncRelayCommand on first read and keeps it in a backing field.
' Every execute body passes Me to helper modules, so they work on this view model's shared state.
' The workplane and label commands first make sure the wrapped part programs are loaded, and
' reload them when the active one is modified, before they change anything. Failures are shown
' through s_dialogService with a caption built from ConstClassName and the command name.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Threading
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.CADInformation
Imports Common.CommonEnumerations
Imports Common.Presentation.DialogBoxes
Imports Common.Presentation.ViewModel
Imports Common.PCDInfo.PCDInformation
Imports Common.PCDWrapper
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel.Module_LabelCommands
Imports RecentFileListLib_NS.Common.RecentFileList



Namespace ViewModel


    Partial Public Class ViewModel_CSVFeatures
        Inherits ViewModelBaseCommon

        Implements IDisposable, INotifyPropertyChanged

#Region "Klassenvariablen"


#End Region


#Region "Klasseneigenschaften"


#End Region

#Region "Befehle"


        ''' <summary>
        ''' The command is created on the first read of the property and cached, so every binding
        ''' receives the same instance. Its CanExecute always returns True, so the button is never
        ''' disabled.
        ''' </summary>
        Public ReadOnly Property Command_CollapsGroups As AsyncRelayCommand
            Get

                If _Command_CollapsGroups Is Nothing Then
                    _Command_CollapsGroups = New AsyncRelayCommand(
                                        Async Function()
                                            Try
                                                ' Only this view model is passed; the two other
                                                ' arguments are Nothing. The task is awaited, so an
                                                ' exception from the helper reaches the Catch below.
                                                Await GroupCommands.CollapseGroupsAsync(Me, Nothing, Nothing)
                                            Catch ex As Exception
                                                ' The message goes to the user instead of being
                                                ' rethrown. The caption has the form
                                                ' "<ConstClassName> - Command_CollapsGroups", which
                                                ' shows which command failed.
                                                s_dialogService.ShowError(ex.Message,
                                               String.Format("{0} - {1}",
                                                             ConstClassName,
                                                             "Command_CollapsGroups"))
                                            End Try

                                        End Function,
                                        Function() True
                                            )
                End If
                Return _Command_CollapsGroups
            End Get
        End Property

        Public ReadOnly Property Command_CreateGroups As AsyncRelayCommand
            Get

                ' Same lazy-creation pattern as above: the instance is built once and reused on
                ' later reads.
                If _Command_CreateGroups Is Nothing Then
                    _Command_CreateGroups = New AsyncRelayCommand(
                                        Async Function()
                                            Try
                                                ' Finding the commands to group must finish before
                                                ' grouping starts. If it throws, the Catch is
                                                ' reached and GroupThePartProgramAsync is skipped.
                                                Await GroupCommands.FindCommandsToGroupAsync(Me, Nothing, Nothing)
                                                Await GroupCommands.GroupThePartProgramAsync(Me, Nothing, Nothing)
                                            Catch ex As Exception
                                                s_dialogService.ShowError(ex.Message,
                                                   String.Format("{0} - {1}",
                                                                 ConstClassName,
                                                                 "Command_CreateGroups"))
                                            End Try

                                        End Function,
                                        Function() True
                                    )
                End If

                Return _Command_CreateGroups
            End Get
        End Property

        ''' <summary>
        ''' Löschen der Gruppierungen
        ''' </summary>
        Public ReadOnly Property Command_DeleteGroups As AsyncRelayCommand
            Get

                ' Built once and cached. CanExecute is constantly True, so deleting groups is
                ' offered even when nothing is grouped.
                If _Command_DeleteGroups Is Nothing Then
                    _Command_DeleteGroups = New AsyncRelayCommand(
                                        Async Function()
                                            Try
                                                ' Any exception here ends in the same error dialog
                                                ' as the other group commands, with this command's
                                                ' name in the caption.
                                                Await GroupCommands.DeleteGroupsAsync(Me, Nothing, Nothing)
                                            Catch ex As Exception
                                                s_dialogService.ShowError(ex.Message,
                                               String.Format("{0} - {1}",
                                                             ConstClassName,
                                                             "Command_DeleteGroups"))
                                            End Try

                                        End Function,
                                        Function() True
                                    )
                End If
                Return _Command_DeleteGroups
            End Get
        End Property

        ''' <summary>
        ''' Anfügen der Spannmittel (Aufspannung) aus einem Programm oder der .G_AUFSP Datei an das
        ''' aktuelle Teileprogramm.
        ''' </summary>
        Public ReadOnly Property Command_AddWorkplane As AsyncRelayCommand
            Get
                ' The instance is created on first access and then reused, so its CanExecute state
                ' stays attached to one object.
                If _Command_AddWorkplane Is Nothing Then
                    _Command_AddWorkplane = New AsyncRelayCommand(
                                         Async Function()
                                             ' Built before the Try so the Catch can use it as the
                                             ' dialog caption. NameOf keeps the caption in step if
                                             ' the property is renamed.
                                             Dim clickName As String = String.Format("{0} - {1}", ConstClassName, NameOf(Command_AddWorkplane))

                                             Try

                                                 ' The part programs are read and their features
                                                 ' collected only when nothing has been loaded yet,
                                                 ' so an already loaded program is not read again.
                                                 If WrappedPPs Is Nothing OrElse WrappedPPs.WrappedPPList Is Nothing Then
                                                     Await EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(Me, False, Nothing)
                                                 End If

                                                 ' A modified active program is read again so the
                                                 ' helper works on its current commands rather than
                                                 ' on stale ones.
                                                 If WrappedPPs.ActiveWrappedPP.IsModified Then
                                                     ' Hier noch ein Update der PP-Commands

                                                     Await EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(Me, False, Nothing)

                                                 End If
                                                 ' The helper receives this view model, and
                                                 ' AddWorkplanes_FromBackGroundWorker is called
                                                 ' without Await. The command's task therefore
                                                 ' completes as soon as that call returns.
                                                 Dim clsAddWorkplaneCommands As New ClsAddWorkplaneCommands(Me)
                                                 clsAddWorkplaneCommands.AddWorkplanes_FromBackGroundWorker()

                                             Catch ex As Exception
                                                 s_dialogService.ShowError(ex.Message, clickName)
                                             End Try
                                         End Function,
                                         Function()
                                             ' The command is enabled only while the
                                             ' execution-order list has at least one entry. An
                                             ' empty list disables the button.
                                             If VM_FeaturesAndOperationsInExecutionOrder.Count > 0 Then
                                                 Return True
                                             Else
                                                 Return False
                                             End If
                                         End Function
                                         )
                End If

                Return _Command_AddWorkplane
            End Get
        End Property

        ''' <summary>
        ''' Löschen der "Strukurlabel", die sich im Teileprogramm befinden.
        ''' </summary>
        Public ReadOnly Property Command_DeleteStructurLabels As AsyncRelayCommand
            Get
                ' Created lazily and cached like the other commands. It is always executable.
                If _Command_DeleteStructurLabels Is Nothing Then
                    _Command_DeleteStructurLabels = New AsyncRelayCommand(
                                        Async Function()
                                            Dim clickName As String = String.Format("{0} - {1}", ConstClassName, NameOf(Command_DeleteStructurLabels))

                                            Try
                                                ' Uses the same load-then-refresh sequence as
                                                ' Command_AddWorkplane, so labels are removed from
                                                ' the current state of the active program.
                                                If WrappedPPs Is Nothing OrElse WrappedPPs.WrappedPPList Is Nothing Then
                                                    Await EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(Me, False, Nothing)
                                                End If

                                                If WrappedPPs.ActiveWrappedPP.IsModified Then
                                                    ' Hier noch ein Update der PP-Commands

                                                    Await EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(Me, False, Nothing)
                                                End If

                                                ' A module-level routine, not awaited. It runs to
                                                ' completion before the command's task finishes.
                                                DeleteStructurLabels_FromBackGroundWorker(Me)
                                            Catch ex As Exception
                                                s_dialogService.ShowError(ex.Message, clickName)
                                            End Try

                                        End Function,
                                        Function() True
                                            )
                End If
                Return _Command_DeleteStructurLabels
            End Get
        End Property

        ''' <summary>
        ''' Einlesen einer CSV-Datei aus den zurzeit zuletzt geöffneten Operationen in das 
        ''' Featureprogramm. Dabei wird die Ausführungsliste nicht verändert, sondern die
        ''' Features und Operationen werden hinten angehängt. Dieser Command entspricht der 
        ''' ImportCommand_ExecuteAsync (num. Import).
        ''' </summary>
        Public ReadOnly Property Command_RecentFileListCSVClick As AsyncRelayCommand(Of RecentFileListLib_NS.Common.RecentFileList.MenuClickEventArgs)
            Get
                ' The generic variant receives the clicked recent-file entry as its parameter, so
                ' one command serves every entry in the list.
                If _Command_RecentFileListCSVClick Is Nothing Then
                    _Command_RecentFileListCSVClick = New AsyncRelayCommand(Of RecentFileListLib_NS.Common.RecentFileList.MenuClickEventArgs)(
                                        Async Function(e As RecentFileListLib_NS.Common.RecentFileList.MenuClickEventArgs)
                                            Dim clickName As String = String.Format("{0} - {1}", ConstClassName, NameOf(Command_RecentFileListCSVClick))
                                            Try


                                                Dim files() As String ' Muss Array sein, damit es an den ImportCommand übergeben werden kann.
                                                ' The entry's Filepath is taken as it stands. With
                                                ' e.Filepath = "a.csv", files becomes a one-element
                                                ' array {"a.csv"}.
                                                Dim e_path As String = e.Filepath
                                                files = {e_path}


                                                ' The file is stored in the FI_RecentFileCSV
                                                ' property of the view model, so other members can
                                                ' read which recent CSV was chosen last.
                                                FI_RecentFileCSV = New FileInfo(e_path)

                                                ' When the file no longer exists, the command ends
                                                ' quietly: no import is started and no dialog is
                                                ' shown.
                                                If FI_RecentFileCSV.Exists Then

                                                    ' The token comes from BeginImportOperation, so
                                                    ' cancelling that operation ends the import with an
                                                    ' OperationCanceledException.
                                                    Dim canToken As System.Threading.CancellationToken = BeginImportOperation()
                                                    ' The file is imported as a numerical import
                                                    ' (Import_Num) into VM_AvalonWorkspace.
                                                    ' ConfigureAwait(True) resumes on the captured
                                                    ' context, so the code after the Await and any error
                                                    ' dialog run in that context.
                                                    Await ImportCSV.ImportTheCSVFilesAsync(
                                                                            VM_AvalonWorkspace,
                                                                            files,
                                                                            ENUM_OPERATION.Import_Num,
                                                                            Nothing,
                                                                            canToken
                                                                            ).ConfigureAwait(True)

                                                End If


                                            Catch ex As OperationCanceledException
                                                ' A cancelled import only writes a trace line. No
                                                ' dialog is shown, because this Catch comes before
                                                ' the general one.
                                                Trace.WriteLine($"{clickName} - Operation abgebrochen")
                                            Catch ex As Exception
                                                ' Every other exception, including one from a bad
                                                ' path in FileInfo, is reported to the user with the
                                                ' caption built above.
                                                s_dialogService.ShowError(ex.Message, clickName)
                                            End Try


                                        End Function,
                                    Function() True
                                    )
                End If
                ' The same cached instance is returned on every read.
                Return _Command_RecentFileListCSVClick
            End Get
        End Property


#End Region

    End Class

End Namespace
