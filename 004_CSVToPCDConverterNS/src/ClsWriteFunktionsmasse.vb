' Turns the Funktionsmass entries marked for writing into commands of the connected PCDLRN part
' program. Sub_WriteFunktionsmasse_FromBackgroundWorker filters the marked entries, connects to
' PCDLRN, prepares the status bar and starts a BackgroundWorker, then pumps UI events until that
' worker stops. The worker writes each entry, optionally between a begin and an end group, by
' dispatching on its Art to one Schreibe_Funktionsmass_ routine, while ProgressChanged and
' RunWorkerCompleted update the status bar. All writers share i_Cmds and its insertion point: each
' adds a command and moves the insertion point after it, so commands appear in the order they are
' written. Exceptions are shown in message boxes rather than rethrown.
Imports System.Text.RegularExpressions
Imports Common.ProcessThePPCommands.SharedPattern
Imports System.Windows
Imports System.Windows.Input
Imports System.ComponentModel
Imports Common.WpfCustomControlLib
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD.WriteFeaturesToPP

''' <summary>
''' One instance holds the view models, worker and PCDLRN handles of a write run; the main method
''' fills these fields, and the worker handlers and Schreibe routines read them.
''' </summary>
Friend Class ClsWriteFunktionsmasse 

    ''' <summary>
    ''' Appended to an entry ID to name the two generic features that
    ''' Schreibe_3D_Distance_Funktionsmass uses as Feat1 and Feat2; TMAX also names its generic
    ''' feature with SUFFIX_01.
    ''' </summary>
    Friend Const SUFFIX_01 As String = "_01"
    Friend Const SUFFIX_02 As String = "_02"

    ''' <summary>
    ''' Used only to build the message box captions in New and in the main write method.
    ''' </summary>
    Private Const ConstClassName As String = "ViewModel_Commands"

    ''' <summary>
    ''' The numeric value is passed unchanged as the toggle index of the dimension output field in
    ''' Schreibe_2D3D_Distance_Funktionsmass, so changing these numbers changes what that field is
    ''' set to.
    ''' </summary>
    Public Enum ENUM_OUTPUT
        BOTH = 3
        NONE = 4
    End Enum

    ''' <summary>
    ''' Selects whether DISTANZMINMAX builds its names, its banner text and its array expression
    ''' with the text MIN or MAX.
    ''' </summary>
    Public Enum ENUM_MINMAX
        MIN = 0
        MAX = 1
    End Enum

#Region " members "
    ''' <summary>
    ''' Both presenters are first set in New and then replaced from the workspace passed to the main
    ''' write method.
    ''' </summary>
    Dim WorkspacePresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_Workspace
    Dim CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures

    ''' <summary>
    ''' The Funktionsmass objects 
    ''' </summary>
    Dim i_VM_FunktionsmasseToBeWritten As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmasse

#Region " For Showing the Progress in the StatusBar"
    ''' <summary>
    ''' Status bar and main window view models, read from the CSV features presenter at the start of
    ''' each write run.
    ''' </summary>
    Dim i_VM_StatusBar As ClsStatusBarPresenter
    Dim i_VM_MainWindow As CSVToPCDConverter_NS.ViewModel.ViewModel_MainWindow
    ''' <summary>
    ''' A new worker is created per run; its handlers read the fields of this instance.
    ''' </summary>
    Dim i_AsyncWorker As BackgroundWorker
    ''' <summary>
    ''' Start time of the run; it is set again in DoWork, so the elapsed times shown count from the
    ''' worker's start.
    ''' </summary>
    Dim i_Date1 As DateTime
#End Region

    ''' <summary>
    ''' Handed to InitializePCD in the main method and again in DoWork; once it returns True, the
    ''' code uses them as the application, part program and command list to write into.
    ''' </summary>
    Dim i_PCD As PCDLRN.Application
    Dim i_Pp As PCDLRN.PartProgram
    Dim i_Cmds As PCDLRN.Commands
#End Region

    Private _IsIPDFileReadAlready As Boolean = False
    Public Property IsIPDFileReadAlready As Boolean
        Get
            Return _IsIPDFileReadAlready
        End Get
        Set(ByVal value As Boolean)
            _IsIPDFileReadAlready = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the presenter and reads the workspace from it; if reading the workspace throws, the
    ''' error is shown and WorkspacePresenter stays Nothing.
    ''' </summary>
    Public Sub New(ByVal _CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures)
        Dim sProcName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")

        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            WorkspacePresenter = CSVFeaturesPresenter.VM_AvalonWorkspace
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

#Region " Main Methods for writing the PCD Commands "
    ''' <summary>
    ''' Runs one write pass and returns only after the worker has stopped, because the loop at the
    ''' end keeps pumping UI events while the worker is busy. VM_Workspace is ByRef but is only read
    ''' here.
    ''' </summary>
    Public Sub Sub_WriteFunktionsmasse_FromBackgroundWorker(ByRef VM_Workspace As CSVToPCDConverter_NS.ViewModel.ViewModel_Workspace)
        Dim sProcName As String = String.Format("{0} - {1}", ConstClassName, "Sub_WriteFunktionsmasse_FromBackgroundWorker")

        Try
            ' These presenters replace the ones set in New, so the run works on the workspace
            ' passed in.
            WorkspacePresenter = VM_Workspace
            CSVFeaturesPresenter = WorkspacePresenter.VM_CSVFeatures
            i_VM_MainWindow = CSVFeaturesPresenter.VM_MainWindow
            i_VM_StatusBar = CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar

            ' A fresh collection is built per call, so only entries collected in this call are
            ' written and counted.
            i_VM_FunktionsmasseToBeWritten = New CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmasse(CSVFeaturesPresenter)

            ' Entries that are marked but already present in the part program are unmarked and
            ' skipped, and unmarked entries are ignored. Example: A (marked), B (marked, present)
            ' and C (unmarked) give a list holding only A, and B loses its mark.
            For Each item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass In CSVFeaturesPresenter.VM_Funktionsmasse.ListCollectionView_Funktionsmasse
                If item.IsMarkedToWriteIt Then
                    If item.IsAlreadyPresentInPP Then
                        item.IsMarkedToWriteIt = False
                    Else
                        i_VM_FunktionsmasseToBeWritten.Add(item)
                    End If
                End If
            Next
            i_AsyncWorker = New BackgroundWorker

            i_Date1 = Date.Now
            Dim iPCD_Commands As New ClsWritePCDCommands(CSVFeaturesPresenter)
            ' When PCDLRN cannot be initialised, the method returns before any progress UI or
            ' worker is started.
            If Not iPCD_Commands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then Return
            i_PCD.Maximize()

            ' A hidden PCDLRN window is made visible again in the Finally block of
            ' BwAsync_RunWorkerCompleted.
            If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then
                i_PCD.Visible = False
            End If
            '----------------------------------------------------------------------------------------------------
            i_VM_MainWindow.Cursor = Cursors.Wait

            ' The bar counts entries, not percent. DoWork reports the 1-based position of each
            ' entry, so with 4 entries it reports 1 to 4 and ends at Maximum.
            i_VM_StatusBar.ProgressBar.IsIndeterminate = False
            i_VM_StatusBar.ProgressBar.Value = 0
            i_VM_StatusBar.ProgressBar.Maximum = i_VM_FunktionsmasseToBeWritten.Count
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible

            ' The handlers are attached before RunWorkerAsync. WorkerReportsProgress must be True,
            ' or ReportProgress in DoWork throws.
            AddHandler i_AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted
            AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork
            i_AsyncWorker.WorkerReportsProgress = True

            ' The worker was created a few lines above, so IsBusy is False here and the Else
            ' branch starts it.
            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync()
            Else
                i_VM_MainWindow.Cursor = Cursors.Wait

                i_AsyncWorker.RunWorkerAsync()
            End If

            ' Holds this method until the worker stops, while still letting the progress and
            ' completion events run on the UI thread.
            While i_AsyncWorker.IsBusy
                ' Keep UI messages moving, so the form remains 
                ' responsive during the asynchronous operation.
                ViewModel.Services.PresenterServices.PumpEvents()
            End While

        Catch ex As Exception
            ' Errors raised while starting or waiting land here; errors inside the worker are
            ' shown by its own handlers.
            CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub
#End Region

#Region "Backgroundworker"

    ''' <summary>
    ''' Runs on the worker thread and writes the collected entries in list order. An exception stops
    ''' the loop, so later entries stay unwritten and keep their flags.
    ''' </summary>
    Private Sub BwAsync_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        ' Unique IDs of the current entry's begin and end group commands. They are kept so the
        ' insertion point can be moved back between the two commands and later past the end group.
        Dim piGrStartIndex1 As Integer
        Dim piGrStartIndex2 As Integer
        Dim piGrEndIndex1 As Integer
        Dim piGrEndIndex2 As Integer

        Try
            ' Restarts the timer so the elapsed time covers only the writing.
            i_Date1 = Date.Now

            Dim iPCD_Commands As New ClsWritePCDCommands(CSVFeaturesPresenter)
            ' PCDLRN is initialised again here for the worker. Returning early ends the worker
            ' without an error, so RunWorkerCompleted still shows the time as for a normal run.
            If Not iPCD_Commands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then Return

            If i_Pp IsNot Nothing Then
                ' Puts the edit window into command mode before commands are added.
                i_Pp.EditWindow.CommandMode()
                i_PCD.Maximize()
            End If

            For Each item In i_VM_FunktionsmasseToBeWritten
                ' IndexOf returns the first match, so the reported position is the entry's 1-based
                ' place; a repeated entry reports the same position for both copies.
                Dim index As Integer = i_VM_FunktionsmasseToBeWritten.IndexOf(item) + 1
                i_AsyncWorker.ReportProgress(index, item)
                ' --------------------------------------------------------- 

                Dim pCMD_WriteGroup As PCDLRN.Command = i_Cmds.LastCommand
                ' Each entry starts writing after the last command of the program, so entries
                ' follow one another at its end.
                i_Cmds.InsertionPointAfter(pCMD_WriteGroup)

                ' The group is built as a begin command followed by an end command, and the
                ' insertion point then returns to just after the begin command so the entry's
                ' commands land inside. Example: a program ending in X becomes X, BEGIN, END; a
                ' writer adding A and B then gives X, BEGIN, A, B, END.
                If CSVFeaturesPresenter.VM_CSVSettings.IsWriteGroups Then
                    pCMD_WriteGroup = i_Cmds.Add(PCDLRN.OBTYPE.CMD_EDIT_BEGIN_GROUP, True)
                    Schreibe_DMISLikeToPP.Sub_AssignArm(pCMD_WriteGroup, ENUM_ARMASSIGNMENT.ARM1, False)
                    pCMD_WriteGroup.ID = "Funktionsmass " & item.PosNr & " " & item.ID
                    pCMD_WriteGroup.Marked = True

                    ' The begin group's unique ID is kept so the command can be found again after
                    ' the end group has been added behind it.
                    pCMD_WriteGroup.GetUniqueID(piGrStartIndex1, piGrStartIndex2)
                    i_Cmds.InsertionPointAfter(pCMD_WriteGroup)

                    pCMD_WriteGroup = i_Cmds.Add(PCDLRN.OBTYPE.CMD_EDIT_END_GROUP, True)
                    Schreibe_DMISLikeToPP.Sub_AssignArm(pCMD_WriteGroup, ENUM_ARMASSIGNMENT.ARM1, False)
                    pCMD_WriteGroup.Marked = True
                    pCMD_WriteGroup.ReDraw()

                    ' Saved so the insertion point can be placed after this end group once the
                    ' entry is written.
                    pCMD_WriteGroup.GetUniqueID(piGrEndIndex1, piGrEndIndex2)

                    ' Finds the begin group again and places the insertion point after it, between
                    ' the begin and end commands.
                    pCMD_WriteGroup = i_Cmds.FindByUniqueID(piGrStartIndex1, piGrStartIndex2)
                    i_Cmds.InsertionPointAfter(pCMD_WriteGroup)

                    pCMD_WriteGroup.ReDraw()
                End If

                ' Each supported Art has its own writer, and all of them share i_Cmds. With groups
                ' on, the writer receives the begin group as its starting command; without groups
                ' it receives the former last command.
                Select Case item.Art
                    Case ViewModel.ENUM_MERKMALART.TMAX
                        Schreibe_Funktionsmass_TMAX(pCMD_WriteGroup, item)

                    Case ViewModel.ENUM_MERKMALART.DISTANZ
                        Schreibe_Funktionsmass_DISTANZ(pCMD_WriteGroup, item)

                    Case ViewModel.ENUM_MERKMALART.DISTANZMAX
                        Schreibe_Funktionsmass_DISTANZMINMAX(pCMD_WriteGroup, item, ENUM_MINMAX.MAX)

                    Case ViewModel.ENUM_MERKMALART.DISTANZMIN
                        Schreibe_Funktionsmass_DISTANZMINMAX(pCMD_WriteGroup, item, ENUM_MINMAX.MIN)

                    Case ViewModel.ENUM_MERKMALART.LAGE
                        Schreibe_Funktionsmass_LAGE(pCMD_WriteGroup, item)

                    Case ViewModel.ENUM_MERKMALART.SYMMETRIE
                        Schreibe_Funktionsmass_SYMMETRIE(pCMD_WriteGroup, item)

                    ' Reached for Art values without a writer above, such as POSITION or UNKNOWN.
                    ' The inner Select only picks a label for the message, leaving it empty for
                    ' any other value, and nothing is written for the entry.
                    Case Else
                        Dim sDIMT As String = String.Empty
                        Select Case item.Art
                            Case ViewModel.ENUM_MERKMALART.DISTANZ
                                sDIMT = "ENUM_MERKMALART.DISTANZ"
                            Case ViewModel.ENUM_MERKMALART.DISTANZMAX
                                sDIMT = "ENUM_MERKMALART.DISTANZMAX"
                            Case ViewModel.ENUM_MERKMALART.DISTANZMIN
                                sDIMT = "ENUM_MERKMALART.DISTANZMIN"
                            Case ViewModel.ENUM_MERKMALART.LAGE
                                sDIMT = "ENUM_MERKMALART.LAGE"
                            Case ViewModel.ENUM_MERKMALART.POSITION
                                sDIMT = "ENUM_MERKMALART.POSITION"
                            Case ViewModel.ENUM_MERKMALART.SYMMETRIE
                                sDIMT = "ENUM_MERKMALART.SYMMETRIE"
                            Case ViewModel.ENUM_MERKMALART.UNKNOWN
                                sDIMT = "ENUM_MERKMALART.DCA3"
                        End Select
                        CustomMessageBox.Show("Not yet supported: " & sDIMT, "Module_WriteFunktionsmasse", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Select

                item.Verify_IsWritable()

                ' Moves the insertion point past the entry's end group, so the group encloses only
                ' this entry's commands.
                If CSVFeaturesPresenter.VM_CSVSettings.IsWriteGroups Then
                    pCMD_WriteGroup = i_Cmds.FindByUniqueID(piGrEndIndex1, piGrEndIndex2)
                    i_Cmds.InsertionPointAfter(pCMD_WriteGroup)
                End If


                ' Funktionsmass was written...
                If i_Cmds.Item(item.ID) IsNot Nothing Then
                    ' A command with the entry's ID now exists, so the entry is flagged present
                    ' and is no longer selected for the next run.
                    item.IsMarkedToWriteIt = False
                    item.IsAlreadyPresentInPP = True
                Else
                    ' No command with that ID was found; the mark stays as the writer left it.
                    item.IsAlreadyPresentInPP = False
                End If
            Next
        Catch ex As Exception
            ' Any exception ends the whole loop, not only the current entry.
            CustomMessageBox.Show(ex.Message,
                                  "bwAsync_DoWork_ImportCSVFiles",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after DoWork ends. The Finally block restores PCDLRN visibility, the cursor and the
    ''' progress bar however the run ended.
    ''' </summary>
    Private Sub BwAsync_RunWorkerCompleted(ByVal sender As Object,
                    ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            ' The elapsed time and the ready status are set only for a run that neither failed nor
            ' was cancelled.
            If (e.Error IsNot Nothing) Then
                CustomMessageBox.Show(e.Error.Message)

            ElseIf Not e.Cancelled Then
                Dim pDate2 As DateTime = Date.Now

                ' Elapsed time comes from the tick difference. Days are left out of the text, so
                ' 3725 seconds appear as 01:02:05.
                Dim pSpan As New TimeSpan(pDate2.Ticks - i_Date1.Ticks)

                Dim sHeader As String = "Time for writing the Commands:"
                Dim sMsg As String = String.Empty

                sMsg &= sHeader & vbCrLf
                sMsg &= vbCrLf
                sMsg &= "      " & pSpan.Hours.ToString.PadLeft(2, "0"c) & ":" & pSpan.Minutes.ToString.PadLeft(2, "0"c) & ":" & pSpan.Seconds.ToString.PadLeft(2, "0"c)

                For Each item In WorkspacePresenter._files
                    Dim vm As CSVToPCDConverter_NS.ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder = TryCast(item, CSVToPCDConverter_NS.ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder)
                Next

                ' Resets the status text and clears the timer, so the last elapsed time no longer
                ' shows.
                i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                i_VM_StatusBar.Timer.Text = String.Empty
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message,
                                  "BwAsync_RunWorkerCompleted",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Error)
        Finally
            ' PCDLRN is made visible even if it was hidden for the run.
            If i_PCD IsNot Nothing Then
                i_PCD.Visible = True
            End If
            i_VM_MainWindow.Cursor = Cursors.Arrow

            i_VM_StatusBar.Progress.Text = String.Empty
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread for each ReportProgress call in DoWork.
    ''' </summary>
    Public Sub BwAsync_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        Try
            ' The cast throws if the progress bar is not a ClsProgressBarPresenter, and the Catch
            ' below then shows that error.
            With CType(i_VM_StatusBar.ProgressBar, ClsProgressBarPresenter)
                .IsIndeterminate = False
                .Visibility = Visibility.Visible
            End With

            ' UserState carries the entry passed to ReportProgress; its ID is used in the status
            ' text.
            Dim sta As ViewModel.ViewModel_Funktionsmass = CType(e.UserState, ViewModel.ViewModel_Funktionsmass)

            Dim pDate2 As DateTime = Date.Now

            ' Uses the same elapsed-time format as on completion, measured from the reset in
            ' DoWork.
            Dim pSpan As New TimeSpan(pDate2.Ticks - i_Date1.Ticks)
            Dim st_Time As String = pSpan.Hours.ToString.PadLeft(2, "0"c) & ":" & pSpan.Minutes.ToString.PadLeft(2, "0"c) & ":" & pSpan.Seconds.ToString.PadLeft(2, "0"c)

            i_VM_StatusBar.Timer.Visibility = Visibility.Visible
            i_VM_StatusBar.Timer.Text = st_Time
            i_VM_StatusBar.Timer.Visibility = Visibility.Visible

            With CType(i_VM_StatusBar.ProgressBar, ClsProgressBarPresenter)
                .IsIndeterminate = False
                ' ProgressPercentage holds the 1-based entry position, which matches the Maximum
                ' set to the entry count. For the second of five entries the progress text reads
                ' 2, the localized "of" word and 5.
                .Value = e.ProgressPercentage
                .Visibility = Visibility.Visible
            End With

            i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Writing_FunktionsmassFor & " " & sta.ID & "..."
            i_VM_StatusBar.Progress.Text = e.ProgressPercentage & " " & CSVFeaturesPresenter.Localize.Activity.Activity_Of & " " & i_VM_FunktionsmasseToBeWritten.Count
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WritePCDCommands - BwAsync_ProgressChanged()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

#Region " Schreibe "
    ''' <summary>
    ''' Adds a five-line banner comment with the label, PosNr and ID in its middle line, then moves
    ''' the insertion point after it. Cmd is ByRef, so the caller's variable ends up holding the new
    ''' comment.
    ''' </summary>
    Private Function Schreibe_Kommentar_Funktionsmass(ByRef Cmd As PCDLRN.Command, item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass, sKommentar As String) As Boolean
        Dim bRet As Boolean = False

        Try
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_EDIT_COMMENT, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_TOGGLESTRING, 0)
            Cmd.PutText("============================================", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_SPECIFIED_RIGHT_TEXT, 1)
            Cmd.PutText("                                            ", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_SPECIFIED_RIGHT_TEXT, 2)
            ' Example: the label DISTANZ AUSWERTUNG, PosNr 7 and ID A1 give " DISTANZ AUSWERTUNG 7
            ' A1".
            Cmd.PutText(" " & sKommentar & " " & item.PosNr & " " & item.ID, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_SPECIFIED_RIGHT_TEXT, 3)
            Cmd.PutText("                                            ", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_SPECIFIED_RIGHT_TEXT, 4)
            Cmd.PutText("============================================", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_SPECIFIED_RIGHT_TEXT, 5)
            i_Cmds.InsertionPointAfter(Cmd)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_Kommentar_Funktionsmass()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Maps the single tolerance direction to a workplane command: X gives ZY, Y gives XY and Z
    ''' gives XZ. D3 returns True without writing a workplane, and any other direction keeps the XY
    ''' default. A count other than one throws, the Catch shows it, and the function returns False.
    ''' </summary>
    Private Function Schreibe_Workplane_Funktionsmass(item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass) As Boolean

        Dim bRet As Boolean = False

        Try
            Dim cmd As PCDLRN.Command

            Dim iAxis As PCDLRN.ENUM_AXIS_TYPE = PCDLRN.ENUM_AXIS_TYPE.PLANE_XY
            If item.ToleranzAusrichtung.Count = 1 Then
                Select Case item.ToleranzAusrichtung(0).Ausrichtung
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.X
                        iAxis = PCDLRN.ENUM_AXIS_TYPE.PLANE_ZY
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.Y
                        iAxis = PCDLRN.ENUM_AXIS_TYPE.PLANE_XY
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.Z
                        iAxis = PCDLRN.ENUM_AXIS_TYPE.PLANE_XZ
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.D3
                        bRet = True
                        Exit Try
                End Select

            Else
                Throw New Exception("Schreibe_Workplane_Funktionsmass() - item.ToleranzAusrichtung.Count <> 1")
            End If

            cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_DIM_TRFM_WORKPLANE, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            cmd.Marked = True
            cmd.SetToggleString(1 + iAxis, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FORMAT_DIM_WP, 0)
            ' Later commands of the entry follow the workplane.
            i_Cmds.InsertionPointAfter(cmd)

            bRet = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_Workplane_Funktionsmass()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Adds one distance dimension between two features and returns its nominal, or 0 if anything
    ''' throws. X, Y and Z give a CMD_DIM with the matching 2D axis, and D3 gives a single-feature
    ''' dimension with axis D2_D3. The entry needs exactly one tolerance direction; otherwise the
    ''' method throws before any command is added.
    ''' </summary>
    Private Function Schreibe_2D3D_Distance_Funktionsmass(item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass,
                                                          sDimID As String, sFeat1ID As String, sFeat2ID As String,
                                                          OUTPUT_TOGGLE_INDEX As ENUM_OUTPUT) As Double
        Dim dRet As Double = 0

        Try
            Dim iDimtAxisType As PCDLRN.ENUM_DIM_AXISTYPE = PCDLRN.ENUM_DIM_AXISTYPE.D2_D3

            '# Distance 2D / 3D
            If item.ToleranzAusrichtung.Count = 1 Then

                Dim sAxis As String = item.ToleranzAusrichtung(0).Ausrichtung.ToString
                Select Case item.ToleranzAusrichtung(0).Ausrichtung
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.X
                        iDimtAxisType = PCDLRN.ENUM_DIM_AXISTYPE.D2_X
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.Y
                        iDimtAxisType = PCDLRN.ENUM_DIM_AXISTYPE.D2_Y
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.Z
                        iDimtAxisType = PCDLRN.ENUM_DIM_AXISTYPE.D2_Z
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.D3
                        iDimtAxisType = PCDLRN.ENUM_DIM_AXISTYPE.D2_D3

                    Case Else
                        Throw New Exception("Schreibe_Funktionsmass_DISTANZ - Not Supported: " & sAxis)
                End Select
            Else
                Throw New Exception("Schreibe_Funktionsmass_DISTANZ - item.ToleranzAusrichtung.Count <> 1")
            End If


            Dim Cmd As PCDLRN.Command
            ' The command type is chosen apart from the axis, but both choices follow the same
            ' direction value, which the checks above already limited to X, Y, Z or D3.
            Select Case item.ToleranzAusrichtung(0).Ausrichtung
                Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.X,
                         CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.Y,
                         CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.Z

                    Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_DIM, True)
                Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.D3
                    Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_DIM_SINGLE_FEATURE, True)
                Case Else
                    Throw New Exception("Schreibe_Funktionsmass_DISTANZ - Not Supported: " & item.ToleranzAusrichtung(0).Ausrichtung.ToString)
            End Select

            ' The ENUM_OUTPUT value is the toggle index here. DISTANZ passes BOTH, and
            ' DISTANZMINMAX passes NONE for its helper distances.
            Cmd.SetToggleString(OUTPUT_TOGGLE_INDEX, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_DIM_OUTPUT, 0)

            Dim dimc As PCDLRN.DimensionCmd = Cmd.DimensionCommand
            dimc.ID = sDimID
            dimc.AXIS = iDimtAxisType

            ' The two features are set as expressions at positions 1 and 2 of the feature field.
            Cmd.SetExpression(sFeat1ID, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FEAT0, 1)
            Cmd.SetExpression(sFeat2ID, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FEAT0, 2)

            If (item.ToleranzAusrichtung IsNot Nothing) AndAlso (item.ToleranzAusrichtung.Count > 0) Then
                ' Minus takes the negated lower tolerance: UTol 0.2 and OTol 0.3 give Minus -0.2
                ' and Plus 0.3.
                dimc.Minus = item.ToleranzAusrichtung(0).UTol * -1
                dimc.Plus = item.ToleranzAusrichtung(0).OTol
            End If

            ' NOMINAL is read only after Evaluate, so the returned value comes from the evaluated
            ' dimension.
            dimc.Evaluate()

            ' Flags the entry as written once the dimension is added; DISTANZMINMAX calls this
            ' method once per distance.
            item.IsAlreadyPresentInPP = True
            item.IsMarkedToWriteIt = False

            i_Cmds.InsertionPointAfter(Cmd)

            ' DISTANZMINMAX averages these returned nominals.
            dRet = dimc.NOMINAL
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_2D3D_Distance_Funktionsmass()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try

        Return dRet
    End Function

    ''' <summary>
    ''' Adds the final single-feature dimension named item.ID between the features ID_01 and ID_02,
    ''' with the nominal set to the value passed in. DISTANZMINMAX creates both features before
    ''' calling this and passes the mean of its distances.
    ''' </summary>
    Private Function Schreibe_3D_Distance_Funktionsmass(item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass, dNominal As Double) As Boolean

        Dim bRet As Boolean = False

        Try
            '# Distance 3D
            Dim iDimtAxisType As PCDLRN.ENUM_DIM_AXISTYPE = PCDLRN.ENUM_DIM_AXISTYPE.D2_D3

            Dim Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_DIM_SINGLE_FEATURE, True)
            ' Uses the same toggle value as ENUM_OUTPUT.BOTH.
            Cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_DIM_OUTPUT, 0)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)

            Dim dimc As PCDLRN.DimensionCmd = Cmd.DimensionCommand
            dimc.ID = item.ID
            dimc.AXIS = iDimtAxisType

            dimc.Feat1 = item.ID & SUFFIX_01
            dimc.Feat2 = item.ID & SUFFIX_02
            ' Set after the features are assigned and before Evaluate runs.
            dimc.NOMINAL = dNominal
            If (item.ToleranzAusrichtung IsNot Nothing) AndAlso (item.ToleranzAusrichtung.Count > 0) Then
                dimc.Minus = item.ToleranzAusrichtung(0).UTol * -1
                dimc.Plus = item.ToleranzAusrichtung(0).OTol
            End If

            dimc.Evaluate()

            item.IsAlreadyPresentInPP = True
            item.IsMarkedToWriteIt = False

            i_Cmds.InsertionPointAfter(Cmd)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_3D_Distance_Funktionsmass()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Writes a location block after Cmd: a begin command with ID Dim_ID referring to Feat1_ID, one
    ''' axis line for each X, Y or Z tolerance direction carrying that direction's tolerance, and an
    ''' end command. Cmd is ByRef and ends on the end command. The method throws, and writes
    ''' nothing, when the entry has no tolerance direction or no measuring point.
    ''' </summary>
    Private Function Schreibe_Lage_Funktionsmass(ByRef Cmd As PCDLRN.Command, item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass, Feat1_ID As String, Dim_ID As String) As Boolean

        Dim bRet As Boolean = False

        Try
            If item.ToleranzAusrichtung.Count = 0 Then
                Throw New Exception("Schreibe_Lage_Funktionsmass - item.ToleranzAusrichtung.Count = 1")
            End If
            If item.Messpunkte.Count = 0 Then
                Throw New Exception("Schreibe_Lage_Funktionsmass - item.Messpunkte.Count = 1")
            End If

            ' Location - Begin
            '-----------------------------------------------
            i_Cmds.InsertionPointAfter(Cmd)
            ' Cmd comes from the caller as either a banner or a feature, so the block starts right
            ' after it.
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_BEGIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.UNDEFINED, False)

            Dim dimc As PCDLRN.DimensionCmd = Cmd.DimensionCommand
            dimc.ID = Dim_ID
            Cmd.SetExpression(Feat1_ID, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FEAT0, 0)
            dimc.Evaluate()

            'Toleranzausrichtung
            For Each Ausrichting In item.ToleranzAusrichtung
                ' Only X, Y and Z add a line. The insertion point is first moved after the
                ' previous command, which keeps the lines in list order: directions X then Z give
                ' BEGIN, X, Z, END.
                Select Case Ausrichting.Ausrichtung
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.X
                        i_Cmds.InsertionPointAfter(Cmd)
                        Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_DIM_X, True)
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.Y
                        i_Cmds.InsertionPointAfter(Cmd)
                        Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_DIM_Y, True)
                    Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.Z
                        i_Cmds.InsertionPointAfter(Cmd)
                        Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_DIM_Z, True)
                End Select

                Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.UNDEFINED, False)

                Dim dimc_A As PCDLRN.DimensionCmd = Cmd.DimensionCommand
                ' Each axis line gets its own direction's tolerances, with UTol negated.
                dimc_A.Minus = Ausrichting.UTol * -1
                dimc_A.Plus = Ausrichting.OTol
            Next


            ' Location - End
            '-----------------------------------------------
            i_Cmds.InsertionPointAfter(Cmd)
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_END, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.UNDEFINED, False)

            ' The flags are set after the end command is added.
            item.IsAlreadyPresentInPP = True
            item.IsMarkedToWriteIt = False

            i_Cmds.InsertionPointAfter(Cmd)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_Lage_Funktionsmass()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Adds an ASSIGN command of the form left = right. A left side starting with a digit gets the
    ''' prefix F_, so 3A becomes F_3A, and because the parameter is ByRef the caller sees the new
    ''' name. An empty left side throws at the index after the command was added, and the Catch
    ''' shows the error.
    ''' </summary>
    Private Function Schreibe_Assign_Funktionsmass(ByRef sLeftSide As String, sRightSide As String) As Boolean

        Dim bRet As Boolean = False

        Try
            Dim cmd As PCDLRN.Command

            cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ASSIGN_BEGIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            cmd.Marked = True

            ' IsNumeric is applied to the first character only.
            If IsNumeric(sLeftSide(0)) Then sLeftSide = "F_" & sLeftSide
            cmd.PutText(sLeftSide, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 0)
            cmd.PutText(sRightSide, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            cmd.ReDraw()

            i_Cmds.InsertionPointAfter(cmd)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_Assign_Funktionsmass()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Adds a generic feature named item.ID plus SUFFIX_01. Its measured value is the sMeasValue
    ''' expression and its theoretical point is sTheoValue. DISTANZMINMAX passes the MIN_ or MAX_
    ''' variable and the mean nominal.
    ''' </summary>
    Private Function Schreibe_GenericFeature_Funktionsmass(item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass,
                                                           sMeasValue As String, sTheoValue As String) As Boolean
        Dim bRet As Boolean = False
        Try
            Dim cmd As PCDLRN.Command

            ' Generic Feature
            cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_CREATE_GX, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            cmd.Marked = True
            cmd.SetExpression(sMeasValue, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_MEAS_CMD_VALUE_3, 0)
            cmd.SetExpression(sTheoValue, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_CREATE_GX_POINT_1, 0)
            cmd.ID = item.ID & SUFFIX_01
            i_Cmds.InsertionPointAfter(cmd)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_Assign_Funktionsmass()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try

        Return bRet
    End Function

    Private Function Schreibe_LocationDimensionForDistMinMax_Funktionsmass(item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass, dNominal As Double) As Boolean

        Dim bRet As Boolean = False

        Try
            ' Location - Begin
            Dim cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_BEGIN, True)
            cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_DIM_OUTPUT, 0)
            Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            cmd.Marked = True

            cmd.ID = "FUM_" & item.ID
            cmd.PutText(item.ID, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FEAT0, 0)
            i_Cmds.InsertionPointAfter(cmd)


            'Toleranzausrichtung
            Select Case item.ToleranzAusrichtung(0).Ausrichtung
                Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.X
                    cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_DIM_X, True)
                Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.Y
                    cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_DIM_X, True)
                Case CSVToPCDConverter_NS.ViewModel.ENUM_MERKMALACHSE.Z
                    cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_DIM_Z, True)

                Case Else
                    cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_DIM_Z, True)
            End Select
            Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            cmd.Marked = True
            Dim dimc As PCDLRN.DimensionCmd = cmd.DimensionCommand
            dimc.NOMINAL = dNominal
            If (item.ToleranzAusrichtung IsNot Nothing) AndAlso (item.ToleranzAusrichtung.Count > 0) Then
                dimc.Minus = item.ToleranzAusrichtung(0).UTol * -1
                dimc.Plus = item.ToleranzAusrichtung(0).OTol
            End If
            cmd.ReDraw()
            i_Cmds.InsertionPointAfter(cmd)


            ' Location - End
            '-----------------------------------------------
            cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_END, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            cmd.Marked = True

            i_Cmds.InsertionPointAfter(cmd)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_LocationDimensionForDistMinMax_Funktionsmass()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Joins the items, each with Suffix appended, into an ARRAY expression. D1_MIN and D2_MIN with
    ''' .MEAS give ARRAY(D1_MIN.MEAS,D2_MIN.MEAS), and an empty list gives ARRAY().
    ''' </summary>
    Private Function Greate_ArrayString_Funktionsmass(ItemList As List(Of String),
                                                      Suffix As String) As String
        Dim sRet As String = String.Empty

        Try
            '------------------
            ' Distance array
            Dim sDistArray = "ARRAY("
            For Each it In ItemList
                ' The last-item test uses IndexOf, which finds the first occurrence. If the last
                ' item also appears earlier in the list, no occurrence counts as last and every
                ' one receives a comma.
                If ItemList.IndexOf(it) = ItemList.Count - 1 Then
                    sDistArray &= it & Suffix
                Else
                    sDistArray &= it & Suffix & ","
                End If
            Next
            sDistArray &= ")"

            sRet = sDistArray
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Greate_ArrayString_Funktionsmass()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try

        Return sRet
    End Function
#End Region

#Region " Sub Schreibe.."
    ''' <summary>
    ''' Writes a maximum-deviation evaluation along the normal. For each measuring point it adds a
    ''' location block FUM_&lt;point ID&gt; with a formula-min dimension on RT, nominal 0 and the
    ''' entry's tolerance. It then assigns each point's RT.DEV to &lt;ID&gt;_1, &lt;ID&gt;_2 and so
    ''' on, and collects these in &lt;ID&gt;_ARR. It takes MAX and MIN of the array and their
    ''' absolute values, and two IF blocks put the value with the larger magnitude into
    ''' &lt;ID&gt;_MAX. That value feeds generic feature &lt;ID&gt;_01, and a last location block
    ''' named item.ID dimensions it.
    ''' </summary>
    Private Sub Schreibe_Funktionsmass_TMAX(ByVal Cmd As PCDLRN.Command, item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass)
        Try
            Schreibe_Kommentar_Funktionsmass(Cmd, item, "MAX AUSWERTUNG IN NORMALENRICHTUNG")

            Dim DimID As String
            Dim dimc As PCDLRN.DimensionCmd

            ' Generate the ArrayString for the "MIN" Spalt Calclulation...
            '------------------------------------------------------------
            ' For each measurepoint (Spalt) a Distance against the calculated NormalAxis-value is calculated
            Dim Cnt As Integer = 0
            ' Holds the FUM_ dimension IDs in measuring-point order; the second loop looks them up
            ' by the point's index.
            Dim DevFeaturesArray As New List(Of String)
            For Each pm In item.Messpunkte
                Cnt += 1

                Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_BEGIN, True)
                Cmd.SetToggleString(4, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_DIM_OUTPUT, 0)
                Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
                Cmd.Marked = True

                'Dimension ID (FUM_ID)
                DimID = String.Empty
                ' Example: a point with ID P3 gets the block ID FUM_P3, which is later read back
                ' as FUM_P3.RT.DEV.
                DimID = "FUM_" & pm.ID
                Cmd.ID = DimID

                Dim TheorValue As String = pm.ID
                TheorValue = pm.IDFullName
                ' The same full point name is set at positions 0 and 1 of the feature field.
                Cmd.SetExpression(TheorValue, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FEAT0, 0)

                ' Add the Featureinformation
                Cmd.SetExpression(TheorValue, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FEAT0, 1)

                Cmd.SetToggleString(4, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_DIM_OUTPUT, 0)
                DevFeaturesArray.Add(DimID)


                ' Dimension for the Abweichung from the Normale
                i_Cmds.InsertionPointAfter(Cmd)
                Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_DIM_FORMULA_MIN, True)
                Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
                Cmd.Marked = True
                Cmd.PutText("RT", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ARRAYDEVMASTER, 0)

                dimc = Cmd.DimensionCommand
                ' Each point is measured against nominal 0, using the entry's first tolerance
                ' direction.
                dimc.NOMINAL = 0
                If (item.ToleranzAusrichtung IsNot Nothing) AndAlso (item.ToleranzAusrichtung.Count > 0) Then
                    dimc.Minus = item.ToleranzAusrichtung(0).UTol * -1
                    dimc.Plus = item.ToleranzAusrichtung(0).OTol
                End If

                Cmd.ReDraw()
                i_Cmds.InsertionPointAfter(Cmd)

                ' End Dimension for the MesspunktAbweichung from the NormalenRichtung
                Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_END, True)
                Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
                Cmd.Marked = True
            Next

            Cnt = 0
            Dim sArrayCollection As New List(Of String)
            Dim ArrayName As String
            ' Names follow the counter, not the point ID: for entry A1 with three points they are
            ' A1_1, A1_2 and A1_3. An entry ID starting with a digit gets F_, so 12 becomes
            ' F_12_1.
            For Each MP In item.Messpunkte
                Cnt += 1
                ' Name the ArrayElement
                ArrayName = item.ID & "_" & CStr(Cnt)

                If IsNumeric(ArrayName(0)) Then
                    ArrayName = "F_" & ArrayName
                End If

                ' Name the ArrayElement
                sArrayCollection.Add(ArrayName)

                '-----------------------------------
                ' Assign for the Funktionsmass      ' A1_Spalt.RT.DEV  " & DevFeatureName & ".RT.DEV"
                Dim sFeatureDev As String = DevFeaturesArray.Item(item.Messpunkte.IndexOf(MP)) & ".RT.DEV"
                ' Example: the second point's assign reads A1_2 = FUM_<second point ID>.RT.DEV.
                i_Cmds.InsertionPointAfter(Cmd)
                Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ASSIGN_BEGIN, True)
                Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
                Cmd.Marked = True
                Cmd.PutText(ArrayName, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 0)
                Cmd.PutText(sFeatureDev, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
                Cmd.ReDraw()
                i_Cmds.InsertionPointAfter(Cmd)
            Next

            ' Generate the Array from the CollectioString 
            Dim sArrayDev = item.ID & "_ARR"
            If IsNumeric(sArrayDev(0)) Then
                sArrayDev = "F_" & sArrayDev
            End If
            Dim sArrayDevContent = "ARRAY("
            For Each it In sArrayCollection
                ' The comma test compares with the number of measuring points, which equals the
                ' number of collected names. Three points give ARRAY(A1_1,A1_2,A1_3).
                If sArrayCollection.IndexOf(it) = item.Messpunkte.Count - 1 Then
                    sArrayDevContent &= it
                Else
                    sArrayDevContent &= it & ","
                End If
            Next
            sArrayDevContent &= ")"

            i_Cmds.InsertionPointAfter(Cmd)
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ASSIGN_BEGIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            Cmd.PutText(sArrayDev, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 0)
            Cmd.PutText(sArrayDevContent, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Cmd.ReDraw()
            i_Cmds.InsertionPointAfter(Cmd)


            ' Get the MaxValue from the devArray
            Dim sMaxVarInArray = item.ID & "_MAXARR"
            If IsNumeric(sMaxVarInArray(0)) Then
                sMaxVarInArray = "F_" & sMaxVarInArray
            End If
            ' MAX and MIN of the array are stored separately so their absolute values can be
            ' compared below.
            Dim sMaxVarInArrayContent As String = "MAX(" & sArrayDev & ")"
            '------------------------------------
            i_Cmds.InsertionPointAfter(Cmd)
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ASSIGN_BEGIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            Cmd.PutText(sMaxVarInArray, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 0)
            Cmd.PutText(sMaxVarInArrayContent, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Cmd.ReDraw()

            ' Get the MinValue from the devArray
            Dim sMinVarInArray = item.ID & "_MINARR"
            If IsNumeric(sMinVarInArray(0)) Then
                sMinVarInArray = "F_" & sMinVarInArray
            End If
            Dim sMinVarInArrayContent As String = "MIN(" & sArrayDev & ")"
            '------------------------------------
            i_Cmds.InsertionPointAfter(Cmd)
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ASSIGN_BEGIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            Cmd.PutText(sMinVarInArray, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 0)
            Cmd.PutText(sMinVarInArrayContent, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Cmd.ReDraw()

            ' Get the Abs(Value) from the MaxArrayVar 
            Dim sMaxVarInArrayAbs = item.ID & "_MAXARRABS"
            If IsNumeric(sMaxVarInArrayAbs(0)) Then
                sMaxVarInArrayAbs = "F_" & sMaxVarInArrayAbs
            End If
            Dim sMaxVarInArrayAbsContent As String = "ABS(" & sMaxVarInArray & ")"
            '------------------------------------
            i_Cmds.InsertionPointAfter(Cmd)
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ASSIGN_BEGIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            Cmd.PutText(sMaxVarInArrayAbs, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 0)
            Cmd.PutText(sMaxVarInArrayAbsContent, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Cmd.ReDraw()

            ' Get the Abs(Value) from the MinArrayVar 
            Dim sMinVarInArrayAbs = item.ID & "_MINARRABS"
            If IsNumeric(sMinVarInArrayAbs(0)) Then
                sMinVarInArrayAbs = "F_" & sMinVarInArrayAbs
            End If
            Dim sMinVarInArrayAbsContent As String = "ABS(" & sMinVarInArray & ")"
            '------------------------------------
            i_Cmds.InsertionPointAfter(Cmd)
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ASSIGN_BEGIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            Cmd.PutText(sMinVarInArrayAbs, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 0)
            Cmd.PutText(sMinVarInArrayAbsContent, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Cmd.ReDraw()


            ' If max abs Value is greater than min abs Value create maximum Dimension with Minus Sign
            Dim piGrIndex1 As Common.PCDWrapper.ClsUID = New Common.PCDWrapper.ClsUID()    ' Start
            Dim piGrIndex2 As Common.PCDWrapper.ClsUID = New Common.PCDWrapper.ClsUID()    ' End

            i_Cmds.InsertionPointAfter(Cmd)
            ' Each IF is added with a placeholder condition, followed by its ENDIF. The IF is
            ' found again by its unique ID and receives the real condition, and the insertion
            ' point moves just after it so the assign lands between IF and ENDIF. The insertion
            ' point then moves past the ENDIF.
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_IF, True)
            Cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            Cmd.PutText("3", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_IF_BRANCH, 0)

            ' piGrIndex1 keeps the IF's unique ID and piGrIndex2 keeps the ENDIF's; both are
            ' overwritten for the second IF block.
            With piGrIndex1
                Cmd.GetUniqueID(.Hi, .Lo)
            End With

            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ENDIF, True)
            Cmd.Marked = True
            Cmd.PutText("3", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_IF_BRANCH, 0)

            With piGrIndex2
                Cmd.GetUniqueID(.Hi, .Lo)
            End With

            Cmd = i_Cmds.FindByUniqueID(piGrIndex1.Hi, piGrIndex1.Lo)
            ' When the minimum's magnitude is at least the maximum's, <ID>_MAX takes the signed
            ' minimum. Example: MIN -0.4 and MAX 0.3 give 0.4 >= 0.3, so <ID>_MAX becomes -0.4. A
            ' tie also picks the minimum.
            Cmd.SetExpression(sMinVarInArrayAbs & ">=" & sMaxVarInArrayAbs, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Cmd.ReDraw()
            i_Cmds.InsertionPointAfter(Cmd)

            Dim sDimMaxContent = item.ID & "_MAX"
            If IsNumeric(sDimMaxContent(0)) Then
                sDimMaxContent = "F_" & sDimMaxContent
            End If
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ASSIGN_BEGIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            Cmd.PutText(sDimMaxContent, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 0)
            Cmd.PutText(sMinVarInArray, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Cmd.ReDraw()
            i_Cmds.InsertionPointAfter(Cmd)


            Cmd = i_Cmds.FindByUniqueID(piGrIndex2.Hi, piGrIndex2.Lo)
            i_Cmds.InsertionPointAfter(Cmd)
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_IF, True)
            Cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            Cmd.PutText("3", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_IF_BRANCH, 0)

            Cmd.GetUniqueID(piGrIndex1.Hi, piGrIndex1.Lo)

            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ENDIF, True)
            Cmd.Marked = True
            Cmd.PutText("3", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_IF_BRANCH, 0)

            Cmd.GetUniqueID(piGrIndex2.Hi, piGrIndex2.Lo)

            Cmd = i_Cmds.FindByUniqueID(piGrIndex1.Hi, piGrIndex1.Lo)
            ' Example for this complementary condition: MIN -0.1 and MAX 0.3 give 0.1 < 0.3, so
            ' <ID>_MAX becomes 0.3. The two conditions exclude each other, so exactly one of the
            ' two assigns runs.
            Cmd.SetExpression(sMinVarInArrayAbs & "<" & sMaxVarInArrayAbs, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Cmd.ReDraw()
            i_Cmds.InsertionPointAfter(Cmd)

            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ASSIGN_BEGIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            Cmd.PutText(sDimMaxContent, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_LEFT, 0)
            Cmd.PutText(sMaxVarInArray, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ASSIGN_RIGHT, 0)
            Cmd.ReDraw()
            i_Cmds.InsertionPointAfter(Cmd)

            Cmd = i_Cmds.FindByUniqueID(piGrIndex2.Hi, piGrIndex2.Lo)
            ' Writing continues after the second ENDIF.
            i_Cmds.InsertionPointAfter(Cmd)
            ' If max abs Value is greater than min abs Value create maximum Dimension with Minus Sign
            '-----------------------------------------------------------------------------------------

            ' Create Generic Feature
            '-------------------------------------
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_CREATE_GX, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            ' The generic feature's measured value is the chosen signed deviation.
            Cmd.SetExpression(sDimMaxContent, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_MEAS_CMD_VALUE_3, 0)
            Cmd.ID = item.ID & SUFFIX_01
            i_Cmds.InsertionPointAfter(Cmd)

            ' Dimension
            '-------------------
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_BEGIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            DimID = String.Empty
            DimID = item.ID
            Cmd.ID = DimID
            Cmd.PutText(item.ID & SUFFIX_01, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FEAT0, 0)
            i_Cmds.InsertionPointAfter(Cmd)

            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_DIM_FORMULA_MIN, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            Cmd.PutText("RT", PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_ARRAYDEVMASTER, 0)
            dimc = Cmd.DimensionCommand
            ' Nominal 0 again, so the dimension shows the chosen deviation against the entry's
            ' tolerance.
            dimc.NOMINAL = 0
            If (item.ToleranzAusrichtung IsNot Nothing) AndAlso (item.ToleranzAusrichtung.Count > 0) Then
                dimc.Minus = item.ToleranzAusrichtung(0).UTol * -1
                dimc.Plus = item.ToleranzAusrichtung(0).OTol
            End If

            Cmd.ReDraw()
            i_Cmds.InsertionPointAfter(Cmd)

            ' End Dimension
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_END, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Cmd.Marked = True
            i_Cmds.InsertionPointAfter(Cmd)

            item.IsAlreadyPresentInPP = True
            item.IsMarkedToWriteIt = False

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_Funktionsmass_TMAX()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a distance between the first two measuring points as dimension item.ID, after a
    ''' banner and a workplane, with the output toggle set to BOTH. Fewer than two points throw at
    ''' the index, and a False workplane result throws; the Catch shows both.
    ''' </summary>
    Private Sub Schreibe_Funktionsmass_DISTANZ(Cmd As PCDLRN.Command, item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass)
        Try
            Schreibe_Kommentar_Funktionsmass(Cmd, item, "DISTANZ AUSWERTUNG")

            If Not Schreibe_Workplane_Funktionsmass(item) Then Throw New Exception("Schreibe_Funktionsmass_DISTANZ - Failed")

            Dim sFeat1ID As String = item.Messpunkte(0).IDFullName
            Dim sFeat2ID As String = item.Messpunkte(1).IDFullName
            Schreibe_2D3D_Distance_Funktionsmass(item, item.ID, sFeat1ID, sFeat2ID, ENUM_OUTPUT.BOTH)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_Funktionsmass_TMAX()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a location evaluation after a banner. Both cmds and i_Cmds get the insertion point
    ''' placed after the banner.
    ''' </summary>
    Private Sub Schreibe_Funktionsmass_LAGE(Cmd As PCDLRN.Command, item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass)
        Dim cmds As PCDLRN.Commands
        Try
            ' cmds is taken from the incoming command before the banner replaces Cmd.
            cmds = Cmd.Parent

            Schreibe_Kommentar_Funktionsmass(Cmd, item, "LAGE AUSWERTUNG")

            cmds.InsertionPointAfter(Cmd)
            i_Cmds.InsertionPointAfter(Cmd)

            Dim sFeat1_ID As String = item.Messpunkte(0).IDFullName
            Dim sDim_ID As String = item.ID
            Dim r As New Regex(RegexPattern.PatternFunktionsMassJALRALIX)
            ' When the entry ID matches the pattern exactly once, a coincide-line feature named
            ' item.ID is built from the first point. The location block then refers to that
            ' feature under the dimension ID item.ID plus _SPL. Otherwise the block refers to the
            ' point directly under the dimension ID item.ID.
            If r.Matches(item.ID).Count = 1 Then
                'LAGE IDENTIFIED

                Cmd = cmds.Add(PCDLRN.OBTYPE.CMD_FEATURES_COINCIDE_LINE, True)
                Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
                Dim FeatCmd As PCDLRN.FeatCmd = Cmd.FeatureCommand
                Cmd.SetExpression(sFeat1_ID, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FEAT0, 1)
                FeatCmd.Evaluate(PCDLRN.EVALUATION_TYPES.IDEAL)
                FeatCmd.ID = item.ID
                Cmd.ReDraw()

                sFeat1_ID = item.ID
                sDim_ID = item.ID & "_SPL"
            End If

            ' Cmd is either the banner or the new feature, and the location block follows it.
            Schreibe_Lage_Funktionsmass(Cmd, item, sFeat1_ID, sDim_ID)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_Funktionsmass_LAGE()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an axis feature named item.ID from the first two measuring points and registers it in
    ''' the PCD commands view model against the first attached part program. It then writes a
    ''' location block FUM_&lt;ID&gt; that refers to the feature. The method needs at least two
    ''' measuring points and one attached part program; otherwise an index throws and the Catch
    ''' shows the error.
    ''' </summary>
    Private Sub Schreibe_Funktionsmass_SYMMETRIE(ByVal Cmd As PCDLRN.Command, item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass)
        Try
            Schreibe_Kommentar_Funktionsmass(Cmd, item, "SYMMETRIE AUSWERTUNG")

            ' Symmetric alignment
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_ALN_GX_AXIS_CONTROL_POINTS, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            Dim FeatCmd As PCDLRN.FeatCmd = Cmd.FeatureCommand
            Cmd.SetExpression(item.Messpunkte(0).IDFullName, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FEAT0, 1)
            Cmd.SetExpression(item.Messpunkte(1).IDFullName, PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_FEAT0, 2)
            FeatCmd.Evaluate(PCDLRN.EVALUATION_TYPES.IDEAL)
            FeatCmd.ID = item.ID

            Dim vm As ViewModel.ViewModel_PCDCommands = CSVFeaturesPresenter.VM_PCDCommands
            Dim nVMCmd As New ViewModel.ViewModel_PCDCommand(Cmd, CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs(0), CSVFeaturesPresenter)

            vm.Add(nVMCmd)


            i_Cmds.InsertionPointAfter(Cmd)


            ' Measuring points of this entry whose ID equals the entry ID are flagged present.
            For Each funMass In CSVFeaturesPresenter.VM_Funktionsmasse
                For Each cmVal In item.Messpunkte
                    If String.Equals(cmVal.ID, item.ID) Then
                        cmVal.IsAlreadyPresentInPP = True
                    End If
                Next
            Next

            ' The location block refers to the feature's ID, which equals item.ID.
            Schreibe_Lage_Funktionsmass(Cmd, item, FeatCmd.ID, "FUM_" & item.ID)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message,
                                  "Module_WriteFunktionsmasse - Schreibe_Funktionsmass_SYMMETRIE()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the minimal or maximal distance over several point pairs. Each pair gets a helper
    ''' dimension &lt;distance ID&gt;_MIN or _MAX without output, and their nominals are averaged.
    ''' The measured values are gathered in ARRAY_DISTMIN or ARRAY_DISTMAX, and MIN_&lt;ID&gt; or
    ''' MAX_&lt;ID&gt; takes the extreme value. Generic feature &lt;ID&gt;_01 carries that value
    ''' with the mean as its theoretical value. A final 3D dimension item.ID between &lt;ID&gt;_01
    ''' and &lt;ID&gt;_02 uses the mean as its nominal.
    ''' </summary>
    Private Sub Schreibe_Funktionsmass_DISTANZMINMAX(Cmd As PCDLRN.Command, item As CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass, MODE_MINMAX As ENUM_MINMAX)
        Try
            Dim sModeMINMAX = String.Empty
            Select Case MODE_MINMAX
                Case ENUM_MINMAX.MIN
                    sModeMINMAX = "MIN"
                Case ENUM_MINMAX.MAX
                    sModeMINMAX = "MAX"
            End Select

            ' The label becomes MINIMALES or MAXIMALES followed by the rest of the text.
            Schreibe_Kommentar_Funktionsmass(Cmd, item, sModeMINMAX & "IMALES DISTANZMASS AUSWERTUNG")
            ' Its result is not checked here; the distances are written either way.
            Schreibe_Workplane_Funktionsmass(item)

            ' Calculate Distance [1..] 
            '-------------------------
            Dim DistIDList As New List(Of String)
            Dim DistList As New List(Of Double)
            For Each dis In item.VM_Distanzen
                ' Example: distance D2 in MIN mode gets the helper ID D2_MIN, which is later read
                ' as D2_MIN.MEAS.
                Dim sDimID = dis.ID & "_" & sModeMINMAX
                DistIDList.Add(sDimID)
                Dim dNominalDist = Schreibe_2D3D_Distance_Funktionsmass(item, sDimID, dis.VM_Messpunkt_1.IDFullName, dis.VM_Messpunkt_2.IDFullName, ENUM_OUTPUT.NONE)
                DistList.Add(dNominalDist)
            Next

            ' Calculate the Mid-Value for the Distanzes
            Dim mid As Double = 0
            For i As Integer = 0 To DistList.Count - 1
                mid += DistList(i)
            Next
            ' Arithmetic mean of the nominals: 10.0 and 10.4 give 10.2. With no distances this is
            ' 0 / 0 in Double, which yields NaN instead of throwing.
            mid = mid / DistList.Count


            ' Create Assign- Distance to Array [1..]
            '---------------------------------------
            ' Distance to Array.MEAS assign
            Dim sLeftSide = "ARRAY_DIST" & sModeMINMAX
            ' For two distances D1 and D2 this builds ARRAY_DISTMIN =
            ' ARRAY(D1_MIN.MEAS,D2_MIN.MEAS).
            Schreibe_Assign_Funktionsmass(sLeftSide, Greate_ArrayString_Funktionsmass(DistIDList, ".MEAS"))


            ' Create Assign- Ist Mass from Array by Array(MIN or MAX)
            '--------------------------------------------------------
            Schreibe_Assign_Funktionsmass(sModeMINMAX & "_" & item.ID, sModeMINMAX & "(" & sLeftSide & ")")


            ' The assign above gives, for example, MIN_A1 = MIN(ARRAY_DISTMIN). The generic
            ' feature uses MIN_A1 as its measured value and the mean as its theoretical value,
            ' written with a decimal point through the invariant culture.
            Schreibe_GenericFeature_Funktionsmass(item, sModeMINMAX & "_" & item.ID, mid.ToString(System.Globalization.CultureInfo.InvariantCulture))

            ' Create Dimension 3D - 3MASS for FuMass
            '---------------------------------------
            Cmd = i_Cmds.Add(PCDLRN.OBTYPE.CMD_CREATE_GX, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT.ARM1, False)
            ' The second feature gets only its ID here; it is the Feat2 target of the final
            ' dimension.
            Cmd.ID = item.ID & SUFFIX_02

            ' Passes the mean as the nominal of the final dimension.
            Schreibe_3D_Distance_Funktionsmass(item, mid)

            ' The flags are set again after the final dimension, as the helper distances already
            ' did.
            item.IsAlreadyPresentInPP = True
            item.IsMarkedToWriteIt = False

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WriteFunktionsmasse - Schreibe_Funktionsmass_DISTANZMINMAX()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Exclamation)
        End Try
    End Sub
#End Region

End Class
