' Writes the main window's execution-ordered CSV features to a CoreView text file on a
' BackgroundWorker, reporting percentage progress to the status bar. The entry sub stores the view
' models in module fields and starts the worker. DoWork writes a header, one export call per
' feature and a closing ENDFIL line, and collects every feature whose export reports False. On
' completion, the UI thread lists those features or shows any exceptions, closes the trace log
' shared with Module_ImportCSV, and then closes the main window.
Imports System.IO
Imports System.ComponentModel
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.ProcessINSFile.ProcessINSFile
Imports ConvertToBFC_NS.ViewModel

Module Module_ExportToCoreView

#Region "ExportToCoreView per BackgroundWorker"

    Private i_AsyncWorker As BackgroundWorker 'als Background- oder Worker-Thread
    Private i_IsExportOnlyMarkedFum As Boolean
    Private i_FI_CoreView As FileInfo


    Private locStatusBarInfo As New ClsStatusBarInfo


    ''' <summary>
    ''' Filled on the worker thread by DoWork and read on the UI thread by the completed handler. It
    ''' is cleared at the start of each DoWork, so it holds only the latest run's failures.
    ''' </summary>
    Private i_CSVFeaturesThatFailedToIPExport As New List(Of ClsCSVFeature)


    ''' <summary>
    ''' Captured by the entry sub so the worker and UI-thread handlers can reach the output file,
    ''' the exception list and the status bar without parameters.
    ''' </summary>
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_StatusBar As ViewModel_StatusBar

    ''' <summary>
    ''' Resets the progress bar to 0 of 100 and sets the main status text. It then starts the worker
    ''' with FeaturesInExecutionOrder as its argument. Errors raised while starting are shown in a
    ''' message box.
    ''' </summary>
    Public Sub ExportToCoreView_FromBackgroundWorker(ByVal _ViewModel_MainWindow As ViewModel_MainWindow)

        Try

            i_AsyncWorker = New BackgroundWorker() ' worker defined globally so it can be accessed in both Main_sub and _DoWork functions
            i_VM_MainWindow = _ViewModel_MainWindow
            i_VM_StatusBar = _ViewModel_MainWindow.VM_StatusBar


            ' Handlers are attached before RunWorkerAsync so that no progress or completion event
            ' fires without a listener.
            AddHandler i_AsyncWorker.ProgressChanged, AddressOf BackgroundWorker_ExportToCoreView_ProgressChanged
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BackgroundWorker_ExportToCoreView_RunWorkerCompleted

            AddHandler i_AsyncWorker.DoWork, AddressOf BackgroundWorker_ExportToCoreView_DoWork

            i_AsyncWorker.WorkerReportsProgress = True


            With i_VM_MainWindow.VM_StatusBar.ProgressBar
                .Maximum = 100.0
                .Value = 0.0

                .Visibility = Visibility.Visible
                .IsIndeterminate = False
            End With

            i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = "Export to Coreview"
            m_TL.WriteLine("Module_ExportToCoreView - ExportToCoreView_FromBackgroundWorker()" & GetCurrentTime())

            ' The worker was created a few lines above, so IsBusy is False here and RunWorkerAsync
            ' is the branch that runs.
            If i_AsyncWorker.IsBusy = True Then

                i_AsyncWorker.CancelAsync()
            Else

                i_AsyncWorker.RunWorkerAsync(i_VM_MainWindow.FeaturesInExecutionOrder)

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            "ConvertCSVToSDK_FromBackgroundWorker()",
                            MessageBoxButton.OK,
                            MessageBoxImage.Exclamation)
            Exit Sub
        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Runs on the worker thread and writes the whole file in one pass over the feature list.
    ''' Exceptions are caught here and added to ExceptionsList rather than rethrown, so the
    ''' completed handler sees e.Error as Nothing.
    ''' </summary>
    Public Sub BackgroundWorker_ExportToCoreView_DoWork(ByVal sender As Object,
                                          ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim fs As FileStream = Nothing
        Dim sw As StreamWriter = Nothing

        Try

            ' If the argument does not implement ICSVFeatures, the cast yields Nothing. The Count
            ' access below then throws and ends in the catch.
            Dim CSVFeatureList As ICSVFeatures = TryCast(e.Argument, ICSVFeatures)

            i_CSVFeaturesThatFailedToIPExport.Clear()

            Dim BW As BackgroundWorker = CType(sender, BackgroundWorker)
            ' FileMode.Create replaces any existing file at FI_OutFile, so each run starts from an
            ' empty file.
            fs = New FileStream(i_VM_MainWindow.FI_OutFile.FullName, FileMode.Create, FileAccess.Write)
            sw = New StreamWriter(fs)
            Dim locStatusBarInfo As New ClsStatusBarInfo

            Dim StatusBarText As String = "Exporting to CoreView File     "

            Dim I As Integer = 0

            Dim AnzahlFeatures As Integer = CSVFeatureList.Count


            ' The header carries the running application's Major.Minor.Build, the output file
            ' name, and millimetre/decimal-angle units.
            sw.WriteLine("$$ CoreView Export - CSV Converter " & My.Application.Info.Version.Major & "." &
                                                                    My.Application.Info.Version.Minor & "." &
                                                                    My.Application.Info.Version.Build)
            sw.WriteLine()
            sw.WriteLine("FILNAM / '" & i_VM_MainWindow.FI_OutFile.Name & "'")
            sw.WriteLine("UNITS / MM, ANGDEC")

            For Each feature In CSVFeatureList

                I = CSVFeatureList.IndexOf(feature)

                Dim OPR As CSV_OPR = TryCast(feature, CSV_OPR)
                If OPR IsNot Nothing Then

                    ' A "DIST" operation is never exported; it is recorded as unsupported straight
                    ' away.
                    Select Case OPR.OperationType

                        Case "DIST"

                            i_CSVFeaturesThatFailedToIPExport.Add(OPR.CSVFeature)
                            m_TL.WriteLine("Unsupported: " + OPR.CSVFeature.CSVFeatureName)

                        Case Else

                            ' ExportToCoreView writes to the shared writer and returns False when
                            ' it cannot express the operation.
                            Dim IsSupported As Boolean = OPR.ExportToCoreView(sw)

                            If IsSupported = False Then

                                ' On failure, each feature the operation groups is recorded, not
                                ' the operation alone, so the dialog lists every affected feature.
                                For Each FeatureinExecutionOrder In OPR.FeatureInExecutionOrder

                                    i_CSVFeaturesThatFailedToIPExport.Add(FeatureinExecutionOrder)
                                    m_TL.WriteLine("Unsupported: " + FeatureinExecutionOrder.CSVFeatureName)

                                Next

                                GoTo weiter
                            Else
                                m_TL.WriteLine("Supported: " + OPR.CSVFeature.CSVFeatureName)
                            End If


                    End Select


                End If

weiter:
                ' This check runs for every item, including those handled above. Any item that
                ' casts to ClsCSVFeature is exported with an empty second argument.
                Dim cell As ClsCSVFeature = TryCast(feature, ClsCSVFeature)
                If cell IsNot Nothing Then
                    Dim IsSupported As Boolean = cell.ExportToCoreView(sw, "")

                    If IsSupported = False Then

                        i_CSVFeaturesThatFailedToIPExport.Add(cell)

                        m_TL.WriteLine("Unsupported: " + cell.CSVFeatureName)

                    Else
                        m_TL.WriteLine("Supported: " + cell.CSVFeatureName)
                    End If

                End If


                I += 1

                locStatusBarInfo.Message = StatusBarText & " " & feature.ID & " ... " & I & " of " & AnzahlFeatures
                ' The percentage is the share of features done. For example, the 3rd of 4 gives
                ' CInt(3 / 4 * 100) = 75.
                BW.ReportProgress(CInt(I / AnzahlFeatures * 100), locStatusBarInfo)
                m_TL.Flush()

            Next

            sw.WriteLine() 'Abstand
            ' ENDFIL closes the CoreView file after a blank separator line.
            sw.WriteLine("ENDFIL")

            sw.Close()

        Catch ex As Exception
            i_VM_MainWindow.ExceptionsList.Add(ex.Message)

        Finally
            ' Closing the StreamWriter also closes its FileStream. The stream is closed directly
            ' only when the writer was never created.
            If sw IsNot Nothing Then
                sw.Close()
            ElseIf fs IsNot Nothing Then
                fs.Close()
            End If


        End Try


    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Failed features take priority: when any exist, ExceptionsList is not
    ''' shown.
    ''' </summary>
    Public Sub BackgroundWorker_ExportToCoreView_RunWorkerCompleted(ByVal sender As Object,
                                                  ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            If e.Error IsNot Nothing Then
                MessageBox.Show(e.Error.Message)
                Exit Sub

            ElseIf e.Cancelled Then


            Else

                If i_CSVFeaturesThatFailedToIPExport.Count > 0 Then

                    ' The dialog is bound directly to the failure list and is modal, so the code
                    ' below waits until the user closes it.
                    Dim FailsToImportWindow As New Window_FeaturesThatFailedToImport(Window_FeaturesThatFailedToImport.ENUM_FILEOPERATION.IPEXPORT)

                    FailsToImportWindow.DataContext = i_CSVFeaturesThatFailedToIPExport

                    FailsToImportWindow.ShowDialog()

                ElseIf i_VM_MainWindow.ExceptionsList.Count <> 0 Then


                    ' The main window is closed before the exception messages are shown, so they
                    ' appear without it.
                    i_VM_MainWindow.Window.Close()


                    For Each item In i_VM_MainWindow.ExceptionsList

                        MessageBox.Show(item,
                                      "Module_ExportToCoreView - BackgroundWorker_ExportToCoreView_RunWorkerCompleted()",
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Exclamation)

                    Next


                End If


            End If

            m_TL.WriteLine("Module_ExportToCoreView - BackgroundWorker_ExportToCoreView_RunWorkerCompleted()" & GetCurrentTime())
            m_TL.Flush()

            ' Closes the trace log stream and listener owned by Module_ImportCSV. Any later write
            ' to m_TL therefore goes to a closed listener.
            If m_FS IsNot Nothing Then

                m_FS.Close()
            End If
            If m_TL IsNot Nothing Then m_TL.Close()


        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            "Module_ExportToCoreView - BackgroundWorker_ExportToCoreView_RunWorkerCompleted",
                            MessageBoxButton.OK,
                            MessageBoxImage.Error)
        Finally
            ' Runs on every path, including after an error message, so the main window always
            ' closes once the export finishes.
            i_VM_MainWindow.Window.Close()

        End Try


    End Sub

    ''' <summary>
    ''' Copies the worker's percentage into the progress bar. The Select has only Case Else, so
    ''' every value is applied unchanged.
    ''' </summary>
    Public Sub BackgroundWorker_ExportToCoreView_ProgressChanged(ByVal sender As Object,
                                                   ByVal e As System.ComponentModel.ProgressChangedEventArgs)

        Try

            If i_VM_MainWindow IsNot Nothing Then

                Select Case e.ProgressPercentage

                    Case Else

                        i_VM_StatusBar.ProgressBar.Value = e.ProgressPercentage


                End Select


            End If


        Catch ex As Exception

            MessageBox.Show(ex.Message,
                            "Module_ExportToCoreView - BackgroundWorker_ExportToCoreView_ProgressChanged",
                            MessageBoxButton.OK,
                            MessageBoxImage.Error)

        End Try


    End Sub

#End Region


End Module
