' Writes the change status of every item in the execution-order collection view to an XML file
' while keeping the UI responsive. ChangeManagerSaveStatus_Async prepares the status bar on the
' calling thread and runs DoSaveStatusWork through Task.Run. It receives the worker's progress
' through a Progress(Of T), whose callback UpdateProgressUI runs on the context captured when the
' Progress was created. After the worker finishes, CompleteSaveStatusWork rebuilds the messages
' view model and, for a full check, re-sorts the view. A Finally block hides the progress elements
' and restores the cursor on every outcome.
Imports System.Windows
Imports System.Windows.Data
Imports Common.ProcessINSFile
Imports CSVToPCDConverter_NS.ViewModel

Public Class ClsChangeManagerSaveStatus
    Private Const ConstClassName As String = "ClsChangeManagerSaveStatus"
    Private ReadOnly CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures

    Public Sub New(ByVal csvFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)
        Dim CurrentMethod As String = $"{ConstClassName} - {NameOf(ClsChangeManagerSaveStatus)}.New"

        Try
            Me.CSVFeaturesPresenter = csvFeaturesPresenter

        Catch ex As Exception
            Services.PresenterServices.DialogService.ShowError(ex.Message, CurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Executes the main logic for saving the change status to XML.
    ''' Pure synchronous data extraction and file writing.
    ''' </summary>
    Private Sub DoSaveStatusWork(ByVal targetFile As IO.FileInfo,
                                 ByVal isVerifyOnlyMarked As Boolean,
                                 ByVal progress As IProgress(Of Common.BasisKlassen.ClsStatusBarInfo),
                                 ByVal cancellationToken As System.Threading.CancellationToken)

        Dim currentMethod As String = $"{ConstClassName} - {NameOf(DoSaveStatusWork)}"
        Try
            Dim newChangeList As New ClsChanges

            ' 1. DATA EXTRACTION PHASE
            Dim lcvFeatureAndOrOperation = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
            ' The collection view's count becomes the progress bar maximum; with 3 items the
            ' messages run from "Saving status 1 / 3 ..." to "Saving status 3 / 3 ...".
            Dim countHidden As Integer = lcvFeatureAndOrOperation.Count
            Dim currentProgress As Integer = 0
            Dim statusInfo = New Common.BasisKlassen.ClsStatusBarInfo() With {
                .PGBMaximum = countHidden
            }

            For Each change In lcvFeatureAndOrOperation
                ' Check cancellation often inside loops
                cancellationToken.ThrowIfCancellationRequested()

                Dim featureOrOperation = CType(change, ViewModel.ViewModel_FeatureAndOperation)
                newChangeList.Add(New ClsChange(featureOrOperation))
                currentProgress += 1

                ' Formatierte Message bauen
                statusInfo = New Common.BasisKlassen.ClsStatusBarInfo() With {
                    .PGBMaximum = countHidden
                }
                statusInfo.Message = $"Saving status {currentProgress} / {countHidden} ..."
                statusInfo.Value = currentProgress
                progress.Report(statusInfo)
            Next

            ' Serialization happens only after the whole loop, so a cancellation inside the loop
            ' means this call writes no file.
            newChangeList.XMLSerialize(targetFile.FullName)

        Catch ex As OperationCanceledException
            Throw
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine($"{currentMethod}: {ex.Message}")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles UI state updates and post-save logic.
    ''' </summary>
    Private Sub CompleteSaveStatusWork(ByVal isVerifyOnlyMarked As Boolean,
                                       ByVal stopwatch As Stopwatch,
                                       ByVal vm_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter)

        Dim currentMethod As String = $"{ConstClassName} - {NameOf(CompleteSaveStatusWork)}"
        Try
            ' Update Error/Warning Messages
            CSVFeaturesPresenter.VM_ErrorWarningMessages = New ViewModel.ViewModel_ErrorsWarningsMessages(CSVFeaturesPresenter.CSVFeatures, CSVFeaturesPresenter)

            ' Rebuild execution order if full check
            If isVerifyOnlyMarked = False Then
                Dim lcvFeaturesAndOperations As ListCollectionView = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                ' Clearing first makes IndexInPP the only sort key.
                lcvFeaturesAndOperations.SortDescriptions.Clear()
                lcvFeaturesAndOperations.SortDescriptions.Add(New ComponentModel.SortDescription("IndexInPP", ComponentModel.ListSortDirection.Ascending))
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.IsPPEingelesen = True
            End If

            ' Stop stopwatch and report
            Dim elapsedTime As TimeSpan = stopwatch.Elapsed
            ' The backslashes escape the colons in the custom TimeSpan format, so 75 seconds
            ' prints as 00:01:15.
            Trace.WriteLine($"Time for saving status: {elapsedTime:hh\:mm\:ss}")

            ' Final UI reset
            vm_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
            vm_StatusBar.Progress.Text = String.Empty

        Catch ex As Exception
            Services.PresenterServices.DialogService.ShowError(ex.Message, currentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the progress bar and status message.
    ''' </summary>
    Private Shared Sub UpdateProgressUI(ByVal statusInfo As Common.BasisKlassen.ClsStatusBarInfo,
                                        ByVal stopwatch As Stopwatch,
                                        ByVal vm_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter)

        Dim currentMethod As String = $"{ConstClassName} - {NameOf(UpdateProgressUI)}"
        Try
            ' A Nothing report is ignored instead of raising an error dialog.
            If statusInfo Is Nothing Then Exit Sub

            Dim elapsedTime As TimeSpan = stopwatch.Elapsed
            vm_StatusBar.Hauptaktivität.Text = statusInfo.Message
            vm_StatusBar.Progress.Visibility = Visibility.Visible
            ' This shows the time elapsed since the save started, not an estimate of the time
            ' remaining.
            vm_StatusBar.Progress.Text = elapsedTime.ToString("hh\:mm\:ss")

            With vm_StatusBar.ProgressBar
                .IsIndeterminate = False
                .Visibility = Visibility.Visible
                .Maximum = statusInfo.PGBMaximum
                .Value = CStr(statusInfo.Value)
            End With

        Catch ex As Exception
            Services.PresenterServices.DialogService.ShowError(ex.Message, currentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Asynchronously orchestrates the change status saving process without freezing the UI.
    ''' </summary>
    Public Async Function ChangeManagerSaveStatus_Async(ByVal isVerifyOnlyMarked As Boolean,
                                                        ByVal targetFile As IO.FileInfo,
                                                        Optional ByVal cancellationToken As System.Threading.CancellationToken = Nothing) As Task

        Dim currentMethod As String = $"{ConstClassName} - {NameOf(ChangeManagerSaveStatus_Async)}"
        ' The stopwatch starts before preparation and stops only in Finally, so the times shown
        ' include UI setup and completion work.
        Dim stopwatch As Stopwatch = Stopwatch.StartNew()
        Dim vm_MainWindow = CSVFeaturesPresenter.VM_MainWindow
        Dim vm_StatusBar = vm_MainWindow.VM_StatusBar

        Try
            ' 1. PREPARATION (UI Thread)
            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_NotSupportedFor_CM.Clear()
            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP.Clear()

            vm_StatusBar.ProgressBar.Visibility = Visibility.Visible
            vm_StatusBar.Progress.Visibility = Visibility.Visible
            ViewModel.Services.PresenterServices.SetCursorBusy(vm_MainWindow)

            ' 2. WORKER EXECUTION (Background Thread)
            Dim progress = New Progress(Of Common.BasisKlassen.ClsStatusBarInfo)(
                Sub(statusInfo) UpdateProgressUI(statusInfo, stopwatch, vm_StatusBar)
            )

            ' Passing the token to Task.Run as well means an already cancelled token stops the
            ' work before it starts; the default token never cancels. The Await rethrows any
            ' exception from DoSaveStatusWork into the Catch blocks below, and
            ' CompleteSaveStatusWork runs only after a successful save.
            Await Task.Run(
                Sub() DoSaveStatusWork(targetFile, isVerifyOnlyMarked, progress, cancellationToken),
                cancellationToken)

            ' 3. COMPLETION (UI Thread)
            CompleteSaveStatusWork(isVerifyOnlyMarked, stopwatch, vm_StatusBar)

        Catch ex As OperationCanceledException
            ' A cancelled save shows this message instead of an error dialog, and
            ' CompleteSaveStatusWork is skipped.
            vm_StatusBar.Hauptaktivität.Text = "Operation cancelled"
            vm_StatusBar.Progress.Text = String.Empty
        Catch ex As Exception
            Services.PresenterServices.DialogService.ShowError(ex.Message, currentMethod)
        Finally
            ' This runs after success, cancellation or error, so the progress elements are hidden
            ' and the busy cursor is cleared in every case.
            stopwatch.Stop()
            vm_StatusBar.ProgressBar.Visibility = Visibility.Hidden
            vm_StatusBar.Progress.Visibility = Visibility.Hidden
            ViewModel.Services.PresenterServices.SetCursorDefault(vm_MainWindow)
        End Try
    End Function

End Class
