' Converts the main view model's features, in execution order, into SDK features on a
' BackgroundWorker, then writes them to the BFC file and closes the main window.
' ConvertCSVToSDK_FromBackgroundWorker stores the view models in module fields and starts the
' worker. DoWork fills IMMFeatureList and SupportedFeaturesList through ConvertToSDK.
' RunWorkerCompleted reports unsupported tolerance axes, starts the view-model build in
' Module_CreateViewModelSDKFeatures, writes the file and closes the trace stream and listener. The
' handlers share these fields, so the starter must run before any handler, and the completed
' handler relies on the converter instance that DoWork created.
Imports Common.BasisKlassen
Imports Common.ProcessINSFile.ProcessINSFile
Imports RshKernel
Imports RshKernel.Feature
Imports System.ComponentModel
Imports Common.CommonEnumerations
Imports System.Windows
Imports System.Windows.Input
Public Module Module_ConvertToSDKObjects
    Private i_AsyncWorker As BackgroundWorker
    Dim locStatusBarInfo As New ClsStatusBarInfo
    ''' <summary>
    ''' Set by DoWork and read by the completed handler for NotSupportedTolItems, so it holds the
    ''' converter of the most recent run.
    ''' </summary>
    Private i_ConvertFeature As ConvertToSDK
    Private i_IsExportOnlyMarkedFum As Boolean
    Private i_VM_MainWindow As ViewModel.ViewModel_MainWindow
    Private i_VM_StatusBar As ViewModel.ViewModel_StatusBar
    Private i_CSVFeaturesThatFailedToIPExport As New List(Of ClsCSVFeature)

    ''' <summary>
    ''' Keeps the view model and its status bar for the handlers, wires the three worker events and
    ''' passes FeaturesInExecutionOrder as the worker argument, which DoWork casts to ICSVFeatures.
    ''' If starting fails, the error is shown in a message box and no conversion runs.
    ''' </summary>
    Public Sub ConvertCSVToSDK_FromBackgroundWorker(ByVal _ViewModel_MainWindow As ViewModel.ViewModel_MainWindow)
        Try
            i_AsyncWorker = New BackgroundWorker

            i_VM_MainWindow = _ViewModel_MainWindow
            i_VM_StatusBar = _ViewModel_MainWindow.VM_StatusBar

            AddHandler i_AsyncWorker.ProgressChanged, New ProgressChangedEventHandler(AddressOf BackgroundWorker_ConvertCSVToSDK_ProgressChanged)
            AddHandler i_AsyncWorker.RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf BackgroundWorker_ConvertCSVToSDK_RunWorkerCompleted)
            AddHandler i_AsyncWorker.DoWork, New DoWorkEventHandler(AddressOf BackgroundWorker_ConvertCSVToSDK_DoWork)
            ' The converter reports progress through this worker, and ReportProgress throws
            ' InvalidOperationException unless this is True.
            i_AsyncWorker.WorkerReportsProgress = True
            Trace.WriteLine("ConvertCSVToSDK_FromBackgroundWorker - ConvertCSVToSDK_FromBackgroundWorker()  " & GetCurrentTime())
            If (i_AsyncWorker.IsBusy) Then
                i_AsyncWorker.CancelAsync()
            Else
                i_AsyncWorker.RunWorkerAsync(i_VM_MainWindow.FeaturesInExecutionOrder)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertCSVToSDK_FromBackgroundWorker()",
                 MessageBoxButton.OK,
                 MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a timestamp for trace lines from the current culture's full month name, the unpadded
    ''' day, the four-digit year and the time with each field padded to two digits, so 9, 7 and 3
    ''' become "09:07:03". On an exception, the message is shown and an empty string is returned.
    ''' </summary>
    Public Function GetCurrentTime() As String
        Dim LocResult As String = String.Empty
        Try
            LocResult = CStr(Day(Now)) & " " & MonthName(Month(Now), False) & " " & CStr(Year(Now)) & " " & Hour(Now).ToString.PadLeft(2, "0"c) & ":" & Minute(Now).ToString.PadLeft(2, "0"c) & ":" & Second(Now).ToString.PadLeft(2, "0"c)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module_ConvertToSDKObjects - GetCurrentTime()",
                                            MessageBoxButton.OK,
                                            MessageBoxImage.Exclamation)
        End Try
        Return LocResult
    End Function
    Private Sub BackgroundWorker_ConvertCSVToSDK_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Try
            i_ConvertFeature = New ConvertToSDK

            Dim LocFeatureList As ICSVFeatures = CType(e.Argument, ICSVFeatures)
            i_CSVFeaturesThatFailedToIPExport.Clear()
            i_VM_MainWindow.SupportedFeaturesList = New List(Of String)
            If Not i_VM_MainWindow Is Nothing Then
                i_VM_MainWindow.Cursor = Cursors.Wait
                i_VM_StatusBar.ProgressBar.IsIndeterminate = False
                ' The bar's range is the feature count, so the converter's reported value is read
                ' against that count; with 40 features, a report of 20 fills half the bar.
                i_VM_StatusBar.ProgressBar.Maximum = LocFeatureList.Count
                i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible
            End If
            Dim LocBackgroundWorker As BackgroundWorker = CType(sender, BackgroundWorker)
            Dim LocStatusBarInfo As New ClsStatusBarInfo

            ' The worker is passed in so the converter can report progress, and the result becomes
            ' the IMMFeatureList that the completed handler writes out.
            i_VM_MainWindow.IMMFeatureList = i_ConvertFeature.ConvertICSVFeatureList(LocFeatureList, LocBackgroundWorker)
            i_VM_MainWindow.SupportedFeaturesList = i_ConvertFeature.SupportedFeaturesList
            ' Sorted after assignment, so the view model holds the supported feature names in
            ' ascending order.
            i_VM_MainWindow.SupportedFeaturesList.Sort()

        Catch ex As Exception
            ' Exceptions are rethrown, so RunWorkerCompleted shows them from e.Error and skips
            ' the success branch.
            Throw
        End Try
    End Sub
    Private Sub BackgroundWorker_ConvertCSVToSDK_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Try
            ' An error from DoWork ends here with only its message, and cancellation does nothing.
            ' Only a clean run writes the file and closes the window.
            If Not e.Error Is Nothing Then
                MessageBox.Show(e.Error.Message)
            ElseIf e.Cancelled Then

            Else
                ' The axis letters of unsupported tolerances are joined with ", " into one
                ' message, so items with letters X, Y and Z show "X, Y, Z".
                If i_ConvertFeature.NotSupportedTolItems.Count > 0 Then
                    Dim LocLettersOfNotSupportedToleranceAxis As String = String.Empty
                    For Each LocCSV_TOL As Common.ProcessINSFile.ProcessINSFile.CSV_TOL In i_ConvertFeature.NotSupportedTolItems
                        Dim LocINDEX As Integer = i_ConvertFeature.NotSupportedTolItems.IndexOf(LocCSV_TOL)
                        If LocINDEX = 0 Then
                            LocLettersOfNotSupportedToleranceAxis = LocCSV_TOL.AxisLetter

                        Else
                            LocLettersOfNotSupportedToleranceAxis = LocLettersOfNotSupportedToleranceAxis & ", " & LocCSV_TOL.AxisLetter
                        End If
                    Next LocCSV_TOL
                    MessageBox.Show("These tolerance axis are not yet supported:" & vbCrLf & vbCrLf & LocLettersOfNotSupportedToleranceAxis, "Unsupported Tolerances were found",
                                        MessageBoxButton.OK,
                                    MessageBoxImage.Information)
                End If

                ' Starts the view-model build on its own worker and returns once that worker is
                ' started, so the file write below does not wait for it.
                CreateViewModelSDKFeatures_FromBackgroundWorker(i_VM_MainWindow)
                ' Writes the IMMFeatureList filled by DoWork to the file name held by the view
                ' model.
                ConvertToSDK.WriteBFCFile(i_VM_MainWindow.BFCFileName, i_VM_MainWindow.IMMFeatureList)

                m_TL.Flush()
                Trace.WriteLine("ConvertCSVToSDK_FromBackgroundWorker - i_VM_MainWindow.Window.Close()  " & GetCurrentTime())
                i_VM_MainWindow.Window.Close()
                Trace.WriteLine("ConvertCSVToSDK_FromBackgroundWorker - BackgroundWorker_ConvertCSVToSDK_RunWorkerCompleted()  " & GetCurrentTime())
                Trace.WriteLine("ConvertCSVToSDK_FromBackgroundWorker - End " & GetCurrentTime())
                m_TL.Flush()
            End If
        Catch ex As Exception
            Trace.WriteLine("ConvertCSVToSDK_FromBackgroundWorker - Catch ex As Exception  ")
            m_TL.Flush()
            MessageBox.Show(ex.Message, "Module_ExportToCoreView - BackgroundWorker_ConvertCSVToSDK_RunWorkerCompleted",
                           MessageBoxButton.OK,
                           MessageBoxImage.Error)
        Finally
            ' Runs after every outcome. The stream m_FS and listener m_TL are closed and set to
            ' Nothing, and the window is closed if the view model still has one.
            Trace.WriteLine("ConvertCSVToSDK_FromBackgroundWorker - Finally()")
            m_TL.Flush()
            If Not m_FS Is Nothing Then
                m_FS.Close()
                m_FS = Nothing
            End If
            If Not m_TL Is Nothing Then
                m_TL.Close()
                m_TL = Nothing
            End If

            If Not i_VM_MainWindow.Window Is Nothing Then
                i_VM_MainWindow.Window.Close()
            End If

        End Try
    End Sub
    Private Sub BackgroundWorker_ConvertCSVToSDK_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        Try
            If Not i_VM_MainWindow Is Nothing Then
                i_VM_StatusBar.ProgressBar.Value = e.ProgressPercentage
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module_ExportToCoreView - BackgroundWorker_ConvertCSVToSDK_ProgressChanged",
                           MessageBoxButton.OK,
                           MessageBoxImage.Error)
        End Try
    End Sub

End Module
