' Reads the commands of the part programs open in a PCDLRN application and gathers their feature
' commands into the command list of a ViewModel_CSVFeatures, reporting progress on the status bar
' and supporting cancellation. ReadAttachPPsAndCollectFeaturesAsync is the entry point. It caches
' the view models it needs in fields, sets up a cancellation token source, prepares the status bar
' and a Progress callback, then awaits ReadAttachPPsAndCollectFeaturesInternalAsync. That method
' walks each attached program and passes every command to CollectAllPCDFeatureCommands. The token
' source exists only for one run and is disposed in the entry point's Finally block, so
' CurrentCancellationTokenSource and IsHasBeenCancelled are meaningful only while a run is in
' progress.
Imports Common.PCDConnect.ViewModel
Imports Common.BasisKlassen
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports System.Threading
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.PCDWrapper
Imports Common.MeasuredFeatures.View
Imports Common.ProcessThePPCommands.SharedRegex
Imports System.Windows
Imports System.Windows.Input

Public Class ClsEinlesenMessprogramm
    ''' <summary>
    ''' Created per run in ReadAttachPPsAndCollectFeaturesAsync and disposed and reset to Nothing
    ''' when that run ends; outside a run it is Nothing.
    ''' </summary>
    Private _cancellationTokenSource As CancellationTokenSource
    ''' <summary>
    ''' Shared target of each run: the constructor sets it, and each call to
    ''' ReadAttachPPsAndCollectFeaturesAsync replaces it with the passed view model, whose
    ''' VM_PCDCommands receives the results.
    ''' </summary>
    Private CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures

    Const ConstClassName As String = "ClsEinlesenMessprogramm"
    Private i_VM_Workspace As ViewModel_Workspace
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Private i_Date1 As Date
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private i_VM_PCD As ViewModel_PCDConnect
    Private DateTimeBefore As Date
    ''' <summary>
    ''' Copied from the argument of ReadAttachPPsAndCollectFeaturesAsync; when True the PCD window
    ''' is not maximised.
    ''' </summary>
    Public IsDoNotChangePCDVisibleStatus As Boolean

    ''' <summary>
    ''' Lets a caller cancel a running read through Cancel(); it returns Nothing before the first
    ''' run and after each run finishes.
    ''' </summary>
    Public ReadOnly Property CurrentCancellationTokenSource As CancellationTokenSource
        Get
            Return _cancellationTokenSource
        End Get
    End Property


    ''' <summary>
    ''' Exceptions are shown in a message box instead of being thrown, so the object can exist with
    ''' AnalysiereMessprogramm left as Nothing.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim TheMsg As String = $"{ConstClassName} - Sub New()"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            _AnalysiereMessprogramm = New ClsAnalysiereMessprogramm(CSVFeaturesPresenter)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, TheMsg, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    Private _AnalysiereMessprogramm As ClsAnalysiereMessprogramm

    Public ReadOnly Property AnalysiereMessprogramm As ClsAnalysiereMessprogramm
        Get
            Return _AnalysiereMessprogramm
        End Get
    End Property

    ''' <summary>
    ''' True only while a run is active and cancellation was requested; because the entry point's
    ''' Finally block sets the source to Nothing, it reads False once a run has ended, even a
    ''' cancelled one.
    ''' </summary>
    Public ReadOnly Property IsHasBeenCancelled As Boolean
        Get
            Return _cancellationTokenSource IsNot Nothing AndAlso _cancellationTokenSource.IsCancellationRequested
        End Get
    End Property

    ''' <summary>
    ''' Adds one view model for cmd to CSVFeaturesPresenter.VM_PCDCommands if it passes the filters.
    ''' Errors are shown in a message box and swallowed, so one failing command does not stop the
    ''' calling loop.
    ''' </summary>
    Private Sub CollectAllPCDFeatureCommands(cmd As PCDLRN.Command, ByRef VM_AttachPP As ViewModel_AttachPP, Optional ToolKitID As String = Nothing)
        Try
            If Not cmd.IsFeature Then Exit Sub

            ' Command types 104 and 214 are excluded even though they report as features.
            Select Case cmd.Type
                Case 104, 214
                    Exit Sub
                Case Else
            End Select

            Dim Element As New ViewModel_PCDCommand(cmd, VM_AttachPP, CSVFeaturesPresenter)
            ' With a ToolKitID the command is kept only if its ID matches RegexVW and is at most
            ' 14 characters; the element is already built here but is dropped by the early exits.
            ' Without a ToolKitID, as in the loop below, every remaining feature is added.
            If ToolKitID IsNot Nothing Then
                Element.ToolKitID = ToolKitID
                Dim theMtch = SharedCompiledRegex.RegexVW.Match(cmd.ID)
                If theMtch.Success = False Then Exit Sub
                If cmd.ID.Length > 14 Then Exit Sub
            End If

            CSVFeaturesPresenter.VM_PCDCommands.Add(Element)

        Catch ex As Exception
            Dim TheMsg As String = $"{ConstClassName} - CollectAllPCDFeatureCommands"
            CustomMessageBox.Show(ex.Message, TheMsg, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub



    ''' <summary>
    ''' Returns the filled VM_PCDCommands. It returns Nothing when PCD, its active part program or
    ''' that program's commands are missing, on cancellation, or on any other error, which is shown
    ''' in a message box.
    ''' </summary>
    Public Async Function ReadAttachPPsAndCollectFeaturesAsync(VM_CSVFeatures As ViewModel_CSVFeatures, Optional IsDoNotChangePCDVisibleStatus As Boolean = False, Optional cancellationToken As CancellationToken = Nothing) As Task(Of ViewModel_PCDCommands)
        Dim TheMsg As String = $"{ConstClassName} - {NameOf(ReadAttachPPsAndCollectFeaturesAsync)}"
        Dim StartTime As Date = Date.Now
        Dim oTimeItTakes As New ClsTimeItTakes With {
                .Operation = TheMsg,
                .StartAt = DateHelper.GetFormattedTime
}
        Try
            DateTimeBefore = Date.Now
            i_VM_Workspace = VM_CSVFeatures.VM_AvalonWorkspace
            CSVFeaturesPresenter = VM_CSVFeatures
            i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            i_VM_PCD = CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD
            Me.IsDoNotChangePCDVisibleStatus = IsDoNotChangePCDVisibleStatus

            ' Linking the external cancellation token with the local one.
            If cancellationToken = CancellationToken.None Then
                _cancellationTokenSource = New CancellationTokenSource
                cancellationToken = _cancellationTokenSource.Token
            Else
                ' A linked source is cancelled when the caller's token is, and it can also be
                ' cancelled on its own through CurrentCancellationTokenSource without affecting
                ' the caller's token.
                _cancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                cancellationToken = _cancellationTokenSource.Token
            End If

            i_Date1 = Date.Now
            i_PCD = CSVFeaturesPresenter.VM_PCD.PCD
            ' These early returns happen before the status bar is set up, but the Finally block
            ' still runs, collapsing it and resetting the cursor.
            If i_PCD Is Nothing Then Return Nothing

            i_Pp = i_PCD.ActivePartProgram
            If i_Pp Is Nothing Then Return Nothing
            i_Cmds = i_Pp.Commands
            If i_Cmds Is Nothing Then Return Nothing

            ' Unless suppressed, the PCD window is maximised. The following line only ever hides
            ' PCD when the settings ask for it and never makes it visible.
            If Not IsDoNotChangePCDVisibleStatus Then i_PCD.Maximize()

            ' StatusBar
            If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then i_VM_PCD.IsPCDVisible = False

            i_VM_MainWindow.Cursor = Cursors.Wait
            ' A determinate bar scaled 0 to 100, matching the percentages the internal method
            ' reports.
            i_VM_StatusBar.ProgressBar.IsIndeterminate = False
            i_VM_StatusBar.ProgressBar.Maximum = 100
            i_VM_StatusBar.Progress.Visibility = Visibility.Visible
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible

            ' Progress(Of T) posts each report to the synchronisation context captured here, so
            ' when this runs on the UI thread the status bar updates on that thread. A negative
            ' Value leaves the bar unchanged and a Nothing Message keeps the current text.
            Dim progressIndicator = New Progress(Of ClsStatusBarInfo)(
                Sub(progressInfo)
                    If progressInfo.Value >= 0 Then
                        i_VM_StatusBar.ProgressBar.Value = progressInfo.Value
                    End If

                    If progressInfo.Message IsNot Nothing Then
                        i_VM_StatusBar.Hauptaktivität.Text = progressInfo.Message
                    End If
                End Sub)

            ' Call async implementation, passing the IProgress instance
            Await ReadAttachPPsAndCollectFeaturesInternalAsync(progressIndicator, cancellationToken)

            oTimeItTakes.EndAt = DateHelper.GetFormattedTime
            oTimeItTakes.TimeItTake = DateHelper.GetFormattedTimeSpan(StartTime)
            CSVFeaturesPresenter.TimeItTakesList.Add(oTimeItTakes)

            ' If the internal method returned early, because the active program had no change or
            ' only one program was open, this is the emptied list, not Nothing.
            Return CSVFeaturesPresenter.VM_PCDCommands
        Catch ex As OperationCanceledException
            ' Cancellation, including that rethrown from the internal method, ends quietly with
            ' Nothing and no message.
            Return Nothing
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, TheMsg, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return Nothing
        Finally
            i_VM_StatusBar.Progress.Visibility = Visibility.Collapsed
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Collapsed
            i_VM_MainWindow.Cursor = Cursors.Arrow

            ' Disposing and clearing the source here closes the window in which
            ' CurrentCancellationTokenSource can be used.
            _cancellationTokenSource?.Dispose()
            _cancellationTokenSource = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asynchronously reads attach PPs and collects their features while supporting cancellation and progress reporting.
    ''' </summary>
    ''' <param name="progress">The progress reporting interface used to report on the current progress of the task.</param>
    ''' <param name="cancellationToken">Token used to request cancellation of the task, if necessary.</param>
    ''' <returns>A task that represents the asynchronous operation.</returns>
    Private Async Function ReadAttachPPsAndCollectFeaturesInternalAsync(progress As IProgress(Of ClsStatusBarInfo), cancellationToken As CancellationToken) As Task
        Dim TheMsg As String = $"{ConstClassName} - {NameOf(ReadAttachPPsAndCollectFeaturesInternalAsync)}"

        Try
            cancellationToken.ThrowIfCancellationRequested()
            progress.Report(New ClsStatusBarInfo With {.Value = 0, .Message = "Initialisiere..."})
            ' Cleared first so each run starts from an empty list, including runs that exit early
            ' below.
            CSVFeaturesPresenter.VM_PCDCommands.Clear()

            progress.Report(New ClsStatusBarInfo With {.Value = 5, .Message = "Lese aktives Messprogramm..."})
            Dim oPCD As PCDLRN.Application = CSVFeaturesPresenter.VM_PCD.PCD
            Dim oPCDActivePP = oPCD.ActivePartProgram
            Dim VM_AttachPP = New ViewModel_AttachPP(New AttachPP("", oPCDActivePP.FullName, oPCDActivePP.Name))

            Dim oPCDPPs = oPCD.PartPrograms
            Dim oCmds = oPCDActivePP.Commands
            Dim cmd As PCDLRN.Command = oCmds.Item(1)


            Dim VM_ActivePP As Common.PCDConnect.ViewModel.ClsMessprogrammView = CSVFeaturesPresenter.VM_PCD.MessprogrammeView.FirstOrDefault
            ' Unless the mode always opens all attached programs, the work is skipped when there
            ' is no first program view or that view reports no change.
            If CSVFeaturesPresenter.Einlesemodus <> Common.CommonEnumerations.ENUM_EINLESEMODUSVWMP.ÖffneAlleAttachPPsImmer Then
                If VM_ActivePP Is Nothing OrElse Not VM_ActivePP.HasChange Then Exit Function
            End If


            progress.Report(New ClsStatusBarInfo With {.Value = 10, .Message = "Bereite Messprogramme vor..."})
            CSVFeaturesPresenter.WrappedPPs = Await ClsPPsWrapper.CreateAsync(False, oPCDPPs, progress, cancellationToken)

            ' With a single open program, no attached programs are walked; its wrapped commands
            ' are taken directly and VM_PCDCommands stays empty.
            If oPCDPPs.Count = 1 Then
                CSVFeaturesPresenter.WrappedCommands = CSVFeaturesPresenter.WrappedPPs.WrappedPPList.First.WrappedCommands
                progress.Report(New ClsStatusBarInfo With {.Value = 100, .Message = "Abgeschlossen"})
                Exit Function
            End If

            cancellationToken.ThrowIfCancellationRequested()
            progress.Report(New ClsStatusBarInfo With {.Value = 15, .Message = $"Prüfe {oPCDPPs.Count} offene Messprogramme..."})

            ' New View: Process open PPs
            Dim VisibleIndices As New List(Of Boolean)
            For i = 1 To oPCDPPs.Count
                If oPCDPPs.Item(i).Visible Then VisibleIndices.Add(True)
            Next

            ' Allows UI to handle any pending tasks before loop starts.
            Await Task.Yield()

            ' Index 0 of VM_AttachPPs is skipped and the loop covers entries 1 to Count-1, so with
            ' one or no entries it does not run. Each program is looked up in PCD by its FileName.
            Dim TotalPrgs = CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Count - 1
            For k = 1 To TotalPrgs
                cancellationToken.ThrowIfCancellationRequested()
                VM_AttachPP = CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs(k)

                Dim PrgName = VM_AttachPP.FileName
                Dim PPP As PCDLRN.PartProgram = i_PCD.PartPrograms.Item(PrgName)
                oCmds = PPP.Commands

                ' Progress maps program k into the band from 20 to 100, giving each program
                ' 80/TotalPrgs points. With TotalPrgs = 4 and k = 2, the band starts at 20 +
                ' CInt(0.25 * 80) = 40.
                Dim prog1 = 20 + CInt(((k - 1) / TotalPrgs) * 80)

                Dim totalCommands = oCmds.Count
                For n = 1 To totalCommands
                    cancellationToken.ThrowIfCancellationRequested()
                    cmd = oCmds.Item(n)
                    CollectAllPCDFeatureCommands(cmd, VM_AttachPP)

                    ' Only every tenth command reports progress and yields to the UI; commands
                    ' after the last multiple of ten are collected without a report.
                    If n Mod 10 <> 0 Then Continue For

                    ' Continuing the example, command 50 of 100 adds CInt(0.5 * 20) = 10, giving
                    ' 50; the last program at its last command reaches 100.
                    Dim BisherProgrammDone = (n / oCmds.Count) * (80 / TotalPrgs)
                    Dim Prg2 = prog1 + CInt(BisherProgrammDone)
                    progress.Report(New ClsStatusBarInfo With {.Value = Prg2, .Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ErstelleListeMitElementenZumVergleich} {VM_AttachPP.Name} ({n}/{oCmds.Count})"})

                    ' Allows UI to handle any pending tasks short term.
                    Await Task.Yield()
                Next
            Next

            progress.Report(New ClsStatusBarInfo With {.Value = 100, .Message = "Fertig"})


        Catch ex As OperationCanceledException
            ' Cancellation passes through unchanged so the entry point can tell it apart. Any
            ' other error is wrapped with this method's name and reported by the entry point.
            Throw
        Catch ex As Exception
            Throw New Exception($"Error in {TheMsg}: {ex.Message}", ex)
        End Try
    End Function

End Class
