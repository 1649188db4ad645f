' Writes PCDLRN part-program commands for a vector best-fit alignment and for the vector points
' that feed it. The best-fit routine inserts an alignment command and fills it with the RPS
' features' best-fit IDs. It then saves the alignment to an external file and writes per-feature
' dimensions, tolerance flags and the IF, label and GoTo commands that check them. The point
' routine walks a feature list, reports progress to the async worker, verifies each feature's
' RMEAS references and writes a probe tip plus an auto vector point for each feature. Each writer
' takes the current command ByRef, inserts after it and leaves it on the last command written, so
' calls must run in program order, and the static service setters must run first because every
' catch block reports through the dialog service.
Option Strict Off
Option Explicit On
Option Infer Off


Imports System.Runtime.Intrinsics
Imports System.Threading
Imports System.Xml.Serialization
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.Math
Imports System.ComponentModel
Imports Common.CommonEnumerations
Imports PCDLRN
Imports Common.BasisKlassen
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports CSVToPCDConverter_NS.DataAccessFromXMLFile

Imports Common.Math.WAI
Imports Common.Common
Imports CSVToPCDConverter_NS.ClsMapFeaturesBetweenCSVandPCD
Imports Common.WriteToPCD
Imports Common.WriteToPCD.WriteFeaturesToPP

Partial Public Class ClsWritePOAlignment
    Private IsZeigeRMEASDialog As Boolean = False

    Private Function Write_VectorBestfitAlignmentCommandEx(ByRef cmd As _
           PCDLRN.Command) As Boolean
        ' Set to False first so that any exception caught below returns False; only the last step
        ' of the Try sets True.
        Write_VectorBestfitAlignmentCommandEx = False
        Const ConstProcName As String = NameOf(Write_VectorBestfitAlignmentCommandEx)
        Dim ConstSubName As String = String.Format("{0} - {1}", ConstClassName, ConstProcName)

        Try
            Dim Cmds As Commands

            Cmds = cmd.Parent

            ' An alignment command and a move command are inserted one after another and both are
            ' marked. Their UIDs are kept so the cursor can later be put back on the alignment
            ' command after the move command has been added.
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(OBTYPE.OBTYPE_AlignCmnd, True)
            cmd.Marked = True
            Dim CmdUID As ClsUID
            CmdUID = New ClsUID(cmd)
            cmd = Cmds.Add(OBTYPE.OBTYPE_MoveCmnd, True)
            cmd.Marked = True
            Dim MoveCmndCultUID As ClsUID
            MoveCmndCultUID = New ClsUID(cmd)
            cmd = CmdUID.FindCommandAndPositionCursorBehindIt

            Dim _AlignmentCommand As PCDLRN.AlignCmnd
            _AlignmentCommand = cmd.AlignmentCommand
            Dim OutTol_Var As PCDLRN.Variable
            ' The setting is resolved by the part program's own expression evaluator, and its
            ' string value becomes the first feature-name field of the alignment.
            OutTol_Var = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(OutTol_Var.StringValue, ENUM_FIELD_TYPES.FLDTYP_FeatureName, 1)

            ' The second name field gets "WKS_" and the alignment ID gets "WKS"; the saved
            ' alignment file below uses the same ID.
            cmd.PutText("WKS_", ENUM_FIELD_TYPES.FLDTYP_FeatureName, 2)
            _AlignmentCommand.ID = "WKS"
            Cmds.InsertionPointAfter(cmd)
            ' A parameter command follows the alignment and holds the best-fit options as toggles
            ' and text fields, among them point count 1, slider 20 and scale 100.
            cmd = Cmds.Add(OBTYPE.OBTYPE_ModParamCmnd, True)
            cmd.SetToggleString(1, ENUM_FIELD_TYPES.FLDTYP_CheckBestFit, 0)
            cmd.SetToggleString(2, ENUM_FIELD_TYPES.FLDTYP_ActPrevAlignment, 0)
            cmd.SetToggleString(1, ENUM_FIELD_TYPES.FLDTYP_UseExternal, 0)
            cmd.PutText("0", ENUM_FIELD_TYPES.FLDTYP_ModifierA, 1) 'OD no change
            cmd.PutText("0", ENUM_FIELD_TYPES.FLDTYP_ModifierA, 2) 'OD actual
            cmd.PutText("0", ENUM_FIELD_TYPES.FLDTYP_ModifierA, 3) 'OD actual
            cmd.PutText("0", ENUM_FIELD_TYPES.FLDTYP_Modifier, 1) 'ID no change
            cmd.PutText("0", ENUM_FIELD_TYPES.FLDTYP_Modifier, 2) 'ID actual
            cmd.PutText("0", ENUM_FIELD_TYPES.FLDTYP_Modifier, 3) 'ID nominal
            cmd.PutText("1", ENUM_FIELD_TYPES.FLDTYP_NumberPts, 0)
            cmd.SetToggleString(1, ENUM_FIELD_TYPES.FLDTYP_BestFitOn, 0)
            cmd.SetToggleString(1, ENUM_FIELD_TYPES.FLDTYP_Language, 0)
            cmd.PutText("20", ENUM_FIELD_TYPES.FLDTYP_Slider, 0)
            cmd.PutText("100", ENUM_FIELD_TYPES.FLDTYP_Scale, 0)
            cmd.SetToggleString(2, ENUM_FIELD_TYPES.FLDTYP_BoxOnOff, 0)
            cmd.SetToggleString(2, ENUM_FIELD_TYPES.FLDTYP_BoxType, 0)
            cmd.PutText("0", ENUM_FIELD_TYPES.FLDTYP_InOutTol, 0)
            _AlignmentCommand = cmd.AlignmentCommand

            Dim Features As List(Of String)
            Features = New List(Of String)

            Dim FeatureAndOperation As ViewModel_FeatureAndOperation
            ' IDs are gathered in X, then Y, then Z order, so an ID that appears in more than one
            ' list is added once per list.
            For Each FeatureAndOperation In RPSFeaturesInX
                Features.Add(FeatureAndOperation.ID)
            Next
            For Each FeatureAndOperation In RPSFeaturesInY
                Features.Add(FeatureAndOperation.ID)
            Next
            For Each FeatureAndOperation In RPSFeaturesInZ
                Features.Add(FeatureAndOperation.ID)
            Next

            Dim Op As ViewModel_FeatureAndOperation
            For Each RPSFeatureID As String In Features
                ' IDs that the execution-order list cannot resolve are skipped; a found entry is
                ' added under its best-fit ID rather than its RPS ID.
                Op = Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(RPSFeatureID)
                If Op IsNot Nothing Then
                    _AlignmentCommand.AddBestFitFeat(Op.ID_InVectorBestFit, 0) ' no constrain
                End If
            Next
            Dim uidMoveCmndCult As ClsUID
            ' The command with ID "WKS_DONE" is looked up, and the cursor is placed above it so
            ' the save command and everything after it land before that command.
            uidMoveCmndCult = New ClsUID(Cmds.Item("WKS_DONE"))
            cmd = uidMoveCmndCult.FindCommandAndPositionCursorAboveIt()
            Cmds.InsertionPointAfter(cmd)

            ' The alignment is saved under ID "WKS" to the external file "WKS.ALN".
            cmd = Cmds.Add(OBTYPE.OBTYPE_SaveAlignCmnd, True)
            _AlignmentCommand = cmd.AlignmentCommand
            cmd.Marked = True
            cmd.ReDraw()
            _AlignmentCommand.ExternalFileID = "WKS.ALN"
            _AlignmentCommand.ExternalID = "WKS"

            'Variablen definieren mit ISINTOL-Zustand
            Dim IsIntolList As List(Of String)
            IsIntolList = New List(Of String)

            Dim RMEASCSVFeatureList As List(Of DimensionAxisInfo) = New List(Of DimensionAxisInfo)

            ' Each best-fit feature is cloned before it is renamed to its best-fit ID, so the
            ' feature held in the collection keeps its own name.
            For Each CSVFeature As ICSVFeature In Me.BestFit_AlnFeatures
                Dim id As ClsCSVFeature
                id = DirectCast(CSVFeature.GetCSVFeature.Clone, ClsCSVFeature)
                Dim testOp As ViewModel_FeatureAndOperation
                testOp = Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(CSVFeature.ID)
                If testOp IsNot Nothing Then
                    id.CSVFeatureName = testOp.ID_InVectorBestFit
                End If

                Dim RmeasInfo As DimensionAxisInfo


                ' The dimension is written with locked-within-axis output. A Nothing result means
                ' no dimension was written, and that feature drops out of the tolerance checks.
                RmeasInfo = Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, id, Nothing, ENUM_DIM_OUTPUTTYPE.DIAX_LOCKEDWITHINAXIS, Nothing) 'Locked with Toggle
                If RmeasInfo IsNot Nothing Then
                    RmeasInfo.CSVFeature = id
                    RMEASCSVFeatureList.Add(RmeasInfo)
                End If
            Next


            For Each RmeasItm As DimensionAxisInfo In RMEASCSVFeatureList
                For Each Axis As String In RmeasItm.AxisList
                    ' A flag is written only for the "RT" axis and only when at least one of the
                    ' feature's X, Y or Z alignment axes is set.
                    If (CBool(RmeasItm.CSVFeature.AlnAxis.X) AndAlso String.Equals(Axis, "RT")) OrElse
                     (CBool(RmeasItm.CSVFeature.AlnAxis.Y) AndAlso String.Equals(Axis, "RT")) OrElse
                     (CBool(RmeasItm.CSVFeature.AlnAxis.Z) AndAlso String.Equals(Axis, "RT")) Then
                        ' ISINTOL_x = IF(Rmeas.C.OUTTOL,0,1)
                        Cmds.InsertionPointAfter(cmd)
                        cmd = Cmds.Add(OBTYPE.OBTYPE_AssignCmnd, True)
                        Dim G_Command As FlowControlCmd
                        G_Command = cmd.FlowControlCommand
                        Dim s As String
                        ' The variable name drops the first 15 characters of the feature ID, so
                        ' the ID must be at least 15 characters long or Substring throws. For
                        ' example, a 20-character ID gives "ISINTOL_" plus its last 5 characters.
                        s = "ISINTOL_" & RmeasItm.CSVFeature.ID.Substring(15, RmeasItm.CSVFeature.ID.Length - 15)
                        G_Command.SetLeftSideOfAssignment(s)
                        ' The assigned value is 0 when the dimension's axis is out of tolerance
                        ' and 1 otherwise, which gives the later MAX check 0/1 values.
                        G_Command.SetRightSideOfAssignment("IF(" & RmeasItm.ID & "." & Axis & ".OUTTOL,0,1)")
                        cmd.Marked = True
                        IsIntolList.Add(s)
                    End If
                Next
            Next

            Dim IsIntolArray As String = "WKS_INTOL_ARR"
            Dim Equation As String = String.Empty
            ' Joins the flag names into one array expression. For example, [ISINTOL_A, ISINTOL_B,
            ' ISINTOL_C] gives "ARRAY(ISINTOL_A,ISINTOL_B,ISINTOL_C)" and a single name gives
            ' "ARRAY(ISINTOL_A)". With an empty list, Equation stays empty.
            For Each item As String In IsIntolList
                Dim i As Integer = IsIntolList.IndexOf(item)
                If i = 0 Then
                    Equation = "ARRAY(" & item
                    If IsIntolList.Count = 1 Then Equation = Equation & ")"
                ElseIf i = IsIntolList.Count - 1 Then
                    Equation = Equation & "," & item & ")"
                Else
                    Equation = Equation & "," & item
                End If
            Next
            i_Cmds.InsertionPointAfter(cmd)
            cmd = i_Cmds.Add(OBTYPE.OBTYPE_AssignCmnd, True)

            cmd.Marked = True
            ' Field Expr1 holds the variable name and Expr2 holds the expression, which gives
            ' WKS_INTOL_ARR = ARRAY(...).
            cmd.PutText(IsIntolArray, ENUM_FIELD_TYPES.FLDTYP_Expr1, 0)
            cmd.PutText(Equation, ENUM_FIELD_TYPES.FLDTYP_Expr2, 0)
            cmd.ReDraw()

            i_Cmds.InsertionPointAfter(cmd)
            cmd = Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, IsIntolArray, Equation)

            'Check if lows intole
            Dim IsIntolCheck As String = "WKS_INTOL_CHK"
            Dim Equation2 As String
            ' MAX over the 0/1 flags is 0 only when every flag in the array is 0.
            Equation2 = "MAX(" & IsIntolArray & ")"
            i_Cmds.InsertionPointAfter(cmd)
            cmd = i_Cmds.Add(OBTYPE.OBTYPE_AssignCmnd, True)

            cmd.Marked = True
            cmd.PutText(IsIntolCheck, ENUM_FIELD_TYPES.FLDTYP_Expr1, 0)
            cmd.PutText(Equation2, ENUM_FIELD_TYPES.FLDTYP_Expr2, 0)
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(OBTYPE.OBTYPE_IfCmnd, True)
            Dim IfCmnd1 As FlowControlCmd
            IfCmnd1 = cmd.FlowControlCommand
            ' The IF condition compares against the WKS_INTOL_CHK variable assigned just above, so
            ' these two commands must keep this order.
            IfCmnd1.Expression = "WKS_INTOL_CHK == 0"
            cmd.Marked = True
            cmd.ReDraw()

            ' WKS_LOOP_CNT = WKS_LOOP_CNT + 1
            cmd = Cmds.Add(OBTYPE.OBTYPE_AssignCmnd, True)
            Dim F_Command As FlowControlCmd
            F_Command = cmd.FlowControlCommand
            F_Command.SetLeftSideOfAssignment("WKS_LOOP_CNT")
            ' WKS_LOOP_CNT is incremented here but is not initialised in this method.
            F_Command.SetRightSideOfAssignment("WKS_LOOP_CNT + 1")
            cmd.Marked = True
            cmd.ReDraw()

            'If WKS_LOOP_CNT > 5 Then GoTo WKS_ERROR
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(OBTYPE.OBTYPE_IfCmnd, True)
            Dim IfCmnd2 As FlowControlCmd
            IfCmnd2 = cmd.FlowControlCommand
            ' A limit of 5 on the loop counter; the label and GoTo commands that follow are
            ' written directly after this IF command.
            IfCmnd2.Expression = "WKS_LOOP_CNT > 5"
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(OBTYPE.OBTYPE_MarkCmnd, True)
            Dim FCmnd As FlowControlCmd
            FCmnd = cmd.FlowControlCommand
            FCmnd.Label = "WKS_ERROR"
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(OBTYPE.OBTYPE_GoToCmnd, True)
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(OBTYPE.OBTYPE_MarkCmnd, True)
            Dim F2Cmnd As FlowControlCmd
            F2Cmnd = cmd.FlowControlCommand
            ' The WKS_START label is written after the WKS_ERROR label and its GoTo, and is itself
            ' followed by a GoTo.
            F2Cmnd.Label = "WKS_START"
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(OBTYPE.OBTYPE_GoToCmnd, True)
            cmd.Marked = True
            cmd.ReDraw()

            Write_VectorBestfitAlignmentCommandEx = True
        Catch ex As Exception
            ' On failure the error is shown and False is returned; commands inserted before the
            ' exception stay in the part program.
            s_dialogService.ShowError(ex.Message, ConstSubName)
        End Try
    End Function


    ''' <summary>
    ''' Writes one trace line synchronously in the form "[time] [level] [Thread:id] [member]
    ''' message", with a millisecond timestamp and the managed thread id.
    ''' </summary>
    Private Shared Sub LogAsync(level As String, message As String, memberName As String)
        Dim time As String = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
        Dim managedThreadId As Integer = Environment.CurrentManagedThreadId
        Diagnostics.Trace.WriteLine($"[{time}] [{level}] [Thread:{managedThreadId}] [{memberName}] {message}")
    End Sub

    Public ReadOnly Property CurrentCancellationTokenSource As CancellationTokenSource
        Get
            Return _cancellationTokenSource
        End Get
    End Property

    ''' <summary>
    ''' Copies every non-Nothing entry into a new list. If enumeration throws, for example on a
    ''' Nothing input, the error is shown and the entries copied so far are returned.
    ''' </summary>
    Private Function GetAlignFeatureList(FeatureAndOperationList As IEnumerable(Of ViewModel_FeatureAndOperation)) As List(Of ViewModel_FeatureAndOperation)
        Const ConstProcName As String = NameOf(GetAlignFeatureList)
        Dim ConstSubName As String = String.Format("{0} - {1}", ConstClassName, ConstProcName)
        GetAlignFeatureList = New List(Of ViewModel_FeatureAndOperation)
        Try
            For Each FeatureAndOperation As ViewModel_FeatureAndOperation In FeatureAndOperationList
                If FeatureAndOperation IsNot Nothing Then
                    GetAlignFeatureList.Add(FeatureAndOperation)
                End If
            Next
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstSubName)
        End Try
    End Function

    ''' <summary>
    ''' Writes a probe orientation, an optional tip change and a vector point for each entry, in
    ''' list order. It stops with False as soon as one feature's RMEAS references fail verification;
    ''' points already written stay in place.
    ''' </summary>
    Private Function SchreibePOPunkte(ByRef cmd As PCDLRN.Command,
            ByVal FeatureAndOperationViewList As List(Of ViewModel_FeatureAndOperation)) As Boolean
        SchreibePOPunkte = False
        Const ConstProcName As String = NameOf(SchreibePOPunkte)
        Dim ConstSubName As String = String.Format("{0} - {1}", ConstClassName, ConstProcName)
        Try
            'If You change sth here You have to change the call in ScanFeaturAndWritePo() -> Childclass

            If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")

            Dim Cmds As Commands = cmd.Parent
            Dim ThreadStatus As New ClsStatusBarInfo
            Dim Activity As String
            Dim ActivityStr As String = s_localizationService.GetString("Activity_WritingVectorPointFor")

            For Each FeatureAndOperation As ViewModel_FeatureAndOperation In FeatureAndOperationViewList
                Dim cof As ICSVFeature = FeatureAndOperation.FeatureOrOperation
                Dim Feature As ClsCSVFeature = TryCast(cof, ClsCSVFeature)
                Dim Operation As CSV_OPR = TryCast(cof, CSV_OPR)
                ' For operation entries, the point is written for the feature the operation
                ' belongs to.
                If Operation IsNot Nothing Then Feature = Operation.CSVFeature
                Dim Index As Integer = FeatureAndOperationViewList.IndexOf(FeatureAndOperation)

                ' The index is zero-based, so progress runs from "0 of n" up to "n-1 of n". For
                ' example, index 2 of 8 reports CInt(0.25 * 100) = 25 percent, and the last item
                ' never reports 100.
                Activity = ActivityStr & " " & FeatureAndOperation.ID & " ... " & CStr(Index) & " of " & CStr(FeatureAndOperationViewList.Count)
                ThreadStatus.Message = Activity
                ThreadStatus.AnyKindOfObject = FeatureAndOperation
                i_AsyncWorkerPOAlignment.ReportProgress(CInt((Index / FeatureAndOperationViewList.Count) * 100), ThreadStatus)

                ' Wraps the single feature in a temporary presenter built with the best-fit
                ' printout operation, so the RMEAS check looks only at this feature.
                Dim BogieFeatures As ICSVFeatures = New ICSVFeatures
                BogieFeatures.Add(Feature)
                Dim ICsvFeatures As ICSVFeatures = BogieFeatures

                Dim ClsCSVFeaturesTmp As ViewModel_CSVFeatures = New ViewModel_CSVFeatures With {.CSVFeatures = New ClsCSVFeatures}
                With ClsCSVFeaturesTmp
                    .VM_FeaturesAndOperationsInExecutionOrder = New ViewModel_FeaturesAndOperationsInExecutionOrder(ICsvFeatures, CSVFeaturesPresenter, ENUM_OPERATION.printout_Best_Fit_Alignment, False)
                End With

                If Me.WritePCDCommands.Verify_ThatAllRMEASFeaturesAreAvailable(CSVFeaturesPresenter,
                        ClsCSVFeaturesTmp.VM_FeaturesAndOperationsInExecutionOrder, i_Cmds, True, ClsWritePCDCommands.ENUM_RMEAS_WRITECASE.CSV_FILE) = False Then

                    Return False
                End If

                Feature.Schreibe.Taster.VomElementvektor(cmd)

                Dim LocTipShankVector As Vektor3 = Nothing
                ' The same shank vector is used for the tip command and for the vector point's arm
                ' and tip setup in the method below.
                LocTipShankVector = ClsWriteFeaturesToPP.Get_TheTipShankVectorForTheCSVFeature(Feature)
                SchreibeTipAndVectorPoint(Feature, LocTipShankVector, cmd)

            Next

            ' Leaves the insertion point after the last written command, so later writers continue
            ' from there.
            Cmds.InsertionPointAfter(cmd)
            SchreibePOPunkte = True
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstSubName)
        End Try
    End Function

    ''' <summary>
    ''' Writes the active tip and arm for one feature, then an auto vector point at the feature's
    ''' nominal XYZ/IJK in the current alignment. On return, Cmd refers to the vector point command.
    ''' </summary>
    Public Sub SchreibeTipAndVectorPoint(ByVal CSVFeature As ClsCSVFeature, ByVal LocTipShankVector As Vektor3, ByRef Cmd As PCDLRN.Command)
        Const ConstProcName As String = NameOf(SchreibeTipAndVectorPoint)
        Dim ConstSubName As String = String.Format("{0} - {1}", ConstClassName, ConstProcName)
        Try

            If Cmd Is Nothing Then Throw New Exception("Cmd Is Nothing")
            ' The UID of the incoming command is kept so the cursor can go back to it if the
            ' inserted tip command turns out to be redundant.
            Dim uid As ClsUID = New ClsUID(Cmd)
            Dim Cmds As Commands = Cmd.Parent
            ' The part program is taken from the command list the first time it is needed and is
            ' reused on later calls.
            If i_Pp Is Nothing Then i_Pp = Cmds.Parent

            Dim VectorPoint As Global.Common.Math.WAI.VectorPoint = New Global.Common.Math.WAI.VectorPoint(CDbl(CSVFeature.X), CDbl(CSVFeature.Y), CDbl(CSVFeature.Z), LocTipShankVector.I, LocTipShankVector.J, LocTipShankVector.K)
            Dim ArmAssignment As ENUM_ARMASSIGNMENT
            ' The default arm comes from the program's current arm. Values other than 1 or 2 leave
            ' the enum at its default value.
            Select Case i_Pp.CurrentArm
                Case 1
                    ArmAssignment = ENUM_ARMASSIGNMENT.ENUM_ARM1
                Case 2
                    ArmAssignment = ENUM_ARMASSIGNMENT.ENUM_ARM2
            End Select

            ' The feature's own arm assignment overrides the current arm only when the import
            ' setting is on and a slave arm is connected, and the result is stored back on the
            ' feature.
            If CSVFeaturesPresenter.VM_CSVSettings.IsAssignArmEnvironmentDuringImport = True Then
                If i_Pp.ConnectedToSlave = True Then
                    ArmAssignment = ClsCSVFeatures.Get_ArmAssignment(CSVFeature)
                    CSVFeature.ArmAssignment = ArmAssignment

                End If
            End If

            If CSVFeaturesPresenter.VM_CSVSettings.IsWriteTip = True Then
                Select Case ArmAssignment
                    Case ENUM_ARMASSIGNMENT.ENUM_ARM2
                        i_Pp.CurrentArm = 2
                    ' The free-arm-1 case switches to arm 1 just as arm 1 does; any other
                    ' assignment leaves the current arm unchanged.
                    Case ENUM_ARMASSIGNMENT.ENUM_ARM1, ENUM_ARMASSIGNMENT.ENUM_FREI_ARM1
                        i_Pp.CurrentArm = 1
                End Select

                Cmds.InsertionPointAfter(Cmd)
                'Write Tip and Vector Point
                Dim Tip As String
                Tip = String.Empty
                ' Records the tip that is active before insertion so an unchanged tip can be
                ' detected.
                If Cmd.IsActiveTip = True Then
                    Tip = Cmd.ActiveTipCommand.TipID
                End If

                Dim PrevUid As ClsUID = uid
                Cmd = Cmds.Add(OBTYPE.OBTYPE_ActiveTipCmnd, True)
                uid = New ClsUID(Cmd)
                Dim ActiveTipCmd As PCDLRN.ActiveTip = Cmd.ActiveTipCommand
                ActiveTipCmd.SetShankVector(LocTipShankVector.I, LocTipShankVector.J, LocTipShankVector.K)

                Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, ArmAssignment, False)
                ' If the new tip command resolved to the same tip ID, it is removed and the
                ' previous UID is restored. This avoids writing a redundant tip change, and the
                ' vector point is placed after the original command.
                If String.Equals(ActiveTipCmd.TipID, Tip) Then
                    Cmd.Remove()
                    uid = PrevUid
                End If
            End If

            Dim VCFName As String
            ' The point name is normally the feature name plus "_PO", for example "P1" gives
            ' "P1_PO". Two company settings instead use a leading underscore, which gives "_P1".
            VCFName = String.Concat(CSVFeature.CSVFeatureName, "_PO")

            If CSVFeature.CSVSettings.Firma = ENUM_COMPANIES.BMW OrElse
                CSVFeature.CSVSettings.Firma = ENUM_COMPANIES.Vetter_Rennera Then
                VCFName = String.Concat("_", CSVFeature.CSVFeatureName)
            End If
            ' The cursor is set after either the tip command or the original command, depending on
            ' whether the tip command was kept.
            Cmd = uid.FindCommandAndPositionCursorBehindIt
            Schreibe_DMISLikeToPP.Schreibe_AutoVectorFeature_WithACTLThickness(CSVFeature, Cmd, CDbl(CSVFeature.X), CDbl(CSVFeature.Y), CDbl(CSVFeature.Z), CDbl(CSVFeature.I), CDbl(CSVFeature.J), CDbl(CSVFeature.K), _
                   "<Current Alignment>", VCFName)
            Cmds.InsertionPointAfter(Cmd)

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstSubName)
        End Try
    End Sub

    ''' <summary>
    ''' Each setter rejects Nothing and stores a shared service for all instances, and these
    ''' services must be set before any writer runs. Replacing a service affects every instance.
    ''' </summary>
    Public Shared Sub SetDialogService(dialogService As Services.IUserDialogService)
        ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
        s_dialogService = dialogService
    End Sub

    Public Shared Sub SetLocalizationService(localizationService As Services.ILocalizationService)
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localizationService = localizationService
    End Sub

    Public Shared Sub SetUIDispatcherService(uiDispatcherService As Services.IUIDispatcherService)
        ArgumentNullException.ThrowIfNull(uiDispatcherService, NameOf(uiDispatcherService))
        s_uiDispatcherService = uiDispatcherService
    End Sub

    Public Shared Sub SetCursorService(cursorService As ICursorService)
        ArgumentNullException.ThrowIfNull(cursorService, NameOf(cursorService))
        s_cursorService = cursorService
    End Sub

    ''' <summary>
    ''' A Nothing presenter is rejected. The presenter's feature collection and both helper writers
    ''' are built from the same presenter, so all of them work on one data set.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        If _CSVFeaturesPresenter Is Nothing Then Throw New ArgumentNullException(NameOf(_CSVFeaturesPresenter))
        CSVFeaturesPresenter = _CSVFeaturesPresenter
        CSVFeatures = CSVFeaturesPresenter.CSVFeatures
        WritePOVectorPoints = New ClsWritePOVectorPoints(CSVFeaturesPresenter)
        WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
    End Sub

    Public Property AlignmentLabel As ClsAlignmentLabel
        Get
            ' Returns Nothing while the alignment-feature view model is not yet set.
            Return i_VM_AlignmentFeatures?.AlignmentLabel
        End Get
        Set(value As ClsAlignmentLabel)
            i_VM_AlignmentFeatures.AlignmentLabel = value
        End Set
    End Property

End Class
