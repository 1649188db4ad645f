' Reads the chosen CSV files on a BackgroundWorker into one ClsCSVFeatures collection and builds
' its execution-ordered lists. On the UI thread, the plane features and ordered features are then
' copied into the main window view model. The output file extension decides between BFC conversion
' and CoreView export, each started as its own background run. Progress from the reader arrives as
' ReportProgress values whose numeric range selects the phase; the range base is subtracted to get
' the bar value. The module also holds the trace log m_FS/m_TL, which the CoreView export's
' completion handler writes to and closes.
Imports System.IO
Imports System.ComponentModel
Imports System.Windows
Imports RshKernel.Feature
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports ConvertToBFC_NS.ViewModel

Module Module_ImportCSV
#Region "CSV-Dateien abgleichen"

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private i_AsyncWorker As BackgroundWorker 'als Background- oder Worker-Thread

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private i_Date1 As Date

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private i_CSVFileNames As String()

    ''' <summary>
    ''' Public so the export module can log to this listener and close it when its run completes.
    ''' </summary>
    Public m_FS As FileStream
    Public m_TL As TextWriterTraceListener

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private i_VM_MainWindow As ViewModel_MainWindow
    ''' <summary>
    ''' Set from the view model passed to the entry function and used by the progress handler on the
    ''' UI thread.
    ''' </summary>
    Public Property VM_StatusBar As ViewModel_StatusBar

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private i_IMMFeatureList As List(Of IMMFeature)


    Private _i_ALLCSVFeatures As ClsCSVFeatures

    ''' <summary>
    ''' Replaced with a new collection at the start of each DoWork. It is read by the completed
    ''' handler after the worker finishes.
    ''' </summary>
    Public Property i_ALLCSVFeatures As ClsCSVFeatures
        Get
            Return _i_ALLCSVFeatures
        End Get
        Set(ByVal value As ClsCSVFeatures)
            _i_ALLCSVFeatures = value
        End Set
    End Property


    Private i_CSVSettings As oCSVSettings
    Private i_SelectedLanguage As String

    Public Window_Main As System.Windows.Window

    ''' <summary>
    ''' Starts the import and returns at once. The returned list is the one created here, before the
    ''' worker has run. If the view model is omitted, the VM_StatusBar line throws; the catch shows
    ''' a message box and the function returns Nothing.
    ''' </summary>
    Public Function ImportTheCSVFiles_FromBackgroundWorker(ByVal CSVFileNames As String(), Optional ByVal _ViewModel_MainWindow As ViewModel_MainWindow = Nothing) As List(Of IMMFeature)

        Dim ImportedFeatures As List(Of IMMFeature) = Nothing

        Try

            i_IMMFeatureList = New List(Of IMMFeature)

            i_CSVFileNames = CSVFileNames

            i_AsyncWorker = New BackgroundWorker() ' worker defined globally so it can be accessed in both Main_sub and _DoWork functions
            i_VM_MainWindow = _ViewModel_MainWindow
            VM_StatusBar = _ViewModel_MainWindow.VM_StatusBar

            i_SelectedLanguage = "gb"

            Window_Main = i_VM_MainWindow.Window

            ' The wait cursor set here is restored to the arrow in the Finally of
            ' bwAsync_RunWorkerCompleted.
            Window_Main.Cursor = Input.Cursors.Wait

            ' Start time for the elapsed time computed in the completed handler.
            i_Date1 = DateTime.Now

            With i_VM_MainWindow.VM_StatusBar.ProgressBar
                .Maximum = 100.0
                .Value = 0.0

                .Visibility = Visibility.Visible

            End With

            AddHandler i_AsyncWorker.ProgressChanged, AddressOf bwAsync_ProgressChanged
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted

            AddHandler i_AsyncWorker.DoWork, AddressOf bwAsync_DoWork

                i_AsyncWorker.WorkerReportsProgress = True

                ' The worker was just created, so it is not busy and RunWorkerAsync is called.
                If i_AsyncWorker.IsBusy = True Then

                    i_AsyncWorker.CancelAsync()
                Else

                    i_AsyncWorker.RunWorkerAsync()

                End If

            ImportedFeatures = i_IMMFeatureList


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module_ImportCSV - Sub_ImportTheCSVFiles_FromBackgroundWorker()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return ImportedFeatures

    End Function

    ''' <summary>
    ''' Runs on the worker thread. Exceptions are rethrown, so e.Error is set and the completed
    ''' handler shows the error instead of exporting.
    ''' </summary>
    Private Sub bwAsync_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Try

            ' A new collection per run keeps features from an earlier import out of this one.
            i_ALLCSVFeatures = New ClsCSVFeatures

            i_CSVSettings = New oCSVSettings

            ' CSVFirma festsetzen ....

            i_CSVSettings.Firma = ENUM_COMPANIES.NoCompanySelected

            ' The value 1 lies outside every range handled in bwAsync_ProgressChanged, so the
            ' status bar keeps the state set by the entry function.
            i_AsyncWorker.ReportProgress(1)


            For Each CSVFileName In i_CSVFileNames

                Dim FICSVFile = New FileInfo(CSVFileName)

                ' Overwritten for each file, so after the loop it holds the directory of the last
                ' file read.
                i_ALLCSVFeatures.LastCSVFileDir = FICSVFile.DirectoryName

                ' The company is read from settings for each file, replacing the NoCompanySelected
                ' value set above.
                i_CSVSettings.Firma = CType(My.Settings.SelectedFirma, ENUM_COMPANIES)

                ' Each file is read into the same collection, so features from all files
                ' accumulate. The worker and event args are passed on to the reader.
                i_ALLCSVFeatures.Einlesen_CSVDatei(FICSVFile.FullName, i_ALLCSVFeatures, i_CSVSettings, ENUM_OPERATION.PNIMPORT, i_AsyncWorker, e)


            Next

            ' The execution order is built only after every file has been read, so it spans the
            ' features of all files.
            i_ALLCSVFeatures.Create_TheExecutionOrderedLists(i_AsyncWorker, e)


            Exit Sub

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Only a successful, uncancelled run copies features and starts the
    ''' output step. Errors thrown here, including the checks below, end in the message box of the
    ''' catch.
    ''' </summary>
    Private Sub bwAsync_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

        Try


            If e.Error IsNot Nothing Then

                MessageBox.Show(e.Error.Message)

            ElseIf e.Cancelled Then


            Else

                Dim date2 = DateTime.Now
                ' Hours, Minutes and Seconds are the components of the elapsed span, each padded
                ' to two digits. For example, 65 s gives "00:01:05". Hours is the 0–23 component,
                ' so whole days are not shown.
                Dim t1 = New TimeSpan(date2.Ticks - i_Date1.Ticks)
                Dim text = "Time for analysing the possibility to add groups:"
                Dim ergebnis = String.Empty


                ergebnis = ergebnis + text + vbNewLine
                ergebnis = ergebnis + vbNewLine

                ergebnis = ergebnis + "      " + t1.Hours.ToString.PadLeft(2, "0"c) + ":" +
                        t1.Minutes.ToString.PadLeft(2, "0"c) + ":" +
                        t1.Seconds.ToString.PadLeft(2, "0"c)

                ' Jetzt müssen die Planes, die ja in ....Dictionary liegen, in die die FeaturesExecutionOrderList kultiviert werden

                If i_ALLCSVFeatures.PlaneFeatureDictionary.Count > 0 Then

                    ' Plane features are added before the execution-ordered entries, so they come
                    ' first in FeaturesInExecutionOrder.
                    For Each PlaneFeature In i_ALLCSVFeatures.PlaneFeatureDictionary
                        i_VM_MainWindow.FeaturesInExecutionOrder.Add(PlaneFeature.Value)
                    Next

                End If

                If (i_VM_MainWindow IsNot Nothing) Then

                    For Each Eintrag In i_ALLCSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder

                        i_VM_MainWindow.FeaturesInExecutionOrder.Add(Eintrag)

                    Next

                End If

                Dim Feinfo As New FileInfo(i_VM_MainWindow.BFCFileName)

                ' The target directory must exist before any output step starts; otherwise the
                ' exception is logged and shown.
                If Feinfo.Directory.Exists = False Then
                    m_TL.WriteLine("Output directory not found exception: " & Feinfo.DirectoryName)
                    Throw New Exception("Output directory not found exception: " & Feinfo.DirectoryName)
                End If

                ' The extension is uppercased, so ".bfc" and ".BFC" both match. Any extension
                ' other than .BFC or .DMCV is rejected.
                Select Case Feinfo.Extension.ToUpper

                    Case ".BFC"

                        ConvertCSVToSDK_FromBackgroundWorker(i_VM_MainWindow)

                    Case ".DMCV"

                        ' Starts the CoreView export on its own worker. That run later closes m_TL
                        ' and the main window.
                        ExportToCoreView_FromBackgroundWorker(i_VM_MainWindow)

                    Case Else

                        m_TL.WriteLine("Unsupported output file exception: " & Feinfo.Extension)
                        Throw New Exception("Unsupported output file exception: " & Feinfo.Extension)

                End Select

                ' Set right after the output step is started, while that step's own worker may
                ' still be running.
                VM_StatusBar.Hauptaktivität.Text = "Ready"

            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            "Module_ImportCSV - bwAsync_RunWorkerCompleted()",
                            MessageBoxButton.OK,
                            MessageBoxImage.Error)

        Finally

            ' Restores the cursor whether the run succeeded, failed or was cancelled.
            Window_Main.Cursor = Input.Cursors.Arrow

        End Try


    End Sub

    ''' <summary>
    ''' Decodes the reported value by range. Each range's base is subtracted to get the bar value,
    ''' and the bar's maximum comes from the ClsStatusBarInfo in UserState. Values that match no
    ''' range leave the status bar unchanged.
    ''' </summary>
    Private Sub bwAsync_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)

        Try

            Dim locProgress As Integer = e.ProgressPercentage

            Select Case locProgress

                ' Values from 500001 to 510000 switch the bar to indeterminate and clear the
                ' progress text. Any other value carrying a ClsStatusBarInfo switches it back to
                ' determinate.
                Case 500001 To 510000
                    VM_StatusBar.ProgressBar.IsIndeterminate = True
                    VM_StatusBar.Progress.Text = String.Empty

                Case Else

                    If TypeOf (e.UserState) Is ClsStatusBarInfo Then

                        VM_StatusBar.ProgressBar.IsIndeterminate = False

                    End If
            End Select


            Select Case locProgress

                ' This range and the next include their base value. For example, 10042 with
                ' PGBMaximum 120 shows 42 of 120.
                Case 10000 To 15000
                    ' 10000 ist die Offsetnumber für Files Lesen

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)

                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 10000 ' 10000 ist die Offsetnumber für Files Lesen
                        End With
                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If


                Case 20000 To 25000
                    ' 20000 ist die Offsetnumber für Files allgemein bearbeiten

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)

                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 20000
                        End With
                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If

                ' From here on, each range starts one above its base, so the base value itself
                ' falls through to Case Else.
                Case 30001 To 35000

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)

                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 30000
                        End With

                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If


                Case 40001 To 45000

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)

                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 40000
                        End With

                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If


                Case 50001 To 55000

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)

                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 50000
                        End With

                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If


                Case 200001 To 300000

                    ' CType is used here instead of TryCast. A missing UserState raises a
                    ' NullReferenceException, and another type raises an InvalidCastException;
                    ' either ends in the catch's message box.
                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)

                    With VM_StatusBar.ProgressBar
                        .Maximum = i_VM_StatusBarInfo.PGBMaximum
                        .Value = locProgress - 200000 ' 200000 ist die Offsetnumber für PN-Datei-Bearbeitung
                    End With


                    ' Only this range makes the Progress element visible.
                    VM_StatusBar.Progress.Visibility = Visibility.Visible

                    VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                Case 300001 To 310000
                    ' 300000 ist die Offsetnumber für alle Files-Bearbeitung

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)
                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 300000
                        End With

                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If


                Case 310001 To 320000

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)
                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 310000
                        End With

                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If

                Case 320001 To 330000

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)
                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 320000
                        End With

                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If


                Case 330001 To 340000

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)
                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 330000
                        End With

                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If


                Case 340001 To 350000

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)
                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 340000
                        End With

                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If

                Case 350001 To 360000

                    Dim i_VM_StatusBarInfo As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)
                    If i_VM_StatusBarInfo IsNot Nothing Then

                        With VM_StatusBar.ProgressBar
                            .Maximum = i_VM_StatusBarInfo.PGBMaximum
                            .Value = locProgress - 350000
                        End With

                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarInfo.Message

                    End If

                ' This range updates only the status text; the bar was already made indeterminate
                ' by the first Select.
                Case 500001 To 510000

                    Dim i_VM_StatusBarinfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)

                    If i_VM_StatusBarinfo IsNot Nothing Then
                        VM_StatusBar.Hauptaktivität.Text = i_VM_StatusBarinfo.Message

                    End If


                Case Else

            End Select


        Catch ex As Exception

            MessageBox.Show(ex.Message,
                            "bwAsync_ProgressChanged_ImportCSVFiles",
                            MessageBoxButton.OK,
                            MessageBoxImage.Error)

        End Try


    End Sub

#End Region

End Module
