' Applies CAD data in a BackgroundWorker to the ESF features that a previous match marked, then
' updates their match flags. UpdateESFFromCAD_FromBackgroundWorker runs on the UI thread. It
' connects to PCDLRN through ClsWritePCDCommands.InitializePCD, reads the workspace, main window
' and status bar presenters, prepares the progress bar and starts the worker. bwAsync_DoWork
' collects the marked items from the ESF list view; for each one whose command exists, it updates
' the feature through the feature's CadAccessViewModel and reads it again. bwAsync_ProgressChanged
' and bwAsync_RunWorkerCompleted update the status bar, refresh the ESF views and restore PCDLRN
' visibility and the cursor.
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports PCDLRN
Imports System.ComponentModel
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.ViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.Presentation.StatusBarViewModel

Class ClsUpdateESFFromCAD

#Region "Field"
    Private i_VM_Workspace As ViewModel_Workspace
    Private CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_StatusBar As ClsStatusBarPresenter
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private i_Cmd As PCDLRN.Command
    Private i_AsyncWorker As BackgroundWorker
    Private i_DI As DirectoryInfo
    Private i_IsExportOnlyMarkedFum As Boolean
    ''' <summary>
    ''' Only PGBMaximum is set on this instance; the loop in DoWork uses a local of the same name
    ''' for each message.
    ''' </summary>
    Private locStatusBarInfo As New ClsStatusBarInfo()
    Private i_ReadVWMPsFromPP As Boolean

    ''' <summary>
    ''' Rebuilt empty at each start and filled by DoWork with the marked items; its count is the
    ''' divisor for the progress value.
    ''' </summary>
    Dim i_MarkedFeatureAndOperationList As List(Of ViewModel_FeatureAndOperation)
    Private Const ConstClassName As String = "ClsUpdateESFFromCAD"
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Only stores the presenter; the other presenters are read when a run starts, so they match
    ''' the presenter's state at that moment.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)

        Dim ProcName = String.Format("{0} - Sub New()", ConstClassName)

        Try

            Me.CSVFeaturesPresenter = _CSVFeaturesPresenter

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub
#End Region

#Region "BackgroundWorker Async"
    ''' <summary>
    ''' Um die Laufzeitabfrage zu verkürzen
    ''' </summary>
    Public Sub UpdateESFFromCAD_FromBackgroundWorker(Optional IsExportOnlyMarkedFum As Boolean = False)

        Try
            Dim ClsWritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
            ' On False the method returns before the marked list, the presenters and the worker
            ' are set up.
            If Not ClsWritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then
                Exit Sub
            End If

            i_MarkedFeatureAndOperationList = New List(Of ViewModel_FeatureAndOperation)


            ' All three worker handlers use the status bar and main window presenters read here,
            ' so these reads must come before RunWorkerAsync.
            i_VM_Workspace = CSVFeaturesPresenter.VM_AvalonWorkspace
            i_VM_MainWindow = CSVFeaturesPresenter.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

            i_AsyncWorker = New BackgroundWorker()
            i_IsExportOnlyMarkedFum = IsExportOnlyMarkedFum
            AddHandler i_AsyncWorker.ProgressChanged, AddressOf bwAsync_ProgressChanged
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted
            AddHandler i_AsyncWorker.DoWork, AddressOf bwAsync_DoWork

            i_AsyncWorker.WorkerReportsProgress = True

            ' Returns before the progress bar or the PCDLRN window is touched.
            If CSVFeaturesPresenter.VM_ESFs Is Nothing Then
                Exit Sub
            End If


            Dim locListOfESFsInUIView As List(Of ViewModel_FeatureAndOperation)
            locListOfESFsInUIView = (From item In CSVFeaturesPresenter.VM_ESFs).ToList

            Dim y = New ObservableCollection(Of ViewModel_FeatureAndOperation)(locListOfESFsInUIView)

            Dim defaultView = CollectionViewSource.GetDefaultView(y)

            Dim a = i_VM_StatusBar.ProgressBar
            a.IsIndeterminate = False
            a.Maximum = 100
            a.Visibility = Windows.Visibility.Visible

            i_PCD.Maximize

            ' The completion handler's Finally makes PCDLRN visible again on every path.
            If Not CSVFeaturesPresenter.CSVSettings.IsPCDVisible Then
                i_PCD.Visible = False
            End If

            ' The worker was created above, so IsBusy is False here and the Else branch runs;
            ' SetCursorBusy is undone by SetCursorDefault in the completion handler.
            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync()
            Else
                PresenterServices.SetCursorBusy(i_VM_MainWindow)
                Call i_AsyncWorker.RunWorkerAsync()
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_ShowVWMPsFromPP - UpdateESFFromCAD_FromBackgroundWorker()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    Private Sub bwAsync_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim LanguageAnalyzingCommands As String = CSVFeaturesPresenter.Localize.Activity.Analyzing_Commands
        Dim LanguageOf As String = CSVFeaturesPresenter.Localize.Activity.Activity_Of
        Dim NumberOfAllCommands As Integer = i_Cmds.Count
        locStatusBarInfo.PGBMaximum = i_Cmds.Count

        ' The earlier VWFeatures and update candidates are cleared before any feature is
        ' processed.
        Try

            'Vorhandene VWFeatures löschen
            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.Clear()
            'Vorhandene UpdateCandidates löschen
            CSVFeaturesPresenter.UpdateCandidates.Clear() 'Vorhandene UpdateCandidates löschen

            i_ReadVWMPsFromPP = False

            If CSVFeaturesPresenter.VM_ESFs Is Nothing Then
                i_ReadVWMPsFromPP = True
            Else
                If CSVFeaturesPresenter.VM_ESFs.IsSelected Then
                    i_ReadVWMPsFromPP = True
                End If
            End If

            Dim locCSVFeaturesForESFUpdate As New ICSVFeatures()

            Dim locESFMatchCADView = CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView
            Dim locSettingsESFMatchCADView = locESFMatchCADView.SettingsESFMatchCADView

            Dim locCADAccessSettings As New CadAccessSettingsViewModel(locSettingsESFMatchCADView.NumberOfHits, _
                                                                        locSettingsESFMatchCADView.MaxSearchLength, _
                                                                        locSettingsESFMatchCADView.MaxDistanceESFToCAD, _
                                                                        locSettingsESFMatchCADView.OpenESFDialog _
                                                                       )

            Dim defaultView = locESFMatchCADView.ESFListCollectionView

            ' Enumerating the collection view yields only the items its filter lets through, so
            ' marked items hidden by the filter are skipped; in ClsMatchESFWithCAD a mark is set
            ' only together with a new CADAccessView, so items marked there have one to call.
            For Each esf As ViewModel_FeatureAndOperation In CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView.ESFListCollectionView
                If esf.IsMarkedForCADMatch Then
                    i_MarkedFeatureAndOperationList.Add(esf)
                End If
            Next

            Dim lastIndex = i_MarkedFeatureAndOperationList.Count

            For Each esf In i_MarkedFeatureAndOperationList

                ' 1-based position in the marked list; after 2 of 4 items the report is CInt(2 / 4
                ' * 100) = 50.
                Dim index = i_MarkedFeatureAndOperationList.IndexOf(esf) + 1

                Dim locStatusBarInfo = New ClsStatusBarInfo()
                With locStatusBarInfo
                    .Message = CSVFeaturesPresenter.Localize.Activity.Activity_UpdateESFFromCAD & " " & esf.ID & " ..."
                End With

                Dim i = CInt(index / lastIndex * 100)
                i_AsyncWorker.ReportProgress(i, locStatusBarInfo)

                Dim locCMD As PCDLRN.Command
                ' Features whose ESF ID has no command in PCDLRN are skipped and keep their
                ' current flags.
                locCMD = i_Cmds.Item((esf.ID))
                If Not locCMD Is Nothing Then
                    ' The feature is updated from CAD first, then the CAD point and contour point
                    ' lists are reset, and only then is the ESF read again, so the status checked
                    ' below comes after the update.
                    esf.CADAccessView.Command_UpdateFeature.Execute("parameter")
                    esf.CADAccessView.Command_ResetCADPointsListForAllFeaturePoints.Execute("parameter")
                    esf.CADAccessView.Command_ResetContourPointsList.Execute("parameter")
                    esf.CADAccessView.Command_ReadESFFeature.Execute(esf.ID)

                    ' After the update, TotalMatch keeps the mark and readiness, while
                    ' NeedsUpdateToleracingOK and any other status clear the mark so a later run
                    ' skips those features; only the other statuses also clear
                    ' IsESFUpdateFromCADPossible.
                    Select Case esf.CADAccessView.UpdateStatus
                        Case ENUM_UPDATE_STATUS.UpdateStatus_NeedsUpdateToleracingOK
                            esf.IsESFUpdateFromCADPossible = True
                            esf.IsMarkedForCADMatch = False
                        Case ENUM_UPDATE_STATUS.UpdateStatus_TotalMatch
                            esf.IsESFUpdateFromCADPossible = True
                            esf.IsReadyForESFMatchCADUpdate = True
                            esf.IsMarkedForCADMatch = True
                        Case Else
                            esf.IsESFUpdateFromCADPossible = False
                            esf.IsMarkedForCADMatch = False
                    End Select
                End If

            Next

        Catch ex As Exception
            ' The exception is handled here rather than passed to the worker, so the loop stops at
            ' the failing feature, e.Error stays Nothing and the completion handler still reports
            ' Ready.
            CustomMessageBox.Show(ex.Message, "Module_MatchESFWithCAD - BwAsync_DoWork()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork ends.
    ''' </summary>
    Private Sub bwAsync_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            ' On error the method returns early, but the Finally block still restores PCDLRN, the
            ' progress bar and the cursor.
            If e.Error IsNot Nothing Then
                CustomMessageBox.Show(e.Error.Message)
                Exit Sub
            Else
                If Not e.Cancelled Then
                    i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                End If
            End If

            ' The zero-runout view is refreshed first so its Count reflects the new flags; when it
            ' is empty, the flag that selects that filter is switched off.
            Dim esfCollectionViewZeroRunout = CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView.RunoutPointZeroESFListCollectionView
            esfCollectionViewZeroRunout.Refresh()
            If CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView.RunoutPointZeroESFListCollectionView.Count = 0 Then
                CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView.IsShowRunoutPointReadFromESFCommandZeroFilterSelected = False
            End If


            ' The main ESF list is refreshed last, after the filter selection flag may have
            ' changed.
            Dim esfCollectionView = CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView.ESFListCollectionView
            esfCollectionView.Refresh()


        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_MatchESFWithCAD - BwAsync_RunWorkerCompleted()", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            If i_PCD IsNot Nothing Then
                i_PCD.Visible = True
            End If

            i_VM_StatusBar.Progress.Text = String.Empty
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden


            ' Pairs with SetCursorBusy in the start method; because it sits in Finally, the cursor
            ' is restored on every path.
            PresenterServices.SetCursorDefault(i_VM_MainWindow)
        End Try

    End Sub

    ''' <summary>
    ''' Receives the percentage and ClsStatusBarInfo from ReportProgress on the UI thread and shows
    ''' them in the status bar.
    ''' </summary>
    Private Sub bwAsync_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            Dim locStatusBarInfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)

            Dim a = i_VM_StatusBar.ProgressBar
            a.Value = CStr(e.ProgressPercentage)
            a.Visibility = Visibility.Visible
            i_VM_StatusBar.Hauptaktivität.Text = locStatusBarInfo.Message

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_MatchESFWithCAD - BwAsync_ProgressChanged()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

End Class
