' Walks the commands of each attached PCDLRN part program and passes each one through a fixed
' chain of analysis steps on one shared ClsAnalyzeWrappedCommandNew, filling the collections of
' the CSV features view model as it goes. RunAsync resets state with Initialize and, unless the
' read mode is Feature, processes the programs in ProcessPartProgramsAsync. It then releases the
' point data wrappers, flushes the timing buffer, reports duplicate labels and unsupported feature
' commands, and writes two timing tables to Trace. For each command, ProcessPartProgramsAsync
' stores the index, the wrapped command and the raw command in the shared context, and
' ProcessWrappedCommand reads them back from there. Step durations are summed through AddTiming
' into a buffered dictionary guarded by locks.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports Common
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.WpfCustomControlLib

Public Class ClsAnalysiereMessprogrammEngine

#Region "Declarations"

    ''' <summary>
    ''' Used as the first part of every message box caption and Trace prefix in this class, so
    ''' errors can be traced to this engine.
    ''' </summary>
    Private Const ConstClassName As String = "ClsAnalysiereMessprogrammEngine"
    ''' <summary>
    ''' View model that receives every result of the analysis; RunAsync clears parts of it in
    ''' Initialize before the programs are processed.
    ''' </summary>
    Private ReadOnly _CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures
    ''' <summary>
    ''' Optional; progress is reported through it with ReportProgress only when it is not Nothing,
    ''' next to the IProgress callback.
    ''' </summary>
    Private ReadOnly _worker As BackgroundWorker
    ''' <summary>
    ''' In Feature mode RunAsync stops right after Initialize, so no part program is analyzed.
    ''' </summary>
    Private ReadOnly _einleseModus As CommonEnumerations.ENUM_EINLESEMODUSVWMP
    ''' <summary>
    ''' Set in Initialize from the workspace view model; ProcessPartProgramsAsync looks up each
    ''' attached program by file name through its PartPrograms collection.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_CounterFeatureAndOPRInPP As Integer = 0
    Private IsDmisFeature As Boolean = False
    Private IsDMISFeatureELabelNotYetFound As Boolean = False
    ''' <summary>
    ''' Created fresh in Initialize; ProcessWrappedCommand adds each wrapped command that reports
    ''' IsMove, so Initialize must run before any command is processed.
    ''' </summary>
    Private LocCM_Moves As List(Of PCDLRN.Command)
    Private ListOfVWFeatureCommands As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandsClass
    Private ListOfCommandsForDMISFeature As PCDCommandClass = Nothing
    ''' <summary>
    ''' Holds the result of GetVWFeatureNewKI for the latest feature command; a change manager is
    ''' built only when this is not Nothing.
    ''' </summary>
    Private LastProcessedVWFeature As ClsVWFeature = Nothing
    Private _AnalysiereMessprogramm As ClsAnalysiereMessprogramm
    ''' <summary>
    ''' The four point data wrappers are created in Initialize and released through
    ''' FinalReleasePointDataComObject in Cleanup.
    ''' </summary>
    Private THEO_FDATA_CENTROID As Common.PCDWrapper.ClsPCDPointDataWrapper
    Private THEO_FDATA_VECTOR As Common.PCDWrapper.ClsPCDPointDataWrapper
    Private THEO_FDATA_DIAMETER As Common.PCDWrapper.ClsPCDPointDataWrapper
    Private THEO_FDATA_LENGTH As Common.PCDWrapper.ClsPCDPointDataWrapper

    ' Timing-Statistiken
    Private ReadOnly Timings As New Dictionary(Of String, Long)
    ''' <summary>
    ''' Guards Timings; AddTiming and FlushTimingBuffer always take this lock before the
    ''' _timingBuffer lock, and that fixed order keeps the two locks from deadlocking.
    ''' </summary>
    Private ReadOnly TimingsLock As New Object

    ' Wiederverwendbarer Stopwatch statt ständig neu erzeugen
    Private _swReusable As New Stopwatch

    ' Thread-lokaler Buffer für Timing-Werte um Lock-Contention zu vermeiden
    Private ReadOnly _timingBuffer As New Dictionary(Of String, Long)
    ''' <summary>
    ''' Counts AddTiming calls since the last flush, not distinct keys; it goes back to zero on
    ''' every flush and in Initialize.
    ''' </summary>
    Private _timingBufferCount As Integer = 0
    ''' <summary>
    ''' After 128 recorded timings the buffer is merged into Timings, so Timings lags the buffer by
    ''' at most 127 entries until FlushTimingBuffer runs.
    ''' </summary>
    Private Const TIMING_BUFFER_FLUSH_THRESHOLD As Integer = 128

    ''' <summary>
    ''' Commands of the part program being processed; replaced for each program and read by
    ''' ProcessWrappedCommand for the change manager's current command.
    ''' </summary>
    Private Cmds As PCDLRN.Commands

    ''' <summary>
    ''' Created once in the constructor; its ctx is overwritten for every command, so the analysis
    ''' steps share state across commands and programs.
    ''' </summary>
    Private AnalyzeWrappedCommand As ClsAnalyzeWrappedCommandNew

    ''' <summary>
    ''' Filled by ProcessWrappedCommand when the label collection step returns False; each entry
    ''' pairs the command ID with its wrapper, and ReportDuplicateBMWIppLabels reports them after
    ''' all programs.
    ''' </summary>
    Private ReadOnly DuplicateBMWIppLabels As New List(Of Tuple(Of String, Common.PCDWrapper.ClsCommandWrapper))
    ''' <summary>
    ''' Filled by CollectFeatures with a command type text and its wrapper; reported by
    ''' ReportUnsupportedFeatureCommands after all programs.
    ''' </summary>
    Private ReadOnly UnsupportedFeatureCommands As New List(Of Tuple(Of String, Common.PCDWrapper.ClsCommandWrapper))

#End Region 'Declarations


#Region "Konstruktoren"
    ''' <summary>
    ''' Only stores the dependencies and builds the command analyzer around the presenter; no PCDLRN
    ''' access happens until RunAsync.
    ''' </summary>
    Sub New(csvPresenter As ViewModel.ViewModel_CSVFeatures, worker As BackgroundWorker,
            einleseModus As CommonEnumerations.ENUM_EINLESEMODUSVWMP,
            analysiereMessprogramm As ClsAnalysiereMessprogramm)
        _CSVFeaturesPresenter = csvPresenter
        _worker = worker
        _einleseModus = einleseModus
        _AnalysiereMessprogramm = analysiereMessprogramm
        AnalyzeWrappedCommand = New ClsAnalyzeWrappedCommandNew(_CSVFeaturesPresenter)

    End Sub

#End Region 'Konstruktoren


#Region "public Funktionen"

    ''' <summary>
    ''' Blocks the calling thread until RunAsync completes. RunAsync catches its own exceptions and
    ''' returns False on cancellation or error, so callers get a Boolean instead of an exception.
    ''' </summary>
    Public Function Run(cancellationToken As CancellationToken, Optional progress As IProgress(Of BasisKlassen.ClsStatusBarInfo) = Nothing) As Boolean
        ' Synchrone Hülle um die asynchrone Implementierung – bestehende Aufrufer bleiben kompatibel.
        Return RunAsync(cancellationToken, progress).GetAwaiter().GetResult()
    End Function

    ''' <summary>
    ''' Runs the analysis steps, in a fixed order, for the command stored in
    ''' AnalyzeWrappedCommand.ctx.WCmd, and times each step under its own key. Any exception is
    ''' shown in a warning box with the command ID and then swallowed, so the caller goes on with
    ''' the next command; the caller ignores the returned value.
    ''' </summary>
    Private Function ProcessWrappedCommand() As Boolean

        ' Declared outside the Try so the Catch can still name the failing command; it stays empty
        ' if reading the wrapper itself failed.
        Dim commandId As String = String.Empty
        Try
            Dim sw = Stopwatch.StartNew()
            sw.Stop()
            Dim wcmd = AnalyzeWrappedCommand.ctx.WCmd

            commandId = wcmd.ID
            sw.Restart()
            ' Runs first so that the collection steps below work on an analyzed command.
            Call AnalyzeWrappedCommand.AnalysiereWCommand()
            sw.Stop()
            AddTiming("AnalysiereWCommand", sw.ElapsedMilliseconds)

            sw.Restart()
            ' Adds entries to UnsupportedFeatureCommands for any unsupported feature commands it
            ' finds.
            Call AnalyzeWrappedCommand.CollectFeatures(UnsupportedFeatureCommands)
            sw.Stop()
            AddTiming("CollectFeatures", sw.ElapsedMilliseconds)

            sw.Restart()
            ' A False result leaves this command with no timing entry for CollectMoves and skips
            ' every later step for it, including adding it to LocCM_Moves.
            If Not AnalyzeWrappedCommand.CollectMoves() Then
                Return False
            End If
            If wcmd.IsMove Then
                LocCM_Moves.Add(CType(wcmd, PCDLRN.Command))
            End If
            sw.Stop()
            AddTiming("CollectMoves", sw.ElapsedMilliseconds)

            sw.Restart()
            AnalyzeWrappedCommand.CollectFidesComments()
            sw.Stop()
            AddTiming("CollectFidesComments", sw.ElapsedMilliseconds)

            sw.Restart()
            ' A False result here is recorded as a duplicate label with the command's ID;
            ' processing of the command goes on.
            If Not AnalyzeWrappedCommand.CollectBMWIppFeatureLabelAndComments() Then
                Dim cmdId As String = AnalyzeWrappedCommand.ctx.WCmd.ID
                DuplicateBMWIppLabels.Add(New Tuple(Of String, Common.PCDWrapper.ClsCommandWrapper)(cmdId, AnalyzeWrappedCommand.ctx.WCmd))
            End If
            sw.Stop()
            AddTiming("CollectBMWIppFeatureLabelAndComments", sw.ElapsedMilliseconds)

            sw.Restart()
            AnalyzeWrappedCommand.CollectDimensionsWithTraceFields()
            sw.Stop()
            AddTiming("CollectDimensionsWithTraceFields", sw.ElapsedMilliseconds)

            sw.Restart()
            AnalyzeWrappedCommand.ProcessReadPointAndOthers()
            sw.Stop()
            AddTiming("ProcessReadPointAndOthers", sw.ElapsedMilliseconds)

            sw.Restart()
            AnalyzeWrappedCommand.ProcessEndOfIsLocationDimensionInProgress()
            sw.Stop()
            AddTiming("ProcessEndOfIsLocationDimensionInProgress", sw.ElapsedMilliseconds)

            sw.Restart()
            AnalyzeWrappedCommand.ProcessLabelCommands()
            sw.Stop()
            AddTiming("ProcessLabelCommands", sw.ElapsedMilliseconds)

            sw.Restart()
            ' A command that passes this check becomes one ClsVWFeature added to the update
            ' candidates, the CSV export list, the execution order list and the toolkit features.
            ' TryAdd keeps the first feature for a repeated ID in the dictionary, while the lists
            ' receive every instance.
            If Common.ProcessINSFile.ProcessINSFile.VerifyIf.IsESFeatureForVW(wcmd) Then
                Dim VWFeature As New Common.ProcessINSFile.ProcessINSFile.ClsVWFeature(CType(wcmd, PCDLRN.Command))
                _CSVFeaturesPresenter.UpdateCandidates.Add(VWFeature)
                _CSVFeaturesPresenter.UpdateCandidatesDictionary.TryAdd(VWFeature.ID, VWFeature)
                _CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA.Add(VWFeature)

                _CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP.Add(VWFeature)
                _CSVFeaturesPresenter.PPInfo.ToolKitFeatures.Add(CType(wcmd, PCDLRN.Command))
            End If
            sw.Stop()
            AddTiming("VerifyIf.IsESFeatureForVW", sw.ElapsedMilliseconds)

            'Alle commands für die Änderung sammeln
            If IsDmisFeature AndAlso IsDMISFeatureELabelNotYetFound Then
                ListOfCommandsForDMISFeature?.Add(CType(wcmd, PCDLRN.Command))
            End If

            ' For feature commands, builds the feature from the shared context; only when one is
            ' returned is a change manager created and the collected feature command list started
            ' afresh.
            If wcmd.IsFeature() Then
                sw.Restart()
                'Schreiben des Features, folgende Coammands nicht löschend
                LastProcessedVWFeature = AnalyzeWrappedCommand.ctx.ProcessCmd.GetVWFeatureNewKI(AnalyzeWrappedCommand.ctx)
                If LastProcessedVWFeature IsNot Nothing Then
                    Dim VWFeatureChangeManager = New Common.ProcessINSFile.ProcessINSFile.ChangeManager_VWFeatureInPCD(LastProcessedVWFeature, AnalyzeWrappedCommand.ctx.PCDCommand, AnalyzeWrappedCommand.ctx.ListOfVWFeatureCommands)
                    ' Cmds is the command collection of the program set in
                    ' ProcessPartProgramsAsync, so the change manager sees that program's current
                    ' command.
                    VWFeatureChangeManager.PCDCurrentCommand = Cmds.CurrentCommand 'verweis auf die i_Cmds aus PP siehe CsvToPCD.
                    'alle commands aus vorher verarbeitetem Feature löschen
                    ListOfVWFeatureCommands = New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandsClass
                End If
                sw.Stop()
                AddTiming("Cmd.IsFeature", sw.ElapsedMilliseconds)
            End If

            sw.Restart()
            ' The alignment is stored in the context before ProcessTheAlignmentCommands, so that
            ' step and the dimension step after it work with the alignment of this command.
            If AnalyzeWrappedCommand.ctx.WCmd.IsAlignment Then
                AnalyzeWrappedCommand.ctx.LocAlignment = wcmd.AlignmentCommand
            End If
            AnalyzeWrappedCommand.ProcessTheAlignmentCommands()
            sw.Stop()
            AddTiming("ProcessTheAlignmentCommands", sw.ElapsedMilliseconds)

            sw.Restart()
            AnalyzeWrappedCommand.ProcessIsDimensionCommands()
            sw.Stop()
            AddTiming("ProcessIsDimensionCommands", sw.ElapsedMilliseconds)

            sw.Restart()
            AnalyzeWrappedCommand.CollectReportComments()
            sw.Stop()
            AddTiming("CollectReportComments", sw.ElapsedMilliseconds)

        Catch ex As Exception
            Dim caption = $"{ConstClassName} - {NameOf(ProcessWrappedCommand)}"
            ' The message uses commandId, which is filled before the first step, so the box names
            ' the command even when a later step fails.
            CustomMessageBox.Show($"Fehler bei Command: {commandId}{Environment.NewLine}{ex.Message}", caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ProcessWrappedCommand = True
        End Try
    End Function

#End Region 'public Funktionen

#Region "private Funktionen"


    ''' <summary>
    ''' Resets the presenter collections, the move list, the point data wrappers and the timing
    ''' buffer before a run. Timings, DuplicateBMWIppLabels and UnsupportedFeatureCommands are not
    ''' cleared here, so they keep entries from earlier runs on the same instance. An exception is
    ''' shown in a warning box and swallowed, and RunAsync continues.
    ''' </summary>
    Private Sub Initialize()
        Try
            _CSVFeaturesPresenter.FeaturesFoundMoreThanOnce = New PCDCommandClass
            _CSVFeaturesPresenter.VM_PCDCommands.Clear()
            _CSVFeaturesPresenter.UpdateCandidates.Clear()
            _AnalysiereMessprogramm.FehlerGefunden.Clear()
            ' Takes the PCDLRN application from the workspace; ProcessPartProgramsAsync uses it to
            ' resolve every attached program.
            i_PCD = _CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD.PCD
            _CSVFeaturesPresenter.DictionaryListOfFeatures.Clear()
            _CSVFeaturesPresenter.PPInfo = New Common.ProcessINSFile.ProcessINSFile.oPPInfo
            LocCM_Moves = New List(Of PCDLRN.Command)
            THEO_FDATA_CENTROID = New Common.PCDWrapper.ClsPCDPointDataWrapper
            THEO_FDATA_VECTOR = New Common.PCDWrapper.ClsPCDPointDataWrapper
            THEO_FDATA_DIAMETER = New Common.PCDWrapper.ClsPCDPointDataWrapper
            THEO_FDATA_LENGTH = New Common.PCDWrapper.ClsPCDPointDataWrapper
            _timingBuffer.Clear()
            _timingBufferCount = 0
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - {NameOf(Initialize)}",
                           MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Releases the four point data wrappers; the null-conditional calls allow Cleanup to run even
    ''' if Initialize failed before creating them. A failure shows a warning box and stops the
    ''' remaining releases.
    ''' </summary>
    Private Sub Cleanup()

        Dim caption = $"{ConstClassName} - {NameOf(Cleanup)}"
        Dim ex As Exception
        'Cleanup
        Try
            THEO_FDATA_CENTROID?.FinalReleasePointDataComObject()
            THEO_FDATA_VECTOR?.FinalReleasePointDataComObject()
            THEO_FDATA_DIAMETER?.FinalReleasePointDataComObject()
            THEO_FDATA_LENGTH?.FinalReleasePointDataComObject()
        Catch ex
            CustomMessageBox.Show(ex.Message, caption,
                                  MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ' Neue Hilfsmethode für schnellere Timing-Akkumulation
    Private Sub AddTiming(key As String, ms As Long)
        ' The flush decision is made under the buffer lock but carried out after it is released,
        ' so the flush can take TimingsLock first and keep the same lock order as
        ' FlushTimingBuffer.
        Dim needsFlush = False

        SyncLock _timingBuffer
            ' Sums repeated keys: two calls with "CollectMoves", 3 ms and 5 ms, leave 8 under that
            ' key.
            If _timingBuffer.ContainsKey(key) Then
                _timingBuffer(key) += ms
            Else
                _timingBuffer.Add(key, ms)
            End If

            _timingBufferCount += 1

            If _timingBufferCount >= TIMING_BUFFER_FLUSH_THRESHOLD Then
                needsFlush = True
            End If
        End SyncLock

        ' Flush außerhalb des Locks
        If needsFlush Then
            SyncLock TimingsLock
                SyncLock _timingBuffer
                    ' Merges every buffered key into Timings by adding to an existing total or
                    ' creating the key, then empties the buffer and restarts the count.
                    For Each kvp In _timingBuffer
                        If Timings.ContainsKey(kvp.Key) Then
                            Timings(kvp.Key) += kvp.Value
                        Else
                            Timings.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    _timingBuffer.Clear()
                    _timingBufferCount = 0
                End SyncLock
            End SyncLock
        End If
    End Sub

    ' Neue Methode zum vollständigen Flush des Buffers
    Private Sub FlushTimingBuffer()
        ' Same merge as the threshold flush in AddTiming, but unconditional; RunAsync calls it
        ' before reading Timings so the last up to 127 buffered values are included.
        SyncLock TimingsLock
            SyncLock _timingBuffer
                For Each kvp In _timingBuffer
                    If Timings.ContainsKey(kvp.Key) Then
                        Timings(kvp.Key) += kvp.Value
                    Else
                        Timings.Add(kvp.Key, kvp.Value)
                    End If
                Next
                _timingBuffer.Clear()
                _timingBufferCount = 0
            End SyncLock
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds one text listing every duplicate label and adds a Nacharbeit status of type Duplicate
    ''' to FehlerGefunden for each entry, then writes the text to Trace and shows it. Nothing
    ''' happens when the list is empty.
    ''' </summary>
    Private Sub ReportDuplicateBMWIppLabels()
        If DuplicateBMWIppLabels Is Nothing OrElse DuplicateBMWIppLabels.Count = 0 Then Exit Sub

        Dim sb As New Text.StringBuilder
        sb.AppendLine("Duplicate BMWIpp labels found:")
        sb.AppendLine()
        For Each item In DuplicateBMWIppLabels
            ' If reading the wrapper fails, a fallback line with the exception text is written
            ' instead; the status entry below is added in either case.
            Try
                Dim feature As String = ""
                If item.Item2 IsNot Nothing Then
                    feature = item.Item2.ID
                End If
                Dim idx As Integer = CInt(item.Item2?.IndexInPP)
                sb.AppendLine($"Label: {item.Item1} | WCmd.IndexInPP: {idx} ")
            Catch ex As Exception
                sb.AppendLine($"Label: {item.Item1} | (Fehler beim Auslesen des WCmd: {ex.Message})")
            End Try
            ' The label becomes the feature name of the status entry, so the error list shows it
            ' under that label.
            Dim ppFile As New Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature With {.CSVFeatureName = item.Item1}
            _AnalysiereMessprogramm.FehlerGefunden.Add(New Common.ProcessINSFile.ProcessINSFile.ClsStatusFeature(ppFile,
                                                                                                                 Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Nacharbeit,
                                                                                                                 Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Duplicate,
                                                                                                                 "Duplicate BMWIpp labels found",
                                                                                                                 ""))
        Next

        Trace.WriteLine(sb.ToString())

        Try
            ' With a WPF dispatcher the box is queued through BeginInvoke, so this method returns
            ' without waiting for the user; without one it is shown directly on the current
            ' thread.
            If Application.Current IsNot Nothing AndAlso Application.Current.Dispatcher IsNot Nothing Then
                Application.Current.Dispatcher.BeginInvoke(
                    Sub()
                        Try
                            CustomMessageBox.Show(sb.ToString(), "Duplicate BMWIpp labels", MessageBoxButton.OK, MessageBoxImage.Information)
                        Catch exUI As Exception
                            Trace.WriteLine("Fehler beim Anzeigen der Duplicate-MessageBox: " & exUI.Message)
                        End Try
                    End Sub)
            Else
                CustomMessageBox.Show(sb.ToString(), "Duplicate BMWIpp labels", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            Trace.WriteLine("Fehler beim Starten der UI-Reportaktion für Duplicate BMWIpp: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Works like ReportDuplicateBMWIppLabels, but for UnsupportedFeatureCommands: each entry gets
    ''' a line with command type, ID and program index, plus a Nacharbeit status of type Unsupported
    ''' in FehlerGefunden.
    ''' </summary>
    Private Sub ReportUnsupportedFeatureCommands()

        If UnsupportedFeatureCommands Is Nothing OrElse UnsupportedFeatureCommands.Count = 0 Then Return

        Dim sb As New Text.StringBuilder
        sb.AppendLine("Unsupported feature commands found:")
        sb.AppendLine()
        For Each item In UnsupportedFeatureCommands
            Try
                ' A missing wrapper is written as "<null>" in the ID column.
                Dim idText As String = If(item.Item2 IsNot Nothing, item.Item2.ID, "<null>")
                Dim idx As Integer = CInt(item.Item2?.IndexInPP)
                sb.AppendLine($"Command Type: {item.Item1} | ID: {idText} | IndexInPP: {idx} ")
            Catch ex As Exception
                sb.AppendLine($"Command Type: {item.Item1} | (Fehler beim Auslesen des WCmd: {ex.Message})")
            End Try
            Dim ppFile As New Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature With {.CSVFeatureName = item.Item1}
            _AnalysiereMessprogramm.FehlerGefunden.Add(New Common.ProcessINSFile.ProcessINSFile.ClsStatusFeature(ppFile,
                                                                                                                 Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.Nacharbeit,
                                                                                                                 Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Unsupported,
                                                                                                                 "Unsupported feature command",
                                                                                                                 ""))
        Next

        Trace.WriteLine(sb.ToString())

        Try
            ' Same dispatcher handling as for duplicates: queued on the UI thread when an
            ' application dispatcher exists, otherwise shown directly.
            If Application.Current IsNot Nothing AndAlso Application.Current.Dispatcher IsNot Nothing Then
                Application.Current.Dispatcher.BeginInvoke(
                    Sub()
                        Try
                            CustomMessageBox.Show(sb.ToString(), "Unsupported feature commands", MessageBoxButton.OK, MessageBoxImage.Information)
                        Catch exUI As Exception
                            Trace.WriteLine("Fehler beim Anzeigen der Unsupported-MessageBox: " & exUI.Message)
                        End Try
                    End Sub)
            Else
                CustomMessageBox.Show(sb.ToString(), "Unsupported feature commands", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            Trace.WriteLine("Fehler beim Starten der UI-Reportaktion für Unsupported feature commands: " & ex.Message)
        End Try
    End Sub

#End Region 'private Funktionen

#Region "Async API"
    ''' <summary>
    ''' Runs the whole analysis and returns True on success or in Feature mode. Cancellation leads
    ''' to a Trace line and False; any other exception is shown in a warning box and leads to False.
    ''' Cleanup always runs in the Finally.
    ''' </summary>
    Public Async Function RunAsync(cancellationToken As System.Threading.CancellationToken,
                           Optional progress As IProgress(Of BasisKlassen.ClsStatusBarInfo) = Nothing) As Task(Of Boolean)

        ' Timing für die gesamte Run-Methode
        Dim swRun = Stopwatch.StartNew()
        Try
            Initialize()

            ' Returning here still runs the Finally, so Cleanup runs even though no program was
            ' processed.
            If _einleseModus = CommonEnumerations.ENUM_EINLESEMODUSVWMP.Feature Then Return True

            ' Parts
            Await ProcessPartProgramsAsync(progress, cancellationToken)

            Cleanup()

            swRun.Stop()
            ' The minutes count can exceed 59, while seconds is only the seconds part: 125 s total
            ' gives 02:05.
            Dim minutes As Integer = CInt(Math.Floor(swRun.Elapsed.TotalMinutes))
            Dim seconds = swRun.Elapsed.Seconds

            ' Must run before the report and the timing output, so values still in the buffer
            ' reach Timings.
            FlushTimingBuffer()

            ' Duplicate BMW IPP labels reporting
            ReportDuplicateBMWIppLabels()
            ReportUnsupportedFeatureCommands()

            ' NEU: Timings validieren und formatiert ausgeben
            Trace.WriteLine($"Analysiere_Messprogramm Gesamtzeit                = {minutes:D2}:{seconds:D2}")
            Trace.WriteLine("======================================================================")

            ' Maximale Key-Länge ermitteln für dynamische Formatierung
            Dim maxKeyLength = 0
            ' The longest key sets the pad width, so all values in the table below line up in one
            ' column.
            SyncLock TimingsLock
                If Timings.Count > 0 Then
                    maxKeyLength = Timings.Keys.Max(Function(k) k.Length)
                End If
            End SyncLock

            ' Top 50 sortiert ausgeben mit validem Zeitformat

            SyncLock TimingsLock
                ' Writes the 50 keys with the largest summed milliseconds, largest first. For
                ' example 125000 ms gives 125000 \ 60000 = 2 minutes and 125 Mod 60 = 5 seconds,
                ' written as 02:05; the part below one second is dropped.
                For Each kvp In Timings.OrderByDescending(Function(x) x.Value).Take(50)
                    ' Millisekunden in mm:ss umrechnen (alle Keys haben jetzt valide Werte)
                    Dim ms = kvp.Value
                    Dim minutes2 = ms \ 60000
                    Dim seconds2 = (ms \ 1000) Mod 60
                    Trace.WriteLine($"Timing: {kvp.Key.PadRight(maxKeyLength)} = {minutes2:D2}:{seconds2:D2}")
                Next
            End SyncLock

            Trace.WriteLine("======================================================================")

            Trace.WriteLine($"ProcessTheAlignmentCommands                    ")

            ' Maximale Key-Länge ermitteln für dynamische Formatierung
            Dim Key1Length = 0
            ' Second table from the timings kept by the command analyzer, read under that object's
            ' own lock with the same pad and format rules.
            SyncLock AnalyzeWrappedCommand.TimingsLock
                If AnalyzeWrappedCommand.Timings.Count > 0 Then
                    Key1Length = AnalyzeWrappedCommand.Timings.Keys.Max(Function(k) k.Length)
                End If
            End SyncLock

            ' Top 50 sortiert ausgeben mit validem Zeitformat
            SyncLock AnalyzeWrappedCommand.TimingsLock
                For Each kvp In AnalyzeWrappedCommand.Timings.OrderByDescending(Function(x) x.Value).Take(50)
                    ' Millisekunden in mm:ss umrechnen (alle Keys haben jetzt valide Werte)
                    Dim ms = kvp.Value
                    Dim minutes2 = ms \ 60000
                    Dim seconds2 = (ms \ 1000) Mod 60
                    Trace.WriteLine($"Timing: {kvp.Key.PadRight(Key1Length)} = {minutes2:D2}:{seconds2:D2}")
                Next
            End SyncLock


            Return True

        Catch ex As OperationCanceledException
            Trace.WriteLine($"{ConstClassName}.RunAsync: Analyse wurde durch Benutzer abgebrochen")
            Return False
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, $"{ConstClassName} - {NameOf(RunAsync)}", MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        Finally
            Cleanup()
        End Try
    End Function

    ''' <summary>
    ''' Processes the attached programs from the last to the first. For each program found in PCDLRN
    ''' it prepares the shared context, gets the wrapped commands, runs ProcessWrappedCommand for
    ''' every command with throttled progress reports, then clears the toggle on the collected
    ''' groups and searches for deletion candidates. Programs that PCDLRN does not return are
    ''' skipped without a message; cancellation is logged and rethrown to RunAsync.
    ''' </summary>
    Private Async Function ProcessPartProgramsAsync(progress As IProgress(Of BasisKlassen.ClsStatusBarInfo), cancellationToken As CancellationToken) As Task
        Try
            ' A snapshot copy, so the loop is not affected by changes to the attached list while
            ' awaits are pending.
            Dim attachPPsSnapshot = _CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.ToList()
            Dim inPerformanceView = _CSVFeaturesPresenter.VM_AvalonWorkspace.IsPerformanceView

            ' Abholen der Activity-Texte vor dem Loop
            Dim sActivity_Analyzing_Commands = _CSVFeaturesPresenter.Localize.Activity.Analyzing_Commands
            Dim sActivity_Of = _CSVFeaturesPresenter.Localize.Activity.Activity_Of

            Dim sw = Stopwatch.StartNew()
            sw.Stop()

            ' Echte Gesamtzahl der Commands ermitteln
            Dim totalNumberOfAllCommands As Integer = 0
            ' Sums the raw PCDLRN command counts of all programs first, so the overall percentage
            ' can span every program; a program that cannot be found adds nothing.
            For Each attachPP In attachPPsSnapshot
                Dim lrnPP = i_PCD.PartPrograms.Item(attachPP.FileName)
                If lrnPP IsNot Nothing Then
                    totalNumberOfAllCommands += lrnPP.Commands.Count
                End If
            Next

            ' Counter für verarbeitete Commands über alle Programme
            Dim processedCommandsCount As Integer = 0


            ' Counting down processes the attached programs in reverse order of the list.
            For i = attachPPsSnapshot.Count - 1 To 0 Step -1

                ' Checked once per program and again for every command, so cancellation takes
                ' effect between commands.
                cancellationToken.ThrowIfCancellationRequested()


                Dim VMAttachPP = attachPPsSnapshot(i)
                Dim FeaturesInPP = New ViewModel.ViewModel_CSVFeatures.ClsFeaturesInPP With {.NameOfPP = VMAttachPP.Name}
                Dim loc_lrnPP = i_PCD.PartPrograms.Item(VMAttachPP.FileName)
                If loc_lrnPP IsNot Nothing Then
                    Cmds = loc_lrnPP.Commands
                    ' The program's entry is added only when it is found, so
                    ' DictionaryListOfFeatures holds one entry per processed program.
                    _CSVFeaturesPresenter.DictionaryListOfFeatures.Add(FeaturesInPP)

                    AnalyzeWrappedCommand.ctx.FeaturesInPP = FeaturesInPP

                    AnalyzeWrappedCommand.ctx.Cmds = Cmds

                    ' The context is reset for each program: new feature holder, command
                    ' collection, flip check bound to these commands, and AddTiming as its timing
                    ' callback.
                    AnalyzeWrappedCommand.ctx.VerifyIfIsFipped = New ClsVerifyIfIsFlipped(_CSVFeaturesPresenter, Cmds)
                    AnalyzeWrappedCommand.ctx.TimingAction = AddressOf AddTiming

                    ' Matches the wrapper by exact, case-sensitive comparison of its FullName with
                    ' the attached file name; a wrapper that exists but has no commands yet is
                    ' initialized first.
                    Dim wrappedPP = _CSVFeaturesPresenter.WrappedPPs.FirstOrDefault(Function(x) String.Equals(x.FullName, VMAttachPP.FileName))
                    If wrappedPP IsNot Nothing AndAlso wrappedPP.WrappedCommands Is Nothing Then
                        Await wrappedPP.InitAsync(Nothing, cancellationToken)
                    End If

                    ' Cached wrapped commands are used when present; otherwise the program is
                    ' wrapped fresh. If that also yields Nothing, the Count below throws. The
                    ' Catch of RunAsync then shows the error, and the remaining programs are
                    ' skipped.
                    FeaturesInPP.WrappedCommands = If(wrappedPP?.WrappedCommands,
                                                      (Await Common.PCDWrapper.ClsPPWrapper.CreateAsync(Nothing, True, loc_lrnPP, Nothing, cancellationToken))?.WrappedCommands)

                    ' Counts the wrapped commands, which is also the bound for the last-command
                    ' progress report below.
                    Dim totalNumberOfCommandsInPP As Integer = FeaturesInPP.WrappedCommands.Count
                    ' Throttling für Progress-Reports: Maximal alle 1% oder alle 100 Commands
                    Dim progressReportInterval = Math.Max(1, Math.Max(1, CInt(totalNumberOfCommandsInPP / 100)))

                    Dim clsInfo As New BasisKlassen.ClsStatusBarInfo
                    ' This first maximum holds only until the first report, which sets it to 100
                    ' for the percentage.
                    clsInfo.PGBMaximum = _CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Count

                    Dim indexInPP = 0
                    For Each wrappedCommand In FeaturesInPP.WrappedCommands

                        indexInPP += 1

                        ' Abbruch wenn MaxNumberOfCommands erreicht ist
                        If inPerformanceView AndAlso indexInPP > _CSVFeaturesPresenter.DebugSettingsPresenter.MaxNumberOfCommands Then
                            _AnalysiereMessprogramm.IsForcedExitFromPerformanceView = True
                            Exit For
                        End If
                        cancellationToken.ThrowIfCancellationRequested()
                        ' Timing für Progress Report
                        sw.Restart()
                        processedCommandsCount += 1
                        ' Percentage over all programs, truncated to an integer: 300 of 1200
                        ' processed gives 25. With a total of zero it stays 0.
                        Dim overallPercent = If(totalNumberOfAllCommands > 0, CInt((processedCommandsCount / totalNumberOfAllCommands) * 100), 0)
                        ' The message is built for every command, but it only reaches the UI when
                        ' a report is sent below.
                        clsInfo.Message = String.Format("{0}... {1} {2} {3} {4} [{5}/{6}]", sActivity_Analyzing_Commands, indexInPP, sActivity_Of, totalNumberOfCommandsInPP, VMAttachPP.Name, processedCommandsCount, totalNumberOfAllCommands)


                        ' Throttling: Nur alle X% oder alle Y Commands einen Report senden
                        If indexInPP Mod progressReportInterval = 0 OrElse indexInPP = totalNumberOfCommandsInPP Then

                            clsInfo.PGBMaximum = 100
                            clsInfo.Value = overallPercent
                            clsInfo.ProgressMessage = $"{overallPercent}%"


                            ' UI-Update via BackgroundWorker.ReportProgress
                            If progress IsNot Nothing Then progress.Report(clsInfo)
                            ' Progress goes to both channels when both are given; the same
                            ' ClsStatusBarInfo object is passed each time.
                            _worker?.ReportProgress(overallPercent, clsInfo)
                        End If


                        sw.Stop()
                        AddTiming("ReportProgress", sw.ElapsedMilliseconds)

                        ' Index, wrapper and raw command must all be set before
                        ' ProcessWrappedCommand, which reads the command only through this
                        ' context.
                        AnalyzeWrappedCommand.ctx.IndexInPP = indexInPP ' Egal ob Feature, ESLabel, Falls dasETuds/Seq File bereits existiert werden wird die letzten beiden Commandos nicht gefunden, daher vorher hier abholen (KI)
                        AnalyzeWrappedCommand.ctx.WCmd = wrappedCommand
                        AnalyzeWrappedCommand.ctx.Cmd = wrappedCommand.Cmd
                        ProcessWrappedCommand()

                    Next

                    ' Flag löschen
                    For Each cmd As PCDLRN.ICommand In FeaturesInPP.GroupsToClose
                        ' Runs once per program after the command loop, also after a
                        ' performance-view stop, for every command collected in GroupsToClose
                        ' during this program.
                        cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.LFT_NONE, 0)
                    Next cmd

                    ' LastProcessedVWFeature löschen und in Liste updaten
                    sw.Restart()
                    ' Runs after all commands of a program and is timed under its own key.
                    _AnalysiereMessprogramm.BrowseForTheDeletionCandidates(_CSVFeaturesPresenter, clsInfo)
                    sw.Stop()
                    AddTiming("BrowseForTheDeletionCandidates", sw.ElapsedMilliseconds)

                End If
            Next i
        Catch ex As OperationCanceledException
            Trace.WriteLine($"{ConstClassName}.ProcessPartPrograms: Abgebrochen durch Benutzer")
            ' Rethrown so RunAsync's cancellation handler returns False; other exceptions pass
            ' through uncaught to RunAsync's general handler.
            Throw
        End Try
    End Function
#End Region ' Async API

End Class
