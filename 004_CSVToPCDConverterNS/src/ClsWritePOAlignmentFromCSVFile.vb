' Writes an alignment built from CSV features into a PCDLRN part program, working through the part
' program's command collection. WriteAlignmentAsync is the entry point. It stores the view models
' and PCDLRN objects in instance fields, checks the preconditions and verifies the features. It
' then runs DoAlignmentWork on a worker task while a Progress handler updates the status bar.
' DoAlignmentWork branches on the alignment type: an iteration path writes vector points between a
' start and an end label, and an RPS or 3-2-1 path writes a label-and-GOTO skeleton first, then
' places holes, other points and the alignment command relative to those labels. The remaining
' writers emit alignment, best-fit and tolerance-loop commands that refer to fixed WKS_ label
' names, so the matching skeleton has to be in the program before they run.
Imports System.Collections.ObjectModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.LambdaExpressionBuilder
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports WriteToPCD = Common.WriteToPCD
Imports CSVConverter.Common
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>
''' Holds the state of one write run. The i_ fields, ALGCommandView and the alignment feature list
''' are filled by WriteAlignmentAsync and then read by DoAlignmentWork and the structure writers.
''' Those methods therefore assume that WriteAlignmentAsync has run first on the same instance.
''' </summary>
Public Class ClsWritePOAlignmentFromCSVFile

    ''' <summary>
    ''' Prefix for the method names used as dialog captions and trace text. For example,
    ''' DoAlignmentWork reports as "ClsWritePOAlignmentFromCSVFile - DoAlignmentWork".
    ''' </summary>
    Private Const ConstClassName = "ClsWritePOAlignmentFromCSVFile"

    ' --- Klassenreferenzen ---
    Private i_PCD As PCDLRN.Application
    ''' <summary>
    ''' The part program being written to. If it is still Nothing when SchreibeTipAndVectorPoint
    ''' runs, that method takes it from the parent of the command collection it was handed.
    ''' </summary>
    Private i_Pp As PCDLRN.PartProgram
    ''' <summary>
    ''' Command collection of the part program. Feature look-ups by ID search it, and the
    ''' tolerance-check assignments in the best-fit writers are inserted through it directly rather
    ''' than through a local alias.
    ''' </summary>
    Private i_Cmds As PCDLRN.Commands
    ''' <summary>
    ''' Only used by WriteAlignmentAsync to step from the "WKS" command to its successor and test
    ''' whether that successor is a branch.
    ''' </summary>
    Private i_Cmd As PCDLRN.Command
    ''' <summary>
    ''' Write mode received from the caller. WriteAlignmentAsync turns a new ALG alignment into a
    ''' plain new alignment before storing it, and DoAlignmentWork and the post-run steps branch on
    ''' the stored value.
    ''' </summary>
    Private i_EinstellpunkteSchreiben As ENUM_EINSTELLPUNKTE_SCHREIBEN
    ''' <summary>
    ''' Feature rows of the ALG command being written. DoAlignmentWork rejects the whole run when
    ''' any row is already present in the part program as a feature or as a vector point.
    ''' </summary>
    Private AlignmentFeaturesFromCSVFileViewList As ObservableCollection(Of ClsFeatureAndOprInAlignmentView)

    ' --- Presenter ---
    Private ALGCommandView As ViewModel.ClsALGCommandPresenter
    ''' <summary>
    ''' View models captured at the start of WriteAlignmentAsync. The Finally block there tests each
    ''' one for Nothing, because an early exit can happen before they are assigned.
    ''' </summary>
    Private i_VM_Workspace As ViewModel.ViewModel_Workspace
    Private i_VM_MainWindow As ViewModel.ViewModel_MainWindow
    Private i_VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures
    Private i_VM_AlignmentFeatures As ViewModel.ViewModel_AlignmentFeatures
    Private i_VM_StatusBar As ClsStatusBarPresenter


    ''' <summary>
    ''' Per-axis feature sets read by Write_RPSAlignmentCommand and
    ''' Write_VectorBestfitAlignmentCommand. Their counts decide which axis becomes the level,
    ''' rotate or origin axis.
    ''' </summary>
    Private ReadOnly X_AlnFeatures As ICSVFeatures
    Private ReadOnly Y_AlnFeatures As ICSVFeatures
    Private ReadOnly Z_AlnFeatures As ICSVFeatures
    Private ReadOnly NebenRPS_AlnFeatures As ICSVFeatures
    Private ReadOnly NebenNebenRPS_AlnFeatures As ICSVFeatures
    ''' <summary>
    ''' Features that receive a dimension command and, for matching axes, an ISINTOL_ variable in
    ''' the best-fit writers.
    ''' </summary>
    Private ReadOnly BestFit_AlnFeatures As ICSVFeatures

    ''' <summary>
    ''' Per-axis features used by the Ex writers. A list of three, two or one entries selects that
    ''' axis for level, rotate or origin.
    ''' </summary>
    Private ReadOnly RPSFeaturesInX As List(Of ViewModel.ViewModel_FeatureAndOperation)
    Private ReadOnly RPSFeaturesInY As List(Of ViewModel.ViewModel_FeatureAndOperation)
    Private ReadOnly RPSFeaturesInZ As List(Of ViewModel.ViewModel_FeatureAndOperation)

    ''' <summary>
    ''' Copy of the RMEAS-dialog setting taken at the start of WriteAlignmentAsync. Its Finally
    ''' block writes the copy back, so after a run the setting has the value it had before.
    ''' </summary>
    Private IsZeigeRMEASDialog As Boolean = False

    ''' <summary>
    ''' Shared by every instance of the class. SetDialogService and SetLocalizationService replace
    ''' these services for all instances at once, which lets tests capture messages instead of
    ''' showing them.
    ''' </summary>
    Private Shared s_dialogService As ViewModel.Services.IUserDialogService = New ViewModel.Services.MessageBoxUserDialogService()
    Private Shared s_localizationService As ViewModel.Services.ILocalizationService = New ViewModel.Services.ResxLocalizationService()

    ''' <summary>
    ''' Assigned only in the constructor. The presenter supplies the CSV feature data and the
    ''' VerifyAll object that WriteAlignmentAsync awaits before writing.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures
    Private ReadOnly CSVFeatures As ClsCSVFeatures

    ''' <summary>
    ''' Created in the constructor from the presenter. It initializes the PCDLRN objects in
    ''' WriteAlignmentAsync and runs the RMEAS feature check in DoAlignmentWork.
    ''' </summary>
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands

    ' === Methods ===
    Private Sub DoAlignmentWork(progress As IProgress(Of ClsStatusBarInfo))
        ' Runs on a worker task started by WriteAlignmentAsync and relies on the fields that
        ' method filled. Each early stop uses Exit Try, which jumps past End Try. On those paths
        ' the final "Done" trace and the reset of the label-write flag are skipped. Exceptions are
        ' reported in a dialog whose caption is this method's name.
        Dim ConstMethodName As String = $"{ConstClassName} - {NameOf(DoAlignmentWork)}"

        Try

            Trace.WriteLine($"{DateHelper.GetFormattedTime()}: {ConstMethodName} - {ALGCommandView.ID} Start")
            Dim ipdString As String = i_VM_CSVFeatures.VM_CSVSettings.IPDFileName
            ' Imports the IPD file named in the CSV settings. A result of 0 ends the work here,
            ' before any command is written to the part program.
            Dim IPDError As IPDDefaults.ENUM_IPDFILE = IPDDefaults.ImportIPDFileAndManageAllConditions(i_VM_CSVFeatures.CSVFeatures.IPDDefaults, ipdString, Avalon_Window.WindowTitle)
            If IPDError = 0 Then
                Exit Try
            End If

            ' Collects alignment rows whose feature or vector point is already in the part
            ' program. If any are found, the run stops with a dialog that lists their IDs.
            Dim LinqRPSFeaturesInError As List(Of ClsFeatureAndOprInAlignmentView) = AlignmentFeaturesFromCSVFileViewList.Where(Function(x) x.FeatureAndOprView.IsAlreadyPresentInPP = True OrElse x.FeatureAndOprView.IsVectorPointAlreadyPresentInPP = True).ToList
            If LinqRPSFeaturesInError.Count > 0 Then
                Dim ErrString As String = String.Empty
                ' Builds the ID list one per line. For example, rows with IDs P1 and P2 give "P1",
                ' a line break, "P2" and a line break, placed between the two localized message
                ' parts.
                For Each Item In LinqRPSFeaturesInError
                    ErrString &= Item.ID & vbNewLine
                Next
                s_dialogService.ShowError(s_localizationService.GetString("MessageBox_Text_ErrorSelectionRPSAlignment_1") & ":" & vbCrLf & vbCrLf & ErrString & vbCrLf & s_localizationService.GetString("MessageBox_Text_ErrorSelectionRPSAlignment_2") & vbCrLf, s_localizationService.GetString("MessageBox_Caption_ErrorSelectionRPSAlignment"))
                Exit Try
            End If

            ' Local alias of the field. Both names refer to the same command collection for the
            ' rest of the method.
            Dim PP_Cmds As PCDLRN.Commands = i_Cmds
            Dim PFM_WKS_COL_FM_CSV = ALGCommandView.AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView
            ' Hands the presenter's alignment view to the execution-order view model, so the
            ' vector-point writers see the same alignment features as this method.
            i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures = ALGCommandView.AlignmentFeaturesView
            ' Starts at 0 and is passed to every vector-point write call in this run.
            Dim PPIDX As Integer = 0
            Dim Cmd As PCDLRN.Command
            ' On the ITERATION path, each row's X, Y and Z alignment status is copied onto its fx,
            ' fy and fz flags, and the row is queued in VM_Einstellpunkte. The path writes and
            ' returns only when writing into an existing alignment. Otherwise it continues to the
            ' common steps below, where the second Select has no ITERATION case, so only the WKS
            ' and group steps apply.
            Select Case ALGCommandView.AlignmentType
                Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.ITERATION
                    For Each item In PFM_WKS_COL_FM_CSV
                        If item.StatusAlignmentFeatureView.IsAln_X Then
                            item.FeatureAndOprView.IsAln_fx = True
                        End If
                        If item.StatusAlignmentFeatureView.IsAln_Y Then
                            item.FeatureAndOprView.IsAln_fy = True
                        End If
                        If item.StatusAlignmentFeatureView.IsAln_Z Then
                            item.FeatureAndOprView.IsAln_fz = True
                        End If
                        i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.Add(item.FeatureAndOprView)
                    Next
                    ' When writing into an existing alignment, the cursor moves to the configured
                    ' label, an optional group block is written, then the start and end labels
                    ' follow. Finally the cursor returns to the start label.
                    If i_EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.An_Vorhandener_Ausrichtung_In_PP Then
                        Move_InsertionPointToPPLabel(i_VM_CSVFeatures.VM_CSVSettingsTELRILIN.InsertAtLabel, i_Cmds)
                        Cmd = PP_Cmds.CurrentCommand
                        If i_VM_CSVFeatures.VM_CSVSettings.IsWriteGroups Then
                            Dim Label_Gruppe As String = ALGCommandView.Label.Label_Group
                            ' The group writer fills UidGroupStart and UidGroupEnd. Both are used
                            ' at the end of this path to close the group and move behind it.
                            Cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_GROUP_Block(Cmd, Label_Gruppe, ALGCommandView.Label.UidGroupStart, ALGCommandView.Label.UidGroupEnd)
                            ALGCommandView.IsPresentPartially = True
                        End If

                        With ALGCommandView.Label
                            Cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(Cmd, .Label_Alignment_S, .UidLabel_S)
                            Cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(Cmd, .Label_Alignment_E, .UidLabel_E)
                            ' Moving behind the start label makes the vector points written next
                            ' land between the start and end labels just written.
                            Cmd = .UidLabel_S.FindCommandAndPositionCursorBehindIt
                        End With

                        Dim PPM_VectorPoint = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte
                        ' Wraps the queued rows' features into the collection type that the
                        ' vector-point writer accepts.
                        Dim DMIS_VectorPoint As New ICSVFeatures(PPM_VectorPoint.Select(Function(x) x.FeatureOrOperation).ToList())

                        i_VM_CSVFeatures.WritePOAlignment.WritePOVectorPoints.Write_ThePOVectorPointsInAlignment(i_VM_CSVFeatures, DMIS_VectorPoint, False, ENUM_INSERT_COMMAND_AT.InsertionPointAsActive, PPIDX, True)

                        Trace.WriteLine($"{DateHelper.GetFormattedTime()}: {ConstMethodName} - {ALGCommandView.ID} Done")
                        ' Closes the group and parks the cursor behind its end, so that commands
                        ' written later follow the group instead of landing inside it.
                        If ALGCommandView.Label.UidGroupStart IsNot Nothing Then ALGCommandView.Label.UidGroupStart.CloseGroup()
                        If ALGCommandView.Label.UidGroupEnd IsNot Nothing Then ALGCommandView.Label.UidGroupEnd.FindCommandAndPositionCursorBehindIt()
                        ' Exit Sub leaves the method here. This path skips the RMEAS check, the
                        ' WKS step and the final trace and flag reset below.
                        Exit Sub
                    End If
            End Select


            ' Runs on every path except the iteration write into an existing alignment, before the
            ' insertion point is moved to the configured label.
            WritePCDCommands.Verify_ThatAllRMEASFeaturesAreAvailable(i_VM_CSVFeatures, i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder, i_Cmds, False, ClsWritePCDCommands.ENUM_RMEAS_WRITECASE.CSV_FILE)


            ' The common path restarts at the configured label, no matter where the iteration
            ' queueing above left the cursor.
            Move_InsertionPointToPPLabel(i_VM_CSVFeatures.VM_CSVSettingsTELRILIN.InsertAtLabel, PP_Cmds)
            Cmd = PP_Cmds.CurrentCommand

            ' Passes "WKS", the same ID that the alignment writers in this class give their
            ' alignment command.
            ClsWriteFeaturesToPP.Schreibe_WKS_IfNotYetPresent(Cmd, "WKS")

            ' The same optional group block as on the iteration path, controlled by the
            ' IsWriteGroups setting.
            If i_VM_CSVFeatures.VM_CSVSettings.IsWriteGroups Then
                Dim Label_Gruppe As String = ALGCommandView.Label.Label_Group
                Cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_GROUP_Block(Cmd, Label_Gruppe, ALGCommandView.Label.UidGroupStart, ALGCommandView.Label.UidGroupEnd)
                ALGCommandView.IsPresentPartially = True
            End If

            Select Case ALGCommandView.AlignmentType
                Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.RPS, ENUM_ALIGNMENT_FROMCSVFILE_TYPE.DREI_ZWEI_EINS
                    ' Splits the selected rows by IsHole. Holes and the remaining points are
                    ' written at two different positions relative to the ALG start label.
                    Dim NWKS_Holes = PFM_WKS_COL_FM_CSV.Where(Function(x) x.FeatureAndOprView.IsHole).Select(Function(x) x.FeatureAndOprView).ToList()
                    Dim NWKS_KDE = PFM_WKS_COL_FM_CSV.Where(Function(x) x.FeatureAndOprView.IsHole = False).Select(Function(x) x.FeatureAndOprView).ToList()
                    Dim DMIS_Holes_WKS = New ICSVFeatures(NWKS_Holes.Select(Function(x) x.FeatureOrOperation).ToList())
                    Dim DMIS_KDE_WKS = New ICSVFeatures(NWKS_KDE.Select(Function(x) x.FeatureOrOperation).ToList())
                    ' The skeleton has to be written first, because every cursor move below looks
                    ' up a label UID that this call creates.
                    Schreibe321AlignmentStruktur(Cmd)

                    ALGCommandView.IsPresentPartially = True

                    ' Holes are written above the ALG start label, before the section the
                    ' alignment command later refers to.
                    Cmd = ALGCommandView.Label.UidLabel_ALG_Start.FindCommandAndPositionCursorAboveIt

                    i_VM_CSVFeatures.WritePOAlignment.WritePOVectorPoints.Write_ThePOVectorPointsInAlignment(i_VM_CSVFeatures, DMIS_Holes_WKS, False, ENUM_INSERT_COMMAND_AT.InsertionPointAsActive, PPIDX, False)
                    ' The remaining, non-hole points are written behind the ALG start label.
                    Cmd = ALGCommandView.Label.UidLabel_ALG_Start.FindCommandAndPositionCursorBehindIt


                    i_VM_CSVFeatures.WritePOAlignment.WritePOVectorPoints.Write_ThePOVectorPointsInAlignment(i_VM_CSVFeatures, DMIS_KDE_WKS, False, ENUM_INSERT_COMMAND_AT.InsertionPointAsActive, PPIDX, False)

                    ' The alignment command goes above the done label, after all the points it
                    ' uses are in place.
                    Cmd = ALGCommandView.Label.UidLabel_ALG_Done.FindCommandAndPositionCursorAboveIt
                    ' Inside the outer case this condition always holds, so the presenter's RPS
                    ' alignment writer runs each time this branch is taken.
                    Select Case ALGCommandView.AlignmentType
                        Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.RPS, ENUM_ALIGNMENT_FROMCSVFILE_TYPE.DREI_ZWEI_EINS
                            ALGCommandView.Write_RPSAlignmentCommandEx(Cmd)
                    End Select

                    ' Restores the cursor behind the end label, then closes the optional group and
                    ' moves behind its end.
                    If ALGCommandView.Label.UidLabel_E IsNot Nothing Then ALGCommandView.Label.UidLabel_E.FindCommandAndPositionCursorBehindIt()
                    If ALGCommandView.Label.UidGroupStart IsNot Nothing Then ALGCommandView.Label.UidGroupStart.CloseGroup()
                    If ALGCommandView.Label.UidGroupEnd IsNot Nothing Then ALGCommandView.Label.UidGroupEnd.FindCommandAndPositionCursorBehindIt()
                    ' Lets the presenter re-check whether its alignment now exists in the part
                    ' program.
                    ALGCommandView.VerifyIfAlignmentIsPresent()
            End Select

            i_VM_Workspace.IsWriteFromXYZCADLabelEnabled = False

            Trace.WriteLine($"{DateHelper.GetFormattedTime()}: {ConstMethodName} - {ALGCommandView.ID} Done")

        Catch ex As Exception
            ' Any exception, including failures inside the PCDLRN calls, ends the work with a
            ' dialog. The label-write flag is still reset.
            s_dialogService.ShowError(ex.Message, ConstMethodName)

            i_VM_Workspace.IsWriteFromXYZCADLabelEnabled = False
        End Try
    End Sub

    ' For Test: Plumbing für das Ersetzen der UI-Dienste durch Mocks.
    Public Shared Sub SetDialogService(dialogService As ViewModel.Services.IUserDialogService)
        ' Nothing is rejected with ArgumentNullException before the shared field changes, so the
        ' previous service stays in place.
        ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
        s_dialogService = dialogService
    End Sub

    Public Shared Sub SetLocalizationService(localizationService As ViewModel.Services.ILocalizationService)
        ' Affects every localized message and program comment produced by all instances from here
        ' on.
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localizationService = localizationService
    End Sub


    ''' <summary>
    ''' Captures the presenter and creates the command writer. If this throws, for example because
    ''' the presenter is Nothing, the error is only shown in a dialog. The read-only fields then
    ''' stay unset, and later calls on this instance fail.
    ''' </summary>
    Sub New(_CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)
        Dim ConstMethodName As String = $"{ConstClassName} - Sub New()"
        Try


            CSVFeaturesPresenter = _CSVFeaturesPresenter
            CSVFeatures = CSVFeaturesPresenter.CSVFeatures
            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)


        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstMethodName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes an optional active-tip command and an auto vector point for one CSV feature behind
    ''' Cmd. Cmd must not be Nothing. Its parent supplies the command collection and, when the field
    ''' is still unset, the part program. Errors are shown in a dialog rather than thrown to the
    ''' caller.
    ''' </summary>
    Sub SchreibeTipAndVectorPoint(CSVFeature As ClsCSVFeature, LocTipShankVector As Vektor3, ByRef Cmd As PCDLRN.Command)
        Dim ConstMethodName As String = $"{ConstClassName} - {NameOf(SchreibeTipAndVectorPoint)}"

        Try

            If Cmd Is Nothing Then Throw New Exception("Cmd Is Nothing")
            Dim Cmd_UID As New ClsUID(Cmd)

            Dim Cmds = Cmd.Parent

            If i_Pp Is Nothing Then i_Pp = Cmds.Parent

            Dim LocTipShankVector_ As New VectorPoint(CDbl(CSVFeature.X), CDbl(CSVFeature.Y), CDbl(CSVFeature.Z), LocTipShankVector.I, LocTipShankVector.J, LocTipShankVector.K)

            ' Maps the current arm number 1 or 2 to the arm enum. Any other number leaves the
            ' variable at its default.
            Dim ActualArm As Integer = i_Pp.CurrentArm
            Dim ENUM_ARMASSIGNMENT As ENUM_ARMASSIGNMENT = Nothing

            Select Case ActualArm
                Case 1
                    ENUM_ARMASSIGNMENT = ENUM_ARMASSIGNMENT.UseArm1
                Case 2
                    ENUM_ARMASSIGNMENT = ENUM_ARMASSIGNMENT.UseArm2
            End Select
            ' With arm assignment during import switched on and a slave arm connected, the
            ' feature's own assignment replaces the current arm. That assignment is also stored
            ' back on the feature.
            If i_VM_CSVFeatures.VM_CSVSettings.IsAssignArmEnvironmentDuringImport Then
                If i_Pp.ConnectedToSlave Then
                    ENUM_ARMASSIGNMENT = ClsCSVFeatures.Get_ArmAssignment(CSVFeature)
                    CSVFeature.ArmAssignment = ENUM_ARMASSIGNMENT
                End If
            End If

            ' With tip writing on, UseArm2 selects arm 2, while UseArm1 and UseAny select arm 1.
            ' Any other value leaves the current arm unchanged.
            If i_VM_CSVFeatures.VM_CSVSettings.IsWriteTip Then
                Select Case ENUM_ARMASSIGNMENT
                    Case ENUM_ARMASSIGNMENT.UseArm2
                        i_Pp.CurrentArm = 2
                    Case ENUM_ARMASSIGNMENT.UseArm1, ENUM_ARMASSIGNMENT.UseAny
                        i_Pp.CurrentArm = 1
                End Select
                Cmds.InsertionPointAfter(Cmd)

                ' Records the tip ID of Cmd when Cmd is itself an active-tip command, for the
                ' duplicate check below.
                Dim ActiveTipID As String = String.Empty
                If Cmd.IsActiveTip Then
                    ActiveTipID = Cmd.ActiveTipCommand.TipID
                End If
                ' Keeps the original command's UID, to fall back on when the new tip command is
                ' removed again.
                Dim Prev_UID As ClsUID = Cmd_UID
                Cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ACTIVETIP, True)
                Cmd_UID = (New ClsUID(Cmd))
                Dim ActiveTip = Cmd.ActiveTipCommand
                ActiveTip.SetShankVector(LocTipShankVector.I, LocTipShankVector.J, LocTipShankVector.K)

                Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ENUM_ARMASSIGNMENT, False)

                ' When the new tip's ID equals the recorded one, the added command is removed and
                ' the UID points back at the original Cmd. Repeated calls therefore do not stack
                ' identical tip commands.
                If String.Equals(ActiveTip.TipID, ActiveTipID) Then
                    Cmd.Remove()
                    Cmd_UID = Prev_UID
                End If

            End If


            ' Example: feature "H12" gets the name "H12_PO", or "_H12" for the two companies
            ' listed in the Case.
            Dim POFeatureName As String = $"{CSVFeature.CSVFeatureName}_PO"
            Select Case CSVFeature.CSVSettings.Firma
                Case ENUM_COMPANIES.Prisarex, ENUM_COMPANIES.Ixdalor
                    POFeatureName = $"_{CSVFeature.CSVFeatureName}"
            End Select

            ' Positions behind the kept tip command, or behind the original Cmd when no tip was
            ' kept, so the vector point follows it.
            Cmd = Cmd_UID.FindCommandAndPositionCursorBehindIt

            ' Position and vector come from the feature's X, Y, Z and I, J, K, converted with
            ' CDbl. The shank vector argument is used only for the tip command. "<Current
            ' Alignment>" is passed as the alignment reference.
            Schreibe_DMISLikeToPP.Schreibe_AutoVectorFeature_WithACTLThickness(CSVFeature, Cmd, CDbl(CSVFeature.X), CDbl(CSVFeature.Y), CDbl(CSVFeature.Z),
                                                                                                CDbl(CSVFeature.I), CDbl(CSVFeature.J), CDbl(CSVFeature.K),
                                                                                                "<Current Alignment>", POFeatureName)
            Cmds.InsertionPointAfter(Cmd)

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstMethodName)

        End Try
    End Sub

    ''' <summary>
    ''' Writes the label-and-GOTO skeleton of an ALG alignment, using the names and UIDs held in
    ''' ALGCommandView.Label. DoAlignmentWork then positions holes, points and the alignment command
    ''' against the UIDs this method fills.
    ''' </summary>
    Private Function Schreibe321AlignmentStruktur(ByRef cmd As PCDLRN.Command) As Boolean

        Dim ConstMethodName As String = $"{ConstClassName} - {NameOf(Schreibe321AlignmentStruktur)}"
        Dim ReturnValue As Boolean = False

        Try

            If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")
            Dim Cmds As PCDLRN.Commands = cmd.Parent

            Dim Label As ClsAlignmentLabel = ALGCommandView.Label

            ' The insertion point is set behind the given command before the first write, so the
            ' skeleton starts right after it.
            Cmds.InsertionPointAfter(cmd)

            ' For a vector best-fit type, the loop counter named in the label object is first set
            ' to 0. The call's result is not kept, so cmd still refers to the original command.
            If i_VM_AlignmentFeatures.AlignmentType = ViewModel_AlignmentFeatures.ENUM_ALIGNMENTTYPE.VECTORBESTFIT Then
                WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, Label.Label_LoopCount, "0")
            End If
            ' S and E are written back to back. The cursor then returns behind S, so everything
            ' that follows is enclosed between the two labels.
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, Label.Label_Alignment_S, Label.UidLabel_S)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, Label.Label_Alignment_E, Label.UidLabel_E)

            cmd = Label.UidLabel_S.FindCommandAndPositionCursorBehindIt
            ' Resets CHK_HRPS_CHG to 0 each time execution passes the S label.
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "CHK_HRPS_CHG", "0")

            ' Writes four labels in order: start, done, HRPS and HRPS check. Their UIDs are kept
            ' in the label object for later cursor moves.
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, Label.Label_Start, Label.UidLabel_ALG_Start)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, Label.Label_Done, Label.UidLabel_ALG_Done)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, Label.Label_HRPS, Label.UidLabel_ALG_Hrps)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, Label.Label_HRPS_CHK, Label.UidLabel_ALG_HrpsChk)

            Dim ue1 As ClsUID = Nothing
            Dim ue2 As ClsUID = Nothing
            ' Inside this IF block the flag is reset to 0 and a GOTO jumps back to the S label, so
            ' a flag set to 1 restarts the section. ue2 marks the block's end, and moving behind
            ' it places the next commands outside the block.
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_IF_ENDIF_Block(cmd, "CHK_HRPS_CHG == 1", ue1, ue2)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "CHK_HRPS_CHG", "0")
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_GOTO_COMMANDEx(cmd, Label.Label_Alignment_S)
            cmd = ue2.FindCommandAndPositionCursorBehindIt

            ' After the block come the all-done label, a jump to the E label that skips the error
            ' section, and then the error label.
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, Label.Label_AllDone, Label.UidLabel_ALG_AllDone)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_GOTO_COMMANDEx(cmd, Label.Label_Alignment_E)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, Label.Label_Error, Label.UidLabel_ALG_Error)

            ' In the error section the vector best-fit loop counter is set to 0 again.
            If i_VM_AlignmentFeatures.AlignmentType = ViewModel_AlignmentFeatures.ENUM_ALIGNMENTTYPE.VECTORBESTFIT Then
                WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, Label.Label_LoopCount, "0")
            End If
            Cmds.InsertionPointAfter(cmd)
            ' The error section ends with a marked in-line comment holding the localized error
            ' text, followed by a breakout command.
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_COMMENT, True)
            With cmd.CommentCommand
                .CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_IN_LINE
                Dim LANG_Sprache = CSVFeatures.CSVSettings.SelectedLanguage
                Dim cmt As String = s_localizationService.GetString("Comment_FehlerInRPSAusrichtung")

                .SetLine(1, cmt)
            End With
            cmd.Marked = True
            cmd.ReDraw()
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_BREAKOUT, True)

            ' Leaves the cursor behind the E label, so commands written after this call come after
            ' the whole skeleton.
            cmd = Label.UidLabel_E.FindCommandAndPositionCursorBehindIt
            Cmds.InsertionPointAfter(cmd)

            ALGCommandView.IsPresentPartially = True
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstMethodName)

        End Try
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Writes the same skeleton layout as Schreibe321AlignmentStruktur, but with fixed names:
    ''' WKS_ALIGNMENT_S and _E, WKS_START, WKS_DONE, WKS_HRPS, WKS_HRPS_CHK, WKS_ALLDONE and
    ''' WKS_ERROR. The label UIDs come from the returned commands. The branch commands and the Ex
    ''' writers refer to these literal names, so this skeleton must exist before they run.
    ''' </summary>
    Function SchreibePRSAlignmentStruktur(ByRef cmd As PCDLRN.Command) As Boolean

        Dim ConstMethodName As String = $"{ConstClassName} - {NameOf(SchreibePRSAlignmentStruktur)}"
        Dim ReturnValue As Boolean = False

        Try

            If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")

            Dim Cmds = cmd.Parent

            Cmds.InsertionPointAfter(cmd)
            Dim ue1, ue2 As ClsUID
            If i_VM_AlignmentFeatures.AlignmentType = ViewModel_AlignmentFeatures.ENUM_ALIGNMENTTYPE.VECTORBESTFIT Then
                ' WKS_LOOP_CNT is the counter that the best-fit retry loop increments and compares
                ' against 5. It is reset here for the vector best-fit type.
                WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "WKS_LOOP_CNT", "0")
            End If

            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, "WKS_ALIGNMENT_S", Nothing)
            ' Captures the start label's UID right after writing it. The cursor returns here so
            ' the commands that follow land between the two labels.
            Dim PO_Einstellpunkte_Loop_Start As New ClsUID(cmd)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, "WKS_ALIGNMENT_E", Nothing)
            Dim PO_Einstellpunkte_Loop_Ende As New ClsUID(cmd)
            cmd = PO_Einstellpunkte_Loop_Start.FindCommandAndPositionCursorBehindIt
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "CHK_HRPS_CHG", "0")

            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, "WKS_START", Nothing)

            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, "WKS_DONE", Nothing)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, "WKS_HRPS", Nothing)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, "WKS_HRPS_CHK", Nothing)

            ue1 = Nothing
            ue2 = Nothing
            ' CHK_HRPS_CHG == 1 resets the flag and jumps back to WKS_ALIGNMENT_S. ue2 is the
            ' block end, and the cursor moves behind it afterwards.
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_IF_ENDIF_Block(cmd, "CHK_HRPS_CHG == 1", ue1, ue2)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "CHK_HRPS_CHG", "0")
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_GOTO_COMMANDEx(cmd, "WKS_ALIGNMENT_S")

            cmd = ue2.FindCommandAndPositionCursorBehindIt

            ' Reaching WKS_ALLDONE jumps to WKS_ALIGNMENT_E, so the error section after WKS_ERROR
            ' is only entered by a jump.
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, "WKS_ALLDONE", Nothing)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_GOTO_COMMANDEx(cmd, "WKS_ALIGNMENT_E")
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, "WKS_ERROR", Nothing)

            If i_VM_AlignmentFeatures.AlignmentType = ViewModel_AlignmentFeatures.ENUM_ALIGNMENTTYPE.VECTORBESTFIT Then
                WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "WKS_LOOP_CNT", "0")
            End If

            Cmds.InsertionPointAfter(cmd)
            ' Error section: a marked in-line comment with the localized text, followed by a
            ' breakout command.
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_COMMENT, True)
            With cmd.CommentCommand
                .CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_IN_LINE
                Dim LANG_Sprache = CSVFeatures.CSVSettings.SelectedLanguage
                Dim cmt As String = s_localizationService.GetString("Comment_FehlerInRPSAusrichtung")
                .SetLine(1, cmt)
            End With
            cmd.Marked = True
            cmd.ReDraw()
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_BREAKOUT, True)

            ' Leaves the insertion point behind WKS_ALIGNMENT_E for whatever is written next.
            cmd = PO_Einstellpunkte_Loop_Ende.FindCommandAndPositionCursorBehindIt
            Cmds.InsertionPointAfter(cmd)

            i_VM_AlignmentFeatures.IsPresentPartially = True
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstMethodName)

        End Try
        Return ReturnValue

    End Function


    ''' <summary>
    ''' Writes an alignment command with ID "WKS" and a LOCPLN, then adds a branch to WKS_START and
    ''' WKS_ERROR. It fills the level, rotate and origin features from the X, Y and Z sets and
    ''' closes with an end-alignment command. Features are resolved by ID in the part program, and
    ''' IDs not found there are skipped.
    ''' </summary>
    Private Function Write_RPSAlignmentCommand(ByRef cmd As PCDLRN.Command) As Boolean
        Dim ReturnValue As Boolean = False

        Try


            ' The company setting is passed with each ID to the vector-point look-up below.
            Dim firma = i_VM_CSVFeatures.VM_CSVSettings.CSVSettings.Firma

            Dim Cmds As PCDLRN.Commands = cmd.Parent
            Cmds.InsertionPointAfter(cmd)
            Cmds.InsertionPointAfter(cmd)
            ' The start and end UIDs capture the two new commands, so the cursor can return to
            ' them after later inserts shift positions.
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ALIGNMENT, True)
            Dim AlignCmnd As PCDLRN.AlignCmnd = cmd.AlignmentCommand
            cmd.Marked = True
            Dim AlignStart_UID As New ClsUID(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_LOCPLN, True)
            cmd.Marked = True
            Dim AlignEnde_UID As New ClsUID(cmd)

            cmd = AlignStart_UID.FindCommandAndPositionCursorBehindIt

            ' Name field 1 receives the string value of a GETSETTING expression evaluated by the
            ' command itself, and name field 2 receives "WKS_".
            Dim LangVariable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(LangVariable.StringValue, PCDLRN.ENUM_FIELD_TYPES.FLD_NAME_T, 1)
            cmd.PutText("WKS_", PCDLRN.ENUM_FIELD_TYPES.FLD_NAME_T, 2)

            AlignCmnd.ID = "WKS"


            Cmds.InsertionPointAfter(cmd)
            ' The branch's label fields name WKS_START and WKS_ERROR, labels written by
            ' SchreibePRSAlignmentStruktur.
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_BRANCH, True)

            cmd.PutText("WKS_START", PCDLRN.ENUM_FIELD_TYPES.FLD_ISEQ_LABEL, 0)
            cmd.PutText("WKS_ERROR", PCDLRN.ENUM_FIELD_TYPES.FLD_RUNOFF_LABEL, 0)

            Dim RPS_X_AlnFeatures As New ICSVFeatures
            Dim RPS_NebenX_AlnFeatures As New ICSVFeatures
            Dim RPS_NebenNebenX_AlnFeatures As New ICSVFeatures

            Dim Achse_RotateAxis As String = String.Empty
            Dim Achse_LevelAxis As String = String.Empty
            Dim Achse_OriginAxis As String = String.Empty

            Dim IterativeLevelAxis As PCDLRN.PAXISTYPE = Nothing
            Dim IterativeRotateAxis As PCDLRN.PAXISTYPE = Nothing
            Dim IterativeOriginAxis As PCDLRN.PAXISTYPE = Nothing


            'Level
            If X_AlnFeatures.Count = 3 Then
                ' Axis roles follow list sizes, checked in the order X, Y, Z: a list of 3 becomes
                ' level, 2 becomes rotate and 1 becomes origin. For example, X with 3, Y with 2
                ' and Z with 1 give level PX, rotate PY and origin PZ. If no list has the size a
                ' role needs, that role's feature list stays empty and its axis keeps its default.
                RPS_X_AlnFeatures = X_AlnFeatures
                'Level
                IterativeLevelAxis = PCDLRN.PAXISTYPE.PX
            ElseIf Y_AlnFeatures.Count = 3 Then
                RPS_X_AlnFeatures = Y_AlnFeatures
                'Level
                IterativeLevelAxis = PCDLRN.PAXISTYPE.PY
            ElseIf Z_AlnFeatures.Count = 3 Then
                RPS_X_AlnFeatures = Z_AlnFeatures
                'Level
                IterativeLevelAxis = PCDLRN.PAXISTYPE.PZ
            End If

            'Rotate
            If X_AlnFeatures.Count = 2 Then
                RPS_NebenX_AlnFeatures = X_AlnFeatures
                'Rotate
                IterativeRotateAxis = PCDLRN.PAXISTYPE.PX
            ElseIf Y_AlnFeatures.Count = 2 Then
                RPS_NebenX_AlnFeatures = Y_AlnFeatures
                'Rotate
                IterativeRotateAxis = PCDLRN.PAXISTYPE.PY
            ElseIf Z_AlnFeatures.Count = 2 Then
                RPS_NebenX_AlnFeatures = Z_AlnFeatures
                'Rotate
                IterativeRotateAxis = PCDLRN.PAXISTYPE.PZ
            End If

            'Origin
            If X_AlnFeatures.Count = 1 Then
                RPS_NebenNebenX_AlnFeatures = X_AlnFeatures
                'Origin
                IterativeOriginAxis = PCDLRN.PAXISTYPE.PX
            ElseIf Y_AlnFeatures.Count = 1 Then
                RPS_NebenNebenX_AlnFeatures = Y_AlnFeatures
                'Origin
                IterativeOriginAxis = PCDLRN.PAXISTYPE.PY
            ElseIf Z_AlnFeatures.Count = 1 Then
                RPS_NebenNebenX_AlnFeatures = Z_AlnFeatures
                'Origin
                IterativeOriginAxis = PCDLRN.PAXISTYPE.PZ
            End If

            AlignCmnd = cmd.AlignmentCommand

            Dim WKS_CSVFeature As ClsCommandWrapper = Nothing

            For Each item In RPS_X_AlnFeatures
                ' Looks up each feature by ID and company. Only vector points found in the part
                ' program are added, so a level set can end up with fewer than three features.
                WKS_CSVFeature = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, item.ID, firma)

                If WKS_CSVFeature IsNot Nothing Then
                    AlignCmnd.AddLevelFeat(WKS_CSVFeature.ID)
                End If
            Next

            For Each item In RPS_NebenX_AlnFeatures
                WKS_CSVFeature = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, item.ID, firma)
                If WKS_CSVFeature IsNot Nothing Then
                    AlignCmnd.AddRotateFeat(WKS_CSVFeature.ID)
                End If
            Next

            For Each item In RPS_NebenNebenX_AlnFeatures
                WKS_CSVFeature = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, item.ID, firma)
                If WKS_CSVFeature IsNot Nothing Then
                    AlignCmnd.AddOriginFeat(WKS_CSVFeature.ID)
                End If
            Next

            ' Applies the axes chosen by the size rule above to the alignment command.
            AlignCmnd.IterativeLevelAxis = IterativeLevelAxis
            AlignCmnd.IterativeRotateAxis = IterativeRotateAxis
            AlignCmnd.IterativeOriginAxis = IterativeOriginAxis

            ' Fixed settings: point tolerance 0.2, check-point count "5" and nominal field "0.00".
            AlignCmnd.PointTolerance = 0.2

            ' The condition is the constant 0, which Visual Basic treats as False, so
            ' MeasAllFeatAlways is set to False.
            If 0 Then
                AlignCmnd.MeasAllFeatAlways = True
            Else
                AlignCmnd.MeasAllFeatAlways = False
            End If

            cmd.PutText("5", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_CHK_PT_CNT, 0)
            cmd.PutText("0.00", PCDLRN.ENUM_FIELD_TYPES.FLD_NOMTYPE, 0)

            cmd.ReDraw()

            ' Moves back behind the LOCPLN command. The end-alignment command is added there, and
            ' then given the external file "WKS.ALN" and the ID "WKS".
            cmd = AlignEnde_UID.FindCommandAndPositionCursorBehindIt

            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ENDLOC, True)
            AlignCmnd = cmd.AlignmentCommand
            cmd.Marked = True
            cmd.ReDraw()


            AlignCmnd.ExternalFileID = "WKS.ALN"
            AlignCmnd.ExternalID = "WKS"

        Catch ex As Exception
            ' The error caption uses the prefix "Module_WritePOAlignment" instead of the class
            ' name.
            s_dialogService.ShowError(ex.Message, $"Module_WritePOAlignment - {NameOf(Write_RPSAlignmentCommand)}()")
        End Try
        Return ReturnValue

    End Function
    ''' <summary>
    ''' Writes an alignment command named "WKS", a best-fit command with fixed option fields, a
    ''' LOCPLN and an end-alignment. It then writes a tolerance check into the program: one ISINTOL_
    ''' variable per matching dimension axis, an array of these variables, its maximum, and a retry
    ''' loop that jumps to WKS_START or WKS_ERROR.
    ''' </summary>
    Private Function Write_VectorBestfitAlignmentCommand(ByRef cmd As PCDLRN.Command) As Boolean
        Dim ReturnValue As Boolean = False

        Try


            Dim Cmds As PCDLRN.Commands = cmd.Parent
            Cmds.InsertionPointAfter(cmd)
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ALIGNMENT, True)
            Dim AlignCmnd As PCDLRN.AlignCmnd = cmd.AlignmentCommand
            cmd.Marked = True

            Dim LangVariable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")


            cmd.PutText(LangVariable.StringValue, PCDLRN.ENUM_FIELD_TYPES.FLD_NAME_T, 1)
            cmd.PutText("WKS_", PCDLRN.ENUM_FIELD_TYPES.FLD_NAME_T, 2)

            AlignCmnd.ID = "WKS"


            Cmds.InsertionPointAfter(cmd)

            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_BESTFIT, True)
            ' Fixed option values for the best-fit command. The "0" entries fill both advanced
            ' tolerance fields at indexes 1 to 3.
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_REF_PTS_1, 0)

            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_METHOD, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_REF_PTS_3, 0)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_1, 1)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_1, 2)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_1, 3)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_2, 1)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_2, 2)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_2, 3)
            cmd.PutText("1", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_OVERRIDE, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_REF_PTS_PLN_ORIGIN, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_LOC_CMPST, 0)
            cmd.PutText("20", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_CHK_PT_TOL2, 0)
            cmd.PutText("100", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_CHK_PT_CNT, 0)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_CHK_PT_BEGIN, 0)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_CHK_PT_DLG2, 0)
            cmd.PutText("0", 946, 0)

            AlignCmnd = cmd.AlignmentCommand

            ' Collects IDs in the order X, then Y, then Z. Each ID is added as the
            ' ID_InVectorBestFit of its execution-order entry, and IDs without an entry are
            ' skipped.
            Dim RPS_Name = New List(Of String)

            For Each item In X_AlnFeatures
                RPS_Name.Add(item.ID)
            Next

            For Each item In Y_AlnFeatures
                RPS_Name.Add(item.ID)
            Next

            For Each item In Z_AlnFeatures
                RPS_Name.Add(item.ID)
            Next

            For Each item In RPS_Name
                Dim itm As ViewModel.ViewModel_FeatureAndOperation = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(item)

                If itm IsNot Nothing Then
                    AlignCmnd.AddBestFitFeat(itm.ID_InVectorBestFit, 0)
                End If
            Next

            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_LOCPLN, True)
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ENDLOC, True)
            AlignCmnd = cmd.AlignmentCommand
            cmd.Marked = True
            cmd.ReDraw()


            AlignCmnd.ExternalFileID = "WKS.ALN"
            AlignCmnd.ExternalID = "WKS"

            Dim ListWithStringNames = New List(Of String)

            Dim ListWithOriginYZLevelingX = New List(Of DimensionAxisInfo)

            ' Each best-fit feature is cloned and renamed to its best-fit ID before its dimension
            ' is written, so the original feature keeps its name.
            For Each item In BestFit_AlnFeatures
                Dim FirmFeature = CType(item.GetCSVFeature.Clone, ClsCSVFeature)
                Dim itm = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(item.ID)
                If itm IsNot Nothing Then
                    FirmFeature.CSVFeatureName = itm.ID_InVectorBestFit
                End If

                Dim PoDimInfo = Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(
                                                                                               cmd, FirmFeature, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.PCD_DIMCOMMAND_ALL, Nothing)
                If PoDimInfo IsNot Nothing Then
                    PoDimInfo.CSVFeature = FirmFeature
                    ListWithOriginYZLevelingX.Add(PoDimInfo)
                End If
            Next

            ' Ergebnis je Element wird in einer Variablen ISINTOL_? gespeichert
            For Each item In ListWithOriginYZLevelingX
                For Each item_ As String In item.AxisList
                    ' Only "RT" entries of a dimension whose feature has an X, Y or Z alignment
                    ' flag set produce an ISINTOL_ variable.
                    If (item.CSVFeature.AlnAxis.X AndAlso String.Equals(item_, "RT")) OrElse
             (item.CSVFeature.AlnAxis.Y AndAlso String.Equals(item_, "RT")) OrElse
             (item.CSVFeature.AlnAxis.Z AndAlso String.Equals(item_, "RT")) Then

                        Cmds.InsertionPointAfter(cmd)
                        'nächster Command
                        cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ASSIGNMENT, True)
                        ' Keeps the feature ID from index 15 onward, so an 18-character ID
                        ' contributes its last 3 characters to the variable name.
                        Dim AssignmentVarName = String.Concat("ISINTOL_", item.CSVFeature.ID.Substring(15))
                        With cmd.FlowControlCommand
                            .SetLeftSideOfAssignment(AssignmentVarName)
                            ' IF(dim.axis.OUTTOL,0,1) yields 0 when OUTTOL is non-zero and 1
                            ' otherwise.
                            .SetRightSideOfAssignment($"IF({item.ID}.{item_}.OUTTOL,0,1)")
                        End With
                        cmd.Marked = True
                        ListWithStringNames.Add(AssignmentVarName)
                    End If
                Next
            Next

            Dim INTOL_ARR_Name = "WKS_INTOL_ARR"
            Dim INTOL_ARR_Value = String.Empty

            ' Joins the variable names into one array expression. Names A, B, C give
            ' "ARRAY(A,B,C)", and a single name A gives "ARRAY(A)". IndexOf returns the first
            ' position, so a repeated name takes the branch of its first occurrence.
            For Each item As String In ListWithStringNames
                Dim index = ListWithStringNames.IndexOf(item)
                If index = 0 Then
                    INTOL_ARR_Value = $"ARRAY({item}"
                    If ListWithStringNames.Count = 1 Then INTOL_ARR_Value &= ")"
                ElseIf index = ListWithStringNames.Count - 1 Then
                    INTOL_ARR_Value &= $",{item})"
                Else
                    INTOL_ARR_Value &= $",{item}"
                End If
            Next
            i_Cmds.InsertionPointAfter(cmd)
            cmd = i_Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ASSIGNMENT, True)
            cmd.Marked = True
            cmd.PutText(INTOL_ARR_Name, PCDLRN.ENUM_FIELD_TYPES.FLD_ASSIGNMENTVAR, 0)
            cmd.PutText(INTOL_ARR_Value, PCDLRN.ENUM_FIELD_TYPES.FLD_ASSIGNMENTNOM, 0)
            cmd.ReDraw()

            i_Cmds.InsertionPointAfter(cmd)

            Dim INTOL_CHK_Name = "WKS_INTOL_CHK"
            ' Every array entry is 0 or 1, so the MAX of the array is 0 only when all entries are
            ' 0.
            Dim INTOL_CHK_Value = $"MAX({INTOL_ARR_Name})"

            i_Cmds.InsertionPointAfter(cmd)
            cmd = i_Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ASSIGNMENT, True)
            cmd.Marked = True
            cmd.PutText(INTOL_CHK_Name, PCDLRN.ENUM_FIELD_TYPES.FLD_ASSIGNMENTVAR, 0)
            cmd.PutText(INTOL_CHK_Value, PCDLRN.ENUM_FIELD_TYPES.FLD_ASSIGNMENTNOM, 0)
            cmd.ReDraw()


            Cmds.InsertionPointAfter(cmd)
            ' When WKS_INTOL_CHK is 0, WKS_LOOP_CNT is incremented. Once it exceeds 5, the program
            ' jumps to WKS_ERROR; otherwise it jumps to WKS_START for another pass. Starting from
            ' 0, the sixth failing pass makes the counter 6, so at most five jumps back to
            ' WKS_START happen before the error path.
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_IF, True)
            cmd.FlowControlCommand.Expression =
    "WKS_INTOL_CHK == 0"
            cmd.Marked = True
            cmd.ReDraw()

            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ASSIGNMENT, True)
            With cmd.FlowControlCommand
                .SetLeftSideOfAssignment("WKS_LOOP_CNT")
                .SetRightSideOfAssignment(
    "WKS_LOOP_CNT" & " + 1")
            End With
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)

            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_IF, True)
            cmd.FlowControlCommand.Expression =
    "WKS_LOOP_CNT > 5"
            cmd.Marked = True
            cmd.ReDraw()
            Cmds.InsertionPointAfter(cmd)


            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_GOTO, True)
            cmd.FlowControlCommand.Label =
    "WKS_ERROR"
            cmd.Marked = True
            cmd.ReDraw()
            Cmds.InsertionPointAfter(cmd)


            ' The first ENDIF closes the counter test. The GOTO WKS_START follows it, and the
            ' second ENDIF closes the WKS_INTOL_CHK test.
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ENDIF, True)
            cmd.Marked = True
            cmd.ReDraw()
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_GOTO, True)
            cmd.FlowControlCommand.Label =
    "WKS_START"
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ENDIF, True)
            cmd.Marked = True
            cmd.ReDraw()

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, $"Module_WritePOAlignment - {NameOf(Write_VectorBestfitAlignmentCommand)}()")
        End Try
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Writes the same commands as Write_RPSAlignmentCommand, but takes the axis sets from
    ''' RPSFeaturesInX, Y and Z. The end-alignment command goes above the WKS_DONE label rather than
    ''' behind the LOCPLN. Returns True only when every step ran without an exception.
    ''' </summary>
    Private Function Write_RPSAlignmentCommandEx(ByRef cmd As PCDLRN.Command) As Boolean
        Dim ConstMethodName As String = $"{ConstClassName} - {NameOf(Write_RPSAlignmentCommandEx)}"
        Dim ReturnValue As Boolean = False

        Try

            Dim Cmds As PCDLRN.Commands = cmd.Parent
            Cmds.InsertionPointAfter(cmd)

            Dim Cmd_UID As New ClsUID(cmd)
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ALIGNMENT, True)
            Dim AlignCmnd As PCDLRN.AlignCmnd = cmd.AlignmentCommand
            cmd.Marked = True
            Dim AlignStart_UID As New ClsUID(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_LOCPLN, True)
            cmd.Marked = True
            Dim AlignEnde_UID As New ClsUID(cmd)

            cmd = AlignStart_UID.FindCommandAndPositionCursorBehindIt
            Dim LangVariable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(LangVariable.StringValue, PCDLRN.ENUM_FIELD_TYPES.FLD_NAME_T, 1)
            cmd.PutText("WKS_", PCDLRN.ENUM_FIELD_TYPES.FLD_NAME_T, 2)
            AlignCmnd.ID = "WKS"

            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_BRANCH, True)

            cmd.PutText("WKS_START", PCDLRN.ENUM_FIELD_TYPES.FLD_ISEQ_LABEL, 0)
            cmd.PutText("WKS_ERROR", PCDLRN.ENUM_FIELD_TYPES.FLD_RUNOFF_LABEL, 0)

            Dim RPS_X_AlnFeatures = New List(Of ViewModel_FeatureAndOperation)
            Dim RPS_NebenX_AlnFeatures = New List(Of ViewModel_FeatureAndOperation)
            Dim RPS_NebenNebenX_AlnFeatures = New List(Of ViewModel_FeatureAndOperation)


            Dim Achse_RotateAxis As String = String.Empty
            Dim Achse_LevelAxis As String = String.Empty
            Dim Achse_OriginAxis As String = String.Empty


            Dim IterativeLevelAxis As PCDLRN.PAXISTYPE = Nothing
            Dim IterativeRotateAxis As PCDLRN.PAXISTYPE = Nothing
            Dim IterativeOriginAxis As PCDLRN.PAXISTYPE = Nothing

            'Level
            If RPSFeaturesInX.Count = 3 Then
                ' Uses the same size rule for the axis roles. For example, Y with 3, Z with 2 and
                ' X with 1 give level PY, rotate PZ and origin PX.
                RPS_X_AlnFeatures = RPSFeaturesInX
                'Level
                IterativeLevelAxis = PCDLRN.PAXISTYPE.PX
            ElseIf RPSFeaturesInY.Count = 3 Then
                RPS_X_AlnFeatures = RPSFeaturesInY
                'Level
                IterativeLevelAxis = PCDLRN.PAXISTYPE.PY
            ElseIf RPSFeaturesInZ.Count = 3 Then
                RPS_X_AlnFeatures = RPSFeaturesInZ
                'Level
                IterativeLevelAxis = PCDLRN.PAXISTYPE.PZ
            End If

            'Rotate
            If RPSFeaturesInX.Count = 2 Then
                RPS_NebenX_AlnFeatures = RPSFeaturesInX
                'Rotate
                IterativeRotateAxis = PCDLRN.PAXISTYPE.PX
            ElseIf RPSFeaturesInY.Count = 2 Then
                RPS_NebenX_AlnFeatures = RPSFeaturesInY
                'Rotate
                IterativeRotateAxis = PCDLRN.PAXISTYPE.PY
            ElseIf RPSFeaturesInZ.Count = 2 Then
                RPS_NebenX_AlnFeatures = RPSFeaturesInZ
                'Rotate
                IterativeRotateAxis = PCDLRN.PAXISTYPE.PZ
            End If

            'Origin
            If RPSFeaturesInX.Count = 1 Then
                RPS_NebenNebenX_AlnFeatures = RPSFeaturesInX
                'Origin
                IterativeOriginAxis = PCDLRN.PAXISTYPE.PX
            ElseIf RPSFeaturesInY.Count = 1 Then
                RPS_NebenNebenX_AlnFeatures = RPSFeaturesInY
                'Origin
                IterativeOriginAxis = PCDLRN.PAXISTYPE.PY
            ElseIf RPSFeaturesInZ.Count = 1 Then
                RPS_NebenNebenX_AlnFeatures = RPSFeaturesInZ
                'Origin
                IterativeOriginAxis = PCDLRN.PAXISTYPE.PZ
            End If

            AlignCmnd = cmd.AlignmentCommand

            Dim Firm_CSVFeatures = i_VM_CSVFeatures.VM_CSVSettings.CSVSettings.Firma

            Dim WKS_CSVFeature As ClsCommandWrapper = Nothing

            For Each item In RPS_X_AlnFeatures

                ' Entries whose ID is not found as a vector point in the part program are left out
                ' of the alignment.
                WKS_CSVFeature = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, item.ID, Firm_CSVFeatures)

                If WKS_CSVFeature IsNot Nothing Then
                    AlignCmnd.AddLevelFeat(WKS_CSVFeature.ID)
                End If
            Next

            For Each item In RPS_NebenX_AlnFeatures

                WKS_CSVFeature = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, item.ID, Firm_CSVFeatures)
                If WKS_CSVFeature IsNot Nothing Then
                    AlignCmnd.AddRotateFeat(WKS_CSVFeature.ID)
                End If
            Next

            For Each item In RPS_NebenNebenX_AlnFeatures
                WKS_CSVFeature = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, item.ID, Firm_CSVFeatures)
                If WKS_CSVFeature IsNot Nothing Then
                    AlignCmnd.AddOriginFeat(WKS_CSVFeature.ID)
                End If
            Next

            AlignCmnd.IterativeLevelAxis = IterativeLevelAxis
            AlignCmnd.IterativeRotateAxis = IterativeRotateAxis
            AlignCmnd.IterativeOriginAxis = IterativeOriginAxis

            AlignCmnd.PointTolerance = 0.2

            If 0 Then
                AlignCmnd.MeasAllFeatAlways = True
            Else
                AlignCmnd.MeasAllFeatAlways = False
            End If


            cmd.PutText("5", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_CHK_PT_CNT, 0)
            cmd.PutText("0.00", PCDLRN.ENUM_FIELD_TYPES.FLD_NOMTYPE, 0)

            cmd.ReDraw()

            cmd = AlignEnde_UID.FindCommandAndPositionCursorBehindIt

            Cmds.InsertionPointAfter(cmd)

            ' Needs a command with ID "WKS_DONE", as written by SchreibePRSAlignmentStruktur. The
            ' end-alignment command goes above it, so the alignment block closes before the done
            ' label.
            Dim Umbenennen_Label_WKS_Done_UID = New ClsUID(Cmds.Item("WKS_DONE"))

            cmd = Umbenennen_Label_WKS_Done_UID.FindCommandAndPositionCursorAboveIt

            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ENDLOC, True)
            AlignCmnd = cmd.AlignmentCommand
            cmd.Marked = True
            cmd.ReDraw()


            AlignCmnd.ExternalFileID = "WKS.ALN"
            AlignCmnd.ExternalID = "WKS"

            ' Set only after all writes succeeded. An exception returns False after the dialog.
            ReturnValue = True

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstMethodName)
        End Try
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Writes the same commands as Write_VectorBestfitAlignmentCommand, except that the features
    ''' come from RPSFeaturesInX, Y and Z. No LOCPLN is written after the best-fit command. Instead,
    ''' the end-alignment command is placed above WKS_DONE before the dimension, ISINTOL_ and
    ''' retry-loop commands are added.
    ''' </summary>
    Private Function Write_VectorBestfitAlignmentCommandEx(ByRef cmd As PCDLRN.Command) As Boolean
        Dim ConstMethodName As String = $"{ConstClassName} - {NameOf(Write_VectorBestfitAlignmentCommandEx)}"
        Dim ReturnValue As Boolean = False

        Try

            Dim Cmds As PCDLRN.Commands = cmd.Parent
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ALIGNMENT, True)
            cmd.Marked = True
            Dim AlignStart_UID As New ClsUID(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_LOCPLN, True)
            cmd.Marked = True
            Dim AlignEnde_UID As New ClsUID(cmd)


            cmd = AlignStart_UID.FindCommandAndPositionCursorBehindIt
            ' The alignment object is first read from the start command to set its ID, and later
            ' re-read from the best-fit command.
            Dim AlignCmnd As PCDLRN.AlignCmnd = cmd.AlignmentCommand
            Dim LangVariable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(LangVariable.StringValue, PCDLRN.ENUM_FIELD_TYPES.FLD_NAME_T, 1)
            cmd.PutText("WKS_", PCDLRN.ENUM_FIELD_TYPES.FLD_NAME_T, 2)
            AlignCmnd.ID = "WKS"

            Cmds.InsertionPointAfter(cmd)

            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_BESTFIT, True)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_REF_PTS_1, 0)

            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_METHOD, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_REF_PTS_3, 0)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_1, 1)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_1, 2)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_1, 3)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_2, 1)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_2, 2)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_2, 3)
            cmd.PutText("1", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_OVERRIDE, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_REF_PTS_PLN_ORIGIN, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_BEST_ADV_TOL_LOC_CMPST, 0)
            cmd.PutText("20", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_CHK_PT_TOL2, 0)
            cmd.PutText("100", PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_CHK_PT_CNT, 0)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_CHK_PT_BEGIN, 0)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FLD_ALN_CHK_PT_DLG2, 0)

            cmd.PutText("0", 946, 0)


            AlignCmnd = cmd.AlignmentCommand

            Dim RPS_Name = New List(Of String)

            For Each item In RPSFeaturesInX
                RPS_Name.Add(item.ID)
            Next
            For Each item In RPSFeaturesInY
                RPS_Name.Add(item.ID)
            Next
            For Each item In RPSFeaturesInZ
                RPS_Name.Add(item.ID)
            Next

            For Each item In RPS_Name
                Dim itm As ViewModel.ViewModel_FeatureAndOperation = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(item)

                If itm IsNot Nothing Then
                    AlignCmnd.AddBestFitFeat(itm.ID_InVectorBestFit, 0)
                End If
            Next

            ' Looks up the command named "WKS_DONE" from the skeleton. The cursor moves above it
            ' so the end-alignment command lands just before that label.
            Dim Label_ALG_Start As New ClsUID(Cmds.Item("WKS_DONE"))

            cmd = Label_ALG_Start.FindCommandAndPositionCursorAboveIt
            Cmds.InsertionPointAfter(cmd)

            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ENDLOC, True)
            AlignCmnd = cmd.AlignmentCommand

            cmd.Marked = True
            cmd.ReDraw()

            AlignCmnd.ExternalFileID = "WKS.ALN"
            AlignCmnd.ExternalID = "WKS"

            Dim ListWithStringNames = New List(Of String)

            Dim ListWithOriginYZLevelingX = New List(Of DimensionAxisInfo)

            ' As in the non-Ex variant, a renamed clone receives the dimension, and only
            ' dimensions that were actually written are collected.
            For Each item In BestFit_AlnFeatures
                Dim FirmFeature = CType(item.GetCSVFeature.Clone, ClsCSVFeature)
                Dim itm = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(item.ID)
                If itm IsNot Nothing Then
                    FirmFeature.CSVFeatureName = itm.ID_InVectorBestFit
                End If

                Dim PoDimInfo = Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(
                                                                                               cmd, FirmFeature, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.PCD_DIMCOMMAND_ALL, Nothing)
                If PoDimInfo IsNot Nothing Then
                    PoDimInfo.CSVFeature = FirmFeature
                    ListWithOriginYZLevelingX.Add(PoDimInfo)
                End If
            Next

            ' Ergebnis je Element wird in einer Variablen ISINTOL_? gespeichert
            For Each item In ListWithOriginYZLevelingX
                For Each item_ As String In item.AxisList
                    If (item.CSVFeature.AlnAxis.X AndAlso String.Equals(item_, "RT")) OrElse
        (item.CSVFeature.AlnAxis.Y AndAlso String.Equals(item_, "RT")) OrElse
        (item.CSVFeature.AlnAxis.Z AndAlso String.Equals(item_, "RT")) Then

                        Cmds.InsertionPointAfter(cmd)
                        'nächster Command
                        cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ASSIGNMENT, True)
                        ' The variable name keeps the feature ID from character 15 onward. For
                        ' example, a 20-character ID gives ISINTOL_ followed by its last 5
                        ' characters. An ID shorter than 15 characters makes Substring throw, and the
                        ' catch below turns that into a dialog. Two IDs that share their tail end
                        ' up with the same variable name.
                        Dim AssignmentVarName = String.Concat("ISINTOL_", item.CSVFeature.ID.Substring(15))
                        With cmd.FlowControlCommand
                            .SetLeftSideOfAssignment(AssignmentVarName)
                            .SetRightSideOfAssignment($"IF({item.ID}.{item_}.OUTTOL,0,1)")
                        End With
                        cmd.Marked = True
                        ListWithStringNames.Add(AssignmentVarName)
                    End If
                Next
            Next

            Dim INTOL_ARR_Name = "WKS_INTOL_ARR"
            Dim INTOL_ARR_Value = String.Empty

            ' Builds the same array expression as the non-Ex variant. For example, names X1 and Y1
            ' give "ARRAY(X1,Y1)".
            For Each item As String In ListWithStringNames
                Dim index = ListWithStringNames.IndexOf(item)
                If index = 0 Then
                    INTOL_ARR_Value = $"ARRAY({item}"
                    If ListWithStringNames.Count = 1 Then INTOL_ARR_Value &= ")"
                ElseIf index = ListWithStringNames.Count - 1 Then
                    INTOL_ARR_Value &= $",{item})"
                Else
                    INTOL_ARR_Value &= $",{item}"
                End If
            Next
            i_Cmds.InsertionPointAfter(cmd)
            cmd = i_Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ASSIGNMENT, True)
            cmd.Marked = True
            cmd.PutText(INTOL_ARR_Name, PCDLRN.ENUM_FIELD_TYPES.FLD_ASSIGNMENTVAR, 0)
            cmd.PutText(INTOL_ARR_Value, PCDLRN.ENUM_FIELD_TYPES.FLD_ASSIGNMENTNOM, 0)
            cmd.ReDraw()

            i_Cmds.InsertionPointAfter(cmd)
            cmd = WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, INTOL_ARR_Name, INTOL_ARR_Value)

            Dim INTOL_CHK_Name = "WKS_INTOL_CHK"
            ' MAX over the 0/1 entries is 0 only when every entry is 0.
            Dim INTOL_CHK_Value = $"MAX({INTOL_ARR_Name})"

            i_Cmds.InsertionPointAfter(cmd)
            cmd = i_Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ASSIGNMENT, True)
            cmd.Marked = True
            cmd.PutText(INTOL_CHK_Name, PCDLRN.ENUM_FIELD_TYPES.FLD_ASSIGNMENTVAR, 0)
            cmd.PutText(INTOL_CHK_Value, PCDLRN.ENUM_FIELD_TYPES.FLD_ASSIGNMENTNOM, 0)
            cmd.ReDraw()


            Cmds.InsertionPointAfter(cmd)
            ' The retry loop matches the non-Ex variant: increment WKS_LOOP_CNT, go to WKS_ERROR
            ' after it passes 5, otherwise go back to WKS_START.
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_IF, True)
            cmd.FlowControlCommand.Expression =
"WKS_INTOL_CHK == 0"
            cmd.Marked = True
            cmd.ReDraw()

            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ASSIGNMENT, True)
            With cmd.FlowControlCommand
                .SetLeftSideOfAssignment("WKS_LOOP_CNT")
                .SetRightSideOfAssignment(
"WKS_LOOP_CNT" & " + 1")
            End With
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)

            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_IF, True)
            cmd.FlowControlCommand.Expression =
"WKS_LOOP_CNT > 5"
            cmd.Marked = True
            cmd.ReDraw()
            Cmds.InsertionPointAfter(cmd)


            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_GOTO, True)
            cmd.FlowControlCommand.Label =
"WKS_ERROR"
            cmd.Marked = True
            cmd.ReDraw()
            Cmds.InsertionPointAfter(cmd)


            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ENDIF, True)
            cmd.Marked = True
            cmd.ReDraw()
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_GOTO, True)
            cmd.FlowControlCommand.Label =
"WKS_START"
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.OBTYPE_ENDIF, True)
            cmd.Marked = True
            cmd.ReDraw()

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstMethodName)
        End Try
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Entry point of the class. It fills the instance fields, checks preconditions, verifies the
    ''' features and then awaits DoAlignmentWork on a worker task. When called from the UI thread,
    ''' the Progress handler created here runs back on that thread. The Finally block also runs on
    ''' every Exit Function path, restoring the cursor, the part-program visibility, the RMEAS
    ''' setting and the label-write flag.
    ''' </summary>
    Async Function WriteAlignmentAsync(VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures,
                                        EinstellpunkteSchreiben As ENUM_EINSTELLPUNKTE_SCHREIBEN,
                                        Optional IsNebenRPS As Boolean = False) As Task

        Dim Sub_Name As String = $"{ConstClassName} - {NameOf(WriteAlignmentAsync)}"

        Try


            ' The PCDLRN objects must initialize before anything else. On failure the cursor is
            ' reset here directly, because on a first call the main-window field used by Finally
            ' is still Nothing.
            If WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, VM_CSVFeatures) = False Then
                VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Arrow
                Exit Function
            Else
                VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Wait
            End If

            i_VM_CSVFeatures = VM_CSVFeatures
            i_VM_Workspace = VM_CSVFeatures.VM_AvalonWorkspace
            i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            i_VM_AlignmentFeatures = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
            i_EinstellpunkteSchreiben = EinstellpunkteSchreiben
            ' Saves the RMEAS-dialog setting, which the Finally block writes back after the run.
            IsZeigeRMEASDialog = i_VM_CSVFeatures.VM_CSVSettingsTELRILIN.IsZeigeRMEASDialog

            i_VM_Workspace.IsWriteFromXYZCADLabelEnabled = False

            ' Marks for writing every alignment feature that has an entry in the execution-order
            ' list.
            For Each item In i_VM_AlignmentFeatures
                Dim itm As ViewModel.ViewModel_FeatureAndOperation = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(item.ID)
                If itm IsNot Nothing Then itm.IsMarkedForWriteIt = True
            Next


            ' A new alignment is refused with a dialog when a command named "WKS" exists and the
            ' command following it is a branch.
            If i_Cmds.Item("WKS") IsNot Nothing And i_EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.Neue_Ausrichtung_In_PP Then
                i_Cmd = i_Cmds.Item("WKS")
                i_Cmd.Next()
                If i_Cmd.Type = PCDLRN.OBTYPE.OBTYPE_BRANCH Then
                    s_dialogService.ShowError(s_localizationService.GetString("MessageBox_Text_RPSAlignmentExists"), s_localizationService.GetString("MessageBox_Caption_RPSAlignmentExists"))
                    Exit Function
                End If
            End If

            If i_VM_CSVFeatures.ALGCommandsView IsNot Nothing Then
                ' For a new ALG alignment, a presenter is created and the mode becomes a plain new
                ' alignment, so later checks treat it that way. Otherwise the selected presenter
                ' is used. In both cases all of its features are marked.
                If EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.Neue_ALG_Ausrichtung_In_PP Then
                    ALGCommandView = New ViewModel.ClsALGCommandPresenter(i_VM_CSVFeatures.ALGCommandsView, i_VM_AlignmentFeatures)

                    i_EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.Neue_Ausrichtung_In_PP
                Else
                    ALGCommandView = i_VM_CSVFeatures.ALGCommandsView.SelectedItem
                End If
                ALGCommandView.AlignmentFeaturesView.MarkAll()
                AlignmentFeaturesFromCSVFileViewList = ALGCommandView.AlignmentFeaturesView.AlignmentFeaturesFromCSVFileListView
            End If
            ' A new alignment with no feature rows stops here with a dialog, before any
            ' verification runs.
            If AlignmentFeaturesFromCSVFileViewList.Count = 0 AndAlso i_EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.Neue_Ausrichtung_In_PP Then
                s_dialogService.ShowError("VM_AlignmentFeatures.Count = 0", NameOf(WriteAlignmentAsync))
                Exit Function
            End If

            Dim ClsVerifyAlls As ClsVerifyAll = CSVFeaturesPresenter.VerifyAll

            ' Verification runs with an operation that depends on the mode and is awaited before
            ' anything is written.
            If i_EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.Neue_Ausrichtung_In_PP Then
                Await ClsVerifyAlls.VerifyAll_FromTaskAsync(i_VM_CSVFeatures, i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Cast(Of ViewModel.ViewModel_FeatureAndOperation)().ToList(), ENUM_OPERATION.VERIFY_ALIGNMENT_FROMCSVFILE, False, Nothing)
            Else
                Await ClsVerifyAlls.VerifyAll_FromTaskAsync(i_VM_CSVFeatures, i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Cast(Of ViewModel.ViewModel_FeatureAndOperation)().ToList(), ENUM_OPERATION.VERIFY_NEWALIGNMENT_FROMCSVFILE, False, Nothing)
            End If
            ' Hides the PCDLRN application during the write when the setting asks for it. Finally
            ' makes it visible again.
            If Not i_VM_CSVFeatures.VM_CSVSettings.IsPCDVisible Then
                i_PCD.Visible = False
            End If

            Dim start__Time As DateTime = DateTime.Now
            Dim CurrentIteration = 0
            ' Every report increments CurrentIteration and updates the status text and progress
            ' bar. A feature attached to the report is marked as present, unmarked for writing,
            ' and given the current count as IndexInPP; for example, the third report sets it to
            ' 3. A Nothing report still counts and sets the bar to 0.
            Dim progress = New Progress(Of ClsStatusBarInfo)(Sub(statusInfo)
                                                                 Try


                                                                     CurrentIteration += 1
                                                                     If statusInfo IsNot Nothing Then
                                                                         i_VM_StatusBar.Hauptaktivität.Visibility = Visibility.Visible
                                                                         i_VM_StatusBar.Hauptaktivität.Text = statusInfo.Message
                                                                         i_VM_StatusBar.Progress.Text = CStr(statusInfo.Value) & "%"
                                                                         If statusInfo.AnyKindOfObject IsNot Nothing Then
                                                                             Dim VMFeature As ViewModel_FeatureAndOperation = TryCast(statusInfo.AnyKindOfObject, ViewModel_FeatureAndOperation)
                                                                             If VMFeature IsNot Nothing Then
                                                                                 VMFeature.IsVectorPointAlreadyPresentInPP = True
                                                                                 VMFeature.IsMarkedForWriteIt = False
                                                                                 VMFeature.IndexInPP = CurrentIteration
                                                                             End If
                                                                         End If
                                                                     End If
                                                                     i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible
                                                                     i_VM_StatusBar.ProgressBar.Value = If(statusInfo Is Nothing, 0, statusInfo.Value)
                                                                 Catch ex As Exception
                                                                     Dim ConstMethodName As String = $"{ConstClassName} - Progress handler"
                                                                     s_dialogService.ShowError(ex.Message, ConstMethodName)
                                                                 End Try
                                                             End Sub)

            ' The PCDLRN writing runs on a pool thread. The await resumes here after it ends, even
            ' when DoAlignmentWork reported an error in a dialog.
            Await Task.Run(Sub() DoAlignmentWork(progress))


            i_VM_StatusBar.Hauptaktivität.Text = s_localizationService.GetString("Activity_Ready")

            i_VM_CSVFeatures.IsIterativeWKSAlignmentNotPresent = False

            ' Only a new alignment marks the alignment view as written.
            If i_EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.Neue_Ausrichtung_In_PP Then
                i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.IsPOWrittenAlignmentPresent = True
            End If

            If ALGCommandView IsNot Nothing Then
                Select Case ALGCommandView.AlignmentType

                    ' After an iteration write, the presenter is marked as written and partially
                    ' present but not yet valid.
                    Case ENUM_ALIGNMENT_FROMCSVFILE_TYPE.ITERATION
                        ALGCommandView.IsPOWrittenAlignmentPresent = True
                        ALGCommandView.IsAlignmentValid = False
                        ALGCommandView.IsPresentPartially = True
                End Select
            End If
            If ALGCommandView.CSVFeatureInALGAlignmentListCollectionView IsNot Nothing Then
                CType(ALGCommandView.CSVFeatureInALGAlignmentListCollectionView, System.Windows.Data.CollectionView).Refresh()
            End If

            Trace.WriteLine($"{DateHelper.GetFormattedTime()}: {Sub_Name} - {ALGCommandView.ID}")
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, Sub_Name)
        Finally
            ' Cleanup that runs after success, exceptions and early exits alike. Each field is
            ' checked for Nothing because an early exit can happen before it is assigned.
            If i_VM_StatusBar IsNot Nothing Then
                i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
                i_VM_StatusBar.Progress.Text = String.Empty
            End If
            If i_VM_MainWindow IsNot Nothing Then i_VM_MainWindow.Cursor = Cursors.Arrow

            If i_PCD IsNot Nothing Then i_PCD.Visible = True

            If i_VM_CSVFeatures IsNot Nothing Then i_VM_CSVFeatures.VM_CSVSettingsTELRILIN.IsZeigeRMEASDialog = IsZeigeRMEASDialog
            If i_VM_Workspace IsNot Nothing Then i_VM_Workspace.IsWriteFromXYZCADLabelEnabled = False
        End Try
    End Function

End Class
