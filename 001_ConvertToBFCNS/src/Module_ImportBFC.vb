' Loads a BFC file into SDK features on a BackgroundWorker under an SDK license, then hands a CSV
' feature collection's execution order to the main window. The starter records the file name, the
' optional view model and the start time, sets the wait cursor and runs the worker. DoWork
' activates the license, loads the file and releases the license. The completed handler builds an
' elapsed-time text, sets FeaturesInExecutionOrder and restores the arrow cursor. Because the view
' model is optional, each step that touches it checks for Nothing first.
Imports RshKernel
Imports RshKernel.Security
Imports RshKernel.Feature
Imports System.ComponentModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.CommonEnumerations
Imports System.Windows
Imports System.Windows.Input
Friend Module Module_ImportBFC
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private i_AsyncWorker As BackgroundWorker
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private i_Date1 As Date
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private i_BFCFileName As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private i_VM_MainWindow As ViewModel.ViewModel_MainWindow
    ''' <summary>
    ''' Public so that other code can read the collection, which DoWork replaces with a new
    ''' ClsCSVFeatures on each run.
    ''' </summary>
    Public Property i_ALLCSVFeatures As ClsCSVFeatures
    Private i_CSVSettings As oCSVSettings
    Private i_SelectedLanguage As String

    ''' <summary>
    ''' Created on demand in DoWork, then released and cleared in both DoWork and the completed
    ''' handler, so each run activates a new license object.
    ''' </summary>
    Private i_SDKLicense As MLicense = Nothing
    ''' <summary>
    ''' Loads a BFC file in a background worker
    ''' </summary>
    ''' <param name="BFCFileName"></param>
    ''' <remarks></remarks>
    Public Sub ImportTheBFCFiles_FromBackgroundWorker(ByVal BFCFileName As String, Optional ByVal _ViewModel_MainWindow As ViewModel.ViewModel_MainWindow = Nothing)
        Try
            i_BFCFileName = BFCFileName
            i_AsyncWorker = New BackgroundWorker

            i_VM_MainWindow = _ViewModel_MainWindow
            i_SelectedLanguage = "gb"
            If Not i_VM_MainWindow Is Nothing Then
                i_VM_MainWindow.Window.Cursor = Cursors.Wait
            End If

            ' Start time for the elapsed-time text built in the completed handler.
            i_Date1 = Date.Now
            AddHandler i_AsyncWorker.ProgressChanged, New ProgressChangedEventHandler(AddressOf bwAsync_ProgressChanged)
            AddHandler i_AsyncWorker.RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf bwAsync_RunWorkerCompleted)
            AddHandler i_AsyncWorker.DoWork, New DoWorkEventHandler(AddressOf bwAsync_DoWork)
            i_AsyncWorker.WorkerReportsProgress = True


            If (i_AsyncWorker.IsBusy) Then
                i_AsyncWorker.CancelAsync()
            Else
                ' Started without an argument, because DoWork reads the file name from
                ' i_BFCFileName.
                i_AsyncWorker.RunWorkerAsync()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module_ImportCSV - ImportTheBFCFiles_FromBackgroundWorker()",
                            MessageBoxButton.OK,
                            MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub bwAsync_DoWork(ByVal sender As Object,
       ByVal e As DoWorkEventArgs)
        Try
            Dim IMMFeatures As List(Of IMMFeature)
            i_ALLCSVFeatures = New ClsCSVFeatures
            i_CSVSettings = New oCSVSettings
            i_CSVSettings.Firma = CType(0, ENUM_COMPANIES)
            ' The license is activated before LoadBFC, and the Finally below releases it whether
            ' loading succeeds or fails.
            If i_SDKLicense Is Nothing Then
                i_SDKLicense = New MLicense
            End If
            i_SDKLicense.ActiveLastLicense()
            IMMFeatures = New List(Of IMMFeature)
            Dim buffer = New MMFeatureStatic
            ' Reads i_BFCFileName, with the empty IMMFeatures list created above as its target.
            buffer.LoadBFC(i_BFCFileName, IMMFeatures, Nothing)

            For Each LocIMMFeature As IMMFeature In IMMFeatures
                If TypeOf LocIMMFeature Is MMF_Circle Then
                    Dim LocCircle As MMF_Circle = CType(LocIMMFeature, MMF_Circle)

                End If
            Next LocIMMFeature

        Catch ex As Exception
            MessageBox.Show(ex.Message, "bwAsync_DoWork_ImportCSVFiles",
                            MessageBoxButton.OK,
                            MessageBoxImage.Exclamation)
            ' Setting Cancel makes the completed handler see Cancelled and take its empty branch,
            ' after the message has already been shown here.
            e.Cancel = True
        Finally
            If Not i_SDKLicense Is Nothing Then
                i_SDKLicense.ReleaseLicense()
                i_SDKLicense = Nothing
            End If
        End Try
    End Sub

    Private Sub bwAsync_RunWorkerCompleted(ByVal sender As Object,
       ByVal e As RunWorkerCompletedEventArgs)
        Try
            If Not e.Error Is Nothing Then
                MessageBox.Show(e.Error.Message)
            ElseIf e.Cancelled Then

            Else
                Dim i_Date2 As Date = Date.Now
                ' Elapsed time since the import started, shown as hours, minutes and seconds
                ' padded to two digits; 3725 seconds gives "01:02:05".
                Dim i_Diff As New TimeSpan(i_Date2.Ticks - i_Date1.Ticks)


                Dim i_Compare1 As String = "Time for analysing the possibility to add groups:"
                Dim i_Compare As String = String.Empty
                i_Compare += i_Compare1 & vbCrLf
                i_Compare += vbCrLf
                i_Compare += "      " & i_Diff.Hours.ToString.PadLeft(2, "0"c) & ":" & i_Diff.Minutes.ToString.PadLeft(2, "0"c) & ":" & i_Diff.Seconds.ToString.PadLeft(2, "0"c)

                If Not i_VM_MainWindow Is Nothing Then
                    ' Takes the execution order from the collection that DoWork created.
                    i_VM_MainWindow.FeaturesInExecutionOrder = i_ALLCSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "bwAsync_RunWorkerCompleted",
                     MessageBoxButton.OK,
                     MessageBoxImage.Error)
        Finally
            ' Releases the license only if it is still held, since DoWork's Finally normally
            ' clears it first.
            If Not i_SDKLicense Is Nothing Then
                i_SDKLicense.ReleaseLicense()
                i_SDKLicense = Nothing
            End If
            If Not i_VM_MainWindow Is Nothing Then
                ' Restores the cursor that the starter set to Wait, after success, cancellation or
                ' error.
                i_VM_MainWindow.Window.Cursor = Cursors.Arrow
            End If
        End Try
    End Sub
    Private Sub bwAsync_ProgressChanged(ByVal sender As Object,
         ByVal e As ProgressChangedEventArgs)
        Try
            Dim progress = e.ProgressPercentage
        Catch ex As Exception
            MessageBox.Show(ex.Message, "bwAsync_ProgressChanged_ImportCSVFiles",
                   MessageBoxButton.OK,
                   MessageBoxImage.Error)
        End Try
    End Sub

End Module
