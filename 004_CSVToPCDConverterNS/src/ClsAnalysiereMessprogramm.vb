Option Compare Text
Option Explicit On

Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports Common.BasisKlassen
Imports Common.BasisKlassen.BasisMessages
Imports Common.CommonEnumerations
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.PCDConnect.ViewModel
Imports Common.PCDWrapper
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.ProcessThePPCommands.SharedRegex
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.ViewModel

Public Class ClsAnalysiereMessprogramm

#Region "Frame percentage (Frame-%)"
    ''' <summary>
    ''' Frame-Percentage standard: wie bisher. 
    ''' </summary>
    Private THEO_FDATA_CENTROID As ClsPCDPointDataWrapper

    ' created on the fly in if statement in sub VW_Frame_Percentage

    ''' <summary>
    ''' Frame-Percentage for vectors: are only in one axis defined. 
    ''' T0 = X or Y or Z,  T1 = 0, T2 = 0
    ''' </summary>
    Private THEO_FDATA_VECTOR As ClsPCDPointDataWrapper


    ''' <summary>
    ''' Frame-Percentage for diameter measurement with exactly 3 points.
    ''' </summary>
    Private THEO_FDATA_DIAMETER As ClsPCDPointDataWrapper

    ''' <summary>
    ''' Frame-Percentage for distances, for DMIS it must have exactly two DATA Groups. 
    ''' For the same direction DATA Groups T0, T1, T2 must exists twice. 
    ''' If the distance is measured in the X direction, T0= 0, T1 = 0, T2 = X
    ''' </summary>
    Private THEO_FDATA_LENGTH As ClsPCDPointDataWrapper

#End Region

    Public IsForcedExitFromPerformanceView As Boolean

    Private PCDCommand As PCDCommandClass                                  ' from Var Decl of Update database

    ''' <summary>
    ''' The CancellationTokenSource field used to cancel the Threaded Loading operation and perform a clean exit
    ''' </summary>
    ''' <updated>2015/11/11</updated>
    Private _cancellationTokenSource As CancellationTokenSource
    ''' <summary>
    ''' This is Nothing outside a run of AnalysiereMessprogrammAsync, because the Finally block
    ''' resets it.
    ''' </summary>
    Public ReadOnly Property CurrentCancellationTokenSource As CancellationTokenSource
        Get
            Return _cancellationTokenSource
        End Get
    End Property

    Private Const ConstClassName As String = "ClsAnalysiereMessprogramm"

    ''' <summary>
    ''' The _AsyncWorker can be set from outside - so it is private get but public set
    ''' </summary>
    ''' <updated>2015/11/18</updated>
    Private _AsyncWorker As BackgroundWorker

    Private i_PCD As PCDLRN.Application

    Private PP As PCDLRN.IPartProgram

    Private i_VM_FeatAndOPRs As ViewModel_FeaturesAndOperationsInExecutionOrder

    'Aus ClsExcelTasks_Analyse
    ''' <summary>
    ''' Das wird beim Aufruf des Programms festgesetzt..
    ''' </summary>
    Private i_EINLESEMODUSVWMP As ENUM_EINLESEMODUSVWMP

    Private DateAtStart As DateTime

    Friend ReadOnly Property CSVFeaturesPresenterInternal As ViewModel_CSVFeatures
        Get
            Return CSVFeaturesPresenter
        End Get
    End Property

    Friend ReadOnly Property WorkspacePresenterInternal As ViewModel_Workspace
        Get
            Return WorkspacePresenter
        End Get
    End Property

#Region "Nachfolger von ClsErrorEntry"
    Friend Property DateAtStartInternal As DateTime
        Get
            Return DateAtStart
        End Get
        Set(value As DateTime)
            DateAtStart = value
        End Set
    End Property

    Public Property FehlerGefunden As List(Of ClsStatusFeature) = New List(Of ClsStatusFeature)

    Public VM_ErrorWarningMessages_Analyse As ViewModel_ErrorsWarningsMessages
#End Region


    ''' <summary>
    ''' Analysiere_Messprogramm: Gibt es einen Eintrag im Feld FirstCommand des VM_Feature ist, was 
    ''' daun auf PCDCommands zeigt, dann PP.Command.Name = First oder Second bzw. First oder SecondCommand. 
    ''' </summary>
    ''' <param name="_worker"></param>
    ''' <param name="e"></param>
    ''' <param name="_CSVFeaturesPresenter"></param>
    ''' <param name="EINLESEMODUS"></param>
    ''' <param name="RunFromEngine">True if called by engine</param>
    ''' <returns>Boolean</returns>
    ''' <updated>2017/09/29</updated>
    ''' 
    Public Function Analysiere_Messprogramm(
        _worker As BackgroundWorker,
        e As DoWorkEventArgs,
        ByRef _CSVFeaturesPresenter As ViewModel_CSVFeatures,
        EINLESEMODUS As ENUM_EINLESEMODUSVWMP,
        RunFromEngine As Boolean) As Boolean

        Dim engine As New ClsAnalysiereMessprogrammEngine(_CSVFeaturesPresenter, _worker, EINLESEMODUS, Me)
        ' A background task checks the worker's cancel request and e.Cancel every 100 ms and
        ' turns them into a token cancellation, because engine.Run only watches the token. The
        ' source is disposed as soon as Run returns.
        Using cts As New CancellationTokenSource()
            Task.Run(Sub()
                         While Not cts.Token.IsCancellationRequested
                             If (_worker IsNot Nothing AndAlso _worker.CancellationPending) OrElse (e IsNot Nothing AndAlso e.Cancel) Then
                                 cts.Cancel()
                                 Exit While
                             End If
                             Thread.Sleep(100)
                         End While
                     End Sub)
            Return engine.Run(cts.Token, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Initialisiert PCD-Command and Storage und einige Felder.
    ''' </summary>
    ''' <param name="_CSVFeaturesPresenter"></param>
    ''' <updated>2018-06-06</updated>
    Private Sub Initialize(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        ' The active part program is read from the application, so this must come first. If
        ' anything fails, a message box is shown and the remaining fields keep their earlier
        ' values.
        Try
            i_PCD = _CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD.PCD
            PP = i_PCD.ActivePartProgram

            i_VM_FeatAndOPRs = _CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder

#Region "All storeage will be cleared because FastAnalyse_Messprogramm runs not alone"
            ' The presenter's stores are shared with other analysis runs, so they are emptied
            ' here before new results are collected.
            _CSVFeaturesPresenter.VM_PCDCommands.Clear()

            _CSVFeaturesPresenter.UpdateCandidates.Clear()

            ' Damit die VM_Features_Found_More_Than_Once-Einträge aufgefüllt werden:
            _CSVFeaturesPresenter.FeaturesFoundMoreThanOnce = New PCDCommandClass

            _CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.Clear()

            _CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA.Clear()

#End Region

            ProcessCmd = New ClsProcessCmd(_CSVFeaturesPresenter)

            PCDCommand = New PCDCommandClass

            ' The wrappers are only created here and are filled by the feature classes.
            THEO_FDATA_CENTROID = New ClsPCDPointDataWrapper        ' creation only, fill in Individual at VM_Feature classes 

            THEO_FDATA_VECTOR = New ClsPCDPointDataWrapper

            THEO_FDATA_DIAMETER = New ClsPCDPointDataWrapper

            THEO_FDATA_LENGTH = New ClsPCDPointDataWrapper

        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, $"{NameOf(ClsAnalysiereMessprogramm)}.{NameOf(Initialize)}", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ' AnalysiereMessprogrammAsync: Async wrapper with CancellationToken support
    ' NOTE: CancellationToken is checked at natural checkpoints - no interruption of ProcessThePP blocks
    ' NOTE: Synchronous version retained for backward compatibility
    ''' <summary>
    ''' Cleanup aller Objektvariablen mit After-Use Dispose-Interface
    ''' </summary>
    Private Sub Cleanup()
        Try
            ' The null-conditional calls let Cleanup run even if Initialize never created
            ' these wrappers.
            THEO_FDATA_CENTROID?.FinalReleasePointDataComObject()
            THEO_FDATA_VECTOR?.FinalReleasePointDataComObject()
            THEO_FDATA_DIAMETER?.FinalReleasePointDataComObject()
            THEO_FDATA_LENGTH?.FinalReleasePointDataComObject()
        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, $"{NameOf(ClsAnalysiereMessprogramm)}.{NameOf(Cleanup)}", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ' Methoden
    Public Sub BrowseForTheDeletionCandidates(_CSVFeaturesPresenter As ViewModel_CSVFeatures, StatusBarInfo As ClsStatusBarInfo)
        Try
            ' ## All the following feature types match here (because "ClsVWFeature.CheckVWMPFeature" does the job, see The select case statement below)

            ' Save Feature, that planned originally 
            ' Save Measured Points of this Feature 
            ' Save Contour Point for contour measurement and searchline
            ' Save The Frame Percentage of this Feature
            ' Save Alignment states for Feature measurement 

            _CSVFeaturesPresenter.UpdateCandidates = _CSVFeaturesPresenter.UpdateCandidates.GetListWithoutPOPointFeatures

            ' mark all CSV_UpdateCandidates (they will be matched with the found VMCommands by ID)

            DeletionCandidates.Clear()

            ' The count is raised before each report, so progress runs from 1 up to
            ' UpdateCandidates.Count.
            Dim count As Integer = 0
            ' The maximum is taken after the PO point features were filtered out, so it equals
            ' the number of loop passes.
            StatusBarInfo.PGBMaximum = _CSVFeaturesPresenter.UpdateCandidates.Count


            For Each feat As IVWFeature In _CSVFeaturesPresenter.UpdateCandidates

                count += 1
                StatusBarInfo.Message = $"{_CSVFeaturesPresenter.Localize.Activity.Activity_SucheKandidatenZumLöschen} {feat.ID}..."

                ' A plan feature with no program entry under the same ID becomes a deletion
                ' candidate. A feature that is found is marked as present in the CSV list.
                Dim vmfeat As ViewModel_FeatureAndOperation = _CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(feat.ID)

                If vmfeat Is Nothing Then

                    ' Select Case compares the exact runtime type name, not case-sensitive
                    ' because of Option Compare Text. A subclass of a listed type matches no
                    ' case and is skipped without becoming a deletion candidate.
                    Select Case feat.GetType().Name

                        Case NameOf(VWContourPoint)
                            Dim vwfeat As VWContourPoint = TryCast(feat, VWContourPoint)
                            If vwfeat IsNot Nothing Then
                                With vwfeat
                                    Dim newpoint = .Convert_ToCSV_OPR()
                                    If newpoint IsNot Nothing Then
                                        newpoint.IsFoundInPPButNotPresentInCSVList = True
                                        newpoint.IsDeletionCandidate = True
                                        newpoint.IsUpdateCandidate = False
                                        newpoint.PCDFeatureTypePicture = My.Resources.Remove
                                        newpoint.WrappedCmd = .WrappedCmd
                                        DeletionCandidates.Add(newpoint)
                                    End If
                                End With
                            End If
                        Case NameOf(VW_Point)
                            Dim vwfeat As VW_Point = TryCast(feat, VW_Point)
                            If vwfeat IsNot Nothing Then
                                With vwfeat
                                    Dim newfeature = .Convert_ToCSVFeature(vwfeat)
                                    If newfeature IsNot Nothing Then
                                        newfeature.IsFoundInPPButNotPresentInCSVList = True
                                        newfeature.IsDeletionCandidate = True
                                        newfeature.IsUpdateCandidate = False
                                        newfeature.PCDFeatureTypePicture = My.Resources.Remove
                                        newfeature.WrappedCmd = .WrappedCmd
                                        DeletionCandidates.Add(newfeature)
                                    End If
                                End With
                            End If

                        Case NameOf(ClsVWFeature)
                            Dim vwfeat As ClsVWFeature = TryCast(feat, ClsVWFeature)
                            If vwfeat IsNot Nothing Then
                                With vwfeat
                                    Dim newfeature = .Convert_ToCSVFeature(vwfeat)
                                    If newfeature IsNot Nothing Then
                                        newfeature.IsFoundInPPButNotPresentInCSVList = True
                                        newfeature.IsDeletionCandidate = True
                                        newfeature.IsUpdateCandidate = False
                                        newfeature.PCDFeatureTypePicture = My.Resources.Remove
                                        ' ClsVWFeature keeps its command in WPCDCmd, while the
                                        ' other types use WrappedCmd.
                                        newfeature.WrappedCmd = vwfeat.WPCDCmd
                                        DeletionCandidates.Add(newfeature)
                                    End If
                                End With
                            End If

                        Case NameOf(VW_CA)
                            Dim vwfeat As VW_CA = TryCast(feat, VW_CA)
                            If vwfeat IsNot Nothing Then
                                With vwfeat
                                    Dim newfeature = .Convert_ToCSVFeature()
                                    If newfeature IsNot Nothing Then
                                        newfeature.IsFoundInPPButNotPresentInCSVList = True
                                        newfeature.IsDeletionCandidate = True
                                        newfeature.IsUpdateCandidate = False
                                        newfeature.PCDFeatureTypePicture = My.Resources.Remove
                                        newfeature.WrappedCmd = vwfeat.WrappedCmd
                                        DeletionCandidates.Add(newfeature)
                                    End If
                                End With
                            End If
                        Case NameOf(VW_CB)
                            Dim vwfeat As VW_CB = TryCast(feat, VW_CB)
                            If vwfeat IsNot Nothing Then
                                With vwfeat
                                    Dim newfeature = .Convert_ToCSVFeature()
                                    If newfeature IsNot Nothing Then
                                        newfeature.IsFoundInPPButNotPresentInCSVList = True
                                        newfeature.IsDeletionCandidate = True
                                        newfeature.IsUpdateCandidate = False
                                        newfeature.PCDFeatureTypePicture = My.Resources.Remove
                                        newfeature.WrappedCmd = vwfeat.WrappedCmd
                                        DeletionCandidates.Add(newfeature)
                                    End If
                                End With
                            End If

                        Case NameOf(VW_DG)
                            Dim vwfeat As VW_DG = TryCast(feat, VW_DG)
                            If vwfeat IsNot Nothing Then
                                With vwfeat
                                    Dim newfeature = .Convert_ToCSVFeature()
                                    If newfeature IsNot Nothing Then
                                        newfeature.IsFoundInPPButNotPresentInCSVList = True
                                        newfeature.IsDeletionCandidate = True
                                        newfeature.IsUpdateCandidate = False
                                        newfeature.PCDFeatureTypePicture = My.Resources.Remove
                                        newfeature.WrappedCmd = vwfeat.WrappedCmd
                                        DeletionCandidates.Add(newfeature)
                                    End If
                                End With
                            End If

                        Case NameOf(VW_GA)
                            Dim vwfeat As VW_GA = TryCast(feat, VW_GA)
                            If vwfeat IsNot Nothing Then
                                With vwfeat
                                    Dim newfeature = .Convert_ToCSVFeature()
                                    If newfeature IsNot Nothing Then
                                        newfeature.IsFoundInPPButNotPresentInCSVList = True
                                        newfeature.IsDeletionCandidate = True
                                        newfeature.IsUpdateCandidate = False
                                        newfeature.PCDFeatureTypePicture = My.Resources.Remove
                                        newfeature.WrappedCmd = vwfeat.WrappedCmd
                                        DeletionCandidates.Add(newfeature)
                                    End If
                                End With
                            End If

                    End Select
                Else
                    vmfeat.IsFoundInPPButNotPresentInCSVList = False
                End If
                ' A worker set on this instance takes precedence over the presenter's worker.
                Dim _bw = If(_AsyncWorker, _CSVFeaturesPresenter?.AsyncWorker)
                Dim Cancel As Boolean = False
                If _bw IsNot Nothing Then
                    If _bw.IsBusy AndAlso _bw.CancellationPending Then Cancel = True
                End If
                If _cancellationTokenSource IsNot Nothing AndAlso _cancellationTokenSource.IsCancellationRequested Then
                    Cancel = True
                End If
                ' Cancellation is checked only after a feature is finished. Leaving here keeps
                ' the candidates collected so far, so DeletionCandidates can be incomplete.
                If Cancel = True Then Exit Sub

                If _bw IsNot Nothing Then
                    If _bw.IsBusy AndAlso _bw.WorkerReportsProgress Then
                        ' A failed progress report is swallowed so that the search for
                        ' candidates keeps going.
                        Try

                            _bw?.ReportProgress(count, StatusBarInfo)
                        Catch ex As InvalidOperationException
                            ' [2015-03-03]. The following bug was reported by the user
                            'System.Windows.Forms.AxHost.InvalidActiveXStateException has occurred in MesswertAufnehmen.exe.
                            'Additional information: Current ActiveX control state does not permit the attempted operation.
                        End Try
                    End If
                End If
            Next

        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, $"{NameOf(ClsAnalysiereMessprogramm)}.{NameOf(BrowseForTheDeletionCandidates)}", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private SleepRatio As Integer

    Friend Property SleepRatioInternal As Integer
        Get
            Return SleepRatio
        End Get
        Set(value As Integer)
            SleepRatio = value
        End Set
    End Property

    ' Regex patterns are now centralized in SharedPattern module to avoid duplication
    Private ReadOnly regexVWMPDistance As Regex

    ' VW Regex patterns now use shared instances from SharedRegex module (initialized once at startup)
    ' This eliminates redundant regex compilation - reduces CPU/memory pressure
    Private ReadOnly regexVWMP_Label_S As Regex
    Private ReadOnly regexVWMP_Label_E As Regex
    ' DMIS and Multiple Features uses PropertyX, which can not start with a dot
    ' see: Public Sub New() rem Shared regex instances now used; initialization moved to SharedPattern module
    Private ReadOnly regexVWMP_DMISFeature_Label_B As Regex
    Private ReadOnly regexVWMP_DMISFeature_Label_E As Regex

    Private ReadOnly regexVWMP As Regex

    Private ReadOnly Timings As New Dictionary(Of String, Long)
    Private ReadOnly TimingsLock As New Object

    Private ProgressReportInterval As Integer = 50
    Private UpdateIntervalValue As Integer


    Private IsMultiThreadingEnabled As Boolean
    Private NumThreads As Integer = 32

    Private CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private ProcessCmd As ClsProcessCmd

    Private StatusBarInfo As ClsStatusBarInfo


    Private ReadAreas As List(Of ClsReadArea)
    Private ThreadsList As List(Of Thread)

    Private ReadOnly WorkspacePresenter As ViewModel_Workspace

    ' Neue private Hilfsmethode (thread-safe Akkumulation; kein externes Verfahren, kein zusätzlicher Aufruf nötig)
    ''' should be used like this:
    ''' Private Sub n_RotateZto0Deg(...)
    ''' Dim t0 = Environment.TickCount64
    ''' ... existing code ...
    ''' AddTiming(NameOf(n_RotateZto0Deg), Environment.TickCount64 - t0)
    ''' End Sub
    Private Sub AddTiming(key As String, ms As Long)
        ' Timings can be added from several threads, and Dictionary does not synchronize
        ' itself. The lock keeps the check and the sum together. For example, 12 ms and then
        ' 30 ms for the same key gives 42 ms.
        SyncLock TimingsLock
            If Timings.ContainsKey(key) Then
                Timings(key) += ms
            Else
                Timings.Add(key, ms)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' One thread is the default until a different value is set.
    ''' </summary>
    Private _CurrentThreads As Integer = 1
    Public Property CurrentThreads As Integer
        Get
            Return _CurrentThreads
        End Get
        Set
            _CurrentThreads = value
        End Set
    End Property

#Region "Presenter"
    Public ReadOnly Property DeletionCandidates As List(Of ICSVFeature)

#Region "Localize"
    Public ReadOnly Property Localize As LocalizeCSV

#End Region

    Public ReadOnly Property PCDPresenter As ViewModel_PCDConnect
        Get
            Return CSVFeaturesPresenter.VM_PCD
        End Get
    End Property

    Public ReadOnly Property StatusBarPresenter As ClsStatusBarPresenter

    Public ReadOnly Property MainWindowPresenter As ViewModel_MainWindow


#End Region

#Region "Description"
    ''' <summary>
    ''' Constructor of ClsAnalysiereMessprogramm
    ''' </summary>
    ''' <param name="_CSVFeaturesPresenter"></param>
    ''' <updated>2023-09-14</updated>
    Public Sub New(
                   ByRef _CSVFeaturesPresenter As ViewModel_CSVFeatures
                   )

        Dim ConstProcedureName As String = $"{ConstClassName} - Sub New()"

        Try
            ' This must be set first, because the following lines read their presenters from
            ' it. MainWindowPresenter must be set before StatusBarPresenter.
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            WorkspacePresenter = Me.CSVFeaturesPresenter.VM_AvalonWorkspace

            _MainWindowPresenter = Me.CSVFeaturesPresenter.VM_MainWindow
            _StatusBarPresenter = Me.MainWindowPresenter.VM_StatusBar
            _DeletionCandidates = New List(Of ICSVFeature)
            _Localize = Me.CSVFeaturesPresenter.Localize

            ' Shared regex instances are now used (see SharedRegex).
            ' Previously, local instances were created here, duplicating memory and CPU usage.
            ' Now, we reference the precompiled, centralized regexes for better maintainability and performance.
            regexVWMPDistance = SharedCompiledRegex.RegexVWFeatureDistance
            regexVWMP_Label_S = SharedCompiledRegex.RegexVWFeatureLabel_S
            regexVWMP_Label_E = SharedCompiledRegex.RegexVWFeatureLabel_E
            ' Unlike the other regexes, the two DMIS label regexes are compiled again for
            ' every instance.
            regexVWMP_DMISFeature_Label_B = New Regex(RegexPattern.PatternVWMP_DMISFeature_Label_B, RegexOptions.Compiled)
            regexVWMP_DMISFeature_Label_E = New Regex(RegexPattern.PatternVWMP_DMISFeature_Label_E, RegexOptions.Compiled)
            regexVWMP = SharedCompiledRegex.RegexVW

            ' Missing resources fall back to False and 32. If a resource value cannot be
            ' converted, the exception is caught below and the field defaults stay:
            ' multithreading off and 32 threads.
            IsMultiThreadingEnabled = CBool(IIf(Application.Current.TryFindResource("IsMultiThreadingEnabled") IsNot Nothing, Application.Current.Resources("IsMultiThreadingEnabled"), False))
            NumThreads = CInt(IIf(Application.Current.TryFindResource("NumberOfThreads") IsNot Nothing, Application.Current.Resources("NumberOfThreads"), 32))
        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, ConstProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' A maximum of 0 or a negative value leaves the previous bar maximum or value as it was.
    ''' The elapsed time is measured from the DateAtStart field.
    ''' </summary>
    Private Sub UpdateStatusBarProgress(progressInfo As ClsStatusBarInfo)
        StatusBarPresenter.Hauptaktivität.Text = progressInfo.Message
        StatusBarPresenter.Progress.Visibility = Visibility.Visible

        If progressInfo.PGBMaximum > 0 Then
            StatusBarPresenter.ProgressBar.Maximum = progressInfo.PGBMaximum
        End If

        If progressInfo.Value >= 0 Then
            StatusBarPresenter.ProgressBar.Value = progressInfo.Value
        End If

        If Not String.IsNullOrEmpty(progressInfo.ProgressMessage) Then
            StatusBarPresenter.ProgressBar.Text = progressInfo.ProgressMessage
        End If

        StatusBarPresenter.ProgressBar.IsIndeterminate = False
        StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible

        Dim ts = New TimeSpan(DateTime.Now.Ticks - DateAtStart.Ticks)

        ' Each part is padded to two digits, e.g. 1 h 2 min 5 s shows as "01:02:05". Only
        ' ts.Hours is used, so the hours part stays in 0–23 and whole days are not shown.
        Dim formattedTime As String = $"{ts.Hours.ToString.PadLeft(2, "0")}:{ts.Minutes.ToString.PadLeft(2, "0")}:{ts.Seconds.ToString.PadLeft(2, "0")}"

        StatusBarPresenter.Progress.Text = formattedTime

        ' The sleep ratio is recalculated only once a maximum is known and at least one step
        ' is done. Until then it keeps its previous value, which is 100 at the start of a run.
        If progressInfo.PGBMaximum > 0 AndAlso progressInfo.Value > 0 Then
            SleepRatio = progressInfo.CalcExpectedMillisecondsPerStep(ts)
        End If
    End Sub

    ' Anpassung der Feldvariable in _cancellationTokenSource und Verwendung des tatsächlichen verwendeten Tokens
    Public Async Function AnalysiereMessprogrammAsync(
        CSVFeatures As ViewModel_CSVFeatures,
        Optional cancellationToken As CancellationToken = Nothing) As Task

        Dim TimeItTakes As ClsTimeItTakes
        Dim DateAtStart = Date.Now
        Dim ConstProcedureName As String = $"{ConstClassName} - {NameOf(AnalysiereMessprogrammAsync)}"

        Try
            ' This replaces the presenter given to the constructor. WorkspacePresenter,
            ' StatusBarPresenter and MainWindowPresenter still come from the constructor's
            ' presenter.
            CSVFeaturesPresenter = CSVFeatures

            ' A default token can never be cancelled, so a private source is created and its
            ' token is used instead. A caller token is linked, so cancelling it also cancels
            ' the source that the status bar holds.
            If cancellationToken = Nothing Then
                _cancellationTokenSource = New CancellationTokenSource()
                cancellationToken = _cancellationTokenSource.Token
            Else
                _cancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                cancellationToken = _cancellationTokenSource.Token
            End If

            TimeItTakes = New ClsTimeItTakes With {
                .Operation = ConstProcedureName,
                .StartAt = DateHelper.GetFormattedTime()
            }

            If CSVFeaturesPresenter.IstLesenAngehängteMessprogrammeNotwendig Then
                ' ConfigureAwait(True) keeps the following steps on the UI context, because
                ' they change view models and the status bar.
                Await CSVFeaturesPresenter.EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(CSVFeaturesPresenter, True, cancellationToken).ConfigureAwait(True)
            End If

            Dim message = New SwitchCursor(Cursors.Wait)
            WeakReferenceMessenger.Default.Send(message)

            ' Die folgende Abfrage gibt es nur einmal:
            If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then
                PCDPresenter.IsPCDVisible = False
            End If

            ' The status bar gets the source so the user can cancel the run. It is cleared in
            ' Finally before the source is disposed, so the status bar never keeps a disposed
            ' source.
            StatusBarPresenter.CancellationTokenSource = _cancellationTokenSource

            ' Progress(Of T) captures the current synchronization context, so
            ' UpdateStatusBarProgress runs on the UI thread as long as this method was started
            ' on it. Reports sent from the engine thread therefore arrive there too.
            Dim progressHandler As New Progress(Of ClsStatusBarInfo)(AddressOf UpdateStatusBarProgress)

            SleepRatio = 100

            Await PerformAnalysisAsync(CSVFeatures, progressHandler, cancellationToken).ConfigureAwait(True)

            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.CSVFeatures.Localize.Activity.Ready

            StatusBarPresenter.Progress.Text = String.Empty

            ' This is reached only when the run succeeds. After a cancel or an error the flag
            ' stays set, so the analysis is still marked as needed.
            CSVFeaturesPresenter.IsAnalysiereMessprogrammNotwendig = False     ' IsAnalyseMeasRoutineNeccessary again False

            If FehlerGefunden.Count > 0 Then
                ' The error view is created once and then reused for later runs of this
                ' instance.
                If VM_ErrorWarningMessages_Analyse Is Nothing Then
                    VM_ErrorWarningMessages_Analyse = New ViewModel_ErrorsWarningsMessages(FehlerGefunden, CSVFeaturesPresenter) ' Die Fehlerliste und der Presenter 
                End If

                ' Find the existing analysis entry (by type, not object reference)
                Dim ExistingAnalysisItem = CType(WorkspacePresenter._files _
                                        .Where(Function(f) TypeOf f Is ViewModel_ErrorsWarningsMessages) _
                                        .FirstOrDefault(), ViewModel_ErrorsWarningsMessages)
                If ExistingAnalysisItem IsNot Nothing AndAlso ExistingAnalysisItem.IsAnalyzeMeasRoutineMode Then
                    WorkspacePresenter._files.Remove(ExistingAnalysisItem)
                End If
                If WorkspacePresenter._files.IndexOf(VM_ErrorWarningMessages_Analyse) = -1 Then
                    ' add just the one ViewModel_ErrorsWarningsMessages from Measurent Analysis or change ViewModel_ErrorsWarningsMessages with a new ViewModel_ErrorsWarningsMessages
                    WorkspacePresenter._files.Add(VM_ErrorWarningMessages_Analyse)
                    VM_ErrorWarningMessages_Analyse.IsSelected = True
                End If
            End If

            If IsForcedExitFromPerformanceView Then
                Call CustomMessageBox.Show("Performance View: Exit after " & CSVFeaturesPresenter.DebugSettingsPresenter.MaxNumberOfCommands & " commands.", ConstClassName, MessageBoxButton.OK, MessageBoxImage.Information, Brushes.SpringGreen)
            End If

            TimeItTakes.EndAt = DateHelper.GetFormattedTime()
            TimeItTakes.TimeItTake = DateHelper.GetFormattedTimeSpan(DateAtStart)
            CSVFeaturesPresenter.TimeItTakesList.Add(TimeItTakes)
        Catch ex As OperationCanceledException
            ' Behandlung bei Abbruch
            CSVFeaturesPresenter.VM_AvalonWorkspace.IsCloseDialogOperationWillCancel = True
            StatusBarPresenter.Hauptaktivität.Text = Localize.Activity.Activity_DerVorgangWurdeBeendet
            StatusBarPresenter.Progress.Text = String.Empty
        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, ConstProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' This always runs, so PCD is shown again even if it was hidden above and the run
            ' failed or was cancelled.
            PCDPresenter.IsPCDVisible = True
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
            StatusBarPresenter.Progress.Visibility = Visibility.Hidden
            StatusBarPresenter.CancellationTokenSource = Nothing
            MainWindowPresenter.Cursor = Cursors.Arrow

            ' Setting the field to Nothing after Dispose means CurrentCancellationTokenSource
            ' is Nothing between runs instead of returning a disposed source.
            _cancellationTokenSource?.Dispose()
            _cancellationTokenSource = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Führt die eigentliche Messprogramm-Analyse als awaitable Task aus.
    ''' CancellationToken wird an natürlichen Checkpoints geprüft (zwischen Command-Verarbeitungsschritten,
    ''' nicht während ProcessThePP ausgeführt wird). Der Zugriff auf PCD erfolgt weiterhin synchron
    ''' - daher ist dies eine "awaitable Synchronous Version mit Cancellation-Checkpoints".
    ''' </summary>
    ''' <returns>Task</returns>
    ''' <updated>2025-06-06</updated>
    Private Async Function PerformAnalysisAsync(CSVFeaturesPresenter As ViewModel_CSVFeatures, progress As IProgress(Of ClsStatusBarInfo),
                                                cancellationToken As CancellationToken) As Task
        Dim ConstProcedureName As String = $"{ConstClassName} - {NameOf(PerformAnalysisAsync)}"
        Try
            ' The start time is reset here, after any attached programs were read, so the
            ' elapsed time in the status bar counts only the engine run. The local DateAtStart
            ' in AnalysiereMessprogrammAsync is separate and feeds TimeItTakes.
            DateAtStart = DateTime.Now

            ' Set Einlesemodus to Default-Einlesemodus
            CSVFeaturesPresenter.Einlesemodus = ENUM_EINLESEMODUSVWMP.VWMP_DAYMODE_AnalyseCaptures

            ' The engine runs on a pool thread so the UI thread stays free. Passing
            ' cancellationToken to Task.Run means a token that is already cancelled skips the
            ' engine entirely and surfaces as OperationCanceledException.
            Await Task.Run(Async Function()
                               Try
                                   ' No BackgroundWorker is given here, so this run can only
                                   ' be stopped through cancellationToken. The read mode
                                   ' matches the one just set on the presenter.
                                   Dim engine As New ClsAnalysiereMessprogrammEngine(CSVFeaturesPresenter, Nothing, ENUM_EINLESEMODUSVWMP.VWMP_DAYMODE_AnalyseCaptures, Me)
                                   Dim result As Boolean = Await engine.RunAsync(cancellationToken, progress)
                                   ' A False result from the engine becomes an
                                   ' InvalidOperationException. That makes it go through the
                                   ' error path, so a failed analysis is never treated as
                                   ' finished.
                                   If Not result Then
                                       Throw New InvalidOperationException("Analyse fehlgeschlagen - siehe Trace für Details")
                                   End If
                               Catch ex As OperationCanceledException
                                   Trace.WriteLine($"{ConstProcedureName}: Analyse wurde abgebrochen")
                                   Throw
                               Catch ex As Exception
                                   Trace.WriteLine($"{ConstProcedureName}: Fehler in Engine: {ex.Message}")
                                   Throw
                               End Try
                           End Function, cancellationToken).ConfigureAwait(True)
        Catch ex As OperationCanceledException
            ' Don't show MessageBox for cancellation, just rethrow
            Throw
        Catch ex As Exception
            ' Cancellation is rethrown unchanged by the catch above, so it still reaches the
            ' OperationCanceledException handler in AnalysiereMessprogrammAsync. Only other
            ' errors are wrapped here, and that caller shows them in a message box.
            Throw New Exception($"Error in {ConstProcedureName}: {ex.Message}", ex)
        End Try
    End Function

End Class
