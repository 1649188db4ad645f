#Region "Imports"

Option Strict On

Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Input
Imports System.Threading
Imports System.Threading.Tasks
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.WpfCustomControlLib

#End Region ' Imports

' This module contains the code to read and process CSV/INS files.
'
Partial Public Class ClsImportCSV

#Region "Async MVVM Read: SelectImportCSVAsync Method"

    ''' <summary>
    ''' Async import of the CSV/INS files for the MVVM pattern.
    ''' Uses the async/await pattern instead of a BackgroundWorker - no Dispatcher deadlock.
    ''' Awaits Task.Yield() to let the UI render, then reads and processes the files on a pool
    ''' thread (Task.Run), so the status-bar cancel button and the progress updates keep working.
    ''' </summary>
    Public Async Function ImportTheCSVFilesAsync(VM_Workspace As ViewModel_Workspace,
                                                 CSVFileNames() As String,
                                                 Optional _Operation As ENUM_OPERATION = ENUM_OPERATION.SelectCSVDIALOGIPPFile,
                                                 Optional _InspectionFiles As IPP_DMS.ClsInspectionFiles = Nothing,
                                                 Optional cancellationToken As CancellationToken = Nothing) As Task

        ' The order is fixed: initialize, read inside the linked token source, and finalize only
        ' when the read was not cancelled. Exceptions other than cancellation are handled inside
        ' ExecuteReadAndProcessCore, so isSuccess is True after them as well.
        Dim MethodName As String = $"{ConstClassName} - {NameOf(ImportTheCSVFilesAsync)}"

        Dim tin As Date = Date.Now
        Dim CSVFeatures As ClsCSVFeatures
        Dim CompareCSVFeaturesList As List(Of ClsCSVFeatures)

        Try
            ' === Initialization phase - delegated to shared helper method ===
            Dim timeItTakes As New ClsTimeItTakes With {
                .Operation = NameOf(ImportTheCSVFilesAsync),
                .StartAt = DateHelper.GetFormattedTime()
            }

            ' InitializeImportCommon may change _Operation. The changed value is already stored in
            ' CSVFeaturesPresenter.Operation when this returns.
            If Not InitializeImportCommon(VM_Workspace, CSVFileNames, _Operation, _InspectionFiles) Then Return

            Dim isSuccess As Boolean = False

            ' Create the linked token source to allow cancellation
            Using cts As CancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)

                ' The linked source lets both the caller's token and the status-bar cancel button
                ' stop the import. It is disposed at End Using, which is why the status bar's
                ' reference to it is cleared in Finally.
                Try
                    ' Set cancellation token source for UI access
                    StatusBarPresenter.CancellationTokenSource = cts

                    ' Show cancel button
                    StatusBarPresenter.StatusBarItem1Visibility = Visibility.Visible

                    ' Invalidate command manager to update UI
                    ' This forces WPF to re-query CanExecute for Cancel command
                    CommandManager.InvalidateRequerySuggested()

                    If CSVFeaturesPresenter.VM_CSVSettings.IsAutoLoadCSV Then
                        ' In auto-load mode the import first waits 4000 ms. A cancel during the
                        ' wait throws TaskCanceledException, which the OperationCanceledException
                        ' handler below catches.
                        Await Task.Delay(4000, cts.Token)
                    End If

                    i_Date1 = Date.Now

                    StatusBarPresenter.Hauptaktivität.Text = s_localizationService.GetString("Activity_Ready")
                    StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible

                    Localize_Messages()

                    ' This fresh object is passed on as CSVFeaturesToCompare and only gets content
                    ' for MergeTwoIppFormattedFiles_WithGPN.
                    CSVFeatures = New ClsCSVFeatures(CSVFeaturesPresenter.CSVSettings, CSVFeaturesPresenter.Localize)
                    CompareCSVFeaturesList = New List(Of ClsCSVFeatures)

                    ' The list is published on the presenter before reading, so entries added
                    ' during the file loop are visible there.
                    CSVFeaturesPresenter.CompareCSVFeaturesList = CompareCSVFeaturesList

                    ' https://learn.microsoft.com/en-us/dotnet/desktop/wpf/advanced/how-to-dispatch-work-to-the-ui-thread-in-wpf
                    '
                    ' The first parameter to Progress is a generic type.This type is the type of object that is passed to any callback or lambda
                    ' function.In this case, that type is the same as the parameter type of the UpdateUserInterface method.The lambda has been replaced by a method call,
                    ' but any lambda can be used anywhere a method call is used.
                    Dim progress As New Progress(Of ClsStatusBarInfo)(AddressOf ApplyStatusBarUpdate)

                    ' Report initial status
                    CType(progress, IProgress(Of ClsStatusBarInfo)).Report(New ClsStatusBarInfo(0, True, True) With {
                                    .Message = CSVFeaturesPresenter.Localize.Activity.Activity_LeseMessprogramme
                                    })

                    ' Progress captured the UI context when it was constructed, so
                    ' ApplyStatusBarUpdate always runs on the UI thread, also for the reports that
                    ' ExecuteReadAndProcessCore makes from the pool thread below.
                    Await Task.Yield()

                    ' Do the heavy work on a pool thread, passing cancellation token, so the UI
                    ' thread stays free for the cancel button and the progress updates. The code
                    ' after the Await runs on the UI thread again.
                    Await Task.Run(Sub() ExecuteReadAndProcessCore(CSVFeatures, CompareCSVFeaturesList, cts.Token, progress), cts.Token)

                    isSuccess = True

                Catch ex As OperationCanceledException
                    ' After a cancel, FinalizeImportCommonAsync is skipped, so FS stays open until
                    ' the next import closes it before recreating the log.
                    HandleCancellation()
                Finally
                    ' Clear cancellation token source
                    StatusBarPresenter.CancellationTokenSource = Nothing

                    ' Invalidate command manager to update UI
                    ' This forces WPF to re-query CanExecute for Cancel command
                    CommandManager.InvalidateRequerySuggested()
                End Try

            End Using

            ' Post-processing phase - delegated to shared helper method
            If isSuccess Then
                ' This runs after the token source has been disposed, so nothing from here on can
                ' be cancelled from the status bar.
                Await FinalizeImportCommonAsync()

                timeItTakes.EndAt = DateHelper.GetFormattedTime()
                timeItTakes.TimeItTake = DateHelper.GetFormattedTimeSpan(tin)
                ' Timing is recorded only for imports that were not cancelled.
                CSVFeaturesPresenter.TimeItTakesList.Add(timeItTakes)
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Creates presentation layer objects after CSV/INS import on the UI thread.
    ''' </summary>
    Public Async Function CreatePresentersAsync() As Task

        ' Must run on the UI thread because it changes _files, the workspace pane collection. A
        ' cancellation inside it only sets the status text.
        Dim MethodName As String = $"{ConstClassName} - {NameOf(CreatePresentersAsync)}"

        Try
            Dim tin As Date = Now
            Dim timeItTakes As New ClsTimeItTakes With {
                .Operation = MethodName,
                .StartAt = DateHelper.GetFormattedTime()
            }
            ' The entry is added before it is complete. EndAt and TimeItTake stay empty if an
            ' exception leaves the method early.
            CSVFeaturesPresenter.TimeItTakesList.Add(timeItTakes)

            ' Features read from other formats (ImportFeatures.vb) come here without InitializeImportCommon.
            If WorkspaceSpacePresenter Is Nothing Then WorkspaceSpacePresenter = CSVFeaturesPresenter.VM_AvalonWorkspace

            Select Case CSVFeaturesPresenter.Operation

                Case ENUM_OPERATION.ImportDistancesToPlanesForALGCmd
                    CSVFeaturesPresenter.FeaturesFromImbeddedPlanInExecutionOrderPresenter = New ViewModel_FeaturesAndOperationsInExecutionOrder(CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder, CSVFeaturesPresenter, CSVFeaturesPresenter.Operation, False)

                Case ENUM_OPERATION.ImportBMWCvsWithMeasurementResults
                    If CSVFeaturesPresenter.VM_MeasuredFeatures IsNot Nothing Then
                        Dim I As Integer = WorkspaceSpacePresenter._files.IndexOf(CSVFeaturesPresenter.VM_MeasuredFeatures)
                        ' Existing measured-result panes are removed from back to front, so
                        ' RemoveAt does not shift indices that are still to be visited.
                        For _AnzahlInspFiles As Integer = WorkspaceSpacePresenter._files.Count - 1 To 0 Step -1
                            If TypeOf WorkspaceSpacePresenter._files(_AnzahlInspFiles) Is ClsMeasuredFeaturesPresenter Then
                                WorkspaceSpacePresenter._files.RemoveAt(_AnzahlInspFiles)
                            End If
                        Next
                        ' An empty result adds no pane, but the presenter is still marked as
                        ' selected.
                        If CSVFeaturesPresenter.VM_MeasuredFeatures.Count > 0 Then
                            WorkspaceSpacePresenter._files.Add(CSVFeaturesPresenter.VM_MeasuredFeatures)
                        End If

                        CSVFeaturesPresenter.VM_MeasuredFeatures.IsSelected = True

                    End If

                Case ENUM_OPERATION.SelectCSVDIALOGIPPFile, ENUM_OPERATION.SelectCSVDIALOGIPPFileONLYCALYPSO, ENUM_OPERATION.CreateFeaturePPFromImportFile

                    ' The error pane replaces the feature panes only when the read failed and
                    ' StatusCSVImport has entries. A failed read with no entries still builds the
                    ' feature panes.
                    If Not IsCSVEinlesenOhneFehler AndAlso CSVFeaturesPresenter.CSVFeatures.StatusCSVImport.Count > 0 Then
                        Dim vm_FatalErrors As New ViewModel_ErrorWarningMessagesCSVImport(CSVFeaturesPresenter.CSVFeatures, CSVFeaturesPresenter)
                        WorkspaceSpacePresenter._files.Add(vm_FatalErrors)
                    Else
                        CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder = New ViewModel_FeaturesAndOperationsInExecutionOrder(CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder, CSVFeaturesPresenter, CSVFeaturesPresenter.Operation, True)

                        CSVFeaturesPresenter.Update_ViewModel(CSVFeaturesPresenter.CSVFeatures, CSVFeaturesPresenter.Operation)

                        If CSVFeaturesPresenter.CSVFeatures.allALGCommands.Count > 0 Then
                            CSVFeaturesPresenter.ALGCommandsView = New ClsALGCommandsPresenter(CSVFeaturesPresenter.CSVFeatures.allALGCommands, CSVFeaturesPresenter)
                        End If

                        ' IsXYZFolderPresent reflects whether an XYZ subfolder exists under
                        ' LastCSVDirectory.
                        If New System.IO.DirectoryInfo(CSVFeaturesPresenter.VM_CSVSettings.LastCSVDirectory & $"\XYZ").Exists Then
                            CSVFeaturesPresenter.IsXYZFolderPresent = True
                        Else
                            CSVFeaturesPresenter.IsXYZFolderPresent = False
                        End If

                        CSVFeaturesPresenter.IsCSVFileImported = True

                        CSVFeaturesPresenter.VM_StandardParts_LayoutDocument.Verify_AllStandardParts()

                        ' Add FeaturesAndOperationsInExecutionOrder pane
                        ' The FeaturesAndOperationsInExecutionOrder pane is only added if there is at least one feaute present!
                        If CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Count > 0 Then

                            Dim I As Integer = WorkspaceSpacePresenter._files.IndexOf(CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder)
                            Dim VM_FeaturesAndOperationsInExecutionOrder = WorkspaceSpacePresenter._files _
                                                                          .OfType(Of ViewModel_FeaturesAndOperationsInExecutionOrder) _
                                                                          .FirstOrDefault
                            ' The feature pane is kept at index 0 and stored as
                            ' FeaturesAndOperationsPane. When none exists it is inserted.
                            ' Otherwise the old instance is removed and the new one is put first.
                            If VM_FeaturesAndOperationsInExecutionOrder Is Nothing Then
                                WorkspaceSpacePresenter._files.Insert(0, CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder)
                                CSVFeaturesPresenter.FeaturesAndOperationsPane = CType(WorkspaceSpacePresenter._files(0), AvalonDock.Presentation.ViewModel.IAvalonPane)

                            Else
                                WorkspaceSpacePresenter._files.Remove(VM_FeaturesAndOperationsInExecutionOrder)
                                WorkspaceSpacePresenter._files.Insert(0, CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder)
                                CSVFeaturesPresenter.FeaturesAndOperationsPane = CType(WorkspaceSpacePresenter._files(0), AvalonDock.Presentation.ViewModel.IAvalonPane)
                            End If

                            ' Add VM_StandardParts_LayoutDocument
                            ' The standard part comments are only added if there are standard parts present!
                            If CSVFeaturesPresenter.VM_StandardParts_LayoutDocument.VM_BenötigteNormteile.Count > 0 Then
                                ' The standard-parts pane goes to index 1, directly after the
                                ' feature pane.
                                WorkspaceSpacePresenter._files.Remove(CSVFeaturesPresenter.VM_StandardParts_LayoutDocument)
                                WorkspaceSpacePresenter._files.Insert(1, CSVFeaturesPresenter.VM_StandardParts_LayoutDocument)
                            End If

                        End If

                        ' Add Funktionsmass pane
                        If WorkspaceSpacePresenter._files.IndexOf(CSVFeaturesPresenter.VM_Funktionsmasse) <> -1 Then
                            WorkspaceSpacePresenter._files.Remove(CSVFeaturesPresenter.VM_Funktionsmasse)
                            WorkspaceSpacePresenter._files.Add(CSVFeaturesPresenter.VM_Funktionsmasse)
                        End If

                        If CSVFeaturesPresenter.VM_Funktionsmasse.Count > 0 AndAlso WorkspaceSpacePresenter._files.IndexOf(CSVFeaturesPresenter.VM_Funktionsmasse) = -1 Then
                            WorkspaceSpacePresenter._files.Add(CSVFeaturesPresenter.VM_Funktionsmasse)
                        End If

                        ' Add FunktionsmassMTA pane
                        If WorkspaceSpacePresenter._files.IndexOf(CSVFeaturesPresenter.VM_FunktionsmasseMTA) <> -1 Then
                            WorkspaceSpacePresenter._files.Remove(CSVFeaturesPresenter.VM_FunktionsmasseMTA)
                            WorkspaceSpacePresenter._files.Add(CSVFeaturesPresenter.VM_FunktionsmasseMTA)
                        End If

                        If CSVFeaturesPresenter.VM_FunktionsmasseMTA.Count > 0 AndAlso WorkspaceSpacePresenter._files.IndexOf(CSVFeaturesPresenter.VM_FunktionsmasseMTA) = -1 Then
                            WorkspaceSpacePresenter._files.Add(CSVFeaturesPresenter.VM_FunktionsmasseMTA)
                        End If

                        ' Add ALGCommandsView pane
                        If CSVFeaturesPresenter.ALGCommandsView IsNot Nothing Then

                            ' The ALG pane is moved to the end of the pane list.
                            If WorkspaceSpacePresenter._files.IndexOf(CSVFeaturesPresenter.ALGCommandsView) <> -1 Then
                                WorkspaceSpacePresenter._files.Remove(CSVFeaturesPresenter.ALGCommandsView)
                            End If
                            WorkspaceSpacePresenter._files.Add(CSVFeaturesPresenter.ALGCommandsView)

                            ' With exactly two ALG commands, both are selected and used for the
                            ' alignment without user action.
                            If CSVFeaturesPresenter.ALGCommandsView.LCVAlgCommandsPresenter IsNot Nothing AndAlso CSVFeaturesPresenter.ALGCommandsView.LCVAlgCommandsPresenter.Count = 2 Then
                                For Each item As ClsALGCommandPresenter In CSVFeaturesPresenter.ALGCommandsView.LCVAlgCommandsPresenter
                                    item.IsSelected = True
                                Next
                                CSVFeaturesPresenter.ALGCommandsView.Command_UseSelectionForAlignment.Execute(Nothing)
                            End If
                        End If

                        Dim mu = CSVFeaturesPresenter.WrappedCommands
                        ' Queued at ApplicationIdle and not awaited, so verification runs after
                        ' the panes are in place and the dispatcher has no higher-priority work.
                        Application.Current.Dispatcher.InvokeAsync(Sub() CSVFeaturesPresenter.VM_Commands.Command_VerifyAll.Execute(Nothing), System.Windows.Threading.DispatcherPriority.ApplicationIdle)
                        IsPPTLoaded = True

                    End If

                Case ENUM_OPERATION.MergeTwoIppFormattedFiles_WithGPN
                    CustomMessageBox.Show("Not yet supported")

                Case ENUM_OPERATION.ShowDifferenceOfTwoIppFormattedFiles, ENUM_OPERATION.ImportINS_AND_CVS_File_AND_CompareWithIpp
                    ' The compare pane is removed, the comparison is awaited, and then the pane is
                    ' added again at the end with the new results.
                    If WorkspaceSpacePresenter._files.IndexOf(CSVFeaturesPresenter.CompareTwoIppFormattedInspectionFilesView) <> -1 Then
                        WorkspaceSpacePresenter._files.Remove(CSVFeaturesPresenter.CompareTwoIppFormattedInspectionFilesView)
                    End If
                    Await CSVFeaturesPresenter.CompareTwoIppFormattedInspectionFilesView.CompareFilesAsync()
                    WorkspaceSpacePresenter._files.Add(CSVFeaturesPresenter.CompareTwoIppFormattedInspectionFilesView)

            End Select


            ' An error pane is created if the presenter has none. It is added and selected only
            ' when it has entries and no such pane is open, and it is removed when there are no
            ' entries. SingleOrDefault requires that at most one such pane is in _files.
            Dim VM_ErrorWarningMessages As ViewModel_ErrorsWarningsMessages = CSVFeaturesPresenter.VM_ErrorWarningMessages
            If VM_ErrorWarningMessages Is Nothing Then
                VM_ErrorWarningMessages = New ViewModel_ErrorsWarningsMessages(CSVFeaturesPresenter.CSVFeatures, CSVFeaturesPresenter)
            End If

            ' Is there already a presenter ?
            Dim presenter = CSVFeaturesPresenter.VM_AvalonWorkspace._files.Where(Function(x) TypeOf x Is ViewModel_ErrorsWarningsMessages).SingleOrDefault

            If VM_ErrorWarningMessages.Count > 0 Then
                If presenter Is Nothing Then
                    CSVFeaturesPresenter.VM_AvalonWorkspace._files.Add(VM_ErrorWarningMessages)
                    VM_ErrorWarningMessages.IsSelected = True
                End If
            Else
                If presenter IsNot Nothing Then
                    CSVFeaturesPresenter.VM_AvalonWorkspace._files.Remove(presenter)
                End If
            End If

            timeItTakes.EndAt = DateHelper.GetFormattedTime()
            timeItTakes.TimeItTake = DateHelper.GetFormattedTimeSpan(tin)
        Catch ex As OperationCanceledException
            System.Diagnostics.Trace.WriteLine($"{MethodName} - {Localize.Activity.OperationWasCancelled}")
            If StatusBarPresenter IsNot Nothing Then
                StatusBarPresenter.Hauptaktivität.Text = Localize.Activity.OperationWasCancelled
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function


    ''' <summary>
    ''' Finalizes import operations that must happen on UI thread.
    ''' Creates presenter objects and updates UI state.
    ''' </summary>
    Friend Async Function FinalizeImportCommonAsync() As Task

        ' Runs only after a read that was not cancelled. FS is closed both in the body and in
        ' Finally, so the log is closed even when a step throws.
        Dim MethodName As String = $"{ConstClassName} - {NameOf(FinalizeImportCommonAsync)}"

        Try
            If CSVFeaturesPresenter.CSVFeatures.DuplicateFeaturesDictionary IsNot Nothing AndAlso CSVFeaturesPresenter.CSVFeatures.DuplicateFeaturesDictionary.Keys.Count > 0 Then

                ' The IDs are joined with commas, for example "P1,P2", and passed as {1}, with a
                ' line break as {0}, into the localized message.
                Dim FormattedIDs = String.Join(",", CSVFeaturesPresenter.CSVFeatures.DuplicateFeaturesDictionary.Values.Select(Function(x) x.ID).ToList)
                Dim MessageText = String.Format(Localize.MessageBoxLocalize.DuplicateFeaturesWereFoundDuringImport.Message, Environment.NewLine, FormattedIDs)
                Dim sentMessagboxMessage As New SentMessagboxMessage(MessageText, Localize.MessageBoxLocalize.DuplicateFeaturesWereFoundDuringImport.Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
                WeakReferenceMessenger.Default.Send(sentMessagboxMessage)
            End If

            ' Evaluate INS File
            ' Is the file formatted according to the Identic Point Program
            Dim EinlesenBMWCSV = CSVFeaturesPresenter.CSVFeatures.EinlesenBMWCSV
            ' The flag is cleared before CreatePresentersAsync, which chooses the error pane from
            ' it when StatusCSVImport has entries.
            If EinlesenBMWCSV IsNot Nothing AndAlso EinlesenBMWCSV.DuplicateFeaturesList.Count > 1 Then
                IsCSVEinlesenOhneFehler = False
                Dim FormattedIDs = String.Join(", ", (From x In EinlesenBMWCSV.DuplicateFeaturesList Select x.ID))
                CustomMessageBox.Show(Application.Current.MainWindow, String.Format("These features exists more than once {0}{0}{1} :", Environment.NewLine, FormattedIDs), MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
                For Each itm In EinlesenBMWCSV.DuplicateFeaturesList
                    CSVFeaturesPresenter.CSVFeatures.StatusFeatures.Add(New ClsStatusFeature(itm.GetCSVFeature, ENUM_STATUS.Error, ENUM_STATUS_TYPE.Function_Exists_More_Than_Once, "The feature exists more than once"))
                Next
            End If

            ' Create Presenter in every case (error or not) to show the errors messages too
            Await CreatePresentersAsync()

            ' Reset the VM_CSVSettings.IsLastImportIPPDms
            CSVFeaturesPresenter.VM_CSVSettings.IsLastImportIPPDms = False

            ' === Reset UI state and finalize ===
            CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
            CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
            CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Progress.Text = String.Empty
            If CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.ProgressBarTwo IsNot Nothing Then
                CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.ProgressBarTwo.Visibility = Visibility.Hidden
                CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.ProgressBarTwo.Text = String.Empty
            End If

            CSVFeaturesPresenter.IsBusy = False
            If CSVFeaturesPresenter.VM_MainWindow IsNot Nothing Then CSVFeaturesPresenter.VM_MainWindow.Cursor = System.Windows.Input.Cursors.Arrow

            ' Activates the always active FeaturePane
            If CSVFeaturesPresenter.FeaturesAndOperationsPane IsNot Nothing Then
                CSVFeaturesPresenter.FeaturesAndOperationsPane.IsSelected = True
            End If

            If CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Count > 0 Then
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.SelectFirstItemOfLastOpenedGroup()
            End If

            System.Diagnostics.Trace.WriteLine($"{MethodName}  CSVFeaturesPresenter.Operation = {CSVFeaturesPresenter.Operation}")
            ' Only a dialog import writes the file names into the inspection-files comment, and
            ' only after the panes exist.
            If CSVFeaturesPresenter.Operation = ENUM_OPERATION.SelectCSVDIALOGIPPFile Then
                Dim accessTheInspectionFilesComment As New ClsAccessTheInspectionFilesCommentCommand(CSVFeaturesPresenter)
                accessTheInspectionFilesComment.Command_WriteToCommentCommand.Execute(CSVFeaturesPresenter.CSVFeatures.CSVFileNames)
            End If
            FS?.Close()

            System.Diagnostics.Trace.WriteLine($"{MethodName}  Time : {DateHelper.GetFormattedTimeSpan(DateTimeBefore)}")

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            FS?.Close()
        End Try

    End Function

#End Region ' Async MVVM Read: SelectImportCSVAsync Method

End Class
