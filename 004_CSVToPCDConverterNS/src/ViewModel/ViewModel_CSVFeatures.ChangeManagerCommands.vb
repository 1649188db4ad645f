Option Compare Text

Imports CSV_XML_Schema
Imports Common.ProcessINSFile
Imports System.ComponentModel
Imports Common.PCDConnect.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel.Dialogs
Imports Common.Presentation.ViewModel
Imports System.Windows.Threading
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.BasisKlassen.RelayCommand
Namespace ViewModel

    Partial Public Class ViewModel_CSVFeatures
        Inherits ViewModelBaseCommon
        Implements IDisposable, INotifyPropertyChanged

#Region "Command"

        ''' <summary>
        ''' Exposes the command that imports features from the inspection-file comment embedded in
        ''' the active part program. Its can-execute check also sets IsImportImbeddedPossible, so
        ''' anything bound to that property follows the command's enabled state whenever the command
        ''' is re-queried.
        ''' </summary>
        Public ReadOnly Property Command_ImportImbedded() As AsyncRelayCommand
            Get
                ' Each command is created on first access and cached, so every binding and caller
                ' gets the same instance.
                If _Command_ImportImbedded Is Nothing Then
                    ' The execute delegate does not perform the import itself. It hands the work
                    ' to the accessor's own async command and awaits it, so this handler stays
                    ' running until that task completes.
                    _Command_ImportImbedded = New AsyncRelayCommand(Async Function()
                                                                        ' proc is the label used both in the trace message
                                                                        ' and as the error dialog title. It is built from
                                                                        ' the class constant and the command's literal name.
                                                                        Dim proc As String = String.Format("{0} - {1}", ConstClassName, "Command_ImportImbedded")
                                                                        Try
                                                                            ' The accessor is created on first execution and
                                                                            ' reused afterwards.
                                                                            If AccessTheInspectionFilesComment Is Nothing Then
                                                                                ' The accessor is constructed with this view model
                                                                                ' as its argument. Because it is stored in a
                                                                                ' property, later executions reuse the same accessor
                                                                                ' and its command.
                                                                                AccessTheInspectionFilesComment = New ClsAccessTheInspectionFilesCommentCommand(Me)
                                                                            End If
                                                                            ' Only the nested command's ExecuteAsync is awaited.
                                                                            ' Any can-execute check of that nested command is
                                                                            ' not consulted here.
                                                                            Await AccessTheInspectionFilesComment.Command_ImportFeaturesFromCommentCommand.ExecuteAsync()

                                                                        Catch ex As OperationCanceledException
                                                                            ' Cancellation counts as an expected outcome. It is
                                                                            ' only written to the trace output, and no dialog is
                                                                            ' shown.
                                                                            Trace.WriteLine($"{proc} - abgebrochen")
                                                                        Catch ex As Exception
                                                                            ' Any other exception is shown through the dialog
                                                                            ' service, with proc as the caption, and is not
                                                                            ' rethrown. The command therefore always completes
                                                                            ' normally from the caller's point of view.
                                                                            s_dialogService.ShowError(ex.Message, proc)
                                                                        End Try
                                                                    End Function, Function()
                                                                                      ' The flag is reset before any check, so every
                                                                                      ' re-evaluation of the can-execute state leaves it
                                                                                      ' matching the returned value; a failed check always
                                                                                      ' leaves it False.
                                                                                      IsImportImbeddedPossible = False
                                                                                      ' AndAlso stops at the first failing condition. The
                                                                                      ' embedded comment is looked up only when the
                                                                                      ' program is accessible and has an active part
                                                                                      ' program.
                                                                                      If VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible AndAlso VM_PCD.PCD IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram IsNot Nothing AndAlso ClsGiveMe.InspectionFileCommentFromMR(VM_PCD.PCD.ActivePartProgram.Commands) IsNot Nothing Then
                                                                                          ' The flag becomes True only on this branch,
                                                                                          ' immediately before returning True. This keeps the
                                                                                          ' property and the returned value identical on every
                                                                                          ' path.
                                                                                          IsImportImbeddedPossible = True
                                                                                          Return True
                                                                                      End If
                                                                                      ' This is reached when any link in the chain is
                                                                                      ' missing. Examples are no PCD view model, an
                                                                                      ' inaccessible program, no active part program, or
                                                                                      ' no embedded comment found in its commands.
                                                                                      Return False
                                                                                  End Function)
                End If
                Return _Command_ImportImbedded
            End Get
        End Property


        ''' <summary>
        ''' Rebuilds the presenters for features and operations in execution order. It first closes
        ''' any existing presenter of that kind in the Avalon workspace, then lets ImportCSV create
        ''' the presenters again.
        ''' </summary>
        Public ReadOnly Property Command_CreatePresenters() As AsyncRelayCommand
            Get
                If _Command_CreatePresenters Is Nothing Then
                    ' The whole rebuild runs inside one Try. If the removal succeeds but
                    ' CreatePresentersAsync fails, the old presenter stays removed, and the error
                    ' is reported through the dialog service.
                    _Command_CreatePresenters = New AsyncRelayCommand(Async Function()
                                                                          Dim proc As String = String.Format("{0} - {1}", ConstClassName, "Command_CreatePresenters")
                                                                          Try
                                                                              ' SingleOrDefault throws if more than one such
                                                                              ' presenter is open. That case ends in the general
                                                                              ' catch and error dialog, and no presenters are
                                                                              ' recreated.
                                                                              Dim oldFeatOPRPres As Object = Me.VM_AvalonWorkspace._files.Where(Function(x) TypeOf x Is ViewModel_FeaturesAndOperationsInExecutionOrder).SingleOrDefault()
                                                                              ' The old presenter is removed before
                                                                              ' CreatePresentersAsync, so the rebuilt one is not
                                                                              ' opened next to the previous instance.
                                                                              If oldFeatOPRPres IsNot Nothing Then
                                                                                  ' Removal is done by reference directly on the
                                                                                  ' workspace's _files collection. The presenter found
                                                                                  ' above is therefore the exact instance taken out of
                                                                                  ' the workspace.
                                                                                  Me.VM_AvalonWorkspace._files.Remove(oldFeatOPRPres)
                                                                              End If
                                                                              ' The await lets exceptions from presenter creation
                                                                              ' reach the catch below.
                                                                              Await ImportCSV.CreatePresentersAsync
                                                                          Catch ex As Exception
                                                                              ' This command has no separate
                                                                              ' OperationCanceledException branch. A cancellation
                                                                              ' thrown here is therefore shown in the same error
                                                                              ' dialog as any other exception.
                                                                              s_dialogService.ShowError(ex.Message, proc)
                                                                          End Try
                                                                      End Function, Function()
                                                                                        ' The command is enabled only in performance view,
                                                                                        ' and only when there is at least one feature or
                                                                                        ' operation to present.
                                                                                        If Me.VM_AvalonWorkspace.IsPerformanceView = False Then
                                                                                            ' The view check comes first, so outside performance
                                                                                            ' view the feature list is not examined at all.
                                                                                            Return False
                                                                                        End If
                                                                                        ' The Nothing check guards the Count access. For
                                                                                        ' example, an empty list with Count 0 leaves the
                                                                                        ' command disabled, even in performance view.
                                                                                        If VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso VM_FeaturesAndOperationsInExecutionOrder.Count > 0 Then
                                                                                            Return True
                                                                                        End If
                                                                                        Return False
                                                                                    End Function)
                End If
                Return _Command_CreatePresenters
            End Get
        End Property


        ''' <summary>
        ''' Drops every entry flagged as found in the part program but absent from the CSV list. It
        ''' removes each one from both the displayed list and the master list in m_AllCSVFeatures,
        ''' then runs the change-manager comparison again.
        ''' </summary>
        Public ReadOnly Property Command_CM_VerifyMarked() As AsyncRelayCommand
            Get
                If _Command_CM_VerifyMarked Is Nothing Then
                    _Command_CM_VerifyMarked = New AsyncRelayCommand(Async Function()
                                                                         ' Here proc takes its name from the current stack
                                                                         ' frame at run time, not from a literal. The other
                                                                         ' commands in this region use a literal or NameOf
                                                                         ' instead.
                                                                         Dim proc As String = String.Format("{0} - {1}()", ConstClassName, New StackTrace().GetFrame(0).GetMethod().Name)
                                                                         Try
                                                                             ' Matches are collected first and removed in a
                                                                             ' second loop, because removing from
                                                                             ' VM_FeaturesAndOperationsInExecutionOrder inside
                                                                             ' the For Each would change the collection being
                                                                             ' enumerated.
                                                                             Dim toDelete As New List(Of ViewModel_FeatureAndOperation)
                                                                             ' Entries are selected only by
                                                                             ' IsFoundInPPButNotPresentInCSVList. The
                                                                             ' marked-items view is consulted only by the
                                                                             ' can-execute check below.
                                                                             For Each ele In VM_FeaturesAndOperationsInExecutionOrder
                                                                                 If ele.IsFoundInPPButNotPresentInCSVList = True Then
                                                                                     toDelete.Add(ele)
                                                                                     ' With Option Compare Text, these name comparisons
                                                                                     ' ignore case. Wrappers of any other type are
                                                                                     ' removed from the view list only, while the
                                                                                     ' underlying entry stays in m_AllCSVFeatures.
                                                                                     Select Case ele.VM.GetType.Name
                                                                                         ' The match uses the short name of the runtime type.
                                                                                         ' A type whose name differs, including a derived
                                                                                         ' class, falls through both cases, and its
                                                                                         ' master-list entry is left untouched.
                                                                                         Case Is = NameOf(ViewModel_CSV_OPR)
                                                                                             ' The Case above has already matched the runtime
                                                                                             ' type name, so assigning ele.VM to the typed
                                                                                             ' variable succeeds.
                                                                                             Dim VM_CSV_OPR As ViewModel_CSV_OPR = ele.VM
                                                                                             ' Removes the wrapped OPR object from the master
                                                                                             ' execution-order list. Removal from the displayed
                                                                                             ' list happens later, in the second loop.
                                                                                             m_AllCSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.Remove(VM_CSV_OPR.OPR)
                                                                                         Case Is = NameOf(ViewModel_CSVFeature)
                                                                                             Dim VM_CSVFeature As ViewModel_CSVFeature = ele.VM
                                                                                             ' This is the same removal for feature wrappers,
                                                                                             ' using the CSVFeature they carry.
                                                                                             m_AllCSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.Remove(VM_CSVFeature.CSVFeature)
                                                                                     End Select
                                                                                 End If
                                                                             Next
                                                                             ' This second pass runs only after enumeration has
                                                                             ' finished, so removing from
                                                                             ' VM_FeaturesAndOperationsInExecutionOrder is
                                                                             ' allowed here.
                                                                             For Each ele In toDelete
                                                                                 VM_FeaturesAndOperationsInExecutionOrder.Remove(ele)
                                                                             Next
                                                                             ' The comparison runs only after both removal
                                                                             ' passes, so it sees the reduced lists.
                                                                             ' ConfigureAwait(True) resumes on the captured
                                                                             ' context, which the code after the await relies on.
                                                                             Await Me.ChangeManagerCompare.ChangeManagerCompareAsync(True, False).ConfigureAwait(True)
                                                                         Catch ex As OperationCanceledException
                                                                             ' As in the import command, cancellation is only
                                                                             ' traced and produces no dialog.
                                                                             Trace.WriteLine($"{proc} - Operation abgebrochen")
                                                                         Catch ex As Exception
                                                                             ' Dispatcher.Invoke shows the message box on the UI
                                                                             ' thread, with the main window as owner.
                                                                             Application.Current.Dispatcher.Invoke(Sub()
                                                                                                                       ' Dispatcher.Invoke is synchronous. The error
                                                                                                                       ' handler therefore does not finish until the user
                                                                                                                       ' closes the modal box.
                                                                                                                       Windows.MessageBox.Show(Application.Current.MainWindow, ex.Message, proc, MessageBoxButton.OK, MessageBoxImage.Error)
                                                                                                                   End Sub)
                                                                         End Try
                                                                     End Function, Function()
                                                                                       ' Refresh re-applies the view's filter first, so
                                                                                       ' Count reflects the current marks rather than the
                                                                                       ' state at the last refresh.
                                                                                       Me.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_MarkedFeatureAndOperation.Refresh()
                                                                                       ' The command is enabled once at least one entry
                                                                                       ' passes the marked filter. For example, zero marked
                                                                                       ' entries gives False and a disabled command.
                                                                                       If VM_FeaturesAndOperationsInExecutionOrder.CollectionView_MarkedFeatureAndOperation.Count > 0 Then
                                                                                           Return True
                                                                                       End If
                                                                                       Return False
                                                                                   End Function)
                End If
                Return _Command_CM_VerifyMarked
            End Get
        End Property

        ''' <summary>
        ''' Lets the user pick an XML file, stores that path in two places, and then writes the
        ''' change-manager status into the file. If the dialog is cancelled, nothing is written.
        ''' </summary>
        Public ReadOnly Property Command_CM_SaveStatus() As AsyncRelayCommand
            Get
                If _Command_CM_SaveStatus Is Nothing Then
                    _Command_CM_SaveStatus = New AsyncRelayCommand(Async Function()
                                                                       ' The variable is declared outside the Try and set
                                                                       ' to Nothing, then filled first from the settings
                                                                       ' and later from the dialog.
                                                                       Dim CMLastFileInfo As IO.FileInfo = Nothing

                                                                       Try
                                                                           ' MyDocuments is passed as the fallback folder for
                                                                           ' both the last file and its directory.
                                                                           CMLastFileInfo = Get_LastUsedFileName(My.Settings.LetzteStatusCMDatei, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                                                                           ' The initial folder for the dialog is derived from
                                                                           ' the last file's directory, again with MyDocuments
                                                                           ' passed as the fallback.
                                                                           Dim CMLastDirectory = Get_LastUsedDirectoryName(CMLastFileInfo.DirectoryName, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                                                                           ' The variable stays Nothing unless a part program
                                                                           ' is active. In that case the dialog opens with no
                                                                           ' suggested name.
                                                                           Dim filename As String = Nothing
                                                                           If Me.VM_PCD.PCD IsNot Nothing AndAlso Me.VM_PCD.PCD.ActivePartProgram IsNot Nothing Then
                                                                               ' The default name is the text before the first dot
                                                                               ' plus ".xml". For example, "Housing.v2.PRG" gives
                                                                               ' "Housing.xml", and a name without a dot is used
                                                                               ' whole. With no active program the dialog gets no
                                                                               ' default name.
                                                                               filename = Me.VM_PCD.PCD.ActivePartProgram.Name.Split("."c, StringSplitOptions.None)(0) & ".xml"
                                                                           End If
                                                                           ' The dialog is limited to *.xml files and appends
                                                                           ' .xml by default. It opens in the last used
                                                                           ' directory and suggests the name derived above.
                                                                           Dim newFileInfo As IO.FileInfo = s_fileDialogService.PickSaveFile(New Services.FileDialogOptions() With {.Title = "Select CM File", .InitialDirectory = CMLastDirectory, .DefaultFileName = filename, .DefaultExtension = ".xml", .FilterDisplayName = "XMLDataAccess File", .FilterPattern = "*.xml"})
                                                                           ' When the dialog returns Nothing, the save is not
                                                                           ' performed.
                                                                           If newFileInfo IsNot Nothing Then
                                                                               ' From this point the chosen file replaces the last
                                                                               ' used one for the rest of the handler.
                                                                               CMLastFileInfo = newFileInfo
                                                                               ' The chosen path is stored in the user settings and
                                                                               ' in VM_CSVSettings, so both hold the same last
                                                                               ' status file.
                                                                               My.Settings.LetzteStatusCMDatei = CMLastFileInfo.FullName
                                                                               ' The settings are persisted before the status is
                                                                               ' written. A failure while saving the status
                                                                               ' therefore still leaves the new path remembered.
                                                                               My.Settings.Save()
                                                                               ' This copies the same path into the settings view
                                                                               ' model, so its value matches the persisted user
                                                                               ' setting.
                                                                               Me.VM_CSVSettings.LetzteStatusCMDatei = CMLastFileInfo.FullName
                                                                           Else
                                                                               ' Returning inside the Try ends the handler without
                                                                               ' creating the saver or touching the file.
                                                                               Return
                                                                           End If
                                                                           ' The saver is always called with True for this flag
                                                                           ' here, so the value never varies between
                                                                           ' executions.
                                                                           Dim OnlyChecked As Boolean = True
                                                                           ' A new saver is created on each execution and
                                                                           ' constructed with this view model. No saver state
                                                                           ' carries over between saves.
                                                                           Dim statusSaver As ClsChangeManagerSaveStatus = New ClsChangeManagerSaveStatus(Me)
                                                                           ' Nothing is passed as the third argument, and the
                                                                           ' call is awaited so that its exceptions reach the
                                                                           ' catch below.
                                                                           Await statusSaver.ChangeManagerSaveStatus_Async(OnlyChecked, CMLastFileInfo, Nothing)
                                                                       Catch ex As Exception

                                                                           ' The caption here is a fixed string, not one built
                                                                           ' from ConstClassName.
                                                                           s_dialogService.ShowError(ex.Message, $"ViewModel_CSVFeatures - Command_CM_SaveStatus()")
                                                                       End Try


                                                                   End Function, Function()
                                                                                     ' Saving is always enabled. The file is chosen
                                                                                     ' inside the handler.
                                                                                     Return True
                                                                                 End Function)
                End If
                Return _Command_CM_SaveStatus
            End Get
        End Property

        ''' <summary>
        ''' Expands groups by delegating to GroupCommands.ExpandGroupsAsync. It passes this view
        ''' model and Nothing for the two remaining arguments.
        ''' </summary>
        Public ReadOnly Property Command_ExpandGroups() As AsyncRelayCommand
            Get
                If _Command_ExpandGroups Is Nothing Then
                    _Command_ExpandGroups = New AsyncRelayCommand(Async Function()

                                                                      Try
                                                                          Await Me.GroupCommands.ExpandGroupsAsync(Me, Nothing, Nothing)
                                                                      Catch ex As Exception

                                                                          ' The caption combines ConstClassName with NameOf,
                                                                          ' so renaming the property also changes the caption.
                                                                          s_dialogService.ShowError(ex.Message, $"{ConstClassName} - {NameOf(Command_ExpandGroups)}")
                                                                      End Try


                                                                  End Function, Function()
                                                                                    ' Expanding groups is always enabled. Failures are
                                                                                    ' shown in the catch below.
                                                                                    Return True
                                                                                End Function)
                End If
                ' The getter returns the cached instance, so re-queries of the can-execute state
                ' and all bindings refer to this one command object.
                Return _Command_ExpandGroups
            End Get
        End Property
#End Region

    End Class
End Namespace
