Option Compare Text

Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.BasisKlassen
Imports Common.BasisKlassen.DateHelper
Imports Common.CommonEnumerations
Imports Common.PCDConnect.PCDConnect
Imports Common.PCDmis.ProbeData
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.Resources
Imports PCDLRN
Imports Result = System.ComponentModel.DoWorkEventArgs
Imports Cursors = System.Windows.Input.Cursors
Imports Application = System.Windows.Application
Imports MultiThreading = Common.PCDWrapper.ClsCommandsWrapper

Namespace ViewModel

  Public Class ClsChangeManagerCompare

    ''' <summary>
    ''' Prefix of every error-dialog title and timing key built into M, so PrintTimingStatistics can
    ''' rebuild the exact key of the total timing written by ChangeManagerCompareAsync.
    ''' </summary>
    Private Const ConstClassName As String = "ClsChangeManagerCompare"
    ''' <summary>
    ''' Shared view model holding the compare list, update candidates, settings and localization;
    ''' set once in the constructor and read from all compare threads.
    ''' </summary>
    Public CSVFeaturesPresenter As ViewModel_CSVFeatures
    ''' <summary>
    ''' Created anew at the start of each ChangeManagerCompareAsync run, before DoWorkAsync, so
    ''' every Compare_* method that delegates value checks to it depends on that run having begun.
    ''' </summary>
    Private CompareModule As ClsCompareModule
    ''' <summary>
    ''' Used here to obtain the PCD application, part program and command collection, which
    ''' InitializePCD fills through its ByRef arguments.
    ''' </summary>
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands
    Private SleepRatio As Integer
    ''' <summary>
    ''' Collects per-step timings: AddTiming is called from the parallel compare paths and
    ''' AddWallClockTiming from the serial steps; IsEnabled gates all per-item stopwatches.
    ''' </summary>
    Public ReadOnly MeasurePreformance As New Common.BasisKlassen.MeasurePreformance.ClsMeasurePreformance
    ''' <summary>
    ''' Guards MarkedUpdateCandidates, UpdateCandidates, UpdateCandidatesVWMP, PPInfo.IVWFeatures
    ''' and AllCSVFeaturesAndOperationsInExecutionOrder while items are compared in parallel. Per-item
    ''' state is written without it, so it only works while each item appears once in the list.
    ''' </summary>
    Private ReadOnly _parallelCompareLock As New Object
    ''' <summary>
    ''' Number of items finished in the current parallel run; raised only through
    ''' Interlocked.Increment, so each finishing item gets its own count.
    ''' </summary>
    Private _progressCount As Integer = 0
    Private _progressTotal As Integer = 0
    ''' <summary>
    ''' Elapsed milliseconds of the last progress post to the UI; starting at -200 lets the first
    ''' finished item pass the 200 ms gap check at once, since 0 - (-200) = 200.
    ''' </summary>
    Private _lastProgressReportMs As Long = -200
    ''' <summary>
    ''' One line per finished item, filled concurrently by the worker threads and drained into the
    ''' log file after the run.
    ''' </summary>
    Private _progressLog As New ConcurrentQueue(Of String)
    ''' <summary>
    ''' Restarted in DoWorkAsync before each run and stopped after the parallel loop; supplies the
    ''' timestamps for throttling and for the log.
    ''' </summary>
    Private _progressSw As New System.Diagnostics.Stopwatch
    ''' <summary>
    ''' Reused to time each serial step of ChangeManagerCompareAsync with Restart/Stop pairs;
    ''' created stopped in the constructor so it is never Nothing.
    ''' </summary>
    Private sw As Stopwatch
    ''' <summary>
    ''' Times the whole ChangeManagerCompareAsync run; its value is stored under the GESAMT key that
    ''' PrintTimingStatistics uses as the 100 percent base.
    ''' </summary>
    Private swTotal As Stopwatch
    ''' <summary>
    ''' Set at the start of DoWorkAsync; UpdateProgressOnUIThread shows the time since this moment
    ''' in the status bar.
    ''' </summary>
    Private DateAtStart As DateTime
    ''' <summary>
    ''' Created for each run and handed to the status bar so the UI can cancel; its token flows into
    ''' wrapped-command creation, Task.Run and Parallel.ForEach, and it is disposed in the Finally
    ''' of ChangeManagerCompareAsync.
    ''' </summary>
    Private i_CancellationTokenSource As CancellationTokenSource
    Private i_AsyncWorker As BackgroundWorker
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_Workspace As ViewModel_Workspace
    Private i_VM_FeatAndOPRs As ViewModel_FeaturesAndOperationsInExecutionOrder
    Private StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Private i_VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
    Private i_IsNebenRPS As Boolean = False
    ''' <summary>
    ''' The PCD application, part program and command collection are filled by InitializePCD;
    ''' afterwards the program and commands are replaced by their wrapper objects.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private i_Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
    ''' <summary>
    ''' When True, only rows marked for writing are compared and the PP data and marked candidates
    ''' of the previous run are kept; DoWorkAsync forces it to False after a detected part-program
    ''' change.
    ''' </summary>
    Private i_IsVerifyOnlyMarked As Boolean = False
    ''' <summary>
    ''' Set only by the three-argument overload; when True, CompleteWorkAsync runs
    ''' ChangeManagerUpdate_Async after the compare.
    ''' </summary>
    Private i_IsReImportOfPartProgramRequested As Boolean
    Private ReadOnly DeletionCandidates As List(Of ViewModel_FeatureAndOperation)
    ''' <summary>
    ''' Upper limit for CalculateOptimalThreadCount when above zero; overwritten from the
    ''' application resource NumberOfThreads, with 32 when that resource is absent.
    ''' </summary>
    Private NumThreads As Integer = 32
    ''' <summary>
    ''' Read from the application resource IsMultiThreadingEnabled, False when absent; False makes
    ''' both CalculateOptimalThreadCount and DoWorkAsync fall back to one thread.
    ''' </summary>
    Private IsMultiThreadingEnabled As Boolean
    ''' <summary>
    ''' Status record shared by the compare paths; replaced with a maximum of 100 at the start of
    ''' each compare so percentages map straight onto the bar.
    ''' </summary>
    Private StatusBarInfo As ClsStatusBarInfo
    ''' <summary>
    ''' Threads started by CompareSelectedFeaturesFromMultipleThreads; all of them are joined before
    ''' that method returns.
    ''' </summary>
    Private ThreadsList As List(Of System.Threading.Thread)
    ''' <summary>
    ''' Count of processed items shared by the threads of
    ''' CompareSelectedFeaturesFromMultipleThreads, raised with Interlocked.Increment; the parallel
    ''' path sets it to the total once the loop ends.
    ''' </summary>
    Private iCount As Integer
    Private UpdateIntervalValue As Integer
    ''' <summary>
    ''' One index range per thread, built by ClsReadArea.CreateReadAreas and read by
    ''' ThreadWorkCompare.
    ''' </summary>
    Private ReadAreas As List(Of ClsReadArea)

    ''' <summary>
    ''' Windows multimedia call that raises the system timer resolution; each timeBeginPeriod call
    ''' has to be matched by a timeEndPeriod call with the same period.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="timeBeginPeriod")>
    Private Shared Function TimeBeginPeriod(ByVal uPeriod As UInteger) As Integer : End Function

    ''' <summary>
    ''' Counterpart of TimeBeginPeriod that restores the timer resolution for the same period value.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="timeEndPeriod")>
    Private Shared Function TimeEndPeriod(ByVal uPeriod As UInteger) As Integer : End Function


    ''' <summary>
    ''' Runs on the UI thread, either through the Progress(Of T) created in
    ''' ChangeManagerCompareAsync or through Dispatcher.BeginInvoke, and copies the message, elapsed
    ''' time and bar value into the status bar. Input without StatusBarInfo is ignored, and any
    ''' exception is only traced so a progress glitch never ends the compare.
    ''' </summary>
    Private Sub UpdateProgressOnUIThread(progressInfo As ClsCompareProgressInfo)
      Try
        If progressInfo Is Nothing OrElse progressInfo.StatusBarInfo Is Nothing Then Return

        Dim elapsed As TimeSpan = DateTime.Now - DateAtStart
        ' Built from the Hours, Minutes and Seconds parts, so 1 h 2 min 5 s shows as "01:02:05";
        ' whole days are not part of the text.
        Dim strTimeDiff = elapsed.Hours.ToString.PadLeft(2, CChar("0")) & ":" & elapsed.Minutes.ToString.PadLeft(2, CChar("0")) & ":" & elapsed.Seconds.ToString.PadLeft(2, CChar("0"))
        StatusBarPresenter.Hauptaktivität.Text = progressInfo.StatusBarInfo.Message
        StatusBarPresenter.Progress.Visibility = Visibility.Visible
        StatusBarPresenter.Progress.Text = strTimeDiff

        With StatusBarPresenter.ProgressBar
          .IsIndeterminate = False
          .Visibility = Visibility.Visible
          .Maximum = progressInfo.StatusBarInfo.PGBMaximum
          ' Values above 480000 have 480000 subtracted before display, so 480050 shows as 50;
          ' values up to 480000 are shown as they are.
          If progressInfo.ProgressPercentage > 480000 Then
            .Value = (progressInfo.ProgressPercentage - 480000)
          Else
            .Value = (progressInfo.ProgressPercentage)
          End If

        End With
      Catch ex As Exception
        Trace.WriteLine($"UpdateProgressOnUIThread Error: {ex.Message}")
      End Try
    End Sub

    ''' <summary>
    ''' Runs on the pool thread started by DoWorkAsync. It first switches notifications off and
    ''' computes the _NOCM flags one item at a time, then compares all items in a Parallel.ForEach
    ''' with throttled progress. In Finally it reports 100 percent and switches notifications back
    ''' on, and afterwards it writes the progress log. Cancellation is rethrown to the caller; any
    ''' other exception ends in an error dialog and the method returns normally.
    ''' </summary>
    Private Sub CompareSelectedFeaturesWithProgress(
      progress As IProgress(Of ClsCompareProgressInfo),
      OptimalThreadCount As Integer,
      cancellationToken As CancellationToken
      )

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(CompareSelectedFeaturesWithProgress)}"

      Try
        Dim startedAt As DateTime = Now
        ' A fresh record with maximum 100 matches ProgressPercentage values in the 0..100 range
        ' reported below.
        StatusBarInfo = New ClsStatusBarInfo With {.PGBMaximum = 100}
        iCount = 0

        Trace.WriteLine($"{Environment.NewLine}-------------------------------------------------------------------{Environment.NewLine}{NameOf(CompareSelectedFeaturesWithProgress)} – {OptimalThreadCount} Thread(s)")

        ' Capture the features collection reference on the main thread
        Dim featuresToProcess = CSVFeaturesPresenter.CompareOptimizedFeatAndOprPresenterList
        ' Captured once as the percentage denominator; with zero items the loop body never runs,
        ' so the cnt / total division below is never reached.
        Dim totalItems = featuresToProcess.Count

        ' Initialize progress counters
        _progressTotal = totalItems : _progressCount = 0
        ' With a degree of 1 the body runs one item at a time; the token makes Parallel.ForEach
        ' throw OperationCanceledException after cancellation, which the outer handler rethrows.
        Dim parallelOptions As New ParallelOptions With {
            .MaxDegreeOfParallelism = OptimalThreadCount,
            .CancellationToken = cancellationToken
        }

        ' ✅ Unterdrücke live Observer-Updates während paralleler Verarbeitung
        ' (Collection-Aktualisierung passiert danach im ChangeManagerCompareAsync)
        For Each oFeatOpr In featuresToProcess
          ' Every item switched off here is switched on again in the Finally after the loop, so
          ' the rows come back to life even when the loop fails or is cancelled.
          oFeatOpr.SuppressNotifications = True
          Dim oCsv = TryCast(oFeatOpr.VM, ViewModel_CSVFeature)
          If oCsv IsNot Nothing Then oCsv.SuppressNotifications = True
        Next

        ' ✅ Pre-Parallel: Alle _NOCM-Lookups sequenziell auf Main-Thread
        ' → ClsCommandWrapper ist NICHT thread-safe, daher VOR Parallelisierung
        If i_Cmds IsNot Nothing Then
          For Each oFeatOpr In featuresToProcess
            Try
              ' An item counts as skipped when a command named by its ID plus "_NOCM" exists, e.g.
              ' "HOLE1_NOCM" for item "HOLE1"; any exception from the lookup counts as not
              ' skipped.
              oFeatOpr.IsSkippedForChangeManagement = (i_Cmds.Item($"{oFeatOpr.ID}_NOCM") IsNot Nothing)
            Catch
              oFeatOpr.IsSkippedForChangeManagement = False
            End Try
          Next
        End If

        Try
          Parallel.ForEach(featuresToProcess, parallelOptions,
            Sub(FeatOrOprPresenter)
              ' CompareOneFeaturePresenter catches and reports its own exceptions, so a failing
              ' item does not stop the loop for the others.
              CompareOneFeaturePresenter(featuresToProcess, i_Cmds, FeatOrOprPresenter)
              ' ✅ FIX 1b: Atomares Increment von _progressCount (fixes Race Condition) + Logging
              Dim currentCount = Interlocked.Increment(_progressCount)
              _progressLog.Enqueue($"ITEM  t={_progressSw.ElapsedMilliseconds,6}ms  count={currentCount}/{totalItems}")

              ' ✅ Throttle UI updates auf ~200ms Intervall mit CAS (Compare-And-Swap)
              ' (verhindert Event-Flood, LOH Fragmentierung, und Progress.Report Flood)
              Dim elapsedMs = _progressSw.ElapsedMilliseconds
              Dim lastMs = Interlocked.Read(_lastProgressReportMs)
              ' At most one UI post per 200 ms: with the last post at 1000 ms, a thread at 1150 ms
              ' skips, and of two threads at 1210 ms and 1212 ms only the one whose
              ' CompareExchange still finds 1000 stored posts.
              If elapsedMs - lastMs >= 200 Then
                ' CAS: nur EINER der Threads wird die Exchange erfolgreich set − das ist unser Singleton-Updater
                If Interlocked.CompareExchange(_lastProgressReportMs, elapsedMs, lastMs) = lastMs Then
                  Dim cnt = currentCount
                  Dim total = totalItems

                  ' ✅ FIX 1: Status text wird im UI-Thread erstellt
                  Dim msg As String
                  ' Only the singular or plural localized word for thread differs between the two
                  ' texts.
                  If OptimalThreadCount = 1 Then
                    msg = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ComparingCSVListWithPPFor} {FeatOrOprPresenter.ID} {CSVFeaturesPresenter.Localize.Activity.Activity_Auf} {OptimalThreadCount} {CSVFeaturesPresenter.Localize.Activity.Activity_Thread}... ({cnt} {CSVFeaturesPresenter.Localize.Activity.Activity_Of} {total})"
                  Else
                    msg = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ComparingCSVListWithPPFor} {FeatOrOprPresenter.ID} {CSVFeaturesPresenter.Localize.Activity.Activity_Auf} {OptimalThreadCount} {CSVFeaturesPresenter.Localize.Activity.Activity_Threads}... ({cnt} {CSVFeaturesPresenter.Localize.Activity.Activity_Of} {total})"
                  End If
                  ' BeginInvoke queues the update without waiting, so the worker thread goes on
                  ' comparing; the percentage is rounded, e.g. 37 of 120 gives 30.83 and shows 31.
                  Application.Current.Dispatcher.BeginInvoke(
                    System.Windows.Threading.DispatcherPriority.Normal,
                    New Action(Sub()
                                 UpdateProgressOnUIThread(New ClsCompareProgressInfo With {
                                   .Message = msg,
                                   .ProgressPercentage = CInt(cnt / total * 100),
                                   .StatusBarInfo = New ClsStatusBarInfo With {.PGBMaximum = 100, .Message = msg}
                                 })
                               End Sub)
                  )
                End If
              End If
            End Sub
          )
        Finally
          ' ✅ FIX 4: Immer das Aufräumen sicherstellen, um CSVFeaturesPresenter-Konsistenz zu gewährleisten
          Dim messageText As String
          ' Runs after success, cancellation or failure, and always reports the full count and 100
          ' percent, so the bar ends at a finished state even after a cancel.
          If OptimalThreadCount = 1 Then
            messageText = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ComparingCSVListWithPPFor} {CSVFeaturesPresenter.Localize.Activity.Activity_Auf} {OptimalThreadCount} {CSVFeaturesPresenter.Localize.Activity.Activity_Thread}... ({totalItems} {CSVFeaturesPresenter.Localize.Activity.Activity_Of} {totalItems})"
          Else
            messageText = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ComparingCSVListWithPPFor} {CSVFeaturesPresenter.Localize.Activity.Activity_Auf} {OptimalThreadCount} {CSVFeaturesPresenter.Localize.Activity.Activity_Threads}... ({totalItems} {CSVFeaturesPresenter.Localize.Activity.Activity_Of} {totalItems})"
          End If
          StatusBarInfo.Message = messageText
          ' progress may be Nothing; only the shared StatusBarInfo message is updated then.
          If progress IsNot Nothing Then
            progress.Report(New ClsCompareProgressInfo With {
              .Message = messageText,
              .ProgressPercentage = 100,
              .StatusBarInfo = StatusBarInfo
            })
          End If

          ' Undoes the suppression set before the loop for every item.
          For Each oFeatOpr In featuresToProcess
            oFeatOpr.SuppressNotifications = False
            Dim oCsv = TryCast(oFeatOpr.VM, ViewModel_CSVFeature)
            If oCsv IsNot Nothing Then oCsv.SuppressNotifications = False
          Next

        End Try

        ' Reached only when the loop ended without an exception; a cancel or failure leaves this
        ' method through the outer handlers first.
        iCount = totalItems

        ' ✅ Stop timing
        _progressSw.Stop()

        Trace.WriteLine($"Main thread: Total time to process {NameOf(CompareSelectedFeaturesWithProgress)} from {OptimalThreadCount} threads = {GetFormattedTimeSpan(startedAt)}")

        ' ✅ Persist progress log to disk for post-mortem analysis
        Try
          ' The log lives in the user temp folder and is overwritten on every run; a header with
          ' item count, thread count and total time is followed by the queued lines in the order
          ' they were enqueued.
          Dim logPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "ChangeManagerProgress.log")
          Dim lines As New List(Of String) From {
            $"=== ChangeManager Progress Log === {DateTime.Now:yyyy-MM-dd HH:mm:ss}",
            $"    Items: {totalItems}  Threads: {OptimalThreadCount}  Total: {_progressSw.ElapsedMilliseconds}ms",
            String.Empty
          }
          Dim logEntry As String = Nothing
          ' Draining empties the queue, and DoWorkAsync replaces it before the next run as well.
          While _progressLog.TryDequeue(logEntry)
            lines.Add(logEntry)
          End While
          IO.File.WriteAllLines(logPath, lines)

          Trace.WriteLine($"[ProgressLog] → {logPath}")
        Catch
          ' Silently ignore file write errors
        End Try

      Catch ex As OperationCanceledException
        ' Rethrown so DoWorkAsync and ChangeManagerCompareAsync can record the cancelled timings
        ' and reset the UI.
        Trace.WriteLine($"{M} - Operation abgebrochen")
        Throw

      Catch ex As Exception

        ' Other failures end here in a dialog, so DoWorkAsync sees a normal return and
        ' CompleteWorkAsync still runs.
        PresenterServices.DialogService.ShowError(ex.Message, M)

      End Try
    End Sub

    ''' <summary>
    ''' Picks the degree of parallelism from CPU count, item count and NumThreads. With 16 CPUs and
    ''' 30 items: cpuBasedMax = Max(2, Min(8, 8)) = 8, itemBasedMax = Ceiling(Sqrt(30)) = 6, optimal
    ''' = Min(8, 6, 30) = 6, and NumThreads 32 leaves 6. With 4 CPUs and 100 items the CPU cap gives
    ''' 2. Returns 1 when multithreading is off, for 0 or 1 item, and on any error.
    ''' </summary>
    Private Function CalculateOptimalThreadCount(itemCount As Integer) As Integer
      Try
        ' Nutze Multithreading oder nicht
        If Not IsMultiThreadingEnabled OrElse itemCount <= 1 Then
          Return 1
        End If

        ' ✅ IMPROVED Optimization: Dynamisch basierend auf CPU-Kernen, nicht NumThreads
        Dim processorCount As Integer = Environment.ProcessorCount
        ' Half the CPUs, clamped to the range 2..8; e.g. 6 CPUs give 3 and 24 CPUs give 8.
        Dim cpuBasedMax As Integer = Math.Max(2, Math.Min(processorCount \ 2, 8))  ' 2-8 base on CPU count
        ' The square-root cap keeps small lists on few threads: 9 items allow 3 threads, 10 items
        ' allow 4.
        Dim itemBasedMax As Integer = Math.Max(1, CInt(Math.Ceiling(Math.Sqrt(itemCount))))
        Dim optimal As Integer = Math.Min(cpuBasedMax, Math.Min(itemBasedMax, itemCount))

        ' Stelle sicher, dass es mindestens 1 ist
        optimal = Math.Max(1, optimal)

        ' Wenn NumThreads explizit gesetzt ist, nutze maximal diesen Wert
        If NumThreads > 0 Then
          ' A NumThreads of zero or less sets no cap.
          optimal = Math.Min(optimal, NumThreads)
        End If

        Trace.WriteLine($"[THREADING] CPUs: {processorCount}, Items: {itemCount}, comCap: {cpuBasedMax}, √itemCount-Cap: {itemBasedMax}, NumThreads-Limit: {NumThreads} → Optimal: {optimal} threads")
        Return optimal
      Catch ex As Exception
        Trace.WriteLine($"Error calculating thread count: {ex.Message}")
        Return 1
      End Try
    End Function

    ''' <summary>
    ''' Turns each deletion candidate, a CSV feature or a CSV operation, into a row of the
    ''' execution-order list, shows it with the remove image and looks up its position in the part
    ''' program. Runs on the UI dispatcher from CompleteWorkAsync, after the candidates were
    ''' regrouped into operations. A failure ends the whole loop in one dialog.
    ''' </summary>
    Private Sub ProcessDeletionCandidates(DeletionCandidates As List(Of ICSVFeature))

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(ProcessDeletionCandidates)}"

      Try

        For Each CSVFeature In DeletionCandidates
          ' IndexOf returns the first match, so the third candidate gets position 3, and a
          ' reference listed twice gets the position of its first entry both times.
          Dim NewItemPosition As Integer = DeletionCandidates.IndexOf(CSVFeature) + 1
          Dim VM_FeatOrOPR As ViewModel_FeatureAndOperation = Nothing
          Dim type = CSVFeature.GetType
          ' The new row's index follows the rows already present; Count is read on each pass, so
          ' it includes rows added by earlier passes.
          Dim IndexInList As Integer = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Count + NewItemPosition

          ' The runtime type name selects the branch; any other candidate type creates no row and
          ' is skipped.
          Select Case type.Name
            Case NameOf(ClsCSVFeature)
              Dim CSVFeatureToAdd = TryCast(CSVFeature, ClsCSVFeature)
              If CSVFeatureToAdd IsNot Nothing Then
                VM_FeatOrOPR = New ViewModel_FeatureAndOperation(CSVFeatureToAdd, CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder, IndexInList, True) With {
                  .VM_FeatureToMap = New ViewModel_CSVFeature(CSVFeatureToAdd)
                }
              End If
            Case NameOf(CSV_OPR)
              Dim OPRToAdd = TryCast(CSVFeature, CSV_OPR)
              If OPRToAdd IsNot Nothing Then
                VM_FeatOrOPR = New ViewModel_FeatureAndOperation(OPRToAdd, CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder, IndexInList, True) With {
                  .VM_FeatureToMap = New ViewModel_CSVFeature(OPRToAdd.CSVFeature)
                }
              End If
          End Select


          If VM_FeatOrOPR IsNot Nothing Then
            ' A row is added only when no row with the same ID exists; SingleOrDefault throws if
            ' two rows already share that ID, which ends the loop in the dialog below.
            If CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.SingleOrDefault(Function(x) x.ID = VM_FeatOrOPR.ID) Is Nothing Then CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Add(VM_FeatOrOPR)
            VM_FeatOrOPR.ImageSource = New BitmapImage(GlobalImageSourceUriClass.remove)
            ' Deletion rows count as present in the part program, since they are commands there
            ' with no counterpart in the CSV list.
            VM_FeatOrOPR.IsAlreadyPresentInPP = True
            Dim WrappedCmds As List(Of ClsCommandWrapper) = CSVFeaturesPresenter.WrappedCommands.FeatureWithIDListWrapped
            If CSVFeaturesPresenter IsNot Nothing Then
              If CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                Dim ListOfVWFeature = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP
                ' The first PP entry with the candidate's ID decides IndexInPP: taken from the
                ' wrapped command's index in its command collection, otherwise from a new
                ' ClsCommandWrapper around the feature's PCD command; without a match IndexInPP
                ' keeps the value set by the constructor.
                For Each VW_FeatOrOPR In ListOfVWFeature
                  If String.Equals(VW_FeatOrOPR.ID, CSVFeature.ID) Then
                    ' String.Equals compares ordinally and case-sensitively here, unaffected by
                    ' Option Compare Text; SingleOrDefault throws when two wrapped commands share
                    ' the ID.
                    Dim WrappedCmd As ClsCommandWrapper = WrappedCmds.SingleOrDefault(Function(x) String.Equals(x.ID, VW_FeatOrOPR.ID))
                    If WrappedCmd IsNot Nothing Then
                      VM_FeatOrOPR.IndexInPP = WrappedCmd.Commands.IndexOf(WrappedCmd.Command)
                      Exit For
                    Else
                      Dim VwFeature = TryCast(VW_FeatOrOPR, Common.ProcessINSFile.ProcessINSFile.ClsVWFeature)
                      If VwFeature IsNot Nothing Then
                        Dim wrapper As New Common.PCDWrapper.ClsCommandWrapper(VwFeature.PCDCmd, Nothing)
                        VM_FeatOrOPR.IndexInPP = wrapper.IndexInPP
                        Exit For
                      End If
                    End If
                  End If
                Next
              End If
            End If
          End If
        Next

      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message, M)

      End Try

    End Sub

    ''' <summary>
    ''' Compares the list with plain threads instead of Parallel.ForEach: one Thread per read area,
    ''' each running ThreadWorkCompare over its range and reporting through the BackgroundWorker.
    ''' The calling thread blocks in Join until all threads end. Returns True only when no exception
    ''' occurred while starting or joining.
    ''' </summary>
    Public Function CompareSelectedFeaturesFromMultipleThreads(ByRef _AsyncWorker As BackgroundWorker, ByRef _DoWorkEventArgs As Result, _AnzThreads As Integer) As Boolean

      CompareSelectedFeaturesFromMultipleThreads = False

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(CompareSelectedFeaturesFromMultipleThreads)}"

      Try
        Dim StartedAt As DateTime = Now
        ' One percent of the list, at least 1: 250 items give CInt(2.5) = 2 because CInt rounds
        ' half to even, and 40 items give 0, which becomes 1.
        UpdateIntervalValue = CInt(CSVFeaturesPresenter.CompareOptimizedFeatAndOprPresenterList.Count / 100)
        UpdateIntervalValue = If(UpdateIntervalValue = 0, 1, UpdateIntervalValue)

        ' Create ReadAreas
        ReadAreas = Common.PCDWrapper.ClsReadArea.CreateReadAreas(CSVFeaturesPresenter.CompareOptimizedFeatAndOprPresenterList.Count, _AnzThreads)
        ThreadsList = New List(Of System.Threading.Thread)
        StatusBarInfo = New ClsStatusBarInfo With {.PGBMaximum = 100}
        iCount = 0

        Trace.WriteLine($"{Environment.NewLine}-------------------------------------------------------------------{Environment.NewLine}{NameOf(CompareSelectedFeaturesFromMultipleThreads)}")

        For i = 1 To ReadAreas.Count
          ' Start passes the work object as the lambda argument, so each thread receives its own
          ' range.
          Dim newThread As New System.Threading.Thread(Sub(thData) ThreadWorkCompare(thData))
          ' Bundles the thread itself, its 1-based number, its range, the worker and the event
          ' args so the thread can record a cancel and interrupt itself.
          Dim threadWorkObject As New Common.PCDWrapper.ClsCommandsWrapper.ClsThreadWorkObject(newThread, i, ReadAreas(i - 1), _AsyncWorker, _DoWorkEventArgs)
          ThreadsList.Add(newThread)
          newThread.Start(threadWorkObject)
        Next

        ' Joined in start order; the method continues only after every thread has ended.
        For Each oThread In ThreadsList
          oThread.Join()
        Next

        Trace.WriteLine($"Main thread: Total time to process {NameOf(CompareSelectedFeaturesFromMultipleThreads)} from {ReadAreas.Count} threads = {GetFormattedTimeSpan(StartedAt)}")

        CompareSelectedFeaturesFromMultipleThreads = True

      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message, M)

      End Try
    End Function

    ''' <summary>
    ''' Worker body for one read area: for each index in the range it raises the shared iCount,
    ''' compares the item, writes the shared status message, reports progress through the
    ''' BackgroundWorker and checks for a cancel request. A cancel sets Cancel and the "Cancelled"
    ''' result on the event args and ends the loop; exceptions end the range in a dialog.
    ''' </summary>
    Public Sub ThreadWorkCompare(_ThreadWorkObject As MultiThreading.ClsThreadWorkObject)
      Dim ReadArea As ClsReadArea = _ThreadWorkObject.ReadArea

      Try
        Dim Total As Integer = CSVFeaturesPresenter.CompareOptimizedFeatAndOprPresenterList.Count
        For iFeature = ReadArea.StartIndex To ReadArea.EndIndex
          Interlocked.Increment(iCount)
          ' The range is 1-based, so index 1 reads list element 0.
          Dim VM_FeatAndOpr = CSVFeaturesPresenter.CompareOptimizedFeatAndOprPresenterList(iFeature - 1)
          CompareOneFeaturePresenter(CSVFeaturesPresenter.CompareOptimizedFeatAndOprPresenterList, i_Cmds, VM_FeatAndOpr)
          If ReadAreas.Count = 1 Then
            ' The text shows the item's position in the whole list, while progress below uses
            ' iCount across all threads; a thread whose range starts at 51 shows 51 on its first
            ' item.
            StatusBarInfo.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ComparingCSVListWithPPFor} {VM_FeatAndOpr.ID} {CSVFeaturesPresenter.Localize.Activity.Activity_Auf} {ReadAreas.Count} {CSVFeaturesPresenter.Localize.Activity.Activity_Thread}... ({iFeature} {CSVFeaturesPresenter.Localize.Activity.Activity_Of} {Total})"
          Else
            StatusBarInfo.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ComparingCSVListWithPPFor} {VM_FeatAndOpr.ID} {CSVFeaturesPresenter.Localize.Activity.Activity_Auf} {ReadAreas.Count} {CSVFeaturesPresenter.Localize.Activity.Activity_Threads}... ({iFeature} {CSVFeaturesPresenter.Localize.Activity.Activity_Of} {Total})"
          End If

          StatusBarInfo.ReportProgressInPercentage(_ThreadWorkObject.AsyncWorker, iCount, Total, True)

          ' Checked after each item, so a cancel takes effect once the current comparison has
          ' finished.
          If _ThreadWorkObject.AsyncWorker.CancellationPending Then
            If _ThreadWorkObject.DoWorkEventArgs IsNot Nothing Then
              _ThreadWorkObject.DoWorkEventArgs.Result = "Cancelled"
              _ThreadWorkObject.DoWorkEventArgs.Cancel = True
            End If
            Console.WriteLine($"Thread {_ThreadWorkObject.ThreadNumber}: Request is send to cancel")
            ' Interrupting the running thread only raises ThreadInterruptedException at its next
            ' blocking wait; the Return below is what ends the loop.
            _ThreadWorkObject.Thread.Interrupt()
            Console.WriteLine($"Thread {_ThreadWorkObject.ThreadNumber}: Method Interrupt() was called")
            Return
          End If
        Next iFeature

      Catch ex As Exception

        Dim M = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(ThreadWorkCompare)}"
        PresenterServices.DialogService.ShowError(ex.Message, M)

      End Try
    End Sub

    ''' <summary>
    ''' Routes one row to the matching comparison. Deletion candidates are only marked as absent
    ''' from the PP. VA rows of Audi or BMW go through Compare_VA_Feature and return. All other rows
    ''' either get the full compare when they have a wrapped command, have their flags reset when
    ''' they are not in the PP, or have their CSV entry removed when found in the PP but absent from
    ''' the CSV list. Errors end in a dialog, so callers in the parallel loop are never interrupted
    ''' by an exception.
    ''' </summary>
    Public Function CompareOneFeaturePresenter(VM_FeatAndOPR_CMVerify As List(Of ViewModel_FeatureAndOperation), _Cmds As Commands, VM_FeatOrOPR As ViewModel_FeatureAndOperation) As Boolean

      CompareOneFeaturePresenter = False

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(CompareOneFeaturePresenter)}"
      Try
        CompareOneFeaturePresenter = True
        Dim isMeasurePreformanceEnabled As Boolean = MeasurePreformance.IsEnabled
        Dim featureStartTime As DateTime = DateTime.MinValue
        Dim oTimeItTakes As Common.BasisKlassen.ClsTimeItTakes = Nothing

        If isMeasurePreformanceEnabled Then
          featureStartTime = Now
          oTimeItTakes = New Common.BasisKlassen.ClsTimeItTakes With {.Operation = NameOf(CompareOneFeaturePresenter), .StartAt = Common.BasisKlassen.DateHelper.GetFormattedTime}

        End If

        ' Gives the row the same localization as the execution-order list, so texts built during
        ' the compare use that language.
        VM_FeatOrOPR.Localize = i_VM_FeatAndOPRs.Localize

        ' Rows to be deleted are not compared; clearing IsAlreadyPresentInPP keeps them out of the
        ' present-in-PP handling.
        If VM_FeatOrOPR.IsDeletionCandidate Then
          VM_FeatOrOPR.IsAlreadyPresentInPP = False
          CompareOneFeaturePresenter = True
          Exit Function
        ElseIf VM_FeatOrOPR.IsVAorVBorVC = False Then
          Dim Firma As ENUM_COMPANIES = CSVFeaturesPresenter.VM_CSVSettings.Firma

          ' Plain features and operations only reset their change status here, then fall through
          ' to the generic compare below.
          VM_FeatOrOPR.ResetChangeStatus()

        Else
          ' VB and VC rows reset here and fall through to the generic compare; only VA rows take
          ' the company branch and return.
          VM_FeatOrOPR.ResetChangeStatus()

          If VM_FeatOrOPR.IsVA Then
            Dim Firma As ENUM_COMPANIES = CSVFeaturesPresenter.VM_CSVSettings.Firma
            Select Case Firma
              Case ENUM_COMPANIES.Audi
                ' For Audi a VA counts as present when any of four commands named by the ID plus
                ' X, Y, Z or D exists in any attached part program, e.g. "VA12X".
                Dim AudiFeatureCmd_X = ClsGiveMe.FeatureCmdFromAnyAttachedPP(VM_FeatOrOPR, $"{VM_FeatOrOPR.ID}X", i_PCD)
                Dim AudiFeatureCmd_Y = ClsGiveMe.FeatureCmdFromAnyAttachedPP(VM_FeatOrOPR, $"{VM_FeatOrOPR.ID}Y", i_PCD)
                Dim AudiFeatureCmd_Z = ClsGiveMe.FeatureCmdFromAnyAttachedPP(VM_FeatOrOPR, $"{VM_FeatOrOPR.ID}Z", i_PCD)
                Dim AudiFeatureCmd_D = ClsGiveMe.FeatureCmdFromAnyAttachedPP(VM_FeatOrOPR, $"{VM_FeatOrOPR.ID}D", i_PCD)
                If AudiFeatureCmd_X IsNot Nothing OrElse AudiFeatureCmd_Y IsNot Nothing OrElse AudiFeatureCmd_Z IsNot Nothing OrElse AudiFeatureCmd_D IsNot Nothing Then
                  VM_FeatOrOPR.IsFoundInPPButNotPresentInCSVList = False
                  VM_FeatOrOPR.IsAlreadyPresentInPP = True
                  Compare_VA_Feature(VM_FeatOrOPR, CSVFeaturesPresenter.UpdateCandidates)
                  ' An unchanged VA loses its write mark, so only changed items stay selected for
                  ' writing.
                  If VM_FeatOrOPR.IsChangeFeature = False Then VM_FeatOrOPR.IsMarkedForWriteIt = False
                End If
              Case ENUM_COMPANIES.BMW_LANROMEX, ENUM_COMPANIES.BMW
                Dim BMWFeatureCmd As PCDLRN.Command = Nothing
                ' For BMW the presence check is ClsVerify.IsBMWDimensionCommandPresent; the row is
                ' compared only when it returns True.
                If ClsVerify.IsBMWDimensionCommandPresent(i_PCD, CSVFeaturesPresenter.VM_CSVSettings.Firma, VM_FeatOrOPR, BMWFeatureCmd) = True Then
                  Compare_VA_Feature(VM_FeatOrOPR, CSVFeaturesPresenter.UpdateCandidates)
                End If
            End Select
            ' Every VA row returns here, including rows of companies without a branch, which are
            ' not compared at all.
            CompareOneFeaturePresenter = True
            Exit Function
          End If
        End If


        ' A wrapped command means the row has a counterpart in the part program, so its values can
        ' be compared.
        If VM_FeatOrOPR.WrappedCmd IsNot Nothing Then
          VM_FeatOrOPR.IsFoundInPPButNotPresentInCSVList = False
          Compare_FeatureOrOPRInPPWithFeatureOrOPRInList(VM_FeatOrOPR, CSVFeaturesPresenter.UpdateCandidates)
          If VM_FeatOrOPR.IsChangeFeature = False Then VM_FeatOrOPR.IsMarkedForWriteIt = False
        ElseIf VM_FeatOrOPR.IsFoundInPPButNotPresentInCSVList = False Then
          VM_FeatOrOPR.IsAlreadyPresentInPP = False
          VM_FeatOrOPR.IsMarkedToReplaceWithATKFeature = False
          Dim VM_feat As ViewModel_CSVFeature = TryCast(VM_FeatOrOPR.VM, ViewModel_CSVFeature)
          If VM_feat IsNot Nothing Then VM_feat.ResetChangeStatus()
          Dim VM_OPR As ViewModel_CSV_OPR = TryCast(VM_FeatOrOPR.VM, ViewModel_CSV_OPR)
          If VM_OPR IsNot Nothing Then
            If VM_FeatOrOPR.IsVAorVBorVC = False Then
              VM_OPR.ResetChangeStatus()
            ElseIf VM_OPR.OPR.OperationType = "DIST" Then
              VM_FeatOrOPR.IsAlreadyPresentInPP = ClsCSVFeatures.Verify_IfCorrectDistanceCommandsExistsInPP(i_Cmds, VM_OPR.OPR)
            End If
          End If
        Else
          ' ✅ FIX 5: NOTE: This code path modifies VM_FeaturesAndOperationsInExecutionOrder without lock
          ' In parallel mode, each item is unique (no concurrent modifications of same item),
          ' but we add a lock here to be safe in case the same FeatOrOprPresenter appears multiple times.
          SyncLock _parallelCompareLock
            ' Only the CSV list entry is removed; the row object itself is left in place.
            CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.Remove(VM_FeatOrOPR.FeatureOrOperation)
          End SyncLock
        End If

        ' The timing record is only filled when measuring is on, since oTimeItTakes stays Nothing
        ' otherwise.
        If isMeasurePreformanceEnabled Then
          oTimeItTakes.EndAt = Common.BasisKlassen.DateHelper.GetFormattedTime
          oTimeItTakes.TimeItTake = Common.BasisKlassen.DateHelper.GetFormattedTimeSpan(featureStartTime)
        End If

      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message, M)

      End Try

    End Function

    ''' <summary>
    ''' Collects the rows of the execution-order view that have a wrapped command with a matching ID
    ''' and marks them as present in the PP. Audi and BMW rows also match the suffixes "_PO" and
    ''' "_PO_N", other companies a leading "_": row "P5" matches "P5_PO" for Audi but "_P5" for
    ''' others. On an exception it returns the empty list created at the start.
    ''' </summary>
    Private Function GetListWithFeatureToExamine(AsyncWorker As BackgroundWorker) As List(Of ViewModel_FeatureAndOperation)

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(GetListWithFeatureToExamine)}"

      GetListWithFeatureToExamine = New List(Of ViewModel_FeatureAndOperation)

      Try
        Dim WrappedCmds As List(Of ClsCommandWrapper) = CSVFeaturesPresenter.WrappedCommands.FeatureWithIDListWrapped
        Dim WrappedFeatOrOPRS As ListCollectionView = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
        Dim ListWithFeatureToExamine = New List(Of ViewModel_FeatureAndOperation)
        Dim i_StatusBarInfo As New ClsStatusBarInfo With {.PGBMaximum = WrappedFeatOrOPRS.Count,
        .Message = $"{CSVFeaturesPresenter.Localize.Message.Activity_ErstelleListeMitElementenZumVergleich}..."}

        For Each FeatOrOprPresenter As ViewModel_FeatureAndOperation In WrappedFeatOrOPRS
          ' Position is reported 1-based out of the view's item count.
          AsyncWorker.ReportProgress(WrappedFeatOrOPRS.IndexOf(FeatOrOprPresenter) + 1, i_StatusBarInfo)
          Dim WrappedCmd = Nothing
          Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
            Case ENUM_COMPANIES.Audi, ENUM_COMPANIES.BMW_LANROMEX, ENUM_COMPANIES.BMW
              ' String.Equals is ordinal and case-sensitive, so "p5" does not match "P5" even
              ' under Option Compare Text; the first matching command wins.
              WrappedCmd = WrappedCmds.FirstOrDefault(Function(x) String.Equals(x.ID, FeatOrOprPresenter.ID) _
                  OrElse String.Equals(x.ID, $"{FeatOrOprPresenter.ID}_PO") _
                  OrElse String.Equals(x.ID, $"{FeatOrOprPresenter.ID}_PO_N"))

            Case Else
              WrappedCmd = WrappedCmds.FirstOrDefault(Function(x) String.Equals(x.ID, FeatOrOprPresenter.ID) _
                  OrElse String.Equals(x.ID, $"_{FeatOrOprPresenter.ID}"))

          End Select

          If WrappedCmd IsNot Nothing Then
            ListWithFeatureToExamine.Add(FeatOrOprPresenter)
            FeatOrOprPresenter.IsAlreadyPresentInPP = True
          End If

        Next FeatOrOprPresenter
        Return ListWithFeatureToExamine

      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message, M)

      End Try

    End Function

    ''' <summary>
    ''' Full comparison for a row that has a wrapped command. IDs containing "_PO" end after the
    ''' first checks. Operations are routed by measurement strategy to the contour-point comparisons
    ''' or to the VA and BMW_LANROMEX paths, then update MarkedUpdateCandidates and the ATK check.
    ''' Features take their PP counterpart from UpdateCandidatesDictionary, compare through the ES
    ''' or the standard path, then update MarkedUpdateCandidates and, for Audi and BMW, the ATK
    ''' check. Most lines here only time steps and run only when measuring is on.
    ''' </summary>
    Public Sub Compare_FeatureOrOPRInPPWithFeatureOrOPRInList(ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation,
                                                              ByRef UpdateCandidates As VWFeatures)

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(Compare_FeatureOrOPRInPPWithFeatureOrOPRInList)}"

      Dim DebugName As String = VM_FeatOrOPR.ID
      Dim isMeasurePreformanceEnabled As Boolean = MeasurePreformance.IsEnabled
      Dim totalStopwatch As Stopwatch = Nothing
      Dim sw As Stopwatch = Nothing

      Try
        If isMeasurePreformanceEnabled Then
          totalStopwatch = Stopwatch.StartNew()
          sw = Stopwatch.StartNew()
        End If

        Dim WrappedCmd As ClsCommandWrapper = VM_FeatOrOPR.WrappedCmd
        Dim Firma As ENUM_COMPANIES = VM_FeatOrOPR.VM_CSVFeatures.VM_CSVSettings.Firma

        If isMeasurePreformanceEnabled Then
          sw.Stop()
          MeasurePreformance.AddTiming($"{M}.Initialisierung", sw.ElapsedMilliseconds)
          sw.Restart()
        End If


        ' For VA/VB/VC rows this block only traces the CSV feature type when measuring is on; it
        ' does not change the result.
        If VM_FeatOrOPR.IsVAorVBorVC Then
          Dim CSVFeature = VM_FeatOrOPR.FeatureOrOperation.GetCSVFeature
          Dim MStrat = CSVFeature.GetOriginalMessStrategyName
          If isMeasurePreformanceEnabled Then

            Select Case CSVFeature.CSVFeatureType
              Case "PT-C", "ADIS-C", "PLN-C"
                Trace.WriteLine($"{NameOf(Compare_FeatureOrOPRInPPWithFeatureOrOPRInList)} {CSVFeature.CSVFeatureType}")
              Case Else
                If VM_FeatOrOPR.IsVA AndAlso Firma = ENUM_COMPANIES.Audi Then
                  Trace.WriteLine($"{NameOf(Compare_FeatureOrOPRInPPWithFeatureOrOPRInList)} {CSVFeature.CSVFeatureType}")
                Else
                  Trace.WriteLine($"{NameOf(Compare_FeatureOrOPRInPPWithFeatureOrOPRInList)} {CSVFeature.CSVFeatureType} - UNSUPPORTED")
                End If
            End Select
          End If

        End If

        If isMeasurePreformanceEnabled Then
          sw.Stop()
          MeasurePreformance.AddTiming($"{M}.VA/VB/VC-Check", sw.ElapsedMilliseconds)
        End If

        ' Contains is ordinal and case-sensitive, so "P5_PO" and "P5_PO_N" both stop here while
        ' "p5_po" does not.
        If VM_FeatOrOPR.ID.Contains("_PO") Then
          If isMeasurePreformanceEnabled Then
            totalStopwatch.Stop()
            MeasurePreformance.AddTiming($"{M}.GESAMT", totalStopwatch.ElapsedMilliseconds)
          End If
          Exit Sub
        End If

        If isMeasurePreformanceEnabled Then sw.Restart()

        Dim VM_OPR = TryCast(VM_FeatOrOPR.VM, ViewModel_CSV_OPR)
        If isMeasurePreformanceEnabled Then
          sw.Stop()
          MeasurePreformance.AddTiming($"{M}.TryCast-OPRPresenter", sw.ElapsedMilliseconds)
        End If

        If VM_OPR IsNot Nothing Then
          If isMeasurePreformanceEnabled Then sw.Restart()
          Dim OPR = VM_OPR.OPR
          DebugName = OPR.Name
          If isMeasurePreformanceEnabled Then
            sw.Stop()
            MeasurePreformance.AddTiming($"{M}.OPR-Initialisierung", sw.ElapsedMilliseconds)
          End If

          ' Operations with a measurement strategy compare each of their up to seven feature slots
          ' with its counterpart in the PP.
          If OPR.CSVFeature.MST IsNot Nothing Then
            If isMeasurePreformanceEnabled Then sw.Restart()
            Select Case OPR.CSVFeature.MST.StrategyName
              ' Only these strategy names are handled; any other name shows a "Not yet supported"
              ' dialog and leaves the slots uncompared.
              Case "TELRILIN_BA", "TELRILIN_BD", "TELRILIN_BF", "TELRILIN_BH", "TELRILIN_BK", "TELRILIN_BM",
                   "TELRILIN_BN", "TELRILIN_BP", "TELRILIN_VP", "TELRILIN_VB", "TELRILIN_VE"
                Dim sw4 As Stopwatch = If(isMeasurePreformanceEnabled, Stopwatch.StartNew(), Nothing)
                ' The sorted PP feature list for this operation is found once; each slot then
                ' looks up its own ID in it.
                Dim VWFeaturesFromPPInRMeasSortedList = ClsSharedMethods.GetVWFeaturesFromPPInRMeasSortedList(VM_OPR.OPR, CSVFeaturesPresenter.UpdateCandidates)
                If isMeasurePreformanceEnabled Then
                  sw4.Stop()
                  MeasurePreformance.AddTiming($"{M}.GetVWFeaturesFromPPInRMeasSortedList", sw4.ElapsedMilliseconds)
                  sw4.Restart()
                End If
                Dim DP1 As ClsVWFeature = Nothing
                Dim DP2 As ClsVWFeature = Nothing
                Dim DP3 As ClsVWFeature = Nothing
                Dim DP4 As ClsVWFeature = Nothing
                Dim DP5 As ClsVWFeature = Nothing
                Dim DP6 As ClsVWFeature = Nothing
                Dim DP7 As ClsVWFeature = Nothing
                ' Each slot gets the presenter first; when a counterpart is found it receives the
                ' whole sorted list and becomes the slot's VWFeature, otherwise the slot keeps
                ' whatever VWFeature it already had.
                If VM_OPR.VM_Feature1 IsNot Nothing Then
                  VM_OPR.VM_Feature1.VM_CSVFeatures = CSVFeaturesPresenter
                  DP1 = CType(VWFeaturesFromPPInRMeasSortedList.FindByFeatureID(VM_OPR.VM_Feature1.ID), ClsVWFeature)
                  If DP1 IsNot Nothing Then
                    DP1.VWFeatureFromPPInRMeasList = VWFeaturesFromPPInRMeasSortedList
                    VM_OPR.VM_Feature1.VWFeature = DP1
                  End If
                End If
                If VM_OPR.VM_Feature2 IsNot Nothing Then
                  VM_OPR.VM_Feature2.VM_CSVFeatures = CSVFeaturesPresenter
                  DP2 = CType(VWFeaturesFromPPInRMeasSortedList.FindByFeatureID(VM_OPR.VM_Feature2.ID), ClsVWFeature)
                  If DP2 IsNot Nothing Then
                    DP2.VWFeatureFromPPInRMeasList = VWFeaturesFromPPInRMeasSortedList
                    VM_OPR.VM_Feature2.VWFeature = DP2
                  End If
                End If
                If VM_OPR.VM_Feature3 IsNot Nothing Then
                  VM_OPR.VM_Feature3.VM_CSVFeatures = CSVFeaturesPresenter
                  DP3 = CType(VWFeaturesFromPPInRMeasSortedList.FindByFeatureID(VM_OPR.VM_Feature3.ID), ClsVWFeature)
                  If DP3 IsNot Nothing Then
                    DP3.VWFeatureFromPPInRMeasList = VWFeaturesFromPPInRMeasSortedList
                    VM_OPR.VM_Feature3.VWFeature = DP3
                  End If
                End If
                If VM_OPR.VM_Feature4 IsNot Nothing Then
                  VM_OPR.VM_Feature4.VM_CSVFeatures = CSVFeaturesPresenter
                  DP4 = CType(VWFeaturesFromPPInRMeasSortedList.FindByFeatureID(VM_OPR.VM_Feature4.ID), ClsVWFeature)
                  If DP4 IsNot Nothing Then
                    DP4.VWFeatureFromPPInRMeasList = VWFeaturesFromPPInRMeasSortedList
                    VM_OPR.VM_Feature4.VWFeature = DP4
                  End If
                End If
                If VM_OPR.VM_Feature5 IsNot Nothing Then
                  VM_OPR.VM_Feature5.VM_CSVFeatures = CSVFeaturesPresenter
                  DP5 = CType(VWFeaturesFromPPInRMeasSortedList.FindByFeatureID(VM_OPR.VM_Feature5.ID), ClsVWFeature)
                  If DP5 IsNot Nothing Then
                    DP5.VWFeatureFromPPInRMeasList = VWFeaturesFromPPInRMeasSortedList
                    VM_OPR.VM_Feature5.VWFeature = DP5
                  End If
                End If
                If VM_OPR.VM_Feature6 IsNot Nothing Then
                  VM_OPR.VM_Feature6.VM_CSVFeatures = CSVFeaturesPresenter
                  DP6 = CType(VWFeaturesFromPPInRMeasSortedList.FindByFeatureID(VM_OPR.VM_Feature6.ID), ClsVWFeature)
                  If DP6 IsNot Nothing Then
                    DP6.VWFeatureFromPPInRMeasList = VWFeaturesFromPPInRMeasSortedList
                    VM_OPR.VM_Feature6.VWFeature = DP6
                  End If
                End If
                If VM_OPR.VM_Feature7 IsNot Nothing Then
                  VM_OPR.VM_Feature7.VM_CSVFeatures = CSVFeaturesPresenter
                  DP7 = CType(VWFeaturesFromPPInRMeasSortedList.FindByFeatureID(VM_OPR.VM_Feature7.ID), ClsVWFeature)
                  If DP7 IsNot Nothing Then
                    DP7.VWFeatureFromPPInRMeasList = VWFeaturesFromPPInRMeasSortedList
                    VM_OPR.VM_Feature7.VWFeature = DP7
                  End If
                End If
                If isMeasurePreformanceEnabled Then
                  sw4.Stop()
                  MeasurePreformance.AddTiming($"{M}.Feature-Zuweisungen", sw4.ElapsedMilliseconds)
                  sw4.Restart()
                End If

                ' ES commands, the ones carrying VWMP toolkit data, are read back from the command
                ' and get update case CaseO; other commands compare the slots assigned above.
                If VerifyIf.IsESFeatureForVW(WrappedCmd) Then
                  Compare_VWMP_ContourPointInPPWithFeatureInList(WrappedCmd, VM_OPR)
                  VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.CaseO
                Else
                  Compare_SpaghettCode_ContourPointInPPWithFeatureInList(WrappedCmd, VM_OPR)
                End If
                If isMeasurePreformanceEnabled Then
                  sw4.Stop()
                  MeasurePreformance.AddTiming($"{M}.Compare-ContourPoint.{OPR.CSVFeature.MST.StrategyName}", sw4.ElapsedMilliseconds)
                End If
              Case Else
                PresenterServices.DialogService.ShowError($"Not yet supported: {OPR.CSVFeature.MST.StrategyName}", M)
            End Select
            If isMeasurePreformanceEnabled Then
              sw.Stop()
              MeasurePreformance.AddTiming($"{M}.MST-StrategyName-Verarbeitung", sw.ElapsedMilliseconds)
            End If
          Else
            If isMeasurePreformanceEnabled Then sw.Restart()
            ' Without a strategy: VA/VB/VC operations compare their own CSV feature, BMW_LANROMEX
            ' looks the feature up by ID and refreshes its PCD values before comparing, and
            ' everything else shows an unsupported dialog.
            If VM_FeatOrOPR.IsVAorVBorVC Then
              VM_OPR.VM_CSVFeature.VM_FeatOrOPR = VM_FeatOrOPR
              Compare_SpaghettCode_ContourPointInPPWithFeatureInList(WrappedCmd, VM_OPR)
            ElseIf Firma = ENUM_COMPANIES.BMW_LANROMEX Then
              Dim VM_Feature = VM_OPR.VM_CSVFeature
              Dim VWFeature As IVWFeature = Nothing
              CSVFeaturesPresenter.UpdateCandidatesDictionary?.TryGetValue(VM_Feature.ID, VWFeature)
              If VWFeature IsNot Nothing Then
                VM_Feature.VWFeature = CType(VWFeature, ClsVWFeature)
                VM_Feature.VWFeature.CM_VWFeatureInPCD.FillVWFeatureInPCD_FromBackgroundWorker()
                CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_Feature)
              End If
            Else
              PresenterServices.DialogService.ShowError($"Not yet supported: {OPR.CSVFeature.CSVFeatureName}", M)
            End If
            If isMeasurePreformanceEnabled Then
              sw.Stop()
              MeasurePreformance.AddTiming($"{M}.MST-Nothing-Verarbeitung", sw.ElapsedMilliseconds)
            End If
          End If
          If isMeasurePreformanceEnabled Then sw.Restart()
          ' Aggregates the slot results into the operation; MarkedUpdateCandidates is then kept in
          ' step under the shared lock, holding the row only while it is changed and marked for
          ' writing.
          VM_OPR.UpdateChangeStatus(VM_FeatOrOPR)
          SyncLock _parallelCompareLock
            If VM_OPR.IsChangeFeature AndAlso VM_OPR.IsMarkedForWriteIt Then
              CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.MarkedUpdateCandidates.Add(VM_FeatOrOPR)
            Else
              CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.MarkedUpdateCandidates.Remove(VM_FeatOrOPR)
            End If
          End SyncLock
          ' The ATK check only applies to unchanged operations that are neither ES nor laser
          ' features.
          If VM_OPR.IsChangeFeature = False AndAlso VerifyIf.IsESFeatureForVW(WrappedCmd) = False AndAlso VerifyIf.IsLaserFeature(WrappedCmd) = False Then
            Verify_IfOPRIsMarkedToReplaceWithATKFeature(VM_OPR, VM_FeatOrOPR)
          End If
          If isMeasurePreformanceEnabled Then
            sw.Stop()
            MeasurePreformance.AddTiming($"{M}.OPR-UpdateChangeStatus", sw.ElapsedMilliseconds)
          End If
        End If

        If isMeasurePreformanceEnabled Then sw.Restart()
        ' Features are compared after operations; a row is one or the other, so only one of the
        ' two blocks does work.
        Dim VM_Feat = TryCast(VM_FeatOrOPR.VM, ViewModel_CSVFeature)

        If isMeasurePreformanceEnabled Then
          sw.Stop()
          MeasurePreformance.AddTiming($"{M}.TryCast-CSVFeatPresenter", sw.ElapsedMilliseconds)
        End If

        If VM_Feat IsNot Nothing Then
          If isMeasurePreformanceEnabled Then sw.Restart()
          DebugName = VM_Feat.CSVFeatureName
          If isMeasurePreformanceEnabled Then
            sw.Stop()
            MeasurePreformance.AddTiming($"{M}.CSVFeat-FeatureName", sw.ElapsedMilliseconds)
          End If
          Dim FeatureToCompare As IVWFeature = Nothing
          ' The dictionary ignores case, so "hole1" finds "HOLE1"; a Nothing dictionary skips the
          ' lookup and leads to the exception below.
          CSVFeaturesPresenter.UpdateCandidatesDictionary?.TryGetValue(DebugName, FeatureToCompare)

          If FeatureToCompare Is Nothing Then
            ' The message ends in the dialog below together with DebugName, which names the CSV
            ' feature at this point.
            Throw New Exception("FeatureToCompare Is Nothing")
          End If

          VM_Feat.VWFeature = CType(FeatureToCompare, ClsVWFeature)

          If VerifyIf.IsESFeatureForVW(WrappedCmd) Then

            If isMeasurePreformanceEnabled Then
              ' Restarting and stopping at once records about 0 ms under the GetToolkitData key.
              sw.Restart()
              sw.Stop()
              MeasurePreformance.AddTiming($"{M}.GetToolkitData", sw.ElapsedMilliseconds)
              sw.Restart()
            End If

            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_Feat)

            If isMeasurePreformanceEnabled Then
              ' The toolkit mode is read only to name the timing key.
              Dim mode = CStr(WrappedCmd.GetToolkitData("VWMP"))
              sw.Stop()
              MeasurePreformance.AddTiming($"{M}.ESFeature-{mode}-Verarbeitung", sw.ElapsedMilliseconds)
            End If
          Else

            If isMeasurePreformanceEnabled Then sw.Restart()
            ' The standard path looks up by CSV feature name in UpdateCandidates and refreshes the
            ' PCD values before comparing; without a match the feature keeps the dictionary entry
            ' and is not compared.
            Dim UpdateCandidate = UpdateCandidates.FindByFeatureID(VM_Feat.CSVFeature.CSVFeatureName)
            If UpdateCandidate IsNot Nothing Then
              VM_Feat.VWFeature = CType(UpdateCandidate, ClsVWFeature)
              VM_Feat.VWFeature.CM_VWFeatureInPCD.FillVWFeatureInPCD_FromBackgroundWorker()
              CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_Feat)
            End If
            If isMeasurePreformanceEnabled Then
              sw.Stop()
              MeasurePreformance.AddTiming($"{M}.StandardFeature-Verarbeitung", sw.ElapsedMilliseconds)
            End If
          End If

          If isMeasurePreformanceEnabled Then sw.Restart()
          SyncLock _parallelCompareLock
            If VM_Feat.IsChangeFeature AndAlso VM_Feat.IsMarkedForWriteIt Then
              CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.MarkedUpdateCandidates.Add(VM_FeatOrOPR)
            Else
              CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.MarkedUpdateCandidates.Remove(VM_FeatOrOPR)
            End If
          End SyncLock

          ' The ATK replacement check only runs for these companies and only for unchanged
          ' features that are neither ES nor laser features.
          Select Case Firma
            Case ENUM_COMPANIES.Audi, ENUM_COMPANIES.BMW, ENUM_COMPANIES.BMW_LANROMEX
              If VM_Feat.IsChangeFeature = False AndAlso VerifyIf.IsESFeatureForVW(WrappedCmd) = False AndAlso VerifyIf.IsLaserFeature(WrappedCmd) = False Then
                Verify_IfCSVFeatureIsMarkedToReplaceWithATKFeature(VM_Feat, VM_FeatOrOPR)
              End If
          End Select

          If isMeasurePreformanceEnabled Then
            sw.Stop()
            MeasurePreformance.AddTiming($"{M}.CSVFeat-UpdateChangeStatus", sw.ElapsedMilliseconds)
          End If
        End If
        If isMeasurePreformanceEnabled Then
          totalStopwatch.Stop()
          MeasurePreformance.AddTiming($"{M}.GESAMT", totalStopwatch.ElapsedMilliseconds)
        End If
      Catch ex As Exception

        ' DebugName holds the row ID, the operation name or the CSV feature name, depending on how
        ' far the method got.
        PresenterServices.DialogService.ShowError($"{NameOf(Compare_FeatureOrOPRInPPWithFeatureOrOPRInList)}{vbCrLf}{vbCrLf}{ex.Message}{vbCrLf}{vbCrLf}{DebugName}", M)

      End Try

    End Sub

    ''' <summary>
    ''' Reads a contour point from an ES command using its VWMP toolkit mode, registers it once in
    ''' PPInfo.IVWFeatures, then hands its parts to the operation's slots by role name and compares
    ''' each slot. For most modes it aggregates the change status and adds the contour point's DP1
    ''' to UpdateCandidates when the operation changed; VWBD leaves the aggregation to the caller.
    ''' Unknown modes show a dialog, and any exception shows one with the operation ID.
    ''' </summary>
    Public Sub Compare_VWMP_ContourPointInPPWithFeatureInList(Cmd As PCDLRN.Command, VM_CSV_OPR As ViewModel_CSV_OPR)

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(Compare_VWMP_ContourPointInPPWithFeatureInList)}"

      Try
        ' Non-ES commands have no VWMP toolkit data to read, so they leave at once.
        If VerifyIf.IsESFeatureForVW(Cmd) = False Then Exit Sub
        Dim VWFeatures = CSVFeaturesPresenter.PPInfo.IVWFeatures
        Dim isMeasurePreformanceEnabled = MeasurePreformance.IsEnabled
        Dim totalStopwatch = If(isMeasurePreformanceEnabled, Stopwatch.StartNew(), Nothing)

        Dim M2 = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(Compare_VWMP_ContourPointInPPWithFeatureInList)}"

        ' The mode string selects the Select Case branch below; under Option Compare Text it
        ' matches the NameOf names regardless of case.
        Dim VWMode As String = CStr(Cmd.GetToolkitData("VWMP"))
        Dim VWContourPoint As New VWContourPoint(VWMode, VM_CSV_OPR.OPR)
        VWContourPoint.Read_VWContourPoint_FromCommand(Cmd, True)
        If isMeasurePreformanceEnabled Then
          totalStopwatch.Stop()
          MeasurePreformance.AddTiming($"{M2}.{VWMode}.Einlesen", totalStopwatch.ElapsedMilliseconds)
          totalStopwatch.Restart()
        End If

        ' ✅ FIX 5: Protect shared VWFeatures collection from parallel writes
        SyncLock _parallelCompareLock
          ' Lookup and Add happen under one lock, so two threads reading the same contour point
          ' cannot both add it.
          Dim FoundVWFeature = VWFeatures.FindByID(VWContourPoint.ID)
          If FoundVWFeature Is Nothing Then VWFeatures.Add(CType(VWContourPoint, IVWFeature))
        End SyncLock
        If isMeasurePreformanceEnabled Then
          totalStopwatch.Stop()
          MeasurePreformance.AddTiming($"{M2}.{VWMode}.SyncLock-FindInList", totalStopwatch.ElapsedMilliseconds)
          totalStopwatch.Restart()
        End If

        Select Case VWMode
          Case NameOf(VWBA)
            VM_CSV_OPR.VM_Feature1.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature1)
            VM_CSV_OPR.VM_Feature2.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature2)
            VM_CSV_OPR.VM_Feature3.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature3)
            VM_CSV_OPR.VM_Feature4.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature4)
            VM_CSV_OPR.UpdateChangeStatus(VM_CSV_OPR.VM_Parent)
            If VM_CSV_OPR.IsChangeFeature Then
              ' ✅ FIX 5: Protect VWFeatures collection from parallel writes
              SyncLock _parallelCompareLock
                CSVFeaturesPresenter.UpdateCandidates.Add(VWContourPoint.DP1)
              End SyncLock
            End If

          Case NameOf(VWBD)
            ' Point IDs are derived from DP1 before the slots are assigned: DP1 "K100" gives PPP1
            ' "K100_01" and PPP2 "K100_02".
            VWContourPoint.PPP1.ID = $"{VWContourPoint.DP1.ID}_01"
            VWContourPoint.PPP2.ID = $"{VWContourPoint.DP1.ID}_02"

            VM_CSV_OPR.VM_Feature1.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature1)
            VM_CSV_OPR.VM_Feature2.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature2)
            VM_CSV_OPR.VM_Feature3.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature3)
            VM_CSV_OPR.VM_Feature4.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature4)
            ' Slot 5 is optional for VWBD and compared only when present.
            If VM_CSV_OPR.VM_Feature5 IsNot Nothing Then
              VM_CSV_OPR.VM_Feature5.Assign_VWFeatureByRolename(VWContourPoint)
              CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature5)
            End If

          Case NameOf(VWBF)
            VWContourPoint.PPP1.ID = $"{VWContourPoint.DP1.ID}_01"
            ' VWBF derives PPP2 from DP2 rather than DP1: DP2 "K101" gives "K101_01".
            VWContourPoint.PPP2.ID = $"{VWContourPoint.DP2.ID}_01"
            VM_CSV_OPR.VM_Feature1.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature1)
            VM_CSV_OPR.VM_Feature2.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature2)
            VM_CSV_OPR.VM_Feature3.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature3)
            VM_CSV_OPR.VM_Feature4.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature4)
            VM_CSV_OPR.UpdateChangeStatus(VM_CSV_OPR.VM_Parent)
            If VM_CSV_OPR.IsChangeFeature Then
              ' ✅ FIX 5: Protect VWFeatures collection from parallel writes
              SyncLock _parallelCompareLock
                CSVFeaturesPresenter.UpdateCandidates.Add(VWContourPoint.DP1)
              End SyncLock
            End If

          Case NameOf(VWBH)
            ' VWBH renames only PPP2, from DP2; slots 5 and 6 are optional.
            VWContourPoint.PPP2.ID = $"{VWContourPoint.DP2.ID}_01"

            VM_CSV_OPR.VM_Feature1.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature1)
            VM_CSV_OPR.VM_Feature2.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature2)
            VM_CSV_OPR.VM_Feature3.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature3)
            VM_CSV_OPR.VM_Feature4.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature4)
            If VM_CSV_OPR.VM_Feature5 IsNot Nothing Then
              VM_CSV_OPR.VM_Feature5.Assign_VWFeatureByRolename(VWContourPoint)
              CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature5)
            End If

            If VM_CSV_OPR.VM_Feature6 IsNot Nothing Then
              VM_CSV_OPR.VM_Feature6.Assign_VWFeatureByRolename(VWContourPoint)
              CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature6)
            End If

            VM_CSV_OPR.UpdateChangeStatus(VM_CSV_OPR.VM_Parent)
            If VM_CSV_OPR.IsChangeFeature Then
              ' ✅ FIX 5: Protect VWFeatures collection from parallel writes
              SyncLock _parallelCompareLock
                CSVFeaturesPresenter.UpdateCandidates.Add(VWContourPoint.DP1)
              End SyncLock
            End If

          Case NameOf(VWBK)
            ' VWBK renames PPP2 from DP2 and compares exactly four slots.
            VWContourPoint.PPP2.ID = $"{VWContourPoint.DP2.ID}_01"
            VM_CSV_OPR.VM_Feature1.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature1)
            VM_CSV_OPR.VM_Feature2.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature2)
            VM_CSV_OPR.VM_Feature3.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature3)
            VM_CSV_OPR.VM_Feature4.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature4)
            VM_CSV_OPR.UpdateChangeStatus(VM_CSV_OPR.VM_Parent)
            If VM_CSV_OPR.IsChangeFeature Then
              ' ✅ FIX 5: Protect VWFeatures collection from parallel writes
              SyncLock _parallelCompareLock
                CSVFeaturesPresenter.UpdateCandidates.Add(VWContourPoint.DP1)
              End SyncLock
            End If

          Case NameOf(VWBN)
            ' VWBN expects six slots; a missing slot 5 or 6 throws and ends in the dialog with the
            ' operation ID.
            VWContourPoint.PPP1.ID = $"{VWContourPoint.DP1.ID}_01"
            VWContourPoint.PPP2.ID = $"{VWContourPoint.DP1.ID}_02"
            VM_CSV_OPR.VM_Feature1.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature1)
            VM_CSV_OPR.VM_Feature2.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature2)
            VM_CSV_OPR.VM_Feature3.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature3)
            VM_CSV_OPR.VM_Feature4.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature4)
            VM_CSV_OPR.VM_Feature5.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature5)
            VM_CSV_OPR.VM_Feature6.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature6)
            VM_CSV_OPR.UpdateChangeStatus(VM_CSV_OPR.VM_Parent)
            If VM_CSV_OPR.IsChangeFeature Then
              ' ✅ FIX 5: Protect VWFeatures collection from parallel writes
              SyncLock _parallelCompareLock
                CSVFeaturesPresenter.UpdateCandidates.Add(VWContourPoint.DP1)
              End SyncLock
            End If

          Case NameOf(VWBM)
            ' VWBM expects five slots and renames no points.
            VM_CSV_OPR.VM_Feature1.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature1)
            VM_CSV_OPR.VM_Feature2.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature2)
            VM_CSV_OPR.VM_Feature3.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature3)
            VM_CSV_OPR.VM_Feature4.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature4)
            VM_CSV_OPR.VM_Feature5.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature5)

            VM_CSV_OPR.UpdateChangeStatus(VM_CSV_OPR.VM_Parent)
            If VM_CSV_OPR.IsChangeFeature Then
              ' ✅ FIX 5: Protect VWFeatures collection from parallel writes
              SyncLock _parallelCompareLock
                CSVFeaturesPresenter.UpdateCandidates.Add(VWContourPoint.DP1)
              End SyncLock
            End If

          Case NameOf(VWBP)
            ' PPP2 is renamed only when the operation has no TELRILIN_FORM_PT2 pair.
            If VM_CSV_OPR.OPR.Pairs.FindPairByRoleName("TELRILIN_FORM_PT2") Is Nothing Then
              VWContourPoint.PPP2.ID = $"{VWContourPoint.DP2.ID}_01"
            End If
            VM_CSV_OPR.VM_Feature1.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature1)
            VM_CSV_OPR.VM_Feature2.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature2)
            VM_CSV_OPR.VM_Feature3.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature3)
            VM_CSV_OPR.VM_Feature4.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature4)
            VM_CSV_OPR.VM_Feature5.Assign_VWFeatureByRolename(VWContourPoint)
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature5)

            ' Slot 6 is assigned first, but compared only when its role name resolves to a role
            ' other than nothing.
            If (VM_CSV_OPR.VM_Feature6 IsNot Nothing) Then
              VM_CSV_OPR.VM_Feature6.Assign_VWFeatureByRolename(VWContourPoint)
              Dim Feature_role = VM_CSV_OPR.VM_Feature6.Get_EnumRoleFromRolename
              If Feature_role <> ClsVWFeature.ENUM_ROLE.[nothing] Then
                CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature6)
              End If
            End If

            If (VM_CSV_OPR.VM_Feature7 IsNot Nothing) Then
              VM_CSV_OPR.VM_Feature7.Assign_VWFeatureByRolename(VWContourPoint)
              CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSV_OPR.VM_Feature7)
            End If

            VM_CSV_OPR.UpdateChangeStatus(VM_CSV_OPR.VM_Parent)
            If VM_CSV_OPR.IsChangeFeature Then
              ' ✅ FIX 5: Protect VWFeatures collection from parallel writes
              SyncLock _parallelCompareLock
                CSVFeaturesPresenter.UpdateCandidates.Add(VWContourPoint.DP1)
              End SyncLock
            End If

          ' Unknown modes leave the slots uncompared; the timing below is still recorded.
          Case Else
            PresenterServices.DialogService.ShowError($"{NameOf(Compare_VWMP_ContourPointInPPWithFeatureInList)}" & vbCrLf & vbCrLf & "Not set supported: " & VWMode, M)

        End Select

        If isMeasurePreformanceEnabled Then
          totalStopwatch.Stop()
          MeasurePreformance.AddTiming($"{M2}.{VWMode}.Compare", totalStopwatch.ElapsedMilliseconds)
        End If

      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message & vbCrLf & VM_CSV_OPR.ID, M)

      End Try
    End Sub

    ''' <summary>
    ''' Compares the slots of an operation with the PP features the caller already assigned to them,
    ''' chosen by strategy name, or by operation ID when the operation has no strategy. Each slot
    ''' goes through Compare_VWFeature_PPvsVM, which also drops unchanged features from
    ''' UpdateCandidates. Slots that a strategy always uses are accessed without a Nothing check, so
    ''' a missing one ends in the dialog with the operation ID.
    ''' </summary>
    Public Sub Compare_SpaghettCode_ContourPointInPPWithFeatureInList(Cmd As PCDLRN.Command, ByRef VM_CSV_OPR As ViewModel_CSV_OPR)

      Dim DebugName = VM_CSV_OPR.ID
      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(Compare_SpaghettCode_ContourPointInPPWithFeatureInList)}"

      Try

        Dim key = VM_CSV_OPR.ID
        If VM_CSV_OPR.OPR.CSVFeature.MST IsNot Nothing Then key = VM_CSV_OPR.OPR.CSVFeature.MST.StrategyName

        Dim ContourPointWithNominalValuesFromPP As New VWContourPoint(key, VM_CSV_OPR.OPR)

        ' The operation is flagged as changed before any slot is compared; nothing in this method
        ' sets the flag back.
        VM_CSV_OPR.OPR.IsChangeFeature = True


        Select Case key
          Case NameOf(TELRILIN_BA)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature1.VWFeature, VM_CSV_OPR.VM_Feature1, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature2.VWFeature, VM_CSV_OPR.VM_Feature2, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature3.VWFeature, VM_CSV_OPR.VM_Feature3, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature4.VWFeature, VM_CSV_OPR.VM_Feature4, CSVFeaturesPresenter.UpdateCandidates)

          Case NameOf(TELRILIN_BD)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature1.VWFeature, VM_CSV_OPR.VM_Feature1, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature2.VWFeature, VM_CSV_OPR.VM_Feature2, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature3.VWFeature, VM_CSV_OPR.VM_Feature3, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature4.VWFeature, VM_CSV_OPR.VM_Feature4, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature5.VWFeature, VM_CSV_OPR.VM_Feature5, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature6.VWFeature, VM_CSV_OPR.VM_Feature6, CSVFeaturesPresenter.UpdateCandidates)

          Case NameOf(TELRILIN_BF)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature1.VWFeature, VM_CSV_OPR.VM_Feature1, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature2.VWFeature, VM_CSV_OPR.VM_Feature2, CSVFeaturesPresenter.UpdateCandidates)

          Case NameOf(TELRILIN_BK)
            ' For BK the laser decision comes from slot 3's PCD command; laser-measured operations
            ' compare only slots 3 and 4.
            VM_CSV_OPR.IsMeasuredAsLaserFeature = VerifyIf.IsLaserFeature(VM_CSV_OPR.VM_Feature3.VWFeature.PCDCmd)

            If VM_CSV_OPR.IsMeasuredAsLaserFeature = False Then
              Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature1.VWFeature, VM_CSV_OPR.VM_Feature1, CSVFeaturesPresenter.UpdateCandidates)
              Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature2.VWFeature, VM_CSV_OPR.VM_Feature2, CSVFeaturesPresenter.UpdateCandidates)
              Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature3.VWFeature, VM_CSV_OPR.VM_Feature3, CSVFeaturesPresenter.UpdateCandidates)
              Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature4.VWFeature, VM_CSV_OPR.VM_Feature4, CSVFeaturesPresenter.UpdateCandidates)
            Else
              VM_CSV_OPR.VM_Feature3.VWFeature.VWFeatureFromPPInRMeasList = New VWFeatures(VM_CSV_OPR.VM_Feature3.VWFeature.VWFeatureFromPPInRMeasList.Reverse) ' Reverse damit die Kreisen in der Reihenfolge verglichen werden, wie sie x,y,z ausgemessen sind
              VM_CSV_OPR.VM_Feature4.VWFeature.VWFeatureFromPPInRMeasList = New VWFeatures(VM_CSV_OPR.VM_Feature4.VWFeature.VWFeatureFromPPInRMeasList.Reverse) ' Reverse damit die Kreisen in der Reihenfolge verglichen werden, wie sie x,y,z ausgemessen sind
              Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature3.VWFeature, VM_CSV_OPR.VM_Feature3, CSVFeaturesPresenter.UpdateCandidates)
              Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature4.VWFeature, VM_CSV_OPR.VM_Feature4, CSVFeaturesPresenter.UpdateCandidates)
            End If

          ' A missing slot 2 sets CaseT before the compares and again after them, so CaseT is the
          ' final value even if a compare step changed it.
          Case NameOf(TELRILIN_BH)
            Dim IsFeature2Missing As Boolean = False
            If VM_CSV_OPR.VM_Feature2.VWFeature Is Nothing Then
              IsFeature2Missing = True
              VM_CSV_OPR.VM_FeatureAndOperation.UpdateCase = ENUM_UPDATE_CASE.CaseT
            End If
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature1.VWFeature, VM_CSV_OPR.VM_Feature1, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature2.VWFeature, VM_CSV_OPR.VM_Feature2, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature3.VWFeature, VM_CSV_OPR.VM_Feature3, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature4.VWFeature, VM_CSV_OPR.VM_Feature4, CSVFeaturesPresenter.UpdateCandidates)
            If VM_CSV_OPR.VM_Feature5 IsNot Nothing Then Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature5.VWFeature, VM_CSV_OPR.VM_Feature5, CSVFeaturesPresenter.UpdateCandidates)
            If VM_CSV_OPR.VM_Feature6 IsNot Nothing Then Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature6.VWFeature, VM_CSV_OPR.VM_Feature6, CSVFeaturesPresenter.UpdateCandidates)
            If IsFeature2Missing Then
              VM_CSV_OPR.VM_FeatureAndOperation.UpdateCase = ENUM_UPDATE_CASE.CaseT
            End If

          Case NameOf(TELRILIN_BM)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature1.VWFeature, VM_CSV_OPR.VM_Feature1, CSVFeaturesPresenter.UpdateCandidates)
            ' Slots 6 and 7 of BP below are compared only when both the slot and its PP feature
            ' exist.
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature2.VWFeature, VM_CSV_OPR.VM_Feature2, CSVFeaturesPresenter.UpdateCandidates) ' Werte für die Ebene
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature3.VWFeature, VM_CSV_OPR.VM_Feature3, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature4.VWFeature, VM_CSV_OPR.VM_Feature4, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature5.VWFeature, VM_CSV_OPR.VM_Feature5, CSVFeaturesPresenter.UpdateCandidates)

          Case NameOf(TELRILIN_BN)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature1.VWFeature, VM_CSV_OPR.VM_Feature1, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature2.VWFeature, VM_CSV_OPR.VM_Feature2, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature3.VWFeature, VM_CSV_OPR.VM_Feature3, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature4.VWFeature, VM_CSV_OPR.VM_Feature4, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature5.VWFeature, VM_CSV_OPR.VM_Feature5, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature6.VWFeature, VM_CSV_OPR.VM_Feature6, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature7.VWFeature, VM_CSV_OPR.VM_Feature7, CSVFeaturesPresenter.UpdateCandidates)

          Case NameOf(TELRILIN_BP)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature1.VWFeature, VM_CSV_OPR.VM_Feature1, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature2.VWFeature, VM_CSV_OPR.VM_Feature2, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature3.VWFeature, VM_CSV_OPR.VM_Feature3, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature4.VWFeature, VM_CSV_OPR.VM_Feature4, CSVFeaturesPresenter.UpdateCandidates)
            Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature5.VWFeature, VM_CSV_OPR.VM_Feature5, CSVFeaturesPresenter.UpdateCandidates)
            If VM_CSV_OPR.VM_Feature6 IsNot Nothing Then
              If VM_CSV_OPR.VM_Feature6.VWFeature IsNot Nothing Then Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature6.VWFeature, VM_CSV_OPR.VM_Feature6, CSVFeaturesPresenter.UpdateCandidates)
            End If
            If VM_CSV_OPR.VM_Feature7 IsNot Nothing Then
              If VM_CSV_OPR.VM_Feature7.VWFeature IsNot Nothing Then Compare_VWFeature_PPvsVM(VM_CSV_OPR.VM_Feature7.VWFeature, VM_CSV_OPR.VM_Feature7, CSVFeaturesPresenter.UpdateCandidates)
            End If

          ' The distance feature is looked up by operation ID and compared with the operation's
          ' own CSV feature; when none is found, Compare_VWFeature_PPvsVM clears the link and
          ' returns.
          Case NameOf(TELRILIN_VP), NameOf(TELRILIN_VB)
            ' In Opsdistance für VP/VP ist es wichtig das erstes Distance Dimension Feature mit der VA gemeinsam verglichen wird
            Dim DistanceVWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_CSV_OPR.ID)
            VM_CSV_OPR.VM_CSVFeature.VM_FeatOrOPR = VM_CSV_OPR.VM_FeatureAndOperation
            Compare_VWFeature_PPvsVM(DistanceVWFeature, VM_CSV_OPR.VM_CSVFeature, CSVFeaturesPresenter.UpdateCandidates)

          Case Else
            ' Without a PP feature for the operation ID the method ends silently.
            Dim FoundVWFeature = CType(CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_CSV_OPR.ID), ClsVWFeature) ' es wird nur Das OPR als Flach dargestellt, bei dem Verweis auf Feature wird aber nie CM_VWFeatureInPCD den Updatet
            If FoundVWFeature Is Nothing Then Exit Sub

            Dim ChangeType As String = VM_CSV_OPR.OPR.OperationType
            Select Case ChangeType
              ' NameOf yields the plain identifiers, so these branches match "SYM", "SPT", "DIST",
              ' "PLN", "TELRILIN_DIST_PT_PLN" and "FRM"; FRM operations also get update case
              ' CaseZ.
              Case NameOf(SYM), NameOf(SPT), NameOf(DIST), NameOf(PLN), NameOf(TELRILIN_DIST_PT_PLN), "FRM"
                If String.Equals(ChangeType, "FRM") Then FoundVWFeature.UpdateCase = ENUM_UPDATE_CASE.CaseZ
                VM_CSV_OPR.VM_CSVFeature.VWFeature = FoundVWFeature
                ' The row link is set only when missing, so an existing link is kept.
                If VM_CSV_OPR.VM_CSVFeature.VM_FeatOrOPR Is Nothing Then VM_CSV_OPR.VM_CSVFeature.VM_FeatOrOPR = VM_CSV_OPR.VM_FeatureAndOperation
                Compare_VWFeature_PPvsVM(FoundVWFeature, VM_CSV_OPR.VM_CSVFeature, CSVFeaturesPresenter.UpdateCandidates)
              Case Else
                PresenterServices.DialogService.ShowError($"Not yet supported: {key}", M)
            End Select

        End Select
      Catch ex As Exception

        PresenterServices.DialogService.ShowError($"{ex.Message} {DebugName}", M)

      End Try

    End Sub

    ''' <summary>
    ''' Decides whether an unchanged CSV feature written tactile in the PP should be replaced by an
    ''' ATK feature. Without known optical ESF data, the write mode is derived from the feature's PP
    ''' command. A feature written tactile whose optical ESF is marked tactile is flagged and added
    ''' to UpdateCandidatesVWMP. For every feature written tactile, MarkedUpdateCandidates then
    ''' holds the row only while it is flagged and marked for writing. Changed features and features
    ''' without a strategy leave early.
    ''' </summary>
    Public Sub Verify_IfCSVFeatureIsMarkedToReplaceWithATKFeature(ByRef _CSVFeaturePresenter As ViewModel_CSVFeature,
                                                                  ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation)

      Dim CSVFeature As ClsCSVFeature = _CSVFeaturePresenter.CSVFeature

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(Verify_IfCSVFeatureIsMarkedToReplaceWithATKFeature)}"

      Try
        If CSVFeature Is Nothing Then Throw New Exception("CSVFeature Is Nothing")
        If _CSVFeaturePresenter.IsChangeFeature Then Exit Sub
        If _CSVFeaturePresenter.CSVFeature.MST Is Nothing Then Exit Sub
        Dim MStrat = _CSVFeaturePresenter.CSVFeature.MST.StrategyName
        ' The write mode is derived only when no optical ESF is known and a PP feature exists,
        ' from that feature's PCD command.
        If CSVFeature.AvailableESFOptical Is Nothing AndAlso _CSVFeaturePresenter.VWFeature IsNot Nothing Then
          CSVFeature.IsWrittenAs = New ClsWriteMode(CSVFeature, _CSVFeaturePresenter.VWFeature.WPCDCmd)

        End If
        If CSVFeature.IsWrittenAs IsNot Nothing AndAlso CSVFeature.IsWrittenAs.IsWrittenAS = ClsWriteMode.ENUM_WRITTEN_AS.TACTILE Then

          If CSVFeature.AvailableESFOptical IsNot Nothing AndAlso CSVFeature.AvailableESFOptical.IsMarkedTactile Then
            VM_FeatOrOPR.IsMarkedToReplaceWithATKFeature = True
            SyncLock _parallelCompareLock
              CSVFeaturesPresenter.UpdateCandidatesVWMP.Add(_CSVFeaturePresenter.CSVFeature)
            End SyncLock
          End If
          ' Runs for every feature written tactile, so such rows that are not flagged or not
          ' marked for writing are taken out of MarkedUpdateCandidates.
          SyncLock _parallelCompareLock
            If VM_FeatOrOPR.IsMarkedToReplaceWithATKFeature AndAlso VM_FeatOrOPR.IsMarkedForWriteIt Then
              CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.MarkedUpdateCandidates.Add(VM_FeatOrOPR)
            Else
              CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.MarkedUpdateCandidates.Remove(VM_FeatOrOPR)
            End If
          End SyncLock
        End If
      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message & vbCrLf & vbCrLf & CSVFeature.CSVFeatureName, M)

      End Try

    End Sub

    ''' <summary>
    ''' Flags an unchanged operation for ATK replacement when the ESF available for its strategy
    ''' name is available tactile and marked tactile, and adds the operation to UpdateCandidatesVWMP
    ''' under the shared lock. Unlike the feature check it does not touch MarkedUpdateCandidates.
    ''' Operations without a strategy leave early, and errors name the operation ID in the dialog
    ''' title.
    ''' </summary>
    Private Sub Verify_IfOPRIsMarkedToReplaceWithATKFeature(ByRef VM_LocOPR As ViewModel_CSV_OPR,
                                                             ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation)
      Try
        Dim OPR = VM_LocOPR.OPR
        If VM_LocOPR.IsChangeFeature = False Then
          If OPR.CSVFeature.MST Is Nothing Then Exit Sub

          Dim MStrat = OPR.CSVFeature.MST.StrategyName
          Dim VM_AvailableESF = CSVFeaturesPresenter.VM_AvailableESFsTactileAndOptical.Get_VMAvailableESF(MStrat)
          If VM_AvailableESF IsNot Nothing AndAlso VM_AvailableESF.IsAvailableTactile AndAlso VM_AvailableESF.IsMarkedTactile Then
            VM_FeatOrOPR.IsMarkedToReplaceWithATKFeature = True
            SyncLock _parallelCompareLock
              CSVFeaturesPresenter.UpdateCandidatesVWMP.Add(VM_LocOPR.OPR)
            End SyncLock
          End If
        End If

      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message, $"Verify_IfOPRIsMarkedToReplaceWithATKFeature{vbCrLf}{vbCrLf}{VM_LocOPR.ID}")

      End Try

    End Sub

    ''' <summary>
    ''' Links the CSV feature to its PP counterpart and compares them; a Nothing counterpart still
    ''' clears the old link before leaving. Unchanged features are taken out of UpdateCandidates, so
    ''' that list ends up holding only changed ones. Lookup and Remove share one lock so parallel
    ''' items cannot interleave between them.
    ''' </summary>
    Private Sub Compare_VWFeature_PPvsVM(ByRef VWFeature As IVWFeature, ByRef VM_CSVFeature As ViewModel_CSVFeature, ByRef UpdateCandidates As VWFeatures)

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(Compare_VWFeature_PPvsVM)}"

      Try
        VM_CSVFeature.VWFeature = CType(VWFeature, ClsVWFeature)
        If VWFeature Is Nothing Then Exit Sub
        CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSVFeature)
        SyncLock _parallelCompareLock
          If VM_CSVFeature.VWFeature IsNot Nothing AndAlso VM_CSVFeature.IsChangeFeature = False _
              AndAlso UpdateCandidates.FindByFeatureID(VM_CSVFeature.VWFeature.ID) IsNot Nothing Then
            UpdateCandidates.Remove(VM_CSVFeature.VWFeature)
          End If
        End SyncLock

      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message, M)

      End Try

    End Sub

    ''' <summary>
    ''' Compares a VA distance dimension with its PP counterpart. A Nothing VM leaves at once, while
    ''' a VM of another type makes CType throw into the dialog. The counterpart comes from
    ''' UpdateCandidates by operation ID, otherwise from slot 1's PP list by slot 1's ID, and is an
    ''' error when neither exists. All five upper and lower tolerance flags and reasons are cleared
    ''' before the company-specific compare, so no flag from an earlier run survives. A changed
    ''' result is added to UpdateCandidates when absent and to the dictionary with TryAdd, which
    ''' leaves an existing key untouched.
    ''' </summary>
    Public Sub Compare_VA_Feature(ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation, ByRef UpdateCandidates As VWFeatures)

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(Compare_VA_Feature)}"

      Try
        Dim VM_OPR As ViewModel_CSV_OPR = CType(VM_FeatOrOPR.VM, ViewModel_CSV_OPR)

        If VM_OPR Is Nothing Then Exit Sub

        Dim VM_CSVFeature As ViewModel_CSVFeature = VM_OPR.VM_CSVFeature

        VM_CSVFeature.ResetChangeStatus()

        Dim FeatureToCompare As ClsVWFeature = CType(CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_OPR.ID), ClsVWFeature)

        ' The ?. chain skips the fallback when slot 1, its PP feature or its PP list is Nothing.
        If FeatureToCompare Is Nothing AndAlso VM_OPR.VM_Feature1?.VWFeature?.VWFeatureFromPPInRMeasList IsNot Nothing Then FeatureToCompare = CType(VM_OPR.VM_Feature1.VWFeature.VWFeatureFromPPInRMeasList.FindByFeatureID(VM_OPR.VM_Feature1.ID), ClsVWFeature)

        If FeatureToCompare Is Nothing Then
          Throw New Exception(String.Concat("Can't find distance dimension feature: ", VM_OPR.ID))

        End If

        VM_CSVFeature.VWFeature = FeatureToCompare

        If VM_CSVFeature.VM_FeatOrOPR Is Nothing Then VM_CSVFeature.VM_FeatOrOPR = VM_OPR.VM_FeatureAndOperation

        VM_CSVFeature.IsChangeOn_UpTolItem_1 = False
        VM_CSVFeature.IsChangeOn_UpTolItem_2 = False
        VM_CSVFeature.IsChangeOn_UpTolItem_3 = False
        VM_CSVFeature.IsChangeOn_UpTolItem_4 = False
        VM_CSVFeature.IsChangeOn_UpTolItem_5 = False

        VM_CSVFeature.IsChangeOn_UpTolItem_1_Reason = String.Empty
        VM_CSVFeature.IsChangeOn_UpTolItem_2_Reason = String.Empty
        VM_CSVFeature.IsChangeOn_UpTolItem_3_Reason = String.Empty
        VM_CSVFeature.IsChangeOn_UpTolItem_4_Reason = String.Empty
        VM_CSVFeature.IsChangeOn_UpTolItem_5_Reason = String.Empty

        VM_CSVFeature.IsChangeOn_LoTolItem_1 = False
        VM_CSVFeature.IsChangeOn_LoTolItem_2 = False
        VM_CSVFeature.IsChangeOn_LoTolItem_3 = False
        VM_CSVFeature.IsChangeOn_LoTolItem_4 = False
        VM_CSVFeature.IsChangeOn_LoTolItem_5 = False

        VM_CSVFeature.IsChangeOn_LoTolItem_1_Reason = String.Empty
        VM_CSVFeature.IsChangeOn_LoTolItem_2_Reason = String.Empty
        VM_CSVFeature.IsChangeOn_LoTolItem_3_Reason = String.Empty
        VM_CSVFeature.IsChangeOn_LoTolItem_4_Reason = String.Empty
        VM_CSVFeature.IsChangeOn_LoTolItem_5_Reason = String.Empty
        ' The BMW IPP view is rebuilt after the reset, so it reflects the cleared flags.
        If VM_CSVFeature.VM_BMWIppProperties IsNot Nothing Then VM_CSVFeature.VM_BMWIppProperties.VM_IsChangeFeature = New ViewModel_IsChangeOnFeature(VM_CSVFeature)

        Select Case VM_CSVFeature.CSVFeature.CSVSettings.Firma
          Case ENUM_COMPANIES.Audi
            ' Audi uses the Valvivia distance comparison and BMW the IPP one; any other company
            ' only gets an information dialog and is not compared.
            CompareModule.Compare_IsChangeOnValviviaDistanceDimensions(VM_CSVFeature, FeatureToCompare)
          Case ENUM_COMPANIES.BMW, ENUM_COMPANIES.BMW_LANROMEX
            CompareModule.Compare_IsChangeOnBMWIppDistanceDimensions(VM_CSVFeature, FeatureToCompare)
          Case Else
            PresenterServices.DialogService.ShowInformation("Compare_VA_Feature - Not Supported company", "Compare_VA_Feature")
        End Select

        VM_CSVFeature.UpdateChangeStatus(VM_CSVFeature.VM_FeatOrOPR)
        If VM_CSVFeature.IsChangeFeature Then
          SyncLock _parallelCompareLock
            If CSVFeaturesPresenter.UpdateCandidates.IndexOf(VM_CSVFeature.VWFeature) = -1 Then CSVFeaturesPresenter.UpdateCandidates.Add(VM_CSVFeature.VWFeature)
          End SyncLock
          ' Called outside the lock, since the ConcurrentDictionary handles parallel callers
          ' itself.
          CSVFeaturesPresenter.UpdateCandidatesDictionary.TryAdd(VM_CSVFeature.VWFeature.ID, VM_CSVFeature.VWFeature)
        End If
      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message, M)

      End Try

    End Sub

    ''' <summary>
    ''' Keeps the presenter and builds the command writer; both stopwatches are created stopped so
    ''' they exist before the first run starts. An error leaves a partly built object after the
    ''' dialog.
    ''' </summary>
    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)

      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - Sub New()"

      Try
        CSVFeaturesPresenter = _CSVFeaturesPresenter
        WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)

        sw = Stopwatch.StartNew
        sw.Stop()
        swTotal = Stopwatch.StartNew
        swTotal.Stop()

      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message, M)

      End Try

    End Sub

    Private _IsCMReadyToGo As Boolean
    ''' <summary>
    ''' False while ChangeManagerCompareAsync is running, set True again in its Finally whatever the
    ''' outcome.
    ''' </summary>
    Public Property IsCMReadyToGo As Boolean
      Get
        Return _IsCMReadyToGo
      End Get
      Set(value As Boolean)
        _IsCMReadyToGo = value
      End Set
    End Property

    ''' <summary>
    ''' Writes a timing report to Trace: the serial wall-clock steps except the total, then the
    ''' accumulated parallel timings, each sorted by duration and shown as a percentage of the total
    ''' wall-clock time. A cancelled run is found by its "(abgebrochen)" key and marked in the
    ''' header. Without any timing data it writes one line and returns.
    ''' </summary>
    Public Sub PrintTimingStatistics()
      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(PrintTimingStatistics)}"

      Try
        Dim wallTimings = MeasurePreformance.WallClockTimings
        Dim cpuTimings = MeasurePreformance.Timings

        If wallTimings.Count = 0 AndAlso cpuTimings.Count = 0 Then
          Trace.WriteLine($"{M} - Keine Timing-Daten vorhanden")
          Return
        End If

        ' ✅ FIX: Dynamischer Operation-Name basierend auf tatsächlichem M-Pfad
        ' Falls Operation abgebrochen wurde, ist der Key anders
        Dim totalOperationKey = $"{ConstClassName} - {NameOf(ChangeManagerCompareAsync)}.GESAMT"
        Dim totalOperationKeyCanceled = $"{ConstClassName} - {NameOf(ChangeManagerCompareAsync)}.GESAMT (abgebrochen)"

        Dim totalWallClock As Long = 0
        Dim isCanceled As Boolean = False
        ' The cancelled key is used only when the normal total is missing; when neither exists the
        ' total stays 0 and every percentage shows 0.
        If Not wallTimings.TryGetValue(totalOperationKey, totalWallClock) AndAlso wallTimings.TryGetValue(totalOperationKeyCanceled, totalWallClock) Then
          isCanceled = True
          totalOperationKey = totalOperationKeyCanceled
        End If

        ' --- Spaltenbreite + Trennlinien ---
        Const W = 130
        Dim sep$ = New String("="c, W)
        Dim dash$ = New String("-"c, W)

        ' The name column is W - 38 = 92 characters wide; the time column 10 and the percentage 9.
        Dim hdr$ = $"  {"Operation".PadRight(W - 38)}  {"Wanduhr":>10}  {"% Gesamt":>9}"

        ' --- Header ---
        Trace.WriteLine(String.Empty)
        Trace.WriteLine(sep)
        Dim canceledSuffix = If(isCanceled, " – ⚠ ABGEBROCHEN", String.Empty)
        Trace.WriteLine($"  {M} – Performance-Statistiken{canceledSuffix}")
        Trace.WriteLine(sep)
        If totalWallClock > 0 Then
          Trace.WriteLine($"  Wanduhr-Gesamtzeit : {FormatTimeSpan(TimeSpan.FromMilliseconds(totalWallClock))}")
        End If
        Trace.WriteLine($"  Legende            : ⊕ = akkumulierte Parallel-Thread-Zeit (> Wanduhr möglich)")

        ' --- Serielle Schritte (wallTimings, Summe == Wanduhr) ---
        Dim seqItems = wallTimings.Where(Function(x) x.Key <> totalOperationKey).OrderByDescending(Function(x) x.Value).ToList()
        If seqItems.Count > 0 Then
          Trace.WriteLine(dash)
          Trace.WriteLine($"  SERIELLE SCHRITTE (echte Wanduhr-Zeit)")
          Trace.WriteLine(dash)
          Trace.WriteLine(hdr)
          Trace.WriteLine(dash)
          For Each kvp In seqItems
            ' Names longer than 92 characters are cut to 91 plus "…", so the column always stays
            ' 92 characters wide.
            Dim opName$ = If(kvp.Key.Length > W - 38, kvp.Key.Substring(0, W - 39) & "…", kvp.Key.PadRight(W - 38))
            ' 1500 ms of a 6000 ms total gives 25.0 percent.
            Dim pct# = If(totalWallClock > 0, (CDbl(kvp.Value) / totalWallClock) * 100.0, 0.0)
            Trace.WriteLine($"  {opName}  {FormatTimeSpan(TimeSpan.FromMilliseconds(kvp.Value))}  {pct,8:F1}%")
          Next
        End If

        ' --- Parallel-Threads ---
        Dim parItems = cpuTimings.OrderByDescending(Function(x) x.Value).ToList()
        If parItems.Count > 0 Then
          Trace.WriteLine(dash)
          Trace.WriteLine($"  PARALLEL-THREADS (akkumulierte CPU-Zeit, ⊕ = > Wanduhr)")
          Trace.WriteLine(dash)
          Trace.WriteLine(hdr)
          Trace.WriteLine(dash)
          For Each kvp In parItems
            Dim opName$ = If(kvp.Key.Length > W - 38, kvp.Key.Substring(0, W - 39) & "…", kvp.Key.PadRight(W - 38))
            Dim pct# = If(totalWallClock > 0, (CDbl(kvp.Value) / totalWallClock) * 100.0, 0.0)
            ' Parallel threads add up overlapping time: four threads of 3000 ms each within 6000
            ' ms of wall time give 12000 ms, 200 percent, and get the ⊕ marker.
            Dim marker$ = If(pct > 100, " ⊕", "  ")
            Trace.WriteLine($"  {opName}  {FormatTimeSpan(TimeSpan.FromMilliseconds(kvp.Value))}  {pct,8:F1}%{marker}")
          Next
        End If

        ' --- Footer ---
        Trace.WriteLine(sep)
        If totalWallClock > 0 Then
          Dim totalOperationName = If(isCanceled, "GESAMT (Wanduhr, abgebrochen)", "GESAMT (Wanduhr)")
          ' The footer prints "100,0%" as fixed text because the total is its own base.
          Trace.WriteLine($"  {totalOperationName.PadRight(W - 38)}  {FormatTimeSpan(TimeSpan.FromMilliseconds(totalWallClock))}    100,0%")
        Else
          Trace.WriteLine($"  {"GESAMT (Wanduhr)".PadRight(W - 38)}  Nicht verfügbar")
        End If
        Trace.WriteLine(sep)

      Catch ex As Exception
        PresenterServices.DialogService.ShowError(ex.Message, M)
      End Try
    End Sub

    ''' <summary>
    ''' Hours come from TotalHours, so whole days are folded in, and hundredths from floored
    ''' milliseconds: 1 day 2 h 3 min 4.567 s gives "26:03:04.56".
    ''' </summary>
    Private Function FormatTimeSpan(timeSpan As TimeSpan) As String
      Dim hours As Int32 = CInt(Math.Floor(timeSpan.TotalHours))
      Return $"{hours:D2}:{timeSpan.Minutes:D2}:{timeSpan.Seconds:D2}.{CInt(Math.Floor(timeSpan.Milliseconds / 10)):D2}"
    End Function

    ''' <summary>
    ''' Stores the re-import request, which CompleteWorkAsync reads after the compare, then runs the
    ''' main overload without the IsNebenRPS option.
    ''' </summary>
    Public Async Function ChangeManagerCompareAsync(IsReImportOfPartProgramRequested As Boolean, VM_CSVFeatures As ViewModel_CSVFeatures, _
                                         IsVerifyOnlyMarked As Boolean) As Task

      i_IsReImportOfPartProgramRequested = IsReImportOfPartProgramRequested

      Await ChangeManagerCompareAsync(IsVerifyOnlyMarked, False)

    End Function

    ''' <summary>
    ''' Runs one complete compare. It collects the view models, gets and wraps the PCD objects,
    ''' analyses the part program when needed and creates the compare module before any comparison
    ''' can use it. It then reads the threading settings, clears the result lists, runs DoWorkAsync
    ''' and CompleteWorkAsync, and records the timings. A cancel records cancelled timings and sets
    ''' the status text; any other error ends in a dialog. Finally always restores PCD visibility,
    ''' cursor and status bar, sets IsCMReadyToGo and disposes the cancellation source.
    ''' </summary>
    Public Async Function ChangeManagerCompareAsync(IsVerifyOnlyMarked As Boolean, Optional ByVal IsNebenRPS As Boolean = False) As Task
      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(ChangeManagerCompareAsync)}"

      Try
        ' ✅ Kompletten Operation-Timer starten
        swTotal = Stopwatch.StartNew
        ' ✅ Starte Gesamt-Zeitmessung für Baum-Anzeige
        Dim CompareStartTime As DateTime = DateTime.Now

        ' ✅ Initialisiere ClsTimeItTakes-Record für diese Operation
        Dim oTimeItTakes As New Common.BasisKlassen.ClsTimeItTakes() With {
        .Operation = M,
        .StartAt = Common.BasisKlassen.DateHelper.GetFormattedTime()
        }

        Trace.WriteLine($"{M}")

        sw = Stopwatch.StartNew

        Me.i_VM_Workspace = Me.CSVFeaturesPresenter.VM_AvalonWorkspace
        Me.i_VM_PCD = Me.i_VM_Workspace.VM_PCD
        Me.i_VM_FeatAndOPRs = Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
        Me.i_VM_MainWindow = Me.CSVFeaturesPresenter.VM_MainWindow
        Me.StatusBarPresenter = Me.i_VM_MainWindow.VM_StatusBar
        Me.i_IsVerifyOnlyMarked = IsVerifyOnlyMarked

        Me.i_Localize = Me.CSVFeaturesPresenter.Localize
        Me.i_CancellationTokenSource = New CancellationTokenSource()
        Me.StatusBarPresenter.CancellationTokenSource = Me.i_CancellationTokenSource
        sw.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.Initialisierung", sw.ElapsedMilliseconds)

        Me.i_IsNebenRPS = IsNebenRPS

        sw.Restart()
        ' InitializePCD fills the three PCD fields through ByRef; when it returns False the run
        ' ends here, and the Finally still restores the UI.
        If Not Me.WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, Me.CSVFeaturesPresenter) Then Exit Function
        sw.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.InitializePCD", sw.ElapsedMilliseconds)

        sw.Restart()
        ' From here on i_Cmds and i_Pp are the wrapper objects, so later lookups such as the _NOCM
        ' check go through them.
        Me.i_Cmds = New ClsCommandsWrapperPCD(Me.i_Cmds)
        Me.i_Pp = New ClsPPWrapper(Me.i_Pp)
        sw.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.Wrapper-Erstellung", sw.ElapsedMilliseconds)

        If Me.CSVFeaturesPresenter.IsAnalysiereMessprogrammNotwendig Then
          sw.Restart()
          ' ConfigureAwait(True) resumes on the UI thread, which the following steps need because
          ' they touch view models and the status bar.
          Await Me.CSVFeaturesPresenter.EinlesenMessprogramm.AnalysiereMessprogramm.AnalysiereMessprogrammAsync(Me.CSVFeaturesPresenter, Nothing).ConfigureAwait(True)
          sw.Stop()
          MeasurePreformance.AddWallClockTiming($"{M}.AnalysiereMessprogramm", sw.ElapsedMilliseconds)
        End If

        sw.Restart()
        Me.CompareModule = New ClsCompareModule(Me.CSVFeaturesPresenter)
        sw.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.CompareModule-Erstellung", sw.ElapsedMilliseconds)

        sw.Restart()
        ' Missing resources give False and 32.
        Me.IsMultiThreadingEnabled = CBool(If(Application.Current.TryFindResource("IsMultiThreadingEnabled") IsNot Nothing, Application.Current.Resources("IsMultiThreadingEnabled"), False))
        Me.NumThreads = CInt(If(Application.Current.TryFindResource("NumberOfThreads") IsNot Nothing, Application.Current.Resources("NumberOfThreads"), 32))

        ' Ensure thresholds are set from settings if not already configured
        Me.CSVFeaturesPresenter.ResetCompareThresholdsIfNeeded()

        Me.IsCMReadyToGo = False

        Me.i_VM_FeatAndOPRs.VM_NotSupportedFor_CM.Clear()
        Me.i_VM_FeatAndOPRs.ListOfFeaturesAndOperationFoundInPP.Clear()

        Me.i_VM_FeatAndOPRs.ChangeItems.Clear()
        Me.i_PCD.Maximize()
        sw.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.Konfiguration", sw.ElapsedMilliseconds)

        sw.Restart()
        Me.CSVFeaturesPresenter.ErrorHandling = New ErrorHandling
        Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.UpdateAll_ListCollectionViews()
        ' The compare list is emptied here and filled in DoWorkAsync.
        Me.CSVFeaturesPresenter.CompareOptimizedFeatAndOprPresenterList = New List(Of ViewModel_FeatureAndOperation)
        sw.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.Setup", sw.ElapsedMilliseconds)

        sw.Restart()
        Me.i_VM_MainWindow.Cursor = Cursors.Wait
        Me.i_VM_PCD.IsPCDVisible = False
        sw.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.UI-Vorbereitung", sw.ElapsedMilliseconds)

        ' Created on the UI thread, so Report calls made from the compare thread run
        ' UpdateProgressOnUIThread on the UI thread.
        Dim progress As New Progress(Of ClsCompareProgressInfo)(AddressOf UpdateProgressOnUIThread)

        sw.Restart()

        ' DoWorkAsync rethrows cancellation as it is and wraps other errors with its name; either
        ' way CompleteWorkAsync is skipped.
        Await Me.DoWorkAsync(Me.i_CancellationTokenSource.Token, progress)

        sw.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.Task-Ausführung", sw.ElapsedMilliseconds)

        Await Me.CompleteWorkAsync()

        ' ✅ Stop total operation timer and finalize timing record
        swTotal.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.GESAMT", swTotal.ElapsedMilliseconds)

        ' ✅ Befülle ClsTimeItTakes-Record mit Endzeiten und füge hinzu zur Liste
        oTimeItTakes.EndAt = Common.BasisKlassen.DateHelper.GetFormattedTime()
        oTimeItTakes.TimeItTake = Common.BasisKlassen.DateHelper.GetFormattedTimeSpan(CompareStartTime)
        CSVFeaturesPresenter.TimeItTakesList.Add(oTimeItTakes)

        Trace.WriteLine($"{M} - Operation {oTimeItTakes.Operation} - Time it takes: {oTimeItTakes.TimeItTake}")

        PrintTimingStatistics()
        Trace.WriteLine($"{M} - All done")

      Catch ex As OperationCanceledException
        Trace.WriteLine($"{M} - Operation wurde abgebrochen")
        ' ✅ Stoppe Timer auch bei Abbruch und gebe Statistiken aus
        sw.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.Task-Ausführung (abgebrochen)", sw.ElapsedMilliseconds)
        swTotal.Stop()
        MeasurePreformance.AddWallClockTiming($"{M}.GESAMT (abgebrochen)", swTotal.ElapsedMilliseconds)
        PrintTimingStatistics()

        ' Tells the workspace that closing its dialog will cancel, and shows the localized "ended"
        ' text in the status bar.
        Me.i_VM_Workspace.IsCloseDialogOperationWillCancel = True
        Me.StatusBarPresenter.Hauptaktivität.Text = Me.i_Localize.Activity.Activity_DerVorgangWurdeBeendet
        Me.StatusBarPresenter.Progress.Text = String.Empty

      Catch ex As Exception

        PresenterServices.DialogService.ShowError(ex.Message, M)

      Finally
        Me.i_VM_PCD.IsPCDVisible = True
        Me.IsCMReadyToGo = True

        Me.StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
        Me.StatusBarPresenter.Progress.Visibility = Visibility.Hidden
        Me.i_VM_MainWindow.Cursor = Cursors.Arrow
        Me.StatusBarPresenter.CancellationTokenSource = Nothing
        ' Removed from the status bar before disposal, so the status bar no longer holds a
        ' disposed source.
        Me.i_CancellationTokenSource?.Dispose()

      End Try
    End Function

    ''' <summary>
    ''' Prepares the compare inputs on the UI thread, then runs the comparison on a pool thread. A
    ''' full run resets the PP feature data, rebuilds the wrapped commands when needed and clears
    ''' the marked candidates. The compare list is built from rows present in the PP, ordered master
    ''' arm, then slave arm, then rows without a PP feature. The case-insensitive update-candidate
    ''' dictionary and the progress state are created fresh before the compare starts.
    ''' </summary>
    Private Async Function DoWorkAsync(cancellationToken As CancellationToken, progress As IProgress(Of ClsCompareProgressInfo)) As Task
      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(DoWorkAsync)}"

      Try
        Me.DateAtStart = System.DateTime.Now

        ' ✅ Starte Gesamt-Zeitmessung für Baum-Anzeige
        Dim CompareStartTime As DateTime = DateTime.Now

        ' ✅ Initialisiere ClsTimeItTakes-Record für diese Operation
        Dim oTimeItTakes As New Common.BasisKlassen.ClsTimeItTakes() With {
        .Operation = M,
        .StartAt = Common.BasisKlassen.DateHelper.GetFormattedTime()
        }

        ' A part-program change detected by PCDConnect forces one full compare and clears the
        ' detection flag.
        If Common.PCDConnect.PCDConnect.IsChangeOnPPDetected = True Then
          Me.i_IsVerifyOnlyMarked = False
          Common.PCDConnect.PCDConnect.IsChangeOnPPDetected = False
        End If

        If Me.i_IsVerifyOnlyMarked = False Then
          Me.i_VM_FeatAndOPRs.VWFeaturesInPP.Clear()
          Me.i_VM_FeatAndOPRs.VWFeaturesInPP = New PCDCommandClass
          ' The wrapped commands are rebuilt only when missing or when the measurement routine
          ' changed; CreateAsync receives the cancellation token.
          If Me.CSVFeaturesPresenter.WrappedCommands Is Nothing OrElse Me.i_VM_Workspace.IsMeaurementRoutineHasChanged = True Then
            Me.CSVFeaturesPresenter.WrappedCommands = Await ClsCommandsWrapper.CreateAsync(Me.i_Pp, Nothing, cancellationToken)

            Me.i_VM_Workspace.IsMeaurementRoutineHasChanged = False
          End If
          Me.i_VM_FeatAndOPRs.MarkedUpdateCandidates.Clear()
        End If

        ' This local record shadows the field of the same name; only its maximum is set here.
        Dim StatusBarInfo As New ClsStatusBarInfo With {.PGBMaximum = Me.CSVFeaturesPresenter.EinlesenMessprogramm.AnalysiereMessprogramm.DeletionCandidates.Count}
        Dim ListWithFeatureToExamine As New List(Of ViewModel_FeatureAndOperation)

        ' A row is taken when it is present in the PP and either a full run is requested or the
        ' row is marked for writing.
        For Each FeatOrOprPresenter As ViewModel_FeatureAndOperation In Me.i_VM_FeatAndOPRs.CollectionView_FeatureAndOperation
          If FeatOrOprPresenter.IsAlreadyPresentInPP Then
            If Not Me.i_IsVerifyOnlyMarked OrElse FeatOrOprPresenter.IsMarkedForWriteIt Then
              FeatOrOprPresenter.Localize = Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Localize
              ListWithFeatureToExamine.Add(FeatOrOprPresenter)
            End If
          End If
        Next 'FeatOrOprPresenter

        ' Definiere liste, die nur Features enthält, die im CCD wirklich gemessen wurden, und welche die PP-Commands in wrapped Commands haben
        Dim FeatOrOprListWithFeatsInCCDAndWrappedCmds = ListWithFeatureToExamine.Where(Function(x) x.VWFeature IsNot Nothing).ToList()
        Dim FeatOrOprListWithFeatsInCCDNotWrappedCmds = ListWithFeatureToExamine.Where(Function(x) x.VWFeature Is Nothing).ToList()
        Dim MasterArmFeatOrOprList = FeatOrOprListWithFeatsInCCDAndWrappedCmds.Where(Function(x) x.WrappedCmd IsNot Nothing AndAlso x.WrappedCmd.MasterArm).ToList()
        Dim SlaveArmFeatOrOprList = FeatOrOprListWithFeatsInCCDAndWrappedCmds.Where(Function(x) x.WrappedCmd IsNot Nothing AndAlso x.WrappedCmd.SlaveArm).ToList()

        Me.CSVFeaturesPresenter.CompareOptimizedFeatAndOprPresenterList = MasterArmFeatOrOprList.Union(SlaveArmFeatOrOprList).Union(FeatOrOprListWithFeatsInCCDNotWrappedCmds).ToList()

        StatusBarInfo.PGBMaximum = ListWithFeatureToExamine.Count
        ' On a single-threaded setup CalculateOptimalThreadCount returns 1, and the compare is run
        ' with 1 below anyway.
        Dim OptimalThreadCount = CalculateOptimalThreadCount(Me.CSVFeaturesPresenter.CompareOptimizedFeatAndOprPresenterList.Count)

        ' Built from UpdateCandidates without Nothing entries or empty IDs; IDs that differ only
        ' in case, such as "P1" and "p1", share one entry holding the first one found. A
        ' ConcurrentDictionary lets Compare_VA_Feature add entries while the compare runs in
        ' parallel.
        Me.CSVFeaturesPresenter.UpdateCandidatesDictionary = New ConcurrentDictionary(Of String, IVWFeature)(
          Me.CSVFeaturesPresenter.UpdateCandidates.Where(Function(x) x IsNot Nothing AndAlso Not String.IsNullOrEmpty(x.ID)) _
          .GroupBy(Function(x) x.ID, StringComparer.OrdinalIgnoreCase) _
          .ToDictionary(
          Function(g) g.Key,
          Function(g) g.First(),
          StringComparer.OrdinalIgnoreCase
          ),
          StringComparer.OrdinalIgnoreCase)

        ' ✅ Reset Progress Reporting für diese CompareMode Run
        Me._progressCount = 0
        Me._progressTotal = 0
        ' -200 lets the first finished item post progress at once.
        Me._lastProgressReportMs = -200
        Me._progressLog = New ConcurrentQueue(Of String)
        Me._progressSw.Restart()

        ' ✅ Starte Ausführung im Hintergrund, lasse den aufrufenden Thread weiterlaufen
        Await Task.Run(Sub()
                         If Me.IsMultiThreadingEnabled Then
                           ' In Diesem Fall soll Multithreading verwendet werden, die Optimal Count ist richtige Anzahl
                           Me.CompareSelectedFeaturesWithProgress(progress, OptimalThreadCount, cancellationToken)
                         Else
                           ' In diesem Fall soll ein einzelner thread zum Comparen verwendet werden
                           Me.CompareSelectedFeaturesWithProgress(progress, 1, cancellationToken)
                         End If
                       End Sub, cancellationToken)

        ' ✅ Stop timing and finalize ClsTimeItTakes-Record
        oTimeItTakes.EndAt = Common.BasisKlassen.DateHelper.GetFormattedTime()
        oTimeItTakes.TimeItTake = Common.BasisKlassen.DateHelper.GetFormattedTimeSpan(CompareStartTime)

      Catch ex As OperationCanceledException
        Throw

      Catch ex As Exception
        ' Wrapped with the method name so the dialog in ChangeManagerCompareAsync shows where the
        ' failure happened.
        Throw New Exception($"{M}: {ex.Message}", ex)

      End Try

    End Function

    ''' <summary>
    ''' Finishes a compare run. On a pool thread it folds deletion candidates that belong to an
    ''' operation into that operation. On the UI thread it adds the deletion rows, builds the error
    ''' and warning view model, sorts by PP position after a full run and refreshes the views.
    ''' Finally it starts the update step when a re-import was requested. Errors are rethrown
    ''' wrapped with the method name.
    ''' </summary>
    Private Async Function CompleteWorkAsync() As Task
      Dim M As String = $"{ClsChangeManagerCompare.ConstClassName} - {NameOf(CompleteWorkAsync)}"
      Try

        Await Task.Run(Sub()
                         Dim WrappedCmds As List(Of ClsCommandWrapper) = Me.CSVFeaturesPresenter.WrappedCommands.FeatureWithIDListWrapped
                         Dim DeletionCandidates = Me.CSVFeaturesPresenter.EinlesenMessprogramm.AnalysiereMessprogramm.DeletionCandidates
                         Dim OperationsToDelete = GiveMe.OperationsFromDeletionCandidates(DeletionCandidates, Me.CSVFeaturesPresenter.WrappedCommands)
                         For Each Candidate In OperationsToDelete
                           Dim OPR = TryCast(Candidate, CSV_OPR)
                           If OPR IsNot Nothing Then
                             ' Candidates [F1, F2, F3] and an operation made of F2 and F3: index 1
                             ' gives [F1, OPR, F2, F3], and removing the features leaves [F1,
                             ' OPR]; when the first feature is not in the list the operation is
                             ' not added.
                             Dim OPRIndex = DeletionCandidates.IndexOf(OPR.FeatureInExecutionOrder(0))
                             If OPRIndex <> -1 Then
                               DeletionCandidates.Insert(OPRIndex, Candidate)
                               For Each Feature In OPR.FeatureInExecutionOrder
                                 DeletionCandidates.Remove(Feature)
                               Next
                             End If
                           End If
                         Next
                       End Sub)

        ' The rows, views and status bar are WPF objects bound to the UI, so these steps run
        ' through the dispatcher.
        Await Application.Current.Dispatcher.InvokeAsync(
          Sub()
            Dim DeletionCandidates = Me.CSVFeaturesPresenter.EinlesenMessprogramm.AnalysiereMessprogramm.DeletionCandidates
            ProcessDeletionCandidates(DeletionCandidates)

            ' Duplicate features show an information dialog, and the error view is built from the
            ' duplicates instead of the full CSV feature list.
            If Me.CSVFeaturesPresenter.FeaturesFoundMoreThanOnce.Count > 0 Then
              PresenterServices.DialogService.ShowInformation("Duplicate Features", M)
              Me.CSVFeaturesPresenter.VM_ErrorWarningMessages = New ViewModel_ErrorsWarningsMessages(Me.CSVFeaturesPresenter.FeaturesFoundMoreThanOnce, Me.CSVFeaturesPresenter)
            Else
              Me.CSVFeaturesPresenter.VM_ErrorWarningMessages = New ViewModel_ErrorsWarningsMessages(Me.CSVFeaturesPresenter.CSVFeatures, Me.CSVFeaturesPresenter)
            End If
            If Me.i_IsVerifyOnlyMarked = False Then
              With Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                .SortDescriptions.Clear()
                ' After a full run the view is sorted by position in the part program; a
                ' marked-only run keeps the current order.
                .SortDescriptions.Add(New SortDescription(NameOf(ViewModel_FeatureAndOperation.IndexInPP), ListSortDirection.Ascending))
              End With
              Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.IsPPEingelesen = True
            End If
            Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.UpdateAll_ListCollectionViews()
            Me.StatusBarPresenter.Hauptaktivität.Text = Me.CSVFeaturesPresenter.CSVFeatures.Localize.Activity.Ready
            Me.StatusBarPresenter.Progress.Text = String.Empty
          End Sub)

        If Me.i_IsReImportOfPartProgramRequested Then
          ' Runs after the UI step has finished, so the update step starts from the compared and
          ' sorted rows.
          Await Me.CSVFeaturesPresenter.ChangeManagerUpdate.ChangeManagerUpdate_Async(Me.CSVFeaturesPresenter, Nothing)
        End If

      Catch ex As Exception

        Throw New Exception($"{M}: {ex.Message}", ex)
      End Try
    End Function

  End Class

End Namespace
