' Renames commands in the active PCD part program so that each part-program feature the user
' marked and fully mapped takes the ID of its CSV feature, with the renames done on a
' BackgroundWorker. The start function gathers the view models from the given CSV-features view
' model, optionally hides PCD, wires the three handlers and starts the worker. DoWork walks the
' marked features, reports one progress step per feature and records each renamed one in
' i_VM_MappedFeatures. The completion handler then removes those features from the execution-order
' list, closes the mapping document when nothing is left to map, and restores the status bar,
' cursor and PCD visibility.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.PCDConnect.ViewModel
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports PCDLRN

''' <summary>
''' The module keeps its state in module-level fields shared by the start method and the three
''' worker handlers, so each call replaces the previous run's view models and worker. A call
''' while a run is still busy starts nothing and returns False.
''' </summary>
Module Module_ChangeManager_Mappen

    ''' <summary>
    ''' Start time of the current run, set just before the worker starts and read by the completion
    ''' handler to compute the elapsed time.
    ''' </summary>
    Private i_Date1 As Date
    Private i_AsyncWorker As BackgroundWorker
    Private i_VM_Workspace As ViewModel_Workspace
    Private i_VM_CSVFeatures As ViewModel_CSVFeatures
    Private i_VM_PCD As ViewModel_PCDConnect
    Private i_VM_MainWindow As ViewModel_MainWindow
    ''' <summary>
    ''' Collects the part-program features that DoWork renamed, and the completion handler removes
    ''' exactly these from the execution-order list; each start call makes a new instance.
    ''' </summary>
    Private i_VM_MappedFeatures As ViewModel_FeaturesAndOperationsInExecutionOrder

    ''' <summary>
    ''' True means only that a worker was started, since the renames run after this returns; any
    ''' exception during setup is shown in a warning box and yields False.
    ''' </summary>
    Public Function ChangeManagerMappen_FromBackgroundWorker(ByRef _ViewModel_CSVFeatures As ViewModel_CSVFeatures) As Boolean
        Dim ret As Boolean = False
        Try
            If i_AsyncWorker IsNot Nothing AndAlso i_AsyncWorker.IsBusy Then Exit Try
            i_AsyncWorker = New BackgroundWorker
            i_VM_CSVFeatures = _ViewModel_CSVFeatures
            i_VM_Workspace = i_VM_CSVFeatures.VM_AvalonWorkspace
            i_VM_PCD = i_VM_Workspace.VM_PCD
            i_VM_MainWindow = i_VM_CSVFeatures.VM_MainWindow
            i_VM_MappedFeatures = New ViewModel_FeaturesAndOperationsInExecutionOrder(i_VM_CSVFeatures)
            ' With no PCD connection or no open part program the call returns False without
            ' starting, though the fields assigned above have already been replaced.
            If i_VM_PCD.PCD Is Nothing OrElse i_VM_PCD.PCD.ActivePartProgram Is Nothing Then Exit Try
            ' PCD stays hidden during the run when the setting asks for it, and the completion
            ' handler's Finally makes it visible again.
            If Not i_VM_CSVFeatures.VM_CSVSettings.IsPCDVisible Then
                i_VM_PCD.PCD.Visible = False
            End If
            ' Handlers go on the fresh worker created above, so each worker carries exactly one
            ' set of them.
            AddHandler i_AsyncWorker.ProgressChanged, AddressOf bwAsync_ProgressChanged_ChangeManagerMappen
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted_ChangeManagerMappen
            AddHandler i_AsyncWorker.DoWork, AddressOf bwAsync_DoWork_ChangeManagerMappen
            i_AsyncWorker.WorkerReportsProgress = True
            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync()
            Else
                i_Date1 = DateTime.Now
                With i_VM_MainWindow.VM_StatusBar
                    .Timer.Visibility = Visibility.Visible
                    .ProgressBar.Visibility = Visibility.Visible
                    .Progress.Visibility = Visibility.Visible
                    ' The view model is passed as the worker argument, but DoWork reads the module
                    ' fields instead of e.Argument.
                    i_AsyncWorker.RunWorkerAsync(i_VM_CSVFeatures)
                    ret = True
                End With
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ChangeManagerMappen_FromBackgroundWorker()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Runs on the worker thread; exceptions are caught and shown here, so the completion handler
    ''' sees a normal, uncancelled finish and still processes whatever was recorded before the
    ''' failure.
    ''' </summary>
    Public Sub bwAsync_DoWork_ChangeManagerMappen(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Try
            Dim worker = CType(sender, BackgroundWorker)
            Dim cmds As Commands = i_VM_PCD.PCD.ActivePartProgram.Commands
            If cmds IsNot Nothing Then
                ' Marked features are copied into a list first, so the count used as progress
                ' maximum is fixed before any command is changed.
                Dim _lcv As ListCollectionView = CType(i_VM_CSVFeatures.VM_Mappen.CollectionView_FeaturesOnlyInPP, ListCollectionView)
                Dim _MFL As New List(Of ViewModel_FeatureAndOperation)
                For Each _VM_Feature_PP As ViewModel_FeatureAndOperation In _lcv
                    If _VM_Feature_PP.IsMarkedForMapping Then
                        _MFL.Add(_VM_Feature_PP)
                    End If
                Next
                Dim _SBinf As New ClsStatusBarInfo
                _SBinf.PGBMaximum = _MFL.Count
                Dim _Counter As Integer = 0
                For Each VM_Feature_PP As ViewModel_FeatureAndOperation In _MFL
                    ' The counter is a 1-based feature count, not a percentage: with four marked
                    ' features the third reports 3, shown as 3, the localized "of", then 4,
                    ' against a bar maximum of 4.
                    _Counter += 1
                    _SBinf = New ClsStatusBarInfo
                    _SBinf.PGBMaximum = _MFL.Count
                    _SBinf.Message = i_VM_CSVFeatures.Localize.Activity.Activity_UpdatingPPWithMappedFeaturesFor & " " & VM_Feature_PP.ID & "..."
                    i_AsyncWorker.ReportProgress(_Counter, _SBinf)
                    ' The four label commands start as Nothing, and each is renamed below only if
                    ' it is still set after GetLabels.
                    Dim sCmd As Command = Nothing
                    Dim eKCmd As Command = Nothing
                    Dim eCmd As Command = Nothing
                    Dim SKCmd As Command = Nothing
                    GetLabels(VM_Feature_PP, cmds.CurrentCommand, sCmd, SKCmd, eKCmd, eCmd)
                    Dim groupCmd As Command = GetGroupCmd(VM_Feature_PP, cmds)
                    Dim Feature As Command = GetFeature(VM_Feature_PP, cmds.CurrentCommand)
                    Dim ExitCmd As Command = Nothing
                    ' Features marked but not fully mapped still count toward progress, but they
                    ' leave the part program untouched and are not recorded.
                    If VM_Feature_PP.IsMappedFully Then
                        Dim VM_MappedFeature As ViewModel_FeatureToMap = VM_Feature_PP.VM_MappedFeature
                        Dim VM_CSV_Feature As ViewModel_FeatureAndOperation = VM_MappedFeature.VM_Feature
                        Dim v As Integer
                        If groupCmd IsNot Nothing Then
                            groupCmd.ID = VM_CSV_Feature.ID & "_GRP"
                            ' The value read here decides, after the renames, whether the toggle
                            ' is set back to 1; when there is no group command, v stays 0 and
                            ' nothing is restored.
                            v = groupCmd.GetToggleValue(136, 1)
                            groupCmd.SetToggleString(2, 136)
                            groupCmd.ReDraw()
                        End If
                        ' For a CSV feature with ID P1 the labels become P1_S, P1_SK, P1_EK and
                        ' P1_E, the group P1_GRP and the feature itself P1.
                        If sCmd IsNot Nothing Then sCmd.ID = VM_CSV_Feature.ID & "_S"
                        If SKCmd IsNot Nothing Then SKCmd.ID = VM_CSV_Feature.ID & "_SK"
                        If eKCmd IsNot Nothing Then eKCmd.ID = VM_CSV_Feature.ID & "_EK"
                        If eCmd IsNot Nothing Then eCmd.ID = VM_CSV_Feature.ID & "_E"
                        If ExitCmd IsNot Nothing Then
                            Dim s As String = ExitCmd.ID
                            Dim str() As String = s.Split(CChar("_"))
                            If str.Length = 2 Then
                                Dim newidText As String = str(0) & "_" & VM_CSV_Feature.ID
                                ExitCmd.ID = newidText
                            End If
                        End If
                        If Feature IsNot Nothing Then Feature.ID = VM_CSV_Feature.ID

                        ' Only a toggle that was 1 before the renames returns to 1; any other
                        ' earlier value leaves it at 2.
                        If groupCmd IsNot Nothing AndAlso v = 1 Then
                            groupCmd.SetToggleString(1, 136)
                        End If

                        i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(VM_Feature_PP.ID)
                        ' The CSV feature takes over the part-program feature's position and is
                        ' flagged as already present in the part program.
                        VM_CSV_Feature.IndexInPP = VM_Feature_PP.IndexInPP
                        VM_CSV_Feature.IsAlreadyPresentInPP = True
                        ' Removal from the execution-order list is left to the completion handler,
                        ' which BackgroundWorker raises through the starting thread's
                        ' synchronization context.
                        i_VM_MappedFeatures.Add(VM_Feature_PP)
                    End If
                Next

            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "bwAsync_DoWork_ChangeManagerMappen", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public Sub bwAsync_RunWorkerCompleted_ChangeManagerMappen(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            If e.Error IsNot Nothing Then
                CustomMessageBox.Show(e.Error.Message)
            Else
                If Not e.Cancelled Then
                    Dim _T2 As Date = DateTime.Now
                    ' Elapsed time since the start call; 3725 seconds formats below as 01:02:05,
                    ' with each part padded to two digits.
                    Dim _Timespan As New TimeSpan(_T2.Ticks - i_Date1.Ticks)
                    Dim msg As String = "Time For importing the SOL file"
                    Dim s2 As String = String.Empty
                    s2 &= msg & vbNewLine
                    s2 &= vbNewLine
                    s2 &= "      " & _Timespan.Hours.ToString().PadLeft(2, CChar("0")) & ":" & _Timespan.Minutes.ToString().PadLeft(2, CChar("0")) & ":" & _Timespan.Seconds.ToString().PadLeft(2, CChar("0"))
                    Dim VM_List = i_VM_MappedFeatures
                    For Each VM_Feature_PP As ViewModel_FeatureAndOperation In VM_List
                        i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Remove(VM_Feature_PP)
                    Next
                    ' When the PP-only view has no entries left, the mapping document is closed by
                    ' removing it from the workspace's file list.
                    Dim _lcv As ListCollectionView = CType(i_VM_CSVFeatures.VM_Mappen.CollectionView_FeaturesOnlyInPP, ListCollectionView)
                    If _lcv.Count = 0 Then
                        i_VM_Workspace._files.Remove(i_VM_CSVFeatures.VM_Mappen)
                    End If
                    i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = i_VM_CSVFeatures.Localize.Activity.Ready
                End If
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "bwAsync_RunWorkerCompleted_ChangeManagerMappen", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally

            ' Runs after success, error and cancellation alike, so the status bar, cursor and PCD
            ' visibility are restored in every case.
            With i_VM_MainWindow
                .VM_StatusBar.ProgressBar.Visibility = Visibility.Collapsed
                .VM_StatusBar.Progress.Visibility = Visibility.Collapsed
                .VM_StatusBar.Timer.Visibility = Visibility.Collapsed
                .Cursor = Cursors.Arrow
            End With
            If i_VM_PCD.PCD IsNot Nothing Then
                i_VM_PCD.PCD.Visible = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A report without a ClsStatusBarInfo state skips the maximum and text updates but still moves
    ''' the bar value.
    ''' </summary>
    Public Sub bwAsync_ProgressChanged_ChangeManagerMappen(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            Dim state As ClsStatusBarInfo = DirectCast(e.UserState, ClsStatusBarInfo)
            If state IsNot Nothing Then
                i_VM_MainWindow.VM_StatusBar.ProgressBar.Maximum = state.PGBMaximum
                i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = state.Message
                i_VM_MainWindow.VM_StatusBar.Progress.Text = e.ProgressPercentage & " " & i_VM_CSVFeatures.Localize.Activity.Message_Of & " " & (state.PGBMaximum)
            End If
            i_VM_MainWindow.VM_StatusBar.ProgressBar.Value = e.ProgressPercentage
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "bwAsync_ProgressChanged_ChangeManagerMappen", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
End Module
