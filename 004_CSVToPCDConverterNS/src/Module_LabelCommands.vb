' Deletes group commands from the active part program whose IDs match the label pattern but have
' no flow-control label with the same text, doing the deletion on a BackgroundWorker while the
' caller waits. The start method initializes the PCD connection through ClsWritePCDCommands,
' prepares the status bar, wires the three handlers, and then loops pumping events until the
' worker is no longer busy. DoWork filters the wrapped commands of the active wrapped part program
' and removes the selected groups one by one, reporting each. The progress handler shows elapsed
' time and a step count, and the completion handler restores the status bar, cursor and PCD
' visibility.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.PCDWrapper
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports PCDLRN

Module Module_LabelCommands

    ''' <summary>
    ''' Set when DoWork begins; both the progress handler and the completion handler measure elapsed
    ''' time from it.
    ''' </summary>
    Private i_Date1 As DateTime
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_CSVFeatures As ViewModel_CSVFeatures
    Private i_VM_StatusBar As ClsStatusBarPresenter
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PartProgram
    Private i_Cmds As Commands
    Private i_AsyncWorker As BackgroundWorker
    Private ReadOnly i_ListOfGroupsCommands As New List(Of ClsUID)

    ''' <summary>
    ''' Every call creates a new worker and replaces the shared fields, and the method returns only
    ''' after the worker has stopped, so callers continue once the deletions are done.
    ''' </summary>
    Public Sub DeleteStructurLabels_FromBackGroundWorker(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
        Dim currentMethod As String = $"{NameOf(Module_LabelCommands)} - {NameOf(DeleteStructurLabels_FromBackGroundWorker)}"

        Try
            i_AsyncWorker = New BackgroundWorker()
            i_VM_CSVFeatures = VM_CSVFeatures
            i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            Dim writePCDCommands As New ClsWritePCDCommands(VM_CSVFeatures)
            ' If InitializePCD reports failure, the method returns before any status-bar change or
            ' worker start.
            If writePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, VM_CSVFeatures) = False Then
                Return
            End If

            i_PCD.Maximize()

            If Not i_VM_CSVFeatures.VM_CSVSettings.IsPCDVisible Then
                i_PCD.Visible = False
            End If

            i_VM_StatusBar.Hauptaktivität.Text = i_VM_CSVFeatures.Localize.Activity.DeletingGroups

            ' The maximum set here from the total command count is replaced by the group count
            ' when the first progress report arrives.
            With i_VM_StatusBar.ProgressBar
                .IsIndeterminate = False
                .Maximum = 1.0
                .Maximum = CDbl(i_Cmds.Count)
                .Visibility = Visibility.Visible
                i_VM_StatusBar.Timer.Visibility = Visibility.Visible
            End With

            AddHandler i_AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged_DeleteStructurLabels
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted_DeleteStructurLabels
            AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork_DeleteStructurLabels

            i_AsyncWorker.WorkerReportsProgress = True
            i_ListOfGroupsCommands.Clear()

            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync()
            Else
                i_VM_MainWindow.Cursor = Cursors.Wait
                i_AsyncWorker.RunWorkerAsync()
            End If

            ' Waits until the worker is no longer busy, calling PresenterServices.PumpEvents on
            ' each pass instead of blocking outright.
            While i_AsyncWorker.IsBusy
                PresenterServices.PumpEvents()
            End While
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, currentMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and catches its own exceptions, so a failure part-way leaves the
    ''' groups already removed deleted and reaches the completion handler as a normal finish.
    ''' </summary>
    Private Sub BwAsync_DoWork_DeleteStructurLabels(sender As Object, e As DoWorkEventArgs)
        Dim currentMethod As String = $"{NameOf(Module_LabelCommands)} - {NameOf(BwAsync_DoWork_DeleteStructurLabels)}"

        Try
            i_Date1 = DateTime.Now
            Dim mc As MatchCollection = Nothing
            ' One pattern tests both label text and group IDs, and a command qualifies only when
            ' the pattern matches exactly once, so zero or two matches exclude it.
            Dim regresmbl As New Regex(RegexPattern.PatternVW_Label)
            Dim sbI As New ClsStatusBarInfo()
            Dim ClsPPCommands As ClsCommandsWrapper = i_VM_CSVFeatures.WrappedPPs.ActiveWrappedPP.WrappedCommands

            ' Labels are the commands of type 73 whose flow-control label qualifies.
            Dim searchResult As List(Of ClsCommandWrapper) = ClsPPCommands.Where(Function(x)
                                                                                      If x.Type = CType(73, OBTYPE) Then
                                                                                          mc = regresmbl.Matches(x.WFlowControl.Label)
                                                                                          If mc.Count = 1 Then Return True
                                                                                      End If
                                                                                      Return False
                                                                                  End Function).ToList()
            ' Groups are the commands of type 72 whose ID qualifies.
            Dim listGrpCmd As List(Of ClsCommandWrapper) = ClsPPCommands.Where(Function(x)
                                                                                    If x.Type = CType(72, OBTYPE) Then
                                                                                        mc = regresmbl.Matches(x.ID)
                                                                                        If mc.Count = 1 Then Return True
                                                                                    End If
                                                                                    Return False
                                                                                End Function).ToList()
            ' A group is kept when at least one collected label equals its ID, however many
            ' labels do.
            Dim selectedJLabels As List(Of ClsCommandWrapper) = listGrpCmd.Where(Function(x) Not searchResult.Any(Function(y) String.Equals(y.WFlowControl.Label, x.ID))).ToList()
            ' The maximum counts all qualifying groups, not only those deleted, and index is each
            ' group's 1-based position among them: with five groups where the 2nd and 5th are
            ' deleted, progress reports 2 and then 5 of 5.
            sbI.PGBMaximum = listGrpCmd.Count

            ' Iterating the ToList snapshot lets each command be removed from the part program
            ' without changing the sequence being looped over.
            For Each wcommand As ClsCommandWrapper In selectedJLabels
                Dim index As Integer = listGrpCmd.IndexOf(wcommand) + 1
                sbI.Message = i_VM_CSVFeatures.Localize.Activity.DeletingStructurLabels & " " & wcommand.ID
                i_AsyncWorker.ReportProgress(index, sbI)
                wcommand.Cmd.Remove()
            Next
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, currentMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Raised through the starting thread's context after DoWork ends.
    ''' </summary>
    Private Sub BwAsync_RunWorkerCompleted_DeleteStructurLabels(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim currentMethod As String = $"{NameOf(Module_LabelCommands)} - {NameOf(BwAsync_RunWorkerCompleted_DeleteStructurLabels)}"

        Try
            If e.Error IsNot Nothing Then
                CustomMessageBox.Show(e.Error.Message)
            ElseIf Not e.Cancelled Then
                Dim t2 As DateTime = DateTime.Now
                Dim ts As New TimeSpan(t2.Ticks - i_Date1.Ticks)
                Dim msg As String = "Time for deleting the existing groups:"
                Dim s2 As String = String.Empty
                s2 &= msg & vbCrLf
                s2 &= vbCrLf
                s2 &= "      " & ts.Hours.ToString().PadLeft(2, "0"c) & ":" & ts.Minutes.ToString().PadLeft(2, "0"c) & ":" & ts.Seconds.ToString().PadLeft(2, "0"c)
                i_VM_StatusBar.Hauptaktivität.Text = i_VM_CSVFeatures.Localize.Activity.Ready
                ' The elapsed time shown during the run is cleared once the run finishes without
                ' error or cancellation.
                i_VM_StatusBar.Timer.Text = String.Empty
                PresenterServices.PumpEvents()
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, currentMethod, MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Runs in every case, so PCD becomes visible again even when it was hidden at the
            ' start and the run failed.
            If i_PCD IsNot Nothing Then
                i_PCD.Visible = True
            End If

            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Collapsed
            i_VM_StatusBar.Progress.Visibility = Visibility.Collapsed
            i_VM_MainWindow.Cursor = Cursors.Arrow
            PresenterServices.PumpEvents()
        End Try
    End Sub

    Private Sub BwAsync_ProgressChanged_DeleteStructurLabels(sender As Object, e As ProgressChangedEventArgs)
        Dim currentMethod As String = $"{NameOf(Module_LabelCommands)} - {NameOf(BwAsync_ProgressChanged_DeleteStructurLabels)}"

        Try
            Dim sbi As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)
            Dim t2 As DateTime = DateTime.Now
            Dim ts As New TimeSpan(t2.Ticks - i_Date1.Ticks)
            ' Elapsed time since DoWork began, each part padded to two digits; 95 seconds shows as
            ' 00:01:35.
            Dim lbltext As String = ts.Hours.ToString().PadLeft(2, "0"c) & ":" & ts.Minutes.ToString().PadLeft(2, "0"c) & ":" & ts.Seconds.ToString().PadLeft(2, "0"c)
            i_VM_StatusBar.Timer.Text = lbltext
            Dim prgbar As ClsProgressBarPresenter = i_VM_StatusBar.ProgressBar
            ' The maximum comes from each report, so the bar switches from the command count set
            ' at start to the qualifying group count.
            prgbar.Maximum = sbi.PGBMaximum
            prgbar.Value = e.ProgressPercentage.ToString()
            i_VM_StatusBar.Progress.Text = e.ProgressPercentage & " " & i_VM_CSVFeatures.Localize.Activity.Message_Of & " " & sbi.PGBMaximum
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, currentMethod, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
End Module
