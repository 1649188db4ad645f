' Checks each ESF feature in the CSV features view model against the CAD model in the background
' and sets its match flags for the UI. MatchESFWithCAD_FromBackgroundWorker runs on the UI thread.
' It connects to PCDLRN through ClsWritePCDCommands.InitializePCD, prepares the status-bar
' progress bar and starts a BackgroundWorker. BwAsync_DoWork walks the chosen ESF view, reads each
' feature through a new CadAccessViewModel and turns its UpdateStatus into flags.
' BwAsync_ProgressChanged shows the percentage and message, and BwAsync_RunWorkerCompleted
' refreshes the ESF views and restores PCDLRN visibility, the progress bar and the cursor.
Imports CSVToPCDConverter_NS.ViewModel
Imports PCDLRN
Imports System.ComponentModel
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.ViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.Presentation.StatusBarViewModel

Public Class ClsMatchESFWithCAD

#Region "Field"
    ''' <summary>
    ''' These are passed to InitializePCD before any other use; afterwards DoWork looks up commands
    ''' in i_Cmds and the completion handler makes i_PCD visible again.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private i_Cmd As PCDLRN.Command
    ''' <summary>
    ''' Created anew on each start and set to Nothing when the run completes.
    ''' </summary>
    Private i_AsyncWorker As BackgroundWorker
    Private i_DI As DirectoryInfo
    ''' <summary>
    ''' Only PGBMaximum is set on this instance; the loop in DoWork declares a local of the same
    ''' name, so each progress message travels in a new ClsStatusBarInfo object.
    ''' </summary>
    Private locStatusBarInfo As New ClsStatusBarInfo()
    Private i_ReadVWMPsFromPP As Boolean
    Private Const ConstClassName As String = "ClsMatchESFWithCAD"

#End Region

#Region "ReadOnly Fields"

    Private ReadOnly CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
    ''' <summary>
    ''' When True, DoWork checks only the features in SelectedFeatAndOPR instead of the whole ESF
    ''' list view.
    ''' </summary>
    Private ReadOnly IsVerifySelectedOnly As Boolean
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands
    Private ReadOnly WorkspacePresenter As ViewModel_Workspace
    Private ReadOnly MainWindowPresenter As ViewModel_MainWindow
    Private ReadOnly StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Leaves every ReadOnly field Nothing; the start method dereferences WritePCDCommands, which
    ''' only the other constructor sets.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(_CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures, _
                   Optional _IsVerifySelectedOnly As Boolean = False)

        Dim ProcName As String = String.Format("{0} - Sub New()", ConstClassName)

        ' If a presenter along the chain is missing, the exception is shown in a message box and
        ' the remaining ReadOnly fields stay Nothing.
        Try
            Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Me.IsVerifySelectedOnly = _IsVerifySelectedOnly

            WorkspacePresenter = Me.CSVFeaturesPresenter.VM_AvalonWorkspace
            MainWindowPresenter = Me.CSVFeaturesPresenter.VM_MainWindow
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar

            WritePCDCommands = New ClsWritePCDCommands(Me.CSVFeaturesPresenter)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub


#End Region

#Region "BackgroundWorker Async"
    ''' <summary>
    ''' Um die Laufzeitabfrage zu verkürzen
    ''' </summary>
    Public Sub MatchESFWithCAD_FromBackgroundWorker()

        Dim ProcName As String = String.Format("{0} - {1}", ConstClassName, "MatchESFWithCAD_FromBackgroundWorker")

        Try
            ' A False result ends the start before the worker is created, so nothing else changes.
            If Not WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then
                Exit Sub
            End If

            i_AsyncWorker = New BackgroundWorker()
            AddHandler i_AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted
            AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork

            i_AsyncWorker.WorkerReportsProgress = True

            ' Returns before the progress bar or the PCDLRN window is touched.
            If CSVFeaturesPresenter.VM_ESFs Is Nothing Then
                Exit Sub
            End If

            Dim locListOfESFsInUIView As List(Of ViewModel_FeatureAndOperation)

            locListOfESFsInUIView = (From item In CSVFeaturesPresenter.VM_ESFs).ToList

            Dim y = New ObservableCollection(Of ViewModel_FeatureAndOperation)(locListOfESFsInUIView)

            Dim defaultView = CollectionViewSource.GetDefaultView(y)

            ' The bar works in percent, 0 to 100, because DoWork reports position divided by count
            ' times 100.
            Dim a = StatusBarPresenter.ProgressBar
            a.IsIndeterminate = False
            a.Maximum = 100
            a.Visibility = Windows.Visibility.Visible

            i_PCD.Maximize

            ' PCDLRN is hidden during the run when the setting asks for it; the completion
            ' handler's Finally makes it visible again on every path.
            If Not CSVFeaturesPresenter.CSVSettings.IsPCDVisible Then
                i_PCD.Visible = False
            End If

            ' The worker was created a few lines above, so IsBusy is False and the Else branch
            ' starts it; the wait cursor is set back to Arrow in the completion handler's Finally.
            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync()
            Else
                MainWindowPresenter.Cursor = Cursors.Wait
                Call i_AsyncWorker.RunWorkerAsync()
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    Private Sub BwAsync_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim ProcName As String = String.Format("{0} - {1}", ConstClassName, "BwAsync_DoWork")

        Dim LanguageAnalyzingCommands As String = CSVFeaturesPresenter.Localize.Activity.Analyzing_Commands
        Dim LanguageOf As String = CSVFeaturesPresenter.Localize.Activity.Activity_Of
        Dim NumberOfAllCommands As Integer = i_Cmds.Count
        locStatusBarInfo.PGBMaximum = i_Cmds.Count

        ' The earlier VWFeatures and update candidates are cleared first, so after this run they
        ' hold nothing from earlier runs, even if the loop fails.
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

            ' Built once and shared by every CadAccessViewModel created in the loop, so all
            ' features are searched with the same hit count, search length, ESF-to-CAD distance
            ' limit and dialog option.
            Dim locCADAccessSettings As New CadAccessSettingsViewModel(locSettingsESFMatchCADView.NumberOfHits, _
                                                                        locSettingsESFMatchCADView.MaxSearchLength, _
                                                                        locSettingsESFMatchCADView.MaxDistanceESFToCAD, _
                                                                        locSettingsESFMatchCADView.OpenESFDialog _
                                                                        )

            Dim defaultView = locESFMatchCADView.ESFListCollectionView

            ' WPF returns a ListCollectionView as the default view of an ObservableCollection, so
            ' the TryCast gives a view over the snapshot of the selected features.
            If IsVerifySelectedOnly Then

                Dim ListOfESFsInUIView As List(Of ViewModel_FeatureAndOperation)
                ListOfESFsInUIView = (From a In CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView.SelectedFeatAndOPR).ToList

                Dim y = New ObservableCollection(Of ViewModel_FeatureAndOperation)(ListOfESFsInUIView)

                defaultView = TryCast(CollectionViewSource.GetDefaultView(y), ListCollectionView)

            End If


            ' Copying the view into a list fixes the items and their order at this moment, so flag
            ' changes made in the loop cannot change which items are visited.
            Dim ESFs = (
                From esf In (From a In CollectionViewSource.GetDefaultView(defaultView).Cast(Of ViewModel_FeatureAndOperation)())
                ).ToList

            ' Divisor for the percentage; with no items the loop body never runs.
            Dim lastIndex = ESFs.Count

            For Each esf In ESFs

                ' Both flags are reset first, so a feature whose command is not found ends with
                ' neither flag set.
                esf.IsMarkedForCADMatch = False
                esf.IsReadyForESFMatchCADUpdate = False

                ' 1-based position of the item in the view, used for the progress value.
                Dim index = defaultView.IndexOf(esf) + 1

                Dim locStatusBarInfo = New ClsStatusBarInfo
                With locStatusBarInfo
                    .Message = CSVFeaturesPresenter.Localize.Activity.Activity_ESFMatchCAD & " " & esf.ID & " ..."
                End With

                ' VB's / gives a Double and CInt rounds half to even: item 1 of 8 gives 12.5,
                ' reported as 12; item 3 of 8 gives 37.5, reported as 38.
                Dim i = CInt(index / lastIndex * 100)
                i_AsyncWorker.ReportProgress(i, locStatusBarInfo)

                Dim locCMD As PCDLRN.Command
                ' Commands are looked up by the ESF ID; only features with a matching command are
                ' read from CAD, and the others keep IsESFUpdateFromCADPossible as it was.
                locCMD = i_Cmds.Item((esf.ID))
                If Not locCMD Is Nothing Then
                    ' A new CadAccessViewModel replaces any earlier one on the feature;
                    ' ClsUpdateESFFromCAD later runs its update commands on this instance.
                    esf.CADAccessView = New CadAccessViewModel(locCADAccessSettings, i_Cmds.Parent)

                    esf.CADAccessView.Command_ReadESFFeature.Execute(esf.ID)

                    ' TotalMatch marks the feature and sets it ready for update,
                    ' NeedsUpdateToleracingOK only records that an update from CAD is possible,
                    ' and any other status records that it is not.
                    Select Case esf.CADAccessView.UpdateStatus
                        Case ENUM_UPDATE_STATUS.UpdateStatus_NeedsUpdateToleracingOK
                            esf.IsESFUpdateFromCADPossible = True

                        Case ENUM_UPDATE_STATUS.UpdateStatus_TotalMatch
                            esf.IsESFUpdateFromCADPossible = True
                            esf.IsReadyForESFMatchCADUpdate = True
                            esf.IsMarkedForCADMatch = True

                        Case Else
                            esf.IsESFUpdateFromCADPossible = False
                    End Select

                End If

            Next

        Catch ex As Exception
            ' The exception is rethrown, so the loop stops and e.Error is set. The completion
            ' handler shows the message on the UI thread and does not report Ready.
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Runs after DoWork ends, whether it finished, failed or was cancelled.
    ''' </summary>
    Private Sub BwAsync_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Dim ProcName As String = String.Format("{0} - {1}", ConstClassName, "BwAsync_RunWorkerCompleted")

        Try
            ' On error the message is shown and the method leaves early, but the Finally block
            ' still restores PCDLRN visibility, the progress bar and the cursor.
            If e.Error IsNot Nothing Then
                CustomMessageBox.Show(e.Error.Message)
                Exit Sub
            Else
                If Not e.Cancelled Then
                    StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                End If
            End If

            ' Both ESF views are refreshed so they are evaluated again against the flags set in
            ' DoWork.
            Dim esfCollectionView = CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView.ESFListCollectionView
            esfCollectionView.Refresh()

            Dim esfCollectionViewZeroRunout = CSVFeaturesPresenter.VM_ESFs.ESFMatchCADView.RunoutPointZeroESFListCollectionView
            esfCollectionViewZeroRunout.Refresh()

            i_AsyncWorker = Nothing

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            i_AsyncWorker = Nothing
            If i_PCD IsNot Nothing Then
                i_PCD.Visible = True
            End If


            StatusBarPresenter.Progress.Text = String.Empty
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden

            MainWindowPresenter.Cursor = Cursors.Arrow

        End Try

    End Sub

    ''' <summary>
    ''' Receives the percentage and ClsStatusBarInfo passed to ReportProgress; BackgroundWorker
    ''' raises this event on the thread that started it, here the UI thread.
    ''' </summary>
    Private Sub BwAsync_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Dim ProcName As String = String.Format("{0} - {1}", ConstClassName, "BwAsync_ProgressChanged")
        Try
            Dim locStatusBarInfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)

            Dim a = StatusBarPresenter.ProgressBar
            a.Value = CStr(e.ProgressPercentage)
            a.Visibility = Visibility.Visible
            StatusBarPresenter.Hauptaktivität.Text = locStatusBarInfo.Message

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region

End Class
