' Builds the SDK feature view models for the main window on a BackgroundWorker, which the
' conversion module starts once its converted list is ready. The starter stores the view models in
' this module's own fields, which are separate from the same-named fields of the conversion
' module, and then runs the worker. DoWork builds ViewModel_MMFeatures and ViewModel_ICSVFeatures
' from IMMFeatureList, and the progress handler moves the status bar. The completed handler only
' reports an error carried by the worker.
Imports Common.BasisKlassen
Imports Common.ProcessINSFile.ProcessINSFile
Imports RshKernel
Imports RshKernel.Feature
Imports RshKernel.Security
Imports System.ComponentModel
Imports System.Windows
Public Module Module_CreateViewModelSDKFeatures
    Private i_AsyncWorker As BackgroundWorker
    Dim locStatusBarInfo As New ClsStatusBarInfo
    Private i_ConvertFeature As New ConvertToSDK
    Private i_IsExportOnlyMarkedFum As Boolean
    Private i_VM_MainWindow As ViewModel.ViewModel_MainWindow
    Private i_VM_StatusBar As ViewModel.ViewModel_StatusBar
    Private i_CSVFeaturesThatFailedToIPExport As New List(Of ClsCSVFeature)
    Private i_SDKLicense As MLicense = Nothing
    ''' <summary>
    ''' Wires the worker events and starts the worker with VM_MMFeatures as its argument, although
    ''' DoWork reads its input from the stored view model rather than from that argument. If
    ''' starting fails, the error is shown in a message box.
    ''' </summary>
    Public Sub CreateViewModelSDKFeatures_FromBackgroundWorker(ByVal _ViewModel_MainWindow As ViewModel.ViewModel_MainWindow)
        Try
            i_AsyncWorker = New BackgroundWorker

            i_VM_MainWindow = _ViewModel_MainWindow
            i_VM_StatusBar = _ViewModel_MainWindow.VM_StatusBar

            AddHandler i_AsyncWorker.ProgressChanged, New ProgressChangedEventHandler(AddressOf BackgroundWorker_CreateViewModelSDKFeatures_ProgressChanged)
            AddHandler i_AsyncWorker.RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf BackgroundWorker_CreateViewModelSDKFeatures_RunWorkerCompleted)
            AddHandler i_AsyncWorker.DoWork, New DoWorkEventHandler(AddressOf BackgroundWorker_CreateViewModelSDKFeatures_DoWork)
            i_AsyncWorker.WorkerReportsProgress = True

            If (i_AsyncWorker.IsBusy) Then
                i_AsyncWorker.CancelAsync()
            Else
                i_AsyncWorker.RunWorkerAsync(i_VM_MainWindow.VM_MMFeatures)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CreateViewModelSDKFeatures_FromBackgroundWorker()",
                 MessageBoxButton.OK,
                 MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub BackgroundWorker_CreateViewModelSDKFeatures_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Try
            ' A missing or empty IMMFeatureList skips the build and leaves VM_MMFeatures and
            ' VM_ICSVFeatures as they were.
            If (Not i_VM_MainWindow.IMMFeatureList Is Nothing) AndAlso (i_VM_MainWindow.IMMFeatureList.Count > 0) Then
                If Not i_VM_MainWindow Is Nothing Then
                    ' Sets the bar's range to the feature count, which matches the progress
                    ' ViewModel_MMFeatures can report through the worker passed to it.
                    i_VM_StatusBar.ProgressBar.Maximum = i_VM_MainWindow.IMMFeatureList.Count
                End If
                i_VM_MainWindow.VM_MMFeatures = New ViewModel.ViewModel_MMFeatures(i_VM_MainWindow.IMMFeatureList, i_AsyncWorker)
                ' Pairs the SDK features with FeaturesInExecutionOrder, the list the conversion
                ' started from.
                i_VM_MainWindow.VM_ICSVFeatures = New ViewModel.ViewModel_ICSVFeatures(i_VM_MainWindow.IMMFeatureList, i_VM_MainWindow.FeaturesInExecutionOrder)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module_ExportToCoreView - BackgroundWorker_CreateViewModelSDKFeatures_DoWork()",
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation)
        End Try
    End Sub
    Private Sub BackgroundWorker_CreateViewModelSDKFeatures_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Try
            ' Only an error carried by the worker produces output; cancellation and success do
            ' nothing.
            If Not e.Error Is Nothing Then
                MessageBox.Show(e.Error.Message)
            ElseIf e.Cancelled Then

            Else
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module_ExportToCoreView - BackgroundWorker_CreateViewModelSDKFeatures_RunWorkerCompleted",
                           MessageBoxButton.OK,
                           MessageBoxImage.Error)
        Finally
            If Not i_VM_MainWindow Is Nothing Then
            End If
        End Try
    End Sub
    Private Sub BackgroundWorker_CreateViewModelSDKFeatures_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        Try
            If Not i_VM_MainWindow Is Nothing Then
                i_VM_StatusBar.ProgressBar.Value = e.ProgressPercentage
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module_ExportToCoreView - BackgroundWorker_CreateViewModelSDKFeatures_ProgressChanged",
                           MessageBoxButton.OK,
                           MessageBoxImage.Error)
        End Try
    End Sub

End Module
