' Inserts alignment command sequences into the measurement program reached through the PCDLRN
' commands collection. The feature lists, presenter, label and dialog service it uses are shared
' members of the partial class. Both functions start at the caller's command, add each new command
' after the previous one and reassign the ByRef cmd, so the caller ends up holding the last
' command added. The best-fit path writes an alignment begin, a configured command with best-fit
' features, an external alignment save, per-axis tolerance flags that are combined into an array
' and checked, then a loop counter and labelled commands. The RPS path writes an alignment begin,
' an iterative alignment fed with level, rotate and origin features chosen by list size, and an
' external save placed above a done label. Each function returns True only when every step ran,
' and reports any exception through the dialog service instead of rethrowing it.
Imports CommonWPF.WPFPCD.ProbeDatPresenter
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CommunityToolkit.Mvvm
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Input
Imports CSVConverter.ViewModel
Imports CSVToPCDConverter_NS.My.Resources
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.CADAccessLibrary.Common
Imports Common.CADAccessLibrary.DocumentPublic
Imports Common.CADAccessLibrary.LambdaExpressionBuilder
Imports Common.CADAccessLibrary.SevenBinary
Imports Common.CommonEnumerations
Imports Common.LambdaExpressionBuilder
Imports Common.PCDInfo
Imports Common.PCDmis.ProbeData
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.PCDWrapperPresenter
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports ICSharpCode.AvalonEdit.Document
Imports System.Windows
Imports CSVConverter.Common

Partial Public Class ClsWritePOAlignment

#Region "Member Variables"

#End Region

#Region "Members"
#End Region

#Region "Constants"
    ''' <summary>
    ''' Used to build the debug caption that the RPS writer passes to the error dialog.
    ''' </summary>
    Private Const ConstClassName As String = NameOf(ClsWritePOAlignment)
#End Region

#Region "Private Readonly Fields"
#End Region


#Region "BestFit Alignment"

    ''' <summary>
    ''' Returns True when the whole best-fit sequence was written. On an exception it shows the
    ''' message and returns False, and commands added before the failure stay in the program because
    ''' the Catch removes nothing. cmd is ByRef, so on return it refers to the last command added.
    ''' </summary>
    Private Function Write_VectorBestfitAlignmentCommand(ByRef cmd As PCDLRN.Command) As Boolean

        Dim retval As Boolean = False

        Try


            ' Every new command is added to the collection that owns the caller's command.
            Dim Cmds As PCDLRN.Commands = cmd.Parent
            Dim AlignmentCmd As PCDLRN.AlignCmnd

            '---------------------------------------------------------------------------------------------------------------------
            'FÜGE BESTFIT ALIGNMENT BEFEHL EIN
            '---------------------------------------------------------------------------------------------------------------------

            ' Befehl vor dem Alignment verschieben
            Cmds.InsertionPointAfter(cmd) 'Create a space in which to insert advance alignment
            Cmds.InsertionPointAfter(cmd)

            'Add ALIGNMENT command
            cmd = Cmds.Add(CType(1, PCDLRN.OBTYPE), True)

            'Get Alignment Options object
            AlignmentCmd = cmd.AlignmentCommand

            cmd.Marked = True
            ' The language-dependent caption is resolved through the program's expression engine
            ' and written into the first slot of field 3, with the WKS_ prefix in the second slot.
            Dim Temp As PCDLRN.Variable = CType(cmd.SolveExpression("GETSETTING(""LangStr(57002)"")"), PCDLRN.Variable) 'Alignment
            cmd.PutText(Temp.StringValue, CType(3, PCDLRN.ENUM_FIELD_TYPES), 1)
            cmd.PutText("WKS_", CType(3, PCDLRN.ENUM_FIELD_TYPES), 2)

            ' The external alignment command further down refers to this begin command by the same
            ' fixed ID WKS.
            AlignmentCmd.ID = "WKS" '<---- Alignment ID vergeben

            '---------------------------------------------------------------------------------------------------------------------
            Cmds.InsertionPointAfter(cmd)
            ' The toggles and text fields below are set on this new command before its alignment
            ' object is read again, so the best-fit features are attached to it rather than to the
            ' begin command.
            cmd = Cmds.Add(CType(15, PCDLRN.OBTYPE), True)

            cmd.SetToggleString(1, CType(52, PCDLRN.ENUM_FIELD_TYPES), 0)
            cmd.SetToggleString(2, CType(51, PCDLRN.ENUM_FIELD_TYPES), 0)
            cmd.SetToggleString(1, CType(433, PCDLRN.ENUM_FIELD_TYPES), 0)

            ' Reset WHERE X
            cmd.PutText("0", CType(74, PCDLRN.ENUM_FIELD_TYPES), 1)
            cmd.PutText("0", CType(74, PCDLRN.ENUM_FIELD_TYPES), 2)
            cmd.PutText("0", CType(74, PCDLRN.ENUM_FIELD_TYPES), 3)

            ' Reset WHERE Z
            cmd.PutText("0", CType(149, PCDLRN.ENUM_FIELD_TYPES), 1)
            cmd.PutText("0", CType(149, PCDLRN.ENUM_FIELD_TYPES), 2)
            cmd.PutText("0", CType(149, PCDLRN.ENUM_FIELD_TYPES), 3)

            ' Set VECTOR
            cmd.PutText("1", CType(795, PCDLRN.ENUM_FIELD_TYPES), 0)

            ' SET PRE-DRIVE TO NO
            cmd.SetToggleString(1, CType(796, PCDLRN.ENUM_FIELD_TYPES), 0)

            ' Enable Movepink
            cmd.SetToggleString(1, CType(142, PCDLRN.ENUM_FIELD_TYPES), 0)

            ' Set SAFE Z HGT
            cmd.PutText("20", CType(83, PCDLRN.ENUM_FIELD_TYPES), 0)

            ' Set SAFE ANGLE
            cmd.PutText("100", CType(356, PCDLRN.ENUM_FIELD_TYPES), 0)

            ' Disable Verify Feature Angle
            cmd.SetToggleString(2, CType(135, PCDLRN.ENUM_FIELD_TYPES), 0)
            cmd.SetToggleString(2, CType(136, PCDLRN.ENUM_FIELD_TYPES), 0)

            ' SET  Target Value for "Rotate About Active Coord System Last Feature Normal:
            cmd.PutText("0", CType(946, PCDLRN.ENUM_FIELD_TYPES), 0)

            '-------------------------------
            'Reassign Alignment Command
            AlignmentCmd = cmd.AlignmentCommand

            '---------------------------------------------------------------------------------------------------------------------
            'Add X Y Z Features
            Dim alnfeaturesInVectorBestFit As New List(Of String)

            ' IDs are gathered in X, then Y, then Z order; an ID present in more than one list is
            ' looked up and added once per list.
            For Each X_Feat As ICSVFeature In X_AlnFeatures : alnfeaturesInVectorBestFit.Add(X_Feat.ID) : Next
            For Each Y_Feat As ICSVFeature In Y_AlnFeatures : alnfeaturesInVectorBestFit.Add(Y_Feat.ID) : Next
            For Each Z_Feat As ICSVFeature In Z_AlnFeatures : alnfeaturesInVectorBestFit.Add(Z_Feat.ID) : Next

            For Each ID_Feat As String In alnfeaturesInVectorBestFit

                Dim AlnFeature As ViewModel_FeatureAndOperation

                ' Features not found in the execution-order list are skipped silently, and a found
                ' feature is added under its ID_InVectorBestFit name, not its CSV ID.
                AlnFeature = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(ID_Feat)

                If AlnFeature IsNot Nothing Then
                    AlignmentCmd.AddBestFitFeat(AlnFeature.ID_InVectorBestFit, 0)
                End If

            Next

            '---------------------------------------------------------------------------------------------------------------------

            Cmds.InsertionPointAfter(cmd)
            ' Marked and redrawn right after the best-fit features are attached.
            cmd = Cmds.Add(CType(19, PCDLRN.OBTYPE), True)

            cmd.Marked = True
            cmd.ReDraw()

            '---------------------------------------------------------------------------------------------------------------------
            'Add EXTERNAL ALIGNMENT command
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(CType(9, PCDLRN.OBTYPE), True)
            AlignmentCmd = cmd.AlignmentCommand


            cmd.Marked = True
            cmd.ReDraw()

            ' The external alignment saves under the fixed file name WKS.ALN with the same WKS ID
            ' given to the begin command.
            AlignmentCmd.ExternalFileID = "WKS.ALN"
            AlignmentCmd.ExternalID = "WKS"

            '---------------------------------------------------------------------------------------------------------------------
            '---------------------------------------------------------------------------------------------------------------------
            'Hole ALLE Dimension CSVFeature

            Dim ListOfAssignCmds As New List(Of String)
            Dim ListOfDimAxis As New List(Of Common.ProcessINSFile.ProcessINSFile.DimensionAxisInfo)

            ' This best-fit feature list is separate from the X, Y and Z lists used above. Each
            ' entry gets a dimension written for it, and is renamed to its best-fit ID when the
            ' presenter knows the feature.
            For Each x As ICSVFeature In BestFit_AlnFeatures

                Dim myCSVFeature As ClsCSVFeature = x.GetCSVFeature.Clone
                '------------------------------------------------------------------------
                Dim CurrentFeature As ViewModel_FeatureAndOperation = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(x.ID)

                If CurrentFeature IsNot Nothing Then
                    myCSVFeature.CSVFeatureName = CurrentFeature.ID_InVectorBestFit
                End If

                Dim myAliasID As ClsVWFeature = Nothing

                ' Schreibe Normalen Dimensionscode
                ' aus zugehöriger Dimension = QualityCriteria
                Dim DimAxisInfo As Common.ProcessINSFile.ProcessINSFile.DimensionAxisInfo = Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, myCSVFeature, myAliasID, CType(3, PCDLRN.ENUM_DIM_OUTPUTTYPE), Nothing)

                ' Only features for which a dimension info comes back take part in the tolerance
                ' flags below. The CSV feature is attached so that its alignment axes and ID are
                ' at hand there.
                If DimAxisInfo IsNot Nothing Then
                    DimAxisInfo.CSVFeature = myCSVFeature
                    ListOfDimAxis.Add(DimAxisInfo)
                End If

            Next

            '---------------------------------------------------------------------------------------------------------------------

            For Each _dimAxisInfo As Common.ProcessINSFile.ProcessINSFile.DimensionAxisInfo In ListOfDimAxis

                For Each DimAxis As String In _dimAxisInfo.AxisList
                    ' AndAlso binds tighter than OrElse, so this is true when the axis is RT and
                    ' the feature has any of its X, Y or Z alignment axes set. An RT axis on a
                    ' feature with none of them set gets no flag.
                    If _dimAxisInfo.CSVFeature.AlnAxis.X AndAlso String.Equals(DimAxis, "RT") OrElse _dimAxisInfo.CSVFeature.AlnAxis.Y AndAlso String.Equals(DimAxis, "RT") OrElse _dimAxisInfo.CSVFeature.AlnAxis.Z AndAlso String.Equals(DimAxis, "RT") Then

                        Cmds.InsertionPointAfter(cmd)
                        cmd = Cmds.Add(CType(195, PCDLRN.OBTYPE), True)

                        Dim csv As PCDLRN.FlowControlCmd = cmd.FlowControlCommand

                        ' The first 15 characters of the CSV ID are dropped: for ID
                        ' ABCDEFGHIJKLMNOP1 the variable is ISINTOL_P1. An ID shorter than 15
                        ' characters makes Substring throw, which ends in the Catch with a False
                        ' result.
                        Dim VarName As String = "ISINTOL_" & _dimAxisInfo.CSVFeature.ID.Substring(15, _dimAxisInfo.CSVFeature.ID.Length - 15)

                        csv.SetLeftSideOfAssignment(VarName)

                        ' The flag is 0 when the dimension axis reports OUTTOL and 1 otherwise.
                        csv.SetRightSideOfAssignment("IF(" & _dimAxisInfo.ID & "." & DimAxis & ".OUTTOL,0,1)")

                        cmd.Marked = True

                        ' Variable names are kept in creation order to build the array expression
                        ' below.
                        ListOfAssignCmds.Add(VarName)

                    End If

                Next

            Next

            '---------------------------------------------------------------------------------------------------------------------

            Dim WKS_INTOL_ARR As String = "WKS_INTOL_ARR"
            ' Stays empty when no flag was written, so the array assignment then receives an empty
            ' expression.
            Dim List_OfArray As String = String.Empty

            For Each varAssignment In ListOfAssignCmds

                Dim index As Integer = ListOfAssignCmds.IndexOf(varAssignment)

                ' Case 0 is tested first, so with a single name the Count minus 1 branch is never
                ' reached and the closing parenthesis is added in Case 0 instead. For ISINTOL_A,
                ' ISINTOL_B, ISINTOL_C the result is ARRAY(ISINTOL_A,ISINTOL_B,ISINTOL_C); for
                ' ISINTOL_A alone it is ARRAY(ISINTOL_A).
                Select Case index
                    Case 0
                        List_OfArray = "ARRAY(" & varAssignment
                        If ListOfAssignCmds.Count = 1 Then List_OfArray = List_OfArray & ")"
                    Case ListOfAssignCmds.Count - 1
                        List_OfArray = List_OfArray & "," & varAssignment & ")"
                    Case Else
                        List_OfArray = List_OfArray & "," & varAssignment
                End Select

            Next

            i_Cmds.InsertionPointAfter(cmd)
            ' Assigns the built ARRAY expression to WKS_INTOL_ARR through the two text fields of
            ' the new command.
            cmd = i_Cmds.Add(CType(195, PCDLRN.OBTYPE), True)

            cmd.Marked = True
            cmd.PutText(WKS_INTOL_ARR, CType(133, PCDLRN.ENUM_FIELD_TYPES), 0)
            cmd.PutText(List_OfArray, CType(134, PCDLRN.ENUM_FIELD_TYPES), 0)
            cmd.ReDraw()

            ' ----------------------------------------------

            i_Cmds.InsertionPointAfter(cmd)

            Dim WKS_INTOL_CHK As String = "WKS_INTOL_CHK"
            ' The check variable takes the largest flag, so it is 1 when at least one axis is in
            ' tolerance and 0 only when every flag is 0.
            Dim WKS_INTOL_ARR_MAX As String = "MAX(" & WKS_INTOL_ARR & ")"

            i_Cmds.InsertionPointAfter(cmd)
            cmd = i_Cmds.Add(CType(195, PCDLRN.OBTYPE), True)

            cmd.Marked = True
            cmd.PutText(WKS_INTOL_CHK, CType(133, PCDLRN.ENUM_FIELD_TYPES), 0)
            cmd.PutText(WKS_INTOL_ARR_MAX, CType(134, PCDLRN.ENUM_FIELD_TYPES), 0)
            cmd.ReDraw()

            '---------------------------------------------------------------------------------------------------------------------

            'Append IF NOT TOLERANCESAMED
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(CType(89, PCDLRN.OBTYPE), True)
            ' Example: flags 1, 0, 1 give WKS_INTOL_CHK the value 1 and this condition is false;
            ' flags 0, 0 give 0 and it is true.
            cmd.FlowControlCommand.Expression = "WKS_INTOL_CHK == 0"
            cmd.Marked = True
            cmd.ReDraw()

            ' Append LOOP COUNTER ASSIGNMENT to LoopCounter
            cmd = Cmds.Add(CType(195, PCDLRN.OBTYPE), True)
            ' Increments WKS_LOOP_CNT each time execution passes here; its starting value is not
            ' set by this method.
            Dim csvx As PCDLRN.FlowControlCmd = cmd.FlowControlCommand

            csvx.SetLeftSideOfAssignment("WKS_LOOP_CNT")
            csvx.SetRightSideOfAssignment("WKS_LOOP_CNT + 1")
            cmd.Marked = True
            cmd.ReDraw()

            ' Append IF NOT LoopCounter <6
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(CType(89, PCDLRN.OBTYPE), True)
            ' Becomes true once the counter has gone past 5.
            cmd.FlowControlCommand.Expression = "WKS_LOOP_CNT > 5"
            cmd.Marked = True
            cmd.ReDraw()

            ' Append GOTO mEAS cOMMAND
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(CType(73, PCDLRN.OBTYPE), True)
            ' Names WKS_ERROR, while the later command of the same type names WKS_START.
            cmd.FlowControlCommand.Label = "WKS_ERROR"
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)
            ' Each labelled command is followed by a command of type 82 that gets no fields set
            ' here.
            cmd = Cmds.Add(CType(82, PCDLRN.OBTYPE), True)
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)

            cmd = Cmds.Add(CType(73, PCDLRN.OBTYPE), True)
            ' Same command type as the WKS_ERROR one, but pointing to WKS_START.
            cmd.FlowControlCommand.Label = "WKS_START"
            cmd.Marked = True
            cmd.ReDraw()

            Cmds.InsertionPointAfter(cmd)

            cmd = Cmds.Add(CType(82, PCDLRN.OBTYPE), True)

            cmd.Marked = True
            cmd.ReDraw()

            ' Reached only when no call above threw.
            retval = True

        Catch ex As Exception
            ' The caption names the module and method as a literal rather than using
            ' ConstClassName.
            s_dialogService.ShowError(ex.Message, "Module_WritePOAlignment - Write_VectorBestfitAlignmentCommand()")
        End Try

        Return retval

    End Function
#End Region

#Region "Schreibe RPS Alignment in PP"

    ''' <summary>
    ''' Returns True when the RPS sequence was written, and False after showing any exception.
    ''' _outUIDsList is always replaced with a new list, filled in the order begin command,
    ''' iterative alignment command, message command. cmd is left on the external alignment command.
    ''' </summary>
    Private Function Write_RPSAlignmentCommandEx(ByRef cmd As PCDLRN.Command, _armAssignment As Common.ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT, Optional ByRef _outUIDsList As List(Of ClsUID) = Nothing) As Boolean

        Dim DebugInfo As String = $"{ConstClassName} - Write_RPSAlignmentCommandEx"

        Dim retval As Boolean = False

        Try
            Dim Cmds As PCDLRN.Commands = cmd.Parent
            Dim AlignmentCmd As PCDLRN.AlignCmnd

            Cmds.InsertionPointAfter(cmd)

            Dim UID_Of_AlignmentBeingProcessed As ClsUID = New ClsUID(cmd)
            ' The list is assigned before any command is added, so a failure partway leaves the
            ' caller with the UIDs recorded up to that point.
            _outUIDsList = New List(Of ClsUID)

            '---------------------------------------------------------------------------------------------------------------------

            ' Befehl vor dem Alignment verschieben

            Cmds.InsertionPointAfter(cmd)

            ' AlignmentCmd is taken from this command and keeps pointing at it until it is
            ' reassigned further down. That is why the ID set below lands on this begin command.
            cmd = Cmds.Add(CType(1, PCDLRN.OBTYPE), True)

            'Get Alignment Options object
            AlignmentCmd = cmd.AlignmentCommand
            cmd.Marked = True

            ' Here set ARM Assignment
            Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, _armAssignment, False)

            ' The UID is stored so this command can be found again after more commands are added
            ' behind it.
            Dim UID_RPS_VectorAlignmentBeginCommand As ClsUID = New ClsUID(cmd)

            _outUIDsList.Add(UID_RPS_VectorAlignmentBeginCommand)

            ' Added without moving the insertion point first. Its UID is kept to locate the end of
            ' the alignment block later.
            cmd = Cmds.Add(CType(19, PCDLRN.OBTYPE), True)
            cmd.Marked = True

            Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, _armAssignment, False)

            Dim UID_RPS_AlignmentMessageAfterVector As ClsUID = New ClsUID(cmd)

            '------------------------------------------------------------------------------------------------------------

            cmd = UID_RPS_VectorAlignmentBeginCommand.FindCommandAndPositionCursorBehindIt()

            ' Runs on the begin command recovered through its UID, writing the caption and WKS_
            ' prefix the same way as the best-fit writer.
            Dim Temp As PCDLRN.Variable = CType(cmd.SolveExpression("GETSETTING(""LangStr(57002)"")"), PCDLRN.Variable) 'Alignment
            cmd.PutText(Temp.StringValue, CType(3, PCDLRN.ENUM_FIELD_TYPES), 1)
            cmd.PutText("WKS_", CType(3, PCDLRN.ENUM_FIELD_TYPES), 2)

            ' AlignmentCmd still refers to the begin command's alignment object, so the ID from
            ' AlignmentLabel goes onto the begin command.
            AlignmentCmd.ID = AlignmentLabel.ID '<---- Alignment ID vergeben

            '---------------------------------------------------------------------------------------------------------------------------------------------------
            'Add ALIGNMENT command
            Cmds.InsertionPointAfter(cmd)
            ' Added after the begin command. The start and error labels from AlignmentLabel go
            ' into fields 466 and 467.
            cmd = Cmds.Add(CType(12, PCDLRN.OBTYPE), True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, _armAssignment, False)
            cmd.PutText(AlignmentLabel.Label_Start, CType(466, PCDLRN.ENUM_FIELD_TYPES), 0)
            cmd.PutText(AlignmentLabel.Label_Error, CType(467, PCDLRN.ENUM_FIELD_TYPES), 0)


            ' Insert RPS Features
            Dim LevelFeatures As New List(Of ViewModel_FeatureAndOperation)
            Dim RotateFeatures As New List(Of ViewModel_FeatureAndOperation)
            Dim OriginFeatures As New List(Of ViewModel_FeatureAndOperation)

            Dim LevelAxis As PCDLRN.PAXISTYPE = CType(0, PCDLRN.PAXISTYPE)
            Dim RotateAxis As PCDLRN.PAXISTYPE = CType(0, PCDLRN.PAXISTYPE)
            Dim OriginAxis As PCDLRN.PAXISTYPE = CType(0, PCDLRN.PAXISTYPE)


            ' Lists are classed by size: three features give level, two give rotate and one gives
            ' origin, with X checked before Y and Y before Z. Example: X with 1, Y with 2 and Z
            ' with 3 give level on Z (axis 0), rotate on Y (axis 2) and origin on X (axis 1).
            If RPSFeaturesInX.Count = 3 Then
                LevelFeatures = RPSFeaturesInX
                LevelAxis = CType(1, PCDLRN.PAXISTYPE)
            ElseIf RPSFeaturesInY.Count = 3 Then
                LevelFeatures = RPSFeaturesInY
                LevelAxis = CType(2, PCDLRN.PAXISTYPE)
            ElseIf RPSFeaturesInZ.Count = 3 Then
                LevelFeatures = RPSFeaturesInZ
                LevelAxis = CType(0, PCDLRN.PAXISTYPE)
            End If


            ' When no list has the size a role needs, that role keeps an empty list and the axis
            ' value 0.
            If RPSFeaturesInX.Count = 2 Then
                RotateFeatures = RPSFeaturesInX
                RotateAxis = CType(1, PCDLRN.PAXISTYPE)
            ElseIf RPSFeaturesInY.Count = 2 Then
                RotateFeatures = RPSFeaturesInY
                RotateAxis = CType(2, PCDLRN.PAXISTYPE)
            ElseIf RPSFeaturesInZ.Count = 2 Then
                RotateFeatures = RPSFeaturesInZ
                RotateAxis = CType(0, PCDLRN.PAXISTYPE)
            End If

            If RPSFeaturesInX.Count = 1 Then
                OriginFeatures = RPSFeaturesInX
                OriginAxis = CType(1, PCDLRN.PAXISTYPE)
            ElseIf RPSFeaturesInY.Count = 1 Then
                OriginFeatures = RPSFeaturesInY
                OriginAxis = CType(2, PCDLRN.PAXISTYPE)
            ElseIf RPSFeaturesInZ.Count = 1 Then
                OriginFeatures = RPSFeaturesInZ
                OriginAxis = CType(0, PCDLRN.PAXISTYPE)
            End If

            '---------------------------------------------
            'Reassign Alignment Instance
            AlignmentCmd = cmd.AlignmentCommand


            '------------------------------------------------------------------------------------------------------------------------------------------

            Dim myHexagon_OrSigma As ENUM_COMPANIES = CSVFeaturesPresenter.VM_CSVSettings.CSVSettings.Firma

            ' Each RPS feature is looked up as a vector point command in i_Cmds using the company
            ' setting. Features not found there are left out of the alignment.
            Dim cmdFeature As ClsCommandWrapper = Nothing

            For Each tmp_Feat In LevelFeatures
                cmdFeature = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, tmp_Feat.ID, myHexagon_OrSigma)
                If cmdFeature IsNot Nothing Then
                    AlignmentCmd.AddLevelFeat(cmdFeature.ID)
                End If
            Next

            For Each tmp_Feat In RotateFeatures
                cmdFeature = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, tmp_Feat.ID, myHexagon_OrSigma)
                If cmdFeature IsNot Nothing Then
                    AlignmentCmd.AddRotateFeat(cmdFeature.ID)
                End If
            Next

            For Each tmp_Feat In OriginFeatures
                cmdFeature = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, tmp_Feat.ID, myHexagon_OrSigma)
                If cmdFeature IsNot Nothing Then
                    AlignmentCmd.AddOriginFeat(cmdFeature.ID)
                End If
            Next


            '---------------------------------------------------------------------------------------------------------------------

            ' Set Axis
            AlignmentCmd.IterativeLevelAxis = LevelAxis
            AlignmentCmd.IterativeRotateAxis = RotateAxis
            AlignmentCmd.IterativeOriginAxis = OriginAxis
            ' PointTolerance 0.2 and MeasAllFeatAlways False are the same fixed values for every
            ' RPS alignment written here.
            AlignmentCmd.PointTolerance = 0.2

            AlignmentCmd.MeasAllFeatAlways = False

            cmd.PutText("5", CType(356, PCDLRN.ENUM_FIELD_TYPES), 0)
            cmd.PutText("0.00", CType(465, PCDLRN.ENUM_FIELD_TYPES), 0)

            cmd.ReDraw()

            ' The iterative alignment's UID is added before the message UID, although the message
            ' command was created first.
            _outUIDsList.Add(New ClsUID(cmd)) ' I_Alignment
            _outUIDsList.Add(UID_RPS_AlignmentMessageAfterVector) 'Alignment Message

            '---------------------------------------------------------------------------------------------------------------------------------------------------
            'Ende des Alignments suchen
            cmd = UID_RPS_AlignmentMessageAfterVector.FindCommandAndPositionCursorBehindIt()

            '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'Command vor dem LABEL 'ALIGNMENT (core0xxxxx...) DONE" finden

            Cmds.InsertionPointAfter(cmd)

            ' The command matching AlignmentLabel.Label_Done is looked up in Cmds, and the cursor
            ' is set above it so the external alignment lands just before that label.
            Dim cmd_LabelAlignmentDone As PCDLRN.Command = Cmds.Item(AlignmentLabel.Label_Done)
            Dim UID_LabelAlignmentDone As ClsUID = New ClsUID(cmd_LabelAlignmentDone)
            cmd = UID_LabelAlignmentDone.FindCommandAndPositionCursorAboveIt()

            '---------------------------------------------------------------------------------------------------------
            'SPEICHERE ALIGNMENT

            ' EXTERNAL ALIGN
            cmd = Cmds.Add(CType(9, PCDLRN.OBTYPE), True)
            AlignmentCmd = cmd.AlignmentCommand
            cmd.Marked = True
            cmd.ReDraw()

            ' Unlike the best-fit writer, the file name and ID come from AlignmentLabel.
            AlignmentCmd.ExternalFileID = AlignmentLabel.ALG_ExternalFilename
            AlignmentCmd.ExternalID = AlignmentLabel.ID

            retval = True

        Catch ex As Exception
            ' DebugInfo gives the dialog the class and method name.
            s_dialogService.ShowError(ex.Message, DebugInfo)
        End Try

        Return retval
    End Function



#End Region

End Class
