' Runs a "verify all" pass that checks a list of feature view models against a part program
' through the PCDLRN automation objects, and it records how long each step takes.
' VerifyAll_FromTaskAsync stores the presenters, list and operation, sets up a cancellation source
' and the status bar, then runs PerformVerifyOperationsAsync on a thread-pool task. That method
' initialises PCD, builds the ID caches and sends the list in batches of 20 to the UI dispatcher,
' where VerifyFeature handles each feature and returns a PerformanceTiming that is summed into one
' summary. After the loop it traces the summary, calls Verify_All and runs PerformPostProcessing
' on the UI thread, which refreshes the views and shows the follow-up dialogs. The shared service
' fields default to WPF implementations, and the Set* methods replace them for every instance at
' once. IsOk carries the outcome, and the final cleanup always restores the cursor and status bar
' and disposes the token source.
Option Explicit On
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input

Imports CommunityToolkit.Mvvm.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel.Services

Imports Common.BasisKlassen
Imports Common.BasisKlassen.DiagnosticHelpers
Imports Common.DateiPfade
Imports Common.PCDInfo
Imports Common.PCDLoadedEventArgs
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.WriteToPCD.ClsWritePCDRMEAS
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.ViewModel

Public Class ClsVerifyAll

#Region "Service fields (static, set from MainWindow)"

    ''' <summary>
    ''' Shared, not per instance: the dialog service shows every error caught in this class, and
    ''' replacing it through SetDialogService changes the behaviour of all ClsVerifyAll objects,
    ''' including one that is running.
    ''' </summary>
    Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
    ''' <summary>
    ''' Supplies every user-visible status and dialog text by resource key, for example
    ''' "Activity_Ready" and the TaskDialog_RMEAS* keys.
    ''' </summary>
    Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()
    ''' <summary>
    ''' Opens the follow-up windows in PerformPostProcessing, either with the default construction
    ''' or with the factory overload when a window needs a presenter passed to its constructor.
    ''' </summary>
    Private Shared s_windowService As IWindowService = New WpfWindowService()
    ''' <summary>
    ''' Used only to give the RMEAS task dialog its owner window.
    ''' </summary>
    Private Shared s_shellWindowService As IShellWindowService = New WpfShellWindowService()
    ''' <summary>
    ''' Every hop onto the UI thread goes through this service, except the progress callback, which
    ''' posts straight to Application.Current.Dispatcher.
    ''' </summary>
    Private Shared s_uiDispatcherService As IUIDispatcherService = New WpfUIDispatcherService()
#End Region

    ' Performance tracking class for verification timings
    Private Class PerformanceTiming
        ''' <summary>
        ''' TracePerfSummary prints most of these values as milliseconds divided by 1000. The
        ''' Detail2a–2d fields are treated as Stopwatch ticks and converted with
        ''' Stopwatch.Frequency. WrapperCount is a plain count.
        ''' </summary>
        Public Property Step1_Reset As Long
        Public Property Step2_AlignmentStatus As Long
        Public Property Step3_EinstellpunktStatus As Long
        Public Property Step4_OperationCheck As Long
        Public Property Step5a_VerifyIfFlipped As Long
        Public Property Step5a_Sub1_GetCSVFeatureWriteMode As Long
        Public Property Step5a_Sub2_IsWrittenFlipped As Long
        Public Property Step5a_Sub3_ResetStatus As Long
        Public Property Step5a_Sub2_Detail1_FindFeatureInPPs As Long
        Public Property Step5a_Sub2_Detail2_CreateInitialWrapper As Long
        Public Property Step5a_Sub2_Detail3_WrapperReuse As Long
        Public Property Step5a_Sub2_Detail4_FindByUniqueID As Long
        Public Property Step5a_Sub2_Detail5_CSVPreparation As Long
        Public Property Step5a_Sub2_Detail6_VectorCalculation As Long
        Public Property Step5a_Sub2_Detail7_VerifyIfVectorIsFlipped As Long
        ''' <summary>
        ''' Summed over all features and used as the divisor for the µs-per-feature figures of the
        ''' Detail2a–2d lines.
        ''' </summary>
        Public Property Step5a_Sub2_WrapperCount As Integer
        ' Verifizierte Sub-Details von Step5a_Sub2_Detail2 (Tick-Profiling)
        Public Property Step5a_Sub2_Detail2a_UidPCDCmd As Long
        ''' <summary>
        ''' Like the other Detail2 sub-fields, this is copied unchanged from the nested tuple that
        ''' Sub_Verify_IfFeatureIsFlipped returns.
        ''' </summary>
        Public Property Step5a_Sub2_Detail2b_IndexInPP As Long
        Public Property Step5a_Sub2_Detail2c_UpdateIsPresentStatus As Long
        Public Property Step5a_Sub2_Detail2d_VWFeature As Long
        Public Property Step5a_Sub2_Detail6a_CheckPOComment As Long
        Public Property Step5a_Sub2_Detail6b_ReadTheoVector As Long
        Public Property Step5a_Sub2_Detail7a_VerifyFlip As Long
        Public Property Step5a_Sub2_Detail7b_FindIsFlippedLabel As Long
        ''' <summary>
        ''' Filled only for features that reach Step 5, just like every Step5a field above.
        ''' </summary>
        Public Property Step5b_VerifyPartially As Long
        Public Property Step5c_Normteil As Long
        ''' <summary>
        ''' Measured by a separate stopwatch around the whole of VerifyFeature. It is the base of
        ''' every percentage, so sub-step percentages are shares of the overall time, not of their
        ''' parent step.
        ''' </summary>
        Public Property Total As Long
    End Class

    ' Print a consolidated performance summary from the accumulated timings
    Private Sub TracePerfSummary(ByVal perfSummary As PerformanceTiming, ByVal processedCount As Integer, ByVal totalCount As Integer, Optional ByVal isCancelled As Boolean = False)
        ' The whole summary is wrapped so that a formatting or trace failure can never end a
        ' verification run or hide a cancellation that is being rethrown.
        Try
            Dim header As String = If(isCancelled,
                $"PERFORMANCE SUMMARY - VerifyAll ABGEBROCHEN  ({processedCount}/{totalCount} Features verarbeitet)",
                $"PERFORMANCE SUMMARY - VerifyAll ({totalCount} Features)")

            ' Total is summed milliseconds, so 12,345 ms prints as 12.345 s.
            Dim totalSeconds As Double = perfSummary.Total / 1000.0
            ' Returns 0 when Total is 0, which avoids dividing by zero when no feature finished.
            ' Otherwise, for example, 250 ms out of a Total of 1,000 ms gives 25.0.
            Dim pct As Func(Of Long, Double) = Function(t As Long) If(perfSummary.Total > 0, t / perfSummary.Total * 100, 0)

            ' Tick-Werte werden als Stopwatch-Ticks gespeichert, in ms konvertieren:
            Dim tickFrequency As Double = System.Diagnostics.Stopwatch.Frequency
            ' Converts ticks to milliseconds. For example, 2,000,000 ticks at a frequency of
            ' 10,000,000 per second gives 200 ms. A zero frequency falls back to 0.
            Dim ticksToMs As Func(Of Long, Double) = Function(t As Long) If(tickFrequency > 0, t * 1000.0 / tickFrequency, 0)
            ' Clamped to at least 1 so the per-feature division is defined. With no wrappers
            ' counted, the µs/feat column then just shows the total in µs.
            Dim wrapperCount As Integer = Math.Max(1, perfSummary.Step5a_Sub2_WrapperCount)
            ' A cancelled run labels the total with the number of features actually counted,
            ' because processedCount only grows after a batch is fully done.
            Dim totalLabel As String = If(isCancelled, $"{processedCount} verarbeitete Features", "all features")

            ' The banner lines frame the block so it can be found in the trace output.
            System.Diagnostics.Trace.WriteLine("═══════════════════════════════════════════════════════════════════════════")
            System.Diagnostics.Trace.WriteLine(header)
            System.Diagnostics.Trace.WriteLine("═══════════════════════════════════════════════════════════════════════════")

            ' Each row uses width 8 with three decimals for seconds and width 5 with one decimal
            ' for percent. For example, 1,234 ms out of 10,000 prints as "   1.234s  ( 12.3%)".
            System.Diagnostics.Trace.WriteLine($"Step 1 (Reset):                      {(perfSummary.Step1_Reset / 1000.0),8:F3}s  ({pct(perfSummary.Step1_Reset),5:F1}%)")
            System.Diagnostics.Trace.WriteLine($"Step 2 (Alignment Status):           {(perfSummary.Step2_AlignmentStatus / 1000.0),8:F3}s  ({pct(perfSummary.Step2_AlignmentStatus),5:F1}%)")
            System.Diagnostics.Trace.WriteLine($"Step 3 (Einstellpunkt):              {(perfSummary.Step3_EinstellpunktStatus / 1000.0),8:F3}s  ({pct(perfSummary.Step3_EinstellpunktStatus),5:F1}%)")
            System.Diagnostics.Trace.WriteLine($"Step 4 (Operation Check):            {(perfSummary.Step4_OperationCheck / 1000.0),8:F3}s  ({pct(perfSummary.Step4_OperationCheck),5:F1}%)")
            ' Step 5a is measured around the whole Sub_Verify_IfFeatureIsFlipped call, so it
            ' includes the sub-steps listed below it plus any time they do not cover.
            System.Diagnostics.Trace.WriteLine($"Step 5a (VerifyIfFlipped):           {(perfSummary.Step5a_VerifyIfFlipped / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_VerifyIfFlipped),5:F1}%)  ⚠️ COM Interop")

            ' Display Step 5a sub-steps for detailed analysis
            System.Diagnostics.Trace.WriteLine($"  ├─ GetCSVFeature + WriteMode:      {(perfSummary.Step5a_Sub1_GetCSVFeatureWriteMode / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub1_GetCSVFeatureWriteMode),5:F1}%)")
            ' The detail lines after this one break this sub-step down further. Their percentages
            ' are still relative to the overall Total.
            System.Diagnostics.Trace.WriteLine($"  ├─ ClsVerify.IsWrittenFlipped:     {(perfSummary.Step5a_Sub2_IsWrittenFlipped / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_IsWrittenFlipped),5:F1}%)  🔥 Hotspot")

            ' Group 1: FindFeatureInPPs
            System.Diagnostics.Trace.WriteLine($"  │  ├─ FindFeatureInPPs:            {(perfSummary.Step5a_Sub2_Detail1_FindFeatureInPPs / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail1_FindFeatureInPPs),5:F1}%)")

            ' Group 2: CreateInitialWrapper
            System.Diagnostics.Trace.WriteLine($"  │  ├─ CreateInitialWrapper:        {(perfSummary.Step5a_Sub2_Detail2_CreateInitialWrapper / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail2_CreateInitialWrapper),5:F1}%)")

            ' Show verified sub-sub-steps (Tick profiling) with µs/feature
            System.Diagnostics.Trace.WriteLine($"  │  │  ├─ UidPCDCmd (wCmd.Uid):    {ticksToMs(perfSummary.Step5a_Sub2_Detail2a_UidPCDCmd),8:F3}ms  ({ticksToMs(perfSummary.Step5a_Sub2_Detail2a_UidPCDCmd) / wrapperCount * 1000.0,6:F1}µs/feat) 🔬 TICK")
            ' The per-feature figure is ms divided by the wrapper count, times 1000. For example,
            ' 50 ms over 1,000 wrappers gives 50.0 µs/feat.
            System.Diagnostics.Trace.WriteLine($"  │  │  ├─ IndexInPP:               {ticksToMs(perfSummary.Step5a_Sub2_Detail2b_IndexInPP),8:F3}ms  ({ticksToMs(perfSummary.Step5a_Sub2_Detail2b_IndexInPP) / wrapperCount * 1000.0,6:F1}µs/feat) 🔬 TICK")
            ' Same conversion as the line above: ticks to ms, then a share per wrapper in µs.
            System.Diagnostics.Trace.WriteLine($"  │  │  ├─ UpdateIsPresentStatus:   {ticksToMs(perfSummary.Step5a_Sub2_Detail2c_UpdateIsPresentStatus),8:F3}ms  ({ticksToMs(perfSummary.Step5a_Sub2_Detail2c_UpdateIsPresentStatus) / wrapperCount * 1000.0,6:F1}µs/feat) 🔬 TICK")
            ' Last of the four tick-based sub-details of CreateInitialWrapper.
            System.Diagnostics.Trace.WriteLine($"  │  │  └─ New ClsVWFeature:        {ticksToMs(perfSummary.Step5a_Sub2_Detail2d_VWFeature),8:F3}ms  ({ticksToMs(perfSummary.Step5a_Sub2_Detail2d_VWFeature) / wrapperCount * 1000.0,6:F1}µs/feat) 🔬 TICK")

            ' From here on the Step 5a detail lines are back in milliseconds, printed as seconds.
            System.Diagnostics.Trace.WriteLine($"  │  ├─ WrapperReuse:                {(perfSummary.Step5a_Sub2_Detail3_WrapperReuse / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail3_WrapperReuse),5:F1}%)")
            System.Diagnostics.Trace.WriteLine($"  │  ├─ FindByUniqueID:              {(perfSummary.Step5a_Sub2_Detail4_FindByUniqueID / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail4_FindByUniqueID),5:F1}%)")

            ' Group 3: CSVPreparation (after CreateInitialWrapper)
            System.Diagnostics.Trace.WriteLine($"  │  ├─ CSVPreparation:              {(perfSummary.Step5a_Sub2_Detail5_CSVPreparation / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail5_CSVPreparation),5:F1}%)")

            ' Group 4: VectorCalculation with CheckPOComment and ReadTheoVector
            System.Diagnostics.Trace.WriteLine($"  │  ├─ VectorCalculation:           {(perfSummary.Step5a_Sub2_Detail6_VectorCalculation / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail6_VectorCalculation),5:F1}%)")
            ' These two lines are parts of VectorCalculation. Like all rows, their percentage is
            ' taken against Total, not against VectorCalculation.
            System.Diagnostics.Trace.WriteLine($"  │  │  ├─ CheckPOComment:           {(perfSummary.Step5a_Sub2_Detail6a_CheckPOComment / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail6a_CheckPOComment),5:F1}%)")
            System.Diagnostics.Trace.WriteLine($"  │  │  └─ ReadTheoVector:           {(perfSummary.Step5a_Sub2_Detail6b_ReadTheoVector / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail6b_ReadTheoVector),5:F1}%)")

            ' Group 5: VerifyIfVectorIsFlipped with sub-groups
            System.Diagnostics.Trace.WriteLine($"  │  └─ VerifyIfVectorIsFlipped:     {(perfSummary.Step5a_Sub2_Detail7_VerifyIfVectorIsFlipped / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail7_VerifyIfVectorIsFlipped),5:F1}%)")
            ' Parts of VerifyIfVectorIsFlipped, again as a share of the overall Total.
            System.Diagnostics.Trace.WriteLine($"  │     ├─ Verify_IfVectorIsFlipped: {(perfSummary.Step5a_Sub2_Detail7a_VerifyFlip / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail7a_VerifyFlip),5:F1}%)")
            System.Diagnostics.Trace.WriteLine($"  │     └─ FindIsFlippedLabel:       {(perfSummary.Step5a_Sub2_Detail7b_FindIsFlippedLabel / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub2_Detail7b_FindIsFlippedLabel),5:F1}%)")

            ' Printed as a raw count with no unit conversion.
            System.Diagnostics.Trace.WriteLine($"  │  Total Wrappers created:         {perfSummary.Step5a_Sub2_WrapperCount}")
            System.Diagnostics.Trace.WriteLine($"  └─ Reset Status:                   {(perfSummary.Step5a_Sub3_ResetStatus / 1000.0),8:F3}s  ({pct(perfSummary.Step5a_Sub3_ResetStatus),5:F1}%)")

            ' Time for VerifyIfFeatureIsWrittenPartially, summed only over features that reached
            ' Step 5.
            System.Diagnostics.Trace.WriteLine($"Step 5b (VerifyPartially):           {(perfSummary.Step5b_VerifyPartially / 1000.0),8:F3}s  ({pct(perfSummary.Step5b_VerifyPartially),5:F1}%)  ⚠️ COM Interop")
            ' Time for VerifyAndAssignNormteilIfRequested, under the same Step 5 condition.
            System.Diagnostics.Trace.WriteLine($"Step 5c (Normteil):                  {(perfSummary.Step5c_Normteil / 1000.0),8:F3}s  ({pct(perfSummary.Step5c_Normteil),5:F1}%)")
            System.Diagnostics.Trace.WriteLine("───────────────────────────────────────────────────────────────────────────")
            ' The total row is fixed at 100.0%, because Total is the reference for every other
            ' percentage.
            System.Diagnostics.Trace.WriteLine($"TOTAL ({totalLabel}):            {totalSeconds,8:F3}s  (100.0%)")
            ' Average is Total divided by processedCount, and 0 when nothing was processed. For
            ' example, 12,000 ms over 40 features prints 300.0 ms.
            System.Diagnostics.Trace.WriteLine($"Average per feature:                 {If(processedCount > 0, CDbl(perfSummary.Total) / processedCount, 0),8:F1} ms")
            System.Diagnostics.Trace.WriteLine("═══════════════════════════════════════════════════════════════════════════")
        Catch
            ' Trace failures must not break verification
        End Try
    End Sub

    ' Build verification caches for O(1) lookups instead of O(n) list traversals
    Private Sub BuildVerificationCaches(ByVal listToVerify As List(Of ViewModel_FeatureAndOperation))
        ' New instances are built on every run, so IDs from an earlier run do not remain. They are
        ' filled from the alignment features and Einstellpunkte view models, so Steps 2 and 3 find
        ' only the features that are in those lists. Features with a null ID are skipped. For
        ' duplicate IDs, TryAdd keeps the first entry.
        Try
            ' Build ID-to-Feature dictionary for quick lookups
            FeaturesWithStatusAlignmentViewById = New Dictionary(Of String, ViewModel_FeatureAndOperation)
            ' A set rather than the dictionary, so it also holds alignment features that have no
            ' StatusAlignmentFeatureView.
            AlignmentFeatureIdSet = New HashSet(Of String)
            ' Step 3 checks this set to decide whether a feature is marked as an Einstellpunkt.
            EinstellpunktIdSet = New HashSet(Of String)

            ' Build ID dictionary and ID set from the alignment features
            For Each featureVM In CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
                ' HashSet.Add ignores a repeated ID, so each ID is stored once.
                If featureVM.ID IsNot Nothing Then AlignmentFeatureIdSet.Add(featureVM.ID)
                If featureVM.ID IsNot Nothing AndAlso featureVM.StatusAlignmentFeatureView IsNot Nothing Then
                    ' Only features with an alignment view go into the dictionary, because Step 2
                    ' dereferences the matched item's StatusAlignmentFeatureView.
                    FeaturesWithStatusAlignmentViewById.TryAdd(featureVM.ID, featureVM)
                End If
            Next

            ' Build ID set from the Einstellpunkte
            For Each featureVM In CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte
                ' Membership alone decides Step 3. The Einstellpunkt view models themselves are
                ' not kept.
                If featureVM.ID IsNot Nothing Then EinstellpunktIdSet.Add(featureVM.ID)
            Next
        Catch ex As Exception
            ' An exception leaves the caches holding whatever was added before it. Steps 2 and 3
            ' then mark only those IDs, and the run continues.
            Trace.WriteLine($"Error building caches: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Runs Steps 1 to 5 for one feature on the UI thread and returns the timings. A Nothing
    ''' argument returns Nothing, which the batch loop skips. An exception is traced, and the partly
    ''' filled timing is still returned; Total stays 0 if the failure came before the end.
    ''' </summary>
    Private Function VerifyFeature(ByVal featureVM As ViewModel_FeatureAndOperation) As PerformanceTiming
        Dim func As String = $"{ConstClassName} - {NameOf(VerifyFeature)}"
        Dim timing As New PerformanceTiming()
        ' Kept apart from stepSw so the total also covers the gaps between the timed steps.
        Dim totalSw As New Stopwatch()  ' Total feature verification time
        ' Reused for every step through Restart, so each field holds only its own step's elapsed
        ' time.
        Dim stepSw As New Stopwatch()
        Try
            If featureVM Is Nothing Then Return Nothing

            totalSw.Start()  ' Start timing the entire feature verification

            Dim ID As String = featureVM.ID
            Dim VM_CSVFeature = featureVM.VM_CSVFeatures
            Try

                Dim IsPresent As Boolean = False

                ' Step 1: Reset operations flags
                stepSw.Restart()
                ' Both values are cleared before any check, so a result left from an earlier pass
                ' cannot survive when the later steps do not set it again.
                featureVM.ChangeCase = CSVToPCDConverter_NS.ViewModel.ENUM_CHANGE_CASE.IsUndefined
                featureVM.FileInfoPP = Nothing
                stepSw.Stop()
                ' Measured in whole milliseconds, so fast steps usually record 0 for each feature.
                timing.Step1_Reset = stepSw.ElapsedMilliseconds

                ' Step 2: Alignment status (use dictionary for O(1) lookup)
                stepSw.Restart()
                ' Step 2 runs only for features that have an alignment view. It clears the
                ' feature's own flag first, so the flag ends up True only when the ID is found in
                ' the caches.
                If featureVM.StatusAlignmentFeatureView IsNot Nothing Then
                    featureVM.StatusAlignmentFeatureView.IsSelectedToCreateAnAlignment = False

                    ' Use dictionary lookup instead of Where query
                    Dim matchedItem As ViewModel_FeatureAndOperation = Nothing
                    ' The null check covers a run where the caches were never built.
                    If FeaturesWithStatusAlignmentViewById IsNot Nothing AndAlso
                       FeaturesWithStatusAlignmentViewById.TryGetValue(featureVM.ID, matchedItem) Then
                        ' TryAdd kept the first view model seen for each ID, so the entry flagged
                        ' here can be a different object that shares this feature's ID.
                        matchedItem.StatusAlignmentFeatureView.IsSelectedToCreateAnAlignment = True
                    End If

                    ' The Einstellpunkt flag is cleared only inside this alignment branch. Step 3
                    ' below can only set it to True, never clear it.
                    If featureVM.StatusEinstellpunktView IsNot Nothing Then
                        featureVM.StatusEinstellpunktView.IsSelectedInEinstellpunkte = False
                    End If

                    ' Use cached alignment feature ID set for O(1) lookup instead of iterating entire list
                    If AlignmentFeatureIdSet IsNot Nothing AndAlso AlignmentFeatureIdSet.Contains(featureVM.ID) Then
                        featureVM.StatusAlignmentFeatureView.IsSelectedToCreateAnAlignment = True
                    End If
                End If
                stepSw.Stop()
                timing.Step2_AlignmentStatus = stepSw.ElapsedMilliseconds

                ' Step 3: Einstellpunkt status (use cached ID set for O(1) lookup instead of backing list)
                stepSw.Restart()
                If featureVM.StatusEinstellpunktView IsNot Nothing Then
                    ' Step 3 sets the flag only when the ID appears among the Einstellpunkte.
                    If EinstellpunktIdSet IsNot Nothing AndAlso EinstellpunktIdSet.Contains(featureVM.ID) Then
                        featureVM.StatusEinstellpunktView.IsSelectedInEinstellpunkte = True
                    End If
                End If
                stepSw.Stop()
                timing.Step3_EinstellpunktStatus = stepSw.ElapsedMilliseconds

                ' Step 4: Operation check
                stepSw.Restart()
                ' Operation is set by VerifyAll_FromTaskAsync. Only Write_NominalValues can skip
                ' Step 5: IsPresent becomes True exactly when IsVectorPointAlreadyPresentInPP is
                ' False. For any other operation, Step 5 always runs.
                Select Case Operation
                    Case ENUM_OPERATION.Write_NominalValues
                        If Not featureVM.IsVectorPointAlreadyPresentInPP Then
                            IsPresent = True
                        End If
                End Select
                stepSw.Stop()
                timing.Step4_OperationCheck = stepSw.ElapsedMilliseconds

                'Step 5: Check Is Flipped (COM heavy) - with sub-step tracking
                If Not IsPresent Then
                    stepSw.Restart()
                    ' Track Step5a sub-steps: VerifyIfFeatureIsFipped, ClsVerify.IsWrittenFlipped, Reset operations
                    Dim step5aTiming = VerifyIfFeatureIsFipped.Sub_Verify_IfFeatureIsFlipped(featureVM)
                    stepSw.Stop()
                    timing.Step5a_VerifyIfFlipped = stepSw.ElapsedMilliseconds
                    ' Store sub-step timings
                    timing.Step5a_Sub1_GetCSVFeatureWriteMode = step5aTiming.Item1
                    timing.Step5a_Sub2_IsWrittenFlipped = step5aTiming.Item2
                    timing.Step5a_Sub3_ResetStatus = step5aTiming.Item3
                    timing.Step5a_Sub2_Detail1_FindFeatureInPPs = step5aTiming.Item4
                    timing.Step5a_Sub2_Detail2_CreateInitialWrapper = step5aTiming.Item5
                    timing.Step5a_Sub2_Detail3_WrapperReuse = step5aTiming.Item6
                    timing.Step5a_Sub2_Detail4_FindByUniqueID = step5aTiming.Item7
                    ' From this line on, the values come from the second tuple level, which holds
                    ' the CSV, vector and flip details and the wrapper count.
                    timing.Step5a_Sub2_Detail5_CSVPreparation = step5aTiming.Item8.Item1
                    timing.Step5a_Sub2_Detail6_VectorCalculation = step5aTiming.Item8.Item2
                    timing.Step5a_Sub2_Detail7_VerifyIfVectorIsFlipped = step5aTiming.Item8.Item3
                    timing.Step5a_Sub2_WrapperCount = step5aTiming.Item8.Item4
                    ' Neu verifzierte Sub-Details
                    timing.Step5a_Sub2_Detail2a_UidPCDCmd = step5aTiming.Item8.Item5
                    timing.Step5a_Sub2_Detail2b_IndexInPP = step5aTiming.Item8.Item6
                    timing.Step5a_Sub2_Detail2c_UpdateIsPresentStatus = step5aTiming.Item8.Item7
                    ' Third tuple level: the remaining tick and flip sub-details.
                    timing.Step5a_Sub2_Detail2d_VWFeature = step5aTiming.Item8.Item8.Item1
                    timing.Step5a_Sub2_Detail6a_CheckPOComment = step5aTiming.Item8.Item8.Item2
                    timing.Step5a_Sub2_Detail6b_ReadTheoVector = step5aTiming.Item8.Item8.Item3
                    timing.Step5a_Sub2_Detail7a_VerifyFlip = step5aTiming.Item8.Item8.Item4
                    timing.Step5a_Sub2_Detail7b_FindIsFlippedLabel = step5aTiming.Item8.Item8.Item5

                    ' Step 5b: Check if feature is written partially
                    stepSw.Restart()
                    ' Uses the command collection that was handed to
                    ' WritePCDCommands.InitializePCD at the start of the run.
                    ClsVerify.VerifyIfFeatureIsWrittenPartially(featureVM, i_Cmds)
                    stepSw.Stop()
                    timing.Step5b_VerifyPartially = stepSw.ElapsedMilliseconds

                    'Step 5c: Normteil (COM heavy)
                    stepSw.Restart()
                    ' Runs last among the Step 5 parts, after the flip and partial-write checks.
                    featureVM.VerifyAndAssignNormteilIfRequested()
                    stepSw.Stop()
                    timing.Step5c_Normteil = stepSw.ElapsedMilliseconds
                End If

                totalSw.Stop()  ' Stop total feature verification timing
                ' Features that skip Step 5 therefore add only the Step 1 to 4 time to the
                ' summary.
                timing.Total = totalSw.ElapsedMilliseconds

            Catch ex As Exception
                ' The inner catch names the failing feature ID. Either way the timing object is
                ' returned, so the steps finished so far are still summed.
                Trace.WriteLine($"Error verifying feature {ID}: {ex.Message}")
            End Try
        Catch ex As Exception
            ' This outer catch only covers the null check and starting the total stopwatch.
            Trace.WriteLine($"Error in VerifyFeature: {ex.Message}")
        End Try
        ' Returned even after an error, never Nothing, unless the argument itself was Nothing.
        Return timing
    End Function

    ' Performance Post Processing Work
    Private Sub PerformPostProcessing()
        ' Used as the title of the error dialogs raised below.
        Dim func As String = $"{ConstClassName} - {NameOf(PerformPostProcessing)}"
        Try
            ' Reset status bar before updating CollectionViews
            StatusBarPresenter.Hauptaktivität.Text = s_localizationService.GetString("Activity_Ready")

            Dim VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            Try
                ' Initialise, update, then restore selection. This order matters, because the
                ' selection can only be restored on views that exist. A failure shows an error but
                ' post-processing goes on.
                VM_FeaturesAndOperationsInExecutionOrder.InitializeCollectionViews()
                VM_FeaturesAndOperationsInExecutionOrder.UpdateAll_ListCollectionViews()
                VM_FeaturesAndOperationsInExecutionOrder.RefreshSelection()
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, func)
            End Try
            ' now select Header
            Dim VM_FileView = WorkspacePresenter._files.OfType(Of ViewModel_FeaturesAndOperationsInExecutionOrder).SingleOrDefault()
            ' SingleOrDefault gives Nothing when no such file view is open, and then nothing is
            ' selected. A second one would throw into the outer Catch and skip all later dialogs.
            If VM_FileView IsNot Nothing Then VM_FileView.IsSelected = True

            ' Alert the user if incomplete MST Commands
            If CSVFeaturesPresenter.CSVFeatures.IncompleteMSTCommands.Count > 0 Then
                ' The checks below run in a fixed order, and each opens its window only when its
                ' list has entries.
                s_windowService.ShowDialog(Of Window_IncompleteMSTCommands)(Sub(w) w.DataGrid_IncompleteMSTCommands.ItemsSource = m_AllCSVFeatures.IncompleteMSTCommands)
            End If

            ' Alert the user if missing MST Commands
            If CSVFeaturesPresenter.CSVFeatures.MissingReferenceFeatures.Count > 0 Then
                s_windowService.ShowDialog(Of Window_MissingReferenceFeatures)(Sub(w) w.DataGrid_MissingReferenceFeatures.ItemsSource = m_AllCSVFeatures.MissingReferenceFeatures)
            End If

            ' Alert the user if incomplete OPR Commands
            If CSVFeaturesPresenter.CSVFeatures.IncompleteOPRCommands.Count > 0 Then
                ' Same pattern for incomplete OPR commands, bound to the DGV grid.
                s_windowService.ShowDialog(Of Window_IncompleteOPRCommands)(Sub(w) w.DGV.ItemsSource = m_AllCSVFeatures.IncompleteOPRCommands)
            End If

            ' First ask the user if he want to continue
            If CSVFeaturesPresenter.CSVFeatures.MissingReferenceFeaturesInOPRCommands.Count > 0 Then
                ' _Operation is the backing field of the Operation auto-property. Only the
                ' operation whose underlying value is 4 shows this window; any other value skips
                ' it.
                Select Case _Operation
                    Case CType(4, ENUM_OPERATION)
                        ' The factory overload builds the window with the workspace presenter, and
                        ' the initializer then binds the grid.
                        s_windowService.ShowDialog(Of Window_MissingReferenceFeaturesInOPRCommandsNew)(Function() New Window_MissingReferenceFeaturesInOPRCommandsNew(WorkspacePresenter), Sub(w) w.DataGrid_MissingReferenceFeatures.ItemsSource = m_AllCSVFeatures.MissingReferenceFeaturesInOPRCommands)
                End Select
            End If

            ' First ask the user if he want to continue
            If CSVFeaturesPresenter.CSVFeatures.DimensionCommandsWithUnsupportedERules.Count > 0 Then
                ' Built with the CSV features presenter passed in, then its grid is filled.
                s_windowService.ShowDialog(Of Window_UnsupportedOPRCommands)(Function() New Window_UnsupportedOPRCommands(CSVFeaturesPresenter), Sub(w) w.DGV.ItemsSource = m_AllCSVFeatures.DimensionCommandsWithUnsupportedERules)
            End If


            ' First I have to check if Funktionsmasse exists already in PP
            If CSVFeaturesPresenter.CSVFeatures.FeaturesThatExistsAlreadyInPP.Count > 0 Then
                ' Built with the CSV features presenter passed in, then its grid is filled with
                ' the features already in the part program.
                s_windowService.ShowDialog(Of Window_FeaturesExistsAlreadyInPP)(Function() New Window_FeaturesExistsAlreadyInPP(CSVFeaturesPresenter), Sub(w) w.DataGrid_FeaturesThatExistsAlreadyInPP.ItemsSource = m_AllCSVFeatures.FeaturesThatExistsAlreadyInPP)
            End If


            ' Alert the user if Funktionsmasse has to verify
            If CSVFeaturesPresenter.VM_Funktionsmasse.Count > 0 Then
                ' The returned task is not awaited, so post-processing continues right away. The
                ' Finally block keeps the progress bar visible whenever this list is not empty.
                Dim c As New ClsVerifyFunktionsmasse(CSVFeaturesPresenter)
                c.VerifyFunktionsMasseAsync()
            End If

            ' Sets the update request flag on the workspace's PCD view timer presenter.
            WorkspacePresenter.DispatcherTimerPCDView.IsUpdateOnUIRequested = True

            ' Verify whether the alignments are present in the PP
            If CSVFeaturesPresenter.ALGCommandsView IsNot Nothing Then
                ' Each alignment command presenter checks its own presence. The check is skipped
                ' completely when ALGCommandsView is Nothing.
                For Each alg As ClsALGCommandPresenter In CSVFeaturesPresenter.ALGCommandsView.LCVAlgCommandsPresenter
                    alg.VerifyIfAlignmentIsPresent()
                Next
            End If
            ' The standard-parts document is rebuilt from the presenter after the verify results
            ' are in.
            CSVFeaturesPresenter.VM_StandardParts_LayoutDocument.Update_ViewModel(CSVFeaturesPresenter)

            ' Cleared only when every step above ran without throwing. An exception leaves the
            ' flag set.
            CSVFeaturesPresenter.IsVerifyAllNecessary = False

            'If the user has selected inspection files, then update the comment with the new PP Inspection filenames
            If CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles IsNot Nothing Then
                ' Runs only when inspection files were chosen.
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.UpdateMappenComment()
            End If
            ' DateTimeBefore is set when VerifyAll_FromTaskAsync starts, so this covers the whole
            ' run. The hh:mm:ss format drops days, so 2 min 15 s prints as 00:02:15.
            Dim timeIt = Date.Now - DateTimeBefore
            Trace.WriteLine($"{func} - Time it takes: {timeIt:hh\:mm\:ss}")

            Trace.WriteLine($"{func} - All done")
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, func)
        Finally
            ' The Finally block runs on success and on error alike, so the progress text is always
            ' cleared.
            StatusBarPresenter.Progress.Text = String.Empty
            ' we will leave it as it is. What we can also do, is to make it unvisible
            If CSVFeaturesPresenter.VM_PCD IsNot Nothing Then
                ' The PCD window is made visible only when the caller asked for it.
                If IsTurnOnVisibilityWhenFinished Then CSVFeaturesPresenter.VM_PCD.IsPCDVisible = True
            End If
            ' When no Funktionsmasse are pending, the progress bar is hidden. Otherwise it stays
            ' for the verification started above, and the cursor goes back to the arrow only if
            ' the presenter is not busy.
            If CSVFeaturesPresenter.VM_Funktionsmasse.Count = 0 Then
                StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
                If Not CSVFeaturesPresenter.IsBusy Then MainWindowPresenter.Cursor = Cursors.Arrow
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lists the RMEAS features that are not in the list, asks the user through a task dialog and
    ''' stores the choice in IsWriteRMEASFeatures. It then marks every listed feature for writing
    ''' and logs a warning for each one. An empty list still shows the dialog, with an empty ID
    ''' block.
    ''' </summary>
    Public Sub FeatureMissingOnOPRTaskDialog(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
        Dim func As String = $"{ConstClassName} - {NameOf(FeatureMissingOnOPRTaskDialog)}()"
        Try
            Dim txt As String = String.Empty
            For Each VM_FeatureAndOperation In VM_CSVFeatures.VM_RMEASFeatureNotAtAllInList
                ' Each ID goes on its own line, indented four spaces. For example, IDs A1 and B2
                ' give "    A1" and "    B2", each followed by CRLF.
                txt &= $"    {VM_FeatureAndOperation.ID}" & vbCrLf
            Next

            Dim opt As New TaskDialogInterop.TaskDialogOptions
            Dim headerTXT As String = s_localizationService.GetString("TaskDialog_RMEASFeatureMissing_MainInstruction")
            Dim msg1 As String = s_localizationService.GetString("TaskDialog_RMEASFeatureMissing_Content_1")
            ' Puts a colon and a blank line before the ID block and a blank line before the second
            ' localized paragraph. It is then appended to msg1 as the dialog content.
            Dim msg2 As String = $" :{vbCrLf}{vbCrLf}{txt}{vbCrLf}{s_localizationService.GetString("TaskDialog_RMEASFeatureMissing_Content_2")}"
            Dim showDetails As String = s_localizationService.GetString("TaskDialog_RMEAS_ShowDetails")
            Dim hideDetails As String = s_localizationService.GetString("TaskDialog_RMEAS_HideDetails")
            Dim dialogInfo As String = s_localizationService.GetString("TaskDialog_RMEASFeatureMissing_ExpandedInfo")
            With opt
                .AllowDialogCancellation = True
                ' The main window from the shell service owns the dialog.
                .Owner = s_shellWindowService.GetMainWindow()
                .Title = CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = headerTXT
                .Content = $"{msg1}{msg2}"
                .MainIcon = CType(4, TaskDialogInterop.VistaTaskDialogIcon)
                .CommonButtons = CType(16, TaskDialogInterop.TaskDialogCommonButtons)
                ' Two custom buttons. The command result index picks which one was pressed and is
                ' mapped in the Select Case below.
                .CustomButtons = {"Button 1", "Button 2"}
                ' The details area starts expanded and shows the localized expanded info.
                .ExpandedByDefault = True
                .ExpandedInfo = dialogInfo
                ' The view model is passed as callback data.
                .CallbackData = VM_CSVFeatures
            End With
            Dim IsShowFunktionsmassDialog As Boolean = CSVFeaturesPresenter.VM_CSVSettings.IsZeigeRMEASDialog
            ' Show returns only after the dialog is closed, so the result is known before anything
            ' else happens.
            Dim result As TaskDialogInterop.TaskDialogResult = TaskDialogInterop.TaskDialog.Show(opt)
            ' A result of 0 enables writing the RMEAS features and 1 disables it. Any other value
            ' leaves IsWriteRMEASFeatures as it was.
            Select Case result.CommandButtonResult
                Case 0
                    VM_CSVFeatures.IsWriteRMEASFeatures = True
                Case 1
                    VM_CSVFeatures.IsWriteRMEASFeatures = False

            End Select

            ' This loop runs whatever the user chose, so every listed feature gets
            ' IsMarkedForWriteIt and a warning entry.
            For Each VM_FeatureAndOperation In VM_CSVFeatures.VM_RMEASFeatureNotAtAllInList
                VM_FeatureAndOperation.IsMarkedForWriteIt = True
                ' DirectCast throws if the item is not a ClsCSVFeature. The Catch then ends the
                ' loop, and the entries added before it stay.
                Dim CSVFeature = DirectCast(VM_FeatureAndOperation.ICSVFeatureItem, ClsCSVFeature)
                ' The warning carries the CSV feature name, its line number and file name, and the
                ' missing reference from GetTELRILIN_MEASURE_REF.
                Dim MyMessage As New clsErrorWarningMessage(CSVFeature.CSVFeatureName, CSVFeature.LineNumberInCSVFile, $"RMEAS Referenz nicht in CSV Liste {CSVFeature.GetTELRILIN_MEASURE_REF()}", ENUM_ERROR_WARNING_TYPE.Warning, CSVFeature.CSVFileName, "")
                Dim VM_ErrorWarningMessage As New ViewModel_ErrorWarningMessage(MyMessage, CSVFeature, VM_CSVFeatures)
                ' Added to the shared Errors collection, where it appears with the other messages.
                CSVFeaturesPresenter.VM_ErrorWarningMessages.Errors.Add(VM_ErrorWarningMessage)
            Next

        Catch ex As Exception
            ' Errors are shown to the user, not rethrown, so the caller continues.
            s_dialogService.ShowError(ex.Message, func)
        End Try
    End Sub

    ' Public Method to set dialog services
    Public Shared Sub SetDialogService(dialogService As IUserDialogService)
        ' ThrowIfNull keeps the shared field from ever being null. The new service applies to
        ' every instance from the next call on.
        ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
        s_dialogService = dialogService
    End Sub

    Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
        ' Same rule: a null service is rejected before the shared field changes.
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localizationService = localizationService
    End Sub

    Public Shared Sub SetWindowService(windowService As IWindowService)
        ' The new window service applies to every instance from the next call on.
        ArgumentNullException.ThrowIfNull(windowService, NameOf(windowService))
        s_windowService = windowService
    End Sub

    Public Shared Sub SetShellWindowService(shellWindowService As IShellWindowService)
        ' The new shell service applies to every instance from the next call on.
        ArgumentNullException.ThrowIfNull(shellWindowService, NameOf(shellWindowService))
        s_shellWindowService = shellWindowService
    End Sub

    Public Shared Sub SetUIDispatcherService(uiDispatcherService As IUIDispatcherService)
        ' Affects the dispatcher hops of every instance, including batches not yet started in a
        ' running verification.
        ArgumentNullException.ThrowIfNull(uiDispatcherService, NameOf(uiDispatcherService))
        s_uiDispatcherService = uiDispatcherService
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Set True when VerifyAll_FromTaskAsync starts. Failed PCD initialisation, cancellation and
    ''' errors set it False. Read it only after the returned task has completed.
    ''' </summary>
    Public Property IsOk As Boolean
#End Region

#Region "Properties and Private"
    ''' <summary>
    ''' Taken from CSVFeaturesPresenter when each run starts and used for the cursor.
    ''' </summary>
    Private MainWindowPresenter As ViewModel_MainWindow
    ''' <summary>
    ''' Taken from CSVFeaturesPresenter when each run starts. It gives the file views, the PCD view
    ''' timer and, when the class creates its own cancellation source, receives that source.
    ''' </summary>
    Private WorkspacePresenter As ViewModel_Workspace
    Private ReadOnly i_WrappedCommands As ClsCommandsWrapper
    ''' <summary>
    ''' Taken from the main window presenter when each run starts, and written by the progress
    ''' callback and by cleanup.
    ''' </summary>
    Private StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    ''' <summary>
    ''' Passed to WritePCDCommands.InitializePCD at the start of every run and used afterwards to
    ''' show and size the application.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    ''' <summary>
    ''' Used by the flip checker, the partial-write check, the iterative alignment check and
    ''' Verify_All.
    ''' </summary>
    Private i_Cmds As PCDLRN.Commands

    ''' <summary>
    ''' Copied from the caller's IsTurnOnVisibility and read in the Finally block of
    ''' PerformPostProcessing.
    ''' </summary>
    Private IsTurnOnVisibilityWhenFinished As Boolean
    ''' <summary>
    ''' The list to verify for the current run, replaced on each call to VerifyAll_FromTaskAsync.
    ''' </summary>
    Private i_VM_FeatureAndOperationListToVerify As List(Of CSVToPCDConverter_NS.ViewModel.ViewModel_FeatureAndOperation)
    ''' <summary>
    ''' Start time of the run, used for the duration traced in PerformPostProcessing.
    ''' </summary>
    Private DateTimeBefore As Date
#End Region
    ''' <summary>
    ''' A public field that points to the task dialog by default. Callers can swap in another
    ''' handler with the same ByRef signature.
    ''' </summary>
    Public DelegateMissingFeatureOnORPCommand As FeatureMissingOnOPRDelegate = AddressOf FeatureMissingOnOPRTaskDialog

    Public Delegate Sub FeatureMissingOnOPRDelegate(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)

    ''' <summary>
    ''' Read from CSVFeaturesPresenter each time, so it follows the current presenter and is Nothing
    ''' when VM_PCD is.
    ''' </summary>
    Private ReadOnly Property PCDConnectPresenter As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
        Get
            Return CSVFeaturesPresenter.VM_PCD
        End Get
    End Property

    ''' <summary>
    ''' Set by the constructor and set again on every VerifyAll_FromTaskAsync call.
    ''' </summary>
    Private CSVFeaturesPresenter As ViewModel_CSVFeatures

    ''' <summary>
    ''' Prefix for the func strings used in traces and dialog titles.
    ''' </summary>
    Private Const ConstClassName As String = "ClsVerifyAll"

    ' Cache for fast feature lookups during verification
    Private FeaturesWithStatusAlignmentViewById As Dictionary(Of String, ViewModel_FeatureAndOperation)
    ''' <summary>
    ''' The ID caches are rebuilt for every run by BuildVerificationCaches and read only by Steps 2
    ''' and 3.
    ''' </summary>
    Private AlignmentFeatureIdSet As HashSet(Of String)          ' Cache for alignment feature IDs
    Private EinstellpunktIdSet As HashSet(Of String)             ' Cache for Einstellpunkt feature IDs

    ''' <summary>
    ''' A new instance is created on each run after PCD initialisation, so it always uses that run's
    ''' command collection.
    ''' </summary>
    Private VerifyIfFeatureIsFipped As ClsVerifyIfIsFlipped
    ''' <summary>
    ''' Built once in the constructor from the presenter given there. Every run initialises PCD
    ''' through it.
    ''' </summary>
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands

    ''' <summary>
    ''' Errors are shown instead of thrown, so the object always exists, even when WritePCDCommands
    ''' could not be created.
    ''' </summary>
    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim func As String = $"{ConstClassName} - Sub New()"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, func)
        End Try
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Either a new source or one linked to the caller's token. It is disposed and set to Nothing
    ''' when VerifyAll_FromTaskAsync finishes.
    ''' </summary>
    Private _cancellationTokenSource As System.Threading.CancellationTokenSource

    ''' <summary>
    ''' Lets callers cancel a running verification. After the run has finished it returns Nothing.
    ''' </summary>
    Public ReadOnly Property CurrentCancellationTokenSource As System.Threading.CancellationTokenSource
        Get
            Return _cancellationTokenSource
        End Get
    End Property

    ''' <summary>
    ''' Starts as Initial and is overwritten on every run. Its backing field _Operation is what
    ''' post-processing and Verify_All receive.
    ''' </summary>
    Public Property Operation As Common.CommonEnumerations.ENUM_OPERATION = ENUM_OPERATION.Initial
#End Region
    ''' <summary>
    ''' Does the actual work off the UI thread: PCD set-up, batched per-feature checks on the
    ''' dispatcher, the performance summary, Verify_All, and post-processing. Cancellation is
    ''' checked between every stage. It is rethrown after IsOk is set False and a summary is traced,
    ''' and other errors are rethrown too.
    ''' </summary>
    Private Async Function PerformVerifyOperationsAsync(ByVal progress As IProgress(Of ClsStatusBarInfo), ByVal cancellationToken As CancellationToken) As Task
        Dim func As String = $"{ConstClassName} - {NameOf(PerformVerifyOperationsAsync)}()"
        Dim processedCount As Integer = 0
        Dim totalCount As Integer = 0
        Dim perfSummary As New PerformanceTiming()
        Try
            ' Lets a run that was cancelled before it started end before PCD is touched.
            cancellationToken.ThrowIfCancellationRequested()

            ' If initialisation fails, the status bar is reset and IsOk is False. The method
            ' returns without the checks or post-processing, and without throwing.
            If Not WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then
                progress.Report(New ClsStatusBarInfo With {.Value = 0, .Text = s_localizationService.GetString("Activity_Ready"), .Message = "PCD initialization failed"})
                IsOk = False
                Return
            End If

            If i_PCD IsNot Nothing Then
                ' Maximising, hiding and reading PartPrograms happen on the UI dispatcher. The PCD
                ' window is hidden only when the setting says so.
                Await s_uiDispatcherService.InvokeAsync(Sub()
                                                            i_PCD.Maximize()
                                                            If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then
                                                                i_PCD.Visible = False
                                                            End If

                                                            ' The attach-PP view model is created only once,
                                                            ' when none is attached yet and PartPrograms exists.
                                                            If CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Count = 0 Then
                                                                If i_PCD.PartPrograms IsNot Nothing Then
                                                                    CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs = New ViewModel_AttachPPs(i_PCD.PartPrograms)
                                                                End If
                                                            End If
                                                        End Sub)
            End If

            ' Must exist before the first batch, because VerifyFeature calls it in Step 5.
            VerifyIfFeatureIsFipped = New ClsVerifyIfIsFlipped(CSVFeaturesPresenter, i_Cmds)

            Dim listToVerify = i_VM_FeatureAndOperationListToVerify
            ' An empty or missing list counts as success. It skips the caches, the summary,
            ' Verify_All and PerformPostProcessing.
            If listToVerify Is Nothing OrElse listToVerify.Count = 0 Then
                IsOk = True
                Return
            End If

            ' Shows 0% and "0 of N" before the first batch ends.
            progress.Report(New ClsStatusBarInfo With {.Value = 0, .Text = s_localizationService.GetString("Activity_VerifyIfFeatureVectorIsFlipped"), .Message = $"0 of {listToVerify.Count}"})

            ' Build caches for O(1) lookups during verification
            BuildVerificationCaches(listToVerify)

            ' Set before the loop so that a cancellation can report how many features were
            ' finished.
            processedCount = 0
            totalCount = listToVerify.Count

            ' Runs once per run, before any feature is checked.
            ClsVerify.VerifyIsIterativeWKSAlignmentLoopPresent(CSVFeaturesPresenter, i_Cmds)

            Dim batchStart As Integer = 0

            ' Process in batches for responsive UI (Range() copies only the slice, not the whole list)
            While batchStart < totalCount
                cancellationToken.ThrowIfCancellationRequested()
                ' At most 20 features per batch. For example, 45 features give batches of 20, 20
                ' and 5, starting at indexes 0, 20 and 40.
                Dim batchCount As Integer = Math.Min(20, totalCount - batchStart)
                Dim currentBatch = listToVerify.GetRange(batchStart, batchCount)
                ' Advanced before the batch runs, so the error message below rebuilds the start
                ' index as batchStart minus batchCount.
                batchStart += batchCount

                Try
                    ' Process batch on the UI dispatcher and collect the timings in a list
                    Dim perfResults As New List(Of PerformanceTiming)
                    ' Each batch is a single Background-priority dispatcher call, so input and
                    ' rendering get a turn between batches. The timings are collected in a local
                    ' list so they can be summed after the call returns.
                    Await s_uiDispatcherService.InvokeAsync(Sub()
                                                                For Each featureVM In currentBatch
                                                                    ' Checked before every feature. Stopping part-way
                                                                    ' through is followed by the throw after
                                                                    ' InvokeAsync, so the partial batch is neither
                                                                    ' summed nor counted.
                                                                    If cancellationToken.IsCancellationRequested Then
                                                                        CancelDiag.ClsCancelDiagnostics.Mark("VerifyAll: detected inside For Each (batch loop)")
                                                                        Exit For
                                                                    End If
                                                                    ' A Nothing result, which only happens for a null
                                                                    ' item, is not added to the list, but the batch
                                                                    ' still counts it as processed.
                                                                    Dim timing = VerifyFeature(featureVM)
                                                                    If timing IsNot Nothing Then
                                                                        perfResults.Add(timing)
                                                                    End If
                                                                Next
                                                            End Sub, UIDispatcherPriority.Background, cancellationToken)
                    ' Accumulate performance metrics from the results list
                    cancellationToken.ThrowIfCancellationRequested()

                    ' Every field, including the wrapper count, is added to the run totals field
                    ' by field.
                    For Each timing In perfResults
                        perfSummary.Step1_Reset += timing.Step1_Reset
                        perfSummary.Step2_AlignmentStatus += timing.Step2_AlignmentStatus
                        perfSummary.Step3_EinstellpunktStatus += timing.Step3_EinstellpunktStatus
                        perfSummary.Step4_OperationCheck += timing.Step4_OperationCheck
                        perfSummary.Step5a_VerifyIfFlipped += timing.Step5a_VerifyIfFlipped
                        perfSummary.Step5a_Sub1_GetCSVFeatureWriteMode += timing.Step5a_Sub1_GetCSVFeatureWriteMode
                        perfSummary.Step5a_Sub2_IsWrittenFlipped += timing.Step5a_Sub2_IsWrittenFlipped
                        perfSummary.Step5a_Sub3_ResetStatus += timing.Step5a_Sub3_ResetStatus
                        perfSummary.Step5a_Sub2_Detail1_FindFeatureInPPs += timing.Step5a_Sub2_Detail1_FindFeatureInPPs
                        perfSummary.Step5a_Sub2_Detail2_CreateInitialWrapper += timing.Step5a_Sub2_Detail2_CreateInitialWrapper
                        perfSummary.Step5a_Sub2_Detail3_WrapperReuse += timing.Step5a_Sub2_Detail3_WrapperReuse
                        perfSummary.Step5a_Sub2_Detail4_FindByUniqueID += timing.Step5a_Sub2_Detail4_FindByUniqueID
                        perfSummary.Step5a_Sub2_Detail5_CSVPreparation += timing.Step5a_Sub2_Detail5_CSVPreparation
                        perfSummary.Step5a_Sub2_Detail6_VectorCalculation += timing.Step5a_Sub2_Detail6_VectorCalculation
                        perfSummary.Step5a_Sub2_Detail7_VerifyIfVectorIsFlipped += timing.Step5a_Sub2_Detail7_VerifyIfVectorIsFlipped
                        perfSummary.Step5a_Sub2_WrapperCount += timing.Step5a_Sub2_WrapperCount
                        ' Neu verifzierte Sub-Details
                        perfSummary.Step5a_Sub2_Detail2a_UidPCDCmd += timing.Step5a_Sub2_Detail2a_UidPCDCmd
                        perfSummary.Step5a_Sub2_Detail2b_IndexInPP += timing.Step5a_Sub2_Detail2b_IndexInPP
                        perfSummary.Step5a_Sub2_Detail2c_UpdateIsPresentStatus += timing.Step5a_Sub2_Detail2c_UpdateIsPresentStatus
                        perfSummary.Step5a_Sub2_Detail2d_VWFeature += timing.Step5a_Sub2_Detail2d_VWFeature
                        perfSummary.Step5a_Sub2_Detail6a_CheckPOComment += timing.Step5a_Sub2_Detail6a_CheckPOComment
                        perfSummary.Step5a_Sub2_Detail6b_ReadTheoVector += timing.Step5a_Sub2_Detail6b_ReadTheoVector
                        perfSummary.Step5a_Sub2_Detail7a_VerifyFlip += timing.Step5a_Sub2_Detail7a_VerifyFlip
                        perfSummary.Step5a_Sub2_Detail7b_FindIsFlippedLabel += timing.Step5a_Sub2_Detail7b_FindIsFlippedLabel
                        perfSummary.Step5b_VerifyPartially += timing.Step5b_VerifyPartially
                        perfSummary.Step5c_Normteil += timing.Step5c_Normteil
                        perfSummary.Total += timing.Total
                    Next

                    ' Update progress after batch
                    processedCount += currentBatch.Count
                    ' Rounded by CInt. For example, 40 of 45 is 88.9, which reports 89.
                    Dim percentComplete As Integer = CInt((processedCount / totalCount) * 100)
                    progress.Report(New ClsStatusBarInfo With {
                        .Value = percentComplete,
                        .Text = s_localizationService.GetString("Activity_VerifyIfFeatureVectorIsFlipped"),
                        .Message = $"{processedCount} {s_localizationService.GetString("Activity_Of")} {totalCount}"
                    })
                Catch ex As System.OperationCanceledException
                    ' Traces a cancelled summary, sets IsOk False and rethrows, so the outer
                    ' handler and the caller also see the cancellation.
                    CancelDiag.ClsCancelDiagnostics.Mark("VerifyAll: caught OperationCanceledException (batch Catch)")

                    Trace.WriteLine($"PerformVerifyOperationsAsync cancelled")
                    TracePerfSummary(perfSummary, processedCount, totalCount, isCancelled:=True)
                    IsOk = False
                    Throw
                Catch ex As Exception
                    ' Other errors in a batch are only traced. The loop goes on with the next
                    ' batch and does not count the failed one.
                    Trace.WriteLine($"Error in batch at index {batchStart - batchCount}: {ex.Message}")
                End Try
            End While

            cancellationToken.ThrowIfCancellationRequested()

            ' Perform post-processing on UI thread safely
            Await s_uiDispatcherService.InvokeAsync(Sub() CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.UpdateAll_ListCollectionViews())

            cancellationToken.ThrowIfCancellationRequested()
            ' Sorts first by IndexInPP and then by IndexInList. The existing descriptions are
            ' cleared first, so a sort chosen earlier does not stay in front.
            Await s_uiDispatcherService.InvokeAsync(Sub()
                                                        Dim collView = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                                                        If collView IsNot Nothing Then
                                                            collView.SortDescriptions.Clear()
                                                            collView.SortDescriptions.Add(New System.ComponentModel.SortDescription("IndexInPP", System.ComponentModel.ListSortDirection.Ascending))
                                                            collView.SortDescriptions.Add(New System.ComponentModel.SortDescription("IndexInList", System.ComponentModel.ListSortDirection.Ascending))
                                                        End If
                                                    End Sub)

            ' Consolidated performance summary (completed successfully)
            TracePerfSummary(perfSummary, processedCount, totalCount, isCancelled:=False)

            cancellationToken.ThrowIfCancellationRequested()

            Trace.WriteLine($"{func} - Verify_All start")
            ' Runs without a dispatcher hop and gets the same progress reporter and token.
            If Not CSVFeaturesPresenter.CSVFeatures.Verify_All(i_Cmds, _Operation, progress, cancellationToken) Then IsOk = False
            Trace.WriteLine($"{func} - Verify_All done")

            cancellationToken.ThrowIfCancellationRequested()
            ' Reports 100% even when some batches failed, because the loop has finished.
            progress.Report(New ClsStatusBarInfo With {.Value = 100, .Text = s_localizationService.GetString("Activity_Ready")})

            cancellationToken.ThrowIfCancellationRequested()
            ' Post-processing shows dialogs and rebuilds views, so it runs wholly on the UI
            ' dispatcher.
            Await s_uiDispatcherService.InvokeAsync(Sub() PerformPostProcessing())

            ' Set only after every stage above has finished without an exception.
            IsOk = True
        Catch ex As System.OperationCanceledException
            ' Catches cancellation thrown anywhere in the method, traces the summary so far, sets
            ' IsOk False and rethrows.
            CancelDiag.ClsCancelDiagnostics.Mark("VerifyAll: caught OperationCanceledException (outer Catch in PerformVerifyOperationsAsync)")

            Trace.WriteLine($"PerformVerifyOperationsAsync cancelled")
            IsOk = False
            TracePerfSummary(perfSummary, processedCount, totalCount, isCancelled:=True)
            Throw
        Catch ex As Exception
            ' Other errors are traced and rethrown, so VerifyAll_FromTaskAsync shows them in a
            ' dialog.
            Trace.WriteLine($"Error in PerformVerifyOperationsAsync: {ex.Message}")
            IsOk = False
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Public entry point that stores the run's inputs, sets up cancellation and the status bar,
    ''' and runs the verification on a thread-pool task. It catches cancellation and errors itself,
    ''' so the caller reads IsOk instead of handling exceptions, and it always runs the UI cleanup
    ''' at the end.
    ''' </summary>
    Public Async Function VerifyAll_FromTaskAsync(ByVal _VM_CSVFeatures As ViewModel_CSVFeatures,
                                    ByVal _FeatureAndOperationViewList As List(Of ViewModel_FeatureAndOperation),
                                    ByVal Operation As Common.CommonEnumerations.ENUM_OPERATION,
                                    ByVal IsTurnOnVisibility As Boolean,
                                    Optional ByVal cancellationToken As CancellationToken = Nothing) As Task
        Dim func As String = $"{ConstClassName} - {NameOf(VerifyAll_FromTaskAsync)}"
        Try
            ' Timestamp when VerifyAll begins
            DateTimeBefore = DateTime.Now
            IsTurnOnVisibilityWhenFinished = IsTurnOnVisibility

            ' Assumed successful until a failure or cancellation sets it False.
            IsOk = True
            Trace.WriteLine($"{func}")

            ' Replaces the presenter given to the constructor, and the other presenters below are
            ' derived from it.
            CSVFeaturesPresenter = _VM_CSVFeatures

            WorkspacePresenter = CSVFeaturesPresenter.VM_AvalonWorkspace
            MainWindowPresenter = CSVFeaturesPresenter.VM_MainWindow
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar

            i_VM_FeatureAndOperationListToVerify = _FeatureAndOperationViewList

            Me.Operation = Operation

            ' A default token means no caller token. The method then owns a new source and gives
            ' it to the workspace for cancelling. Otherwise a linked source lets both the caller
            ' and the status bar cancel.
            If (cancellationToken = Nothing) Then
                _cancellationTokenSource = New System.Threading.CancellationTokenSource()
                cancellationToken = _cancellationTokenSource.Token
                WorkspacePresenter.CancellationTokenSource = _cancellationTokenSource
            Else
                _cancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                cancellationToken = _cancellationTokenSource.Token
            End If
            ' Switches to the wait cursor and a determinate 0–100 progress bar, and hands the
            ' token source to the status bar before work starts.
            Await s_uiDispatcherService.InvokeAsync(
                        Sub()
                            MainWindowPresenter.Cursor = Cursors.Wait
                            StatusBarPresenter.ProgressBar.IsIndeterminate = False
                            StatusBarPresenter.ProgressBar.Value = 0
                            StatusBarPresenter.ProgressBar.Maximum = 100
                            StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible
                            StatusBarPresenter.CancellationTokenSource = _cancellationTokenSource
                        End Sub)

            ' Create progress reporter for status bar
            Dim progress As New Progress(Of ClsStatusBarInfo)(
                Sub(progressInfo As ClsStatusBarInfo)
                    ' Each report is posted to the application dispatcher at Normal priority. A
                    ' null Message or Text leaves that status bar field unchanged.
                    System.Windows.Application.Current.Dispatcher.InvokeAsync(
                        Sub()
                            StatusBarPresenter.ProgressBar.Value = progressInfo.Value
                            If progressInfo.Message IsNot Nothing Then
                                StatusBarPresenter.Progress.Text = progressInfo.Message
                            End If
                            If progressInfo.Text IsNot Nothing Then
                                StatusBarPresenter.Hauptaktivität.Text = progressInfo.Text
                            End If
                        End Sub, System.Windows.Threading.DispatcherPriority.Normal)
                End Sub)

            ' Runs the work on the thread pool. A token that is already cancelled stops the task
            ' before it starts. The lambda traces a cancellation and rethrows it.
            Await Task.Run(Async Function()
                               Try
                                   Await PerformVerifyOperationsAsync(progress, cancellationToken)
                               Catch ex As OperationCanceledException
                                   CancelDiag.ClsCancelDiagnostics.Mark("VerifyAll: Task.Run lambda caught OperationCanceledException")
                                   Trace.WriteLine("Verify operation cancelled by user")
                                   Throw
                               End Try
                           End Function, cancellationToken)


        Catch ex As OperationCanceledException
            ' Cancellation is expected here: it is traced and IsOk set False, with no error
            ' dialog.
            CancelDiag.ClsCancelDiagnostics.Mark("VerifyAll_FromTaskAsync: caught OperationCanceledException")

            Trace.WriteLine("Operation cancelled")
            IsOk = False
        Catch ex As Exception
            ' Any other exception is shown to the user and IsOk is set False.
            s_dialogService.ShowError(ex.Message, func)
            IsOk = False
        End Try

        ' Cleanup runs after every outcome, and its errors are swallowed so they cannot replace
        ' the real result.
        Try
            Await s_uiDispatcherService.InvokeAsync(
                        Sub()
                            MainWindowPresenter.Cursor = Cursors.Arrow
                            StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
                            StatusBarPresenter.Hauptaktivität.Text = s_localizationService.GetString("Activity_Ready")
                            ' Clear the CancellationTokenSource reference to allow garbage collection
                            StatusBarPresenter.CancellationTokenSource = Nothing
                            ' The PCD window is made visible whenever a PCD presenter exists.
                            If PCDConnectPresenter IsNot Nothing Then PCDConnectPresenter.IsPCDVisible = True
                        End Sub)
        Catch
        End Try
        ' Disposed only after the status bar reference was cleared, so
        ' CurrentCancellationTokenSource returns Nothing from here on.
        _cancellationTokenSource?.Dispose()
        _cancellationTokenSource = Nothing
        ' Marks the end of the run for the cancellation diagnostics, after all other cleanup is
        ' done.
        CancelDiag.ClsCancelDiagnostics.Stop("VerifyAll_FromTaskAsync cleanup finished")
    End Function
End Class
