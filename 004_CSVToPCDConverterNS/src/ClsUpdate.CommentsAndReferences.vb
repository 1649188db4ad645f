' Pushes edited CSV feature data into the open part program through the PCDLRN command API:
' comment lines, move-point offsets, feature labels as flow commands, missing reference planes,
' and relative-measurement or translation-alignment values. Each method takes a
' ViewModel_CSVFeature and reaches the part program's Commands either through the VWFeature
' wrapper or through the active part program. It then edits or inserts commands and redraws them.
' Several methods are gated by IsChangeOn_ flags on the view model and clear those flags once the
' change is applied, so repeated calls do not apply it twice. Every method catches its own
' exceptions, shows them through PresenterServices.DialogService and returns False in that case.
Option Compare Text
Option Explicit On
Option Infer Off
Imports System.Data.SqlTypes
Imports System.Runtime.InteropServices
Imports Common.BasisKlassen
Imports Common.CommonNETMethods
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessIPDFile
Imports CommonEnumerations = Common.CommonEnumerations
Imports CSVToPCDConverter_NS.Common.BasisKlassen
Imports CSVToPCDConverter_NS.Common.SerializableCommentClasses
Imports CSVToPCDConverter_NS.Common.Interfaces
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.WriteToPCD.WriteToPP
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports PCDLRN
Imports PCDmis = PCDLRN



Partial Public Class ClsUpdate

#Region "Comments"

    ''' <summary>
    ''' Writes texts T1, T2 and T3 of the view model into the heading comment of each location
    ''' dimension command, creating that comment when none exists yet. The Boolean result is True
    ''' when the loop completes or when the IXVIVAN branch returns early, and False only after an
    ''' exception.
    ''' </summary>
    Private Function Update_Kommentarzeilen(VM_CSVFeature As ViewModel_CSVFeature) As Boolean
        Dim retVal As Boolean = False
        Dim sFKT As String = $"{ConstClassName} - {NameOf(Update_Kommentarzeilen)}"
        Try
            Dim VWFeature As ClsVWFeature = VM_CSVFeature.VWFeature
            ' The parent Commands collection of this command is the target for any comment
            ' inserted below, so a missing PCDCmd aborts the update.
            If VWFeature.PCDCmd Is Nothing Then Throw New Exception("Update_Kommentarzeilen() - VWFeature.PCDCmd Is Nothing")
            Dim Cmds As Commands = VWFeature.PCDCmd.Parent
            Dim PCDComment_Feature As Comment = Nothing
            ' PCDComment_Feature is not reset between iterations, so a dimension command without
            ' its own Comment keeps the one found or created for an earlier dimension command.
            For Each DimCmd As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                If DimCmd IsNot Nothing Then
                    If DimCmd.Comment IsNot Nothing Then
                        PCDComment_Feature = DimCmd.Comment
                    End If
                    'Add Comment-Cmds to a feature which does not contain a comment-cmd yet
                    Dim cmdComment As Command
                    ' A new comment is created only when nothing is known yet and T1 has text.
                    ' With an empty T1 no comment command is added.
                    If PCDComment_Feature Is Nothing AndAlso DimCmd.Comments.Count = 0 Then
                        If Not String.IsNullOrEmpty(VM_CSVFeature.T1) Then
                            ' Re-finds the dimension command by its unique ID, steps one command
                            ' back and sets the insertion point there, so the new comment command
                            ' lands directly before the dimension command.
                            cmdComment = Cmds.FindByUniqueID(DimCmd.Uid.Hi, DimCmd.Uid.Lo)
                            cmdComment.Prev()
                            Cmds.InsertionPointAfter(cmdComment)
                            cmdComment = Cmds.Add(PCDmis.CommandConstants.pcdOBTypeComment, True)
                            ' Switches the new comment to the heading comment type before its
                            ' lines are filled.
                            cmdComment.SetToggleString(2, ENUM_FIELD_TYPES.pcdHeadingComment, 0)
                            PCDComment_Feature = cmdComment.CommentCommand
                            ' Records the new comment on the change-manager object, so the next
                            ' update finds it through Comment and Comments instead of inserting
                            ' another.
                            DimCmd.Comment = PCDComment_Feature
                            DimCmd.Comments.Add(DimCmd.Comment)
                        End If
                    End If
                    If String.IsNullOrEmpty(VM_CSVFeature.T1) Then
                        If PCDComment_Feature Is Nothing Then Continue For
                        PCDComment_Feature.SetLine(1, " ")
                    Else
                        If DimCmd.Comments.Count > 0 Then
                            PCDComment_Feature = DimCmd.Comments.Item(0)
                            PCDComment_Feature.SetLine(1, VM_CSVFeature.T1)
                            DimCmd.Comments.Item(0) = PCDComment_Feature
                        Else
                            PCDComment_Feature.SetLine(1, VM_CSVFeature.T1)
                        End If
                    End If

                    Select Case VM_CSVFeature.CSVFeature.CSVSettings.Firma
                        Case CommonEnumerations.ENUM_COMPANIES.IXVIVAN
                            'Finished yet. Comments is written in WriteFeatureComments()
                            Return True
                    End Select
                    ' PCDComment_Feature cannot be Nothing here: an empty T1 without a comment
                    ' already continued the loop, and a non-empty T1 either found or created one.
                    If String.IsNullOrEmpty(VM_CSVFeature.T2) Then
                        PCDComment_Feature.SetLine(2, " ")
                    Else
                        If DimCmd.Comments.Count > 1 Then
                            ' From here PCDComment_Feature refers to the second comment object, so
                            ' the single-comment fallback for T3 below writes into that object.
                            PCDComment_Feature = DimCmd.Comments.Item(1)
                            PCDComment_Feature.SetLine(1, VM_CSVFeature.T2)
                            DimCmd.Comments.Item(1) = PCDComment_Feature
                        Else
                            PCDComment_Feature.SetLine(2, VM_CSVFeature.T2)
                        End If
                    End If
                    If String.IsNullOrEmpty(VM_CSVFeature.T3) Then
                        PCDComment_Feature.SetLine(3, " ")
                    Else
                        If DimCmd.Comments.Count > 2 Then
                            PCDComment_Feature = DimCmd.Comments.Item(2)
                            PCDComment_Feature.SetLine(1, VM_CSVFeature.T3)
                            DimCmd.Comments.Item(2) = PCDComment_Feature
                        Else
                            PCDComment_Feature.SetLine(3, VM_CSVFeature.T3)
                            PCDComment_Feature.SetLine(4, "")
                        End If
                    End If
                End If
            Next
            retVal = True
        Catch ex As Exception
            ' The error is shown to the user instead of being rethrown. The caller sees only the
            ' False result.
            PresenterServices.DialogService.ShowError(ex.Message, sFKT)
        End Try
        Return retVal
    End Function


#End Region
#Region "Reference"

    ''' <summary>
    ''' Shifts a move command by the same amount that the feature's theoretical point changed. The
    ''' caller must set the shared field i_Update_TheoXYZ to the new theoretical point before
    ''' calling.
    ''' </summary>
    Private Function Update_KonturPunktMove(ByRef VM_CSVFeature As ViewModel_CSVFeature, cmdMove As PCDLRN.Command) As Boolean
        Dim retVal As Boolean = False
        Dim sFKT As String = $"{ConstClassName} - {NameOf(Update_KonturPunktMove)}"
        Try
            Dim PCDFeatCmd As FeatCmd = CType(VM_CSVFeature.VWFeature.PCDFeatCmd, FeatCmd)

            ' Reads the feature's current nominal point, in the current coordinate system, into
            ' the shared field i_CAD_TheoXYZ. This is the "before" value of the delta.
            PCDFeatCmd.GetData(i_CAD_TheoXYZ, FDATA_TYPES.pcdNomPoint, FDATA_DATASET.pcdDatasetCurrent, FDATA_COORDSYS.pcdCoordsysCurrentSystem,
                               "", ENUM_PLANE_TYPE.pcdPlaneNone)
            ' The deltas are new minus old theoretical values. Example: new X 105, old X 100, move
            ' X 110 gives a move X of 110 + 5 = 115.
            Dim dblDeltaX As Double = i_Update_TheoXYZ.X - i_CAD_TheoXYZ.X
            Dim dblDeltaY As Double = i_Update_TheoXYZ.Y - i_CAD_TheoXYZ.Y
            Dim dblDeltaZ As Double = i_Update_TheoXYZ.Z - i_CAD_TheoXYZ.Z
            Dim MoveCmd As MoveCmd = cmdMove.MoveCommand

            i_Update_MoveXYZ.X = MoveCmd.XYZ.X + dblDeltaX
            i_Update_MoveXYZ.Y = MoveCmd.XYZ.Y + dblDeltaY
            i_Update_MoveXYZ.Z = MoveCmd.XYZ.Z + dblDeltaZ

            ' Assigning XYZ back to the move command applies the computed point. The result is
            ' also left in the shared field i_Update_MoveXYZ.
            MoveCmd.XYZ = i_Update_MoveXYZ
            retVal = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, sFKT)
        End Try
        Return retVal
    End Function
#End Region

#Region "IXVIVAN IPP"


    Public Function Update_MissingFeatureCommentsForIXVIVAN(VM_CSVFeature As ViewModel_CSVFeature) As Boolean
        Dim RetVal As Boolean = False
        Dim sFKT As String = $"{ConstClassName} - {NameOf(Update_MissingFeatureCommentsForIXVIVAN)}"
        Try

            RetVal = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, sFKT)
        End Try
        Return RetVal
    End Function


    ''' <summary>
    ''' Inserts a flow command named with the IXVIVAN feature label ahead of the feature. It
    ''' carries the feature's arm assignment and is recorded in the change manager.
    ''' </summary>
    Public Function Update_MissingFeatureLabelForIXVIVAN(VM_CSVFeature As ViewModel_CSVFeature) As Boolean
        Dim RetVal As Boolean = False
        Dim sFKT As String = $"{ConstClassName} - {NameOf(Update_MissingFeatureLabelForIXVIVAN)}"
        Try
            Dim VWFeature As ClsVWFeature = VM_CSVFeature.VWFeature
            Dim IXVIVANIpp As CommonEnumerations.ENUM_COMPANIES = VM_CSVFeature.VM_CSVFeatures.VM_CSVSettingsCoreView.Firma
            Dim cmds As Commands = CType(VM_CSVFeature.VM_PCD.ActivePartProgramm, PCDLRN.IPartProgram).Commands
            Dim cmdCopy As Command
            ' A False return here means nothing was needed, not that an error occurred. The method
            ' only acts for IXVIVAN settings and while the missing-label flag is set.
            If IXVIVANIpp <> CommonEnumerations.ENUM_COMPANIES.IXVIVAN Then
                Return False
            End If
            If VM_CSVFeature.IsChangeOn_IXVIVANIpp_MissingFeatureLabel = False Then
                Return False
            End If
            Dim CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD = VWFeature.CM_VWFeatureInPCD
            Dim CM_VWFeatureCommands As ChangeManager_VWFeatureCommands = CM_VWFeatureInPCD.CM_VWFeatureCommands
            Dim CM_FlowCmdClass As New ChangeManager_FlowCmdClass
            Dim UID As ClsUID = Nothing
            ' The anchor is the IXVIVAN feature comment when one was already inserted with a live
            ' PCD command. Otherwise it is the feature command itself.
            If CM_VWFeatureInPCD.CM_IXVIVANIppFeatureComment IsNot Nothing AndAlso CType(CM_VWFeatureInPCD.CM_IXVIVANIppFeatureComment, PCDCommandClass).cmdPCD IsNot Nothing Then
                'Insert Flow cmd after PCDComment. Comment could already been inserted
                UID = New ClsUID(CType(CM_VWFeatureInPCD.CM_IXVIVANIppFeatureComment, PCDCommandClass).cmdPCD, cmds)
            Else
                UID = New ClsUID(CM_VWFeatureInPCD.VWFeature.PCDCmd, cmds)
            End If
            cmdCopy = cmds.FindByUniqueID(UID.Hi, UID.Lo)
            ' Same insertion pattern: step back from the anchor so the flow command is placed
            ' directly before the IXVIVAN feature comment, or before the feature command when no
            ' such comment exists.
            cmdCopy.Prev()
            cmds.InsertionPointAfter(cmdCopy)
            ' The arm assignment is read from the feature command before the flow command is
            ' added, and is then copied onto the new flow command.
            Dim arm As ENUM_ARMASSIGNMENT = Get_ArmAssignmentFromCommand(CM_VWFeatureInPCD.VWFeature.PCDCmd)
            cmdCopy = cmds.Add(PCDmis.CommandConstants.pcdOBTypeFlow, True)
            Schreibe_DMISLikeToPP.Sub_AssignArm(cmdCopy, arm, False)
            ' The flow command's ID carries the feature label from the CSV attributes. ReDraw
            ' refreshes its display.
            cmdCopy.ID = VM_CSVFeature.CSVFeature.IXVIVANAttributes.FeatureAttributes.FeatureLabel
            cmdCopy.ReDraw()
            ' Registers the new flow command in the feature's change manager as its IXVIVAN
            ' feature label, so later updates can find it there.
            CM_FlowCmdClass.CM_VWFeatureInPCD = CM_VWFeatureInPCD
            CM_FlowCmdClass.Add(cmdCopy)
            CM_FlowCmdClass.PCDCmd = cmdCopy
            CM_VWFeatureInPCD.CM_IXVIVANIppFeatureLabel = CM_FlowCmdClass
            ' Clearing the flag prevents a second label command on the next update pass.
            VM_CSVFeature.IsChangeOn_IXVIVANIpp_MissingFeatureLabel = False
            RetVal = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, sFKT)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Fills the reference-plane field of each dimension wrapper in WMissingReferencePlaneList.
    ''' Returns False without changes when the flag is off or the list is empty or Nothing.
    ''' </summary>
    Public Function Update_MissingReferencePlanes(VM_CSVFeature As ViewModel_CSVFeature) As Boolean
        Dim RetVal As Boolean = False
        Dim sFKT As String = $"{ConstClassName} - {NameOf(Update_MissingReferencePlanes)}"
        Try
            Dim VWFeature As ClsVWFeature = VM_CSVFeature.VWFeature
            Dim Firma As CommonEnumerations.ENUM_COMPANIES = VM_CSVFeature.VM_CSVFeatures.VM_CSVSettingsCoreView.Firma

            If VM_CSVFeature.IsChangeOn_ReferencedPlane = False Then
                Return False
            End If
            If VWFeature.WMissingReferencePlaneList Is Nothing OrElse VWFeature.WMissingReferencePlaneList.Count = 0 Then Return False
            For Each RsCmd As ClsCommandWrapper In VWFeature.WMissingReferencePlaneList
                Dim cmd As Command
                ' Toggles field 1 to the referenced-plane mode so the command has a reference
                ' field to read and write.
                RsCmd.SetToggleString(1, ENUM_FIELD_TYPES.pcdReferencedPlane, 0)
                RsCmd.ReDraw()
                ' An empty reference name leaves this wrapper unchanged, and the flag keeps its
                ' state.
                Dim sPlane As String = RsCmd.GetText(ENUM_FIELD_TYPES.pcdReference, 0)
                If (Not String.IsNullOrEmpty(sPlane)) Then
                    cmd = RsCmd.Parent.Item(sPlane)
                    ' If the referenced name already resolves to a reference-plane command in the
                    ' same program, nothing is rewritten and only the flag is cleared.
                    If cmd IsNot Nothing AndAlso cmd.Type = CommandConstants.pcdOBTypeReferencePlane Then
                        VM_CSVFeature.IsChangeOn_ReferencedPlane = False
                    Else
                        ' Otherwise the last reference-plane command among the feature's own
                        ' commands is used. If there is none, the reference stays as it is and the
                        ' flag remains set.
                        Dim WEbene As ClsCommandWrapper = (From x In VWFeature.WCommandsFeature
                                                           Where x.Type = CommandConstants.pcdOBTypeReferencePlane
                                                           Select x).LastOrDefault
                        If WEbene IsNot Nothing Then
                            RsCmd.PutText(WEbene.ID, ENUM_FIELD_TYPES.pcdReference, 0)
                            VM_CSVFeature.IsChangeOn_ReferencedPlane = False
                        End If
                    End If
                End If
            Next
            RetVal = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, sFKT)
        End Try
        Return RetVal
    End Function

#End Region

#Region "Update RMEAS"
    ''' <summary>
    ''' Updates relative-measurement references or the translation alignment of a feature. It takes
    ''' one of three exclusive paths: contour-point features, a changed TELRILIN_MEASURE_REF, or
    ''' translation offsets.
    ''' </summary>
    Private Function Update_RMEAS(ByRef VM_CSVFeature As ViewModel_CSVFeature, cmdFeature As Command, sMessStrategy As String, IsChangeOn_XorYorZ As Boolean) As Boolean
        Dim retVal As Boolean = False
        Dim sFKT As String = $"{ConstClassName} - {NameOf(Update_RMEAS)}"
        Try
            Dim VWFeature As ClsVWFeature = VM_CSVFeature.VWFeature
            Dim Cmds As Commands = cmdFeature.Parent
            Dim CSVFeature As ClsCSVFeature = VM_CSVFeature.CSVFeature
            ' The TELRILIN_MEASURE_REF parameter pair can be Nothing. Each path below checks it
            ' before reading its value.
            Dim VM_CSV_Param_TELRILIN_MEASURE_REF As ViewModel_CSV_MSTParamPair = VM_CSVFeature.Find_ParamPairByParamName("TELRILIN_MEASURE_REF")
            ' First path: an internal RMEAS feature ID changed on a feature measured inside a
            ' contour point. It always returns True and never reaches the other two paths.
            If VM_CSVFeature.IsChangeOn_InternalRMEASFeatureID AndAlso CSVFeature.IsMeasuredAsFeatureInsideAContourPoint Then
                'Only for kontour oder position table point as feature.
                'Example: a max, min out of contour or min,max position table point: X,Y,Z
                'Measured as feature because the contour und postion table points change not or less for runs 
                'In PCD a rmeas ID defines X,Y,Z and geo tolerances.
                Dim sMeasReferenz As String = String.Empty
                If VM_CSV_Param_TELRILIN_MEASURE_REF IsNot Nothing Then
                    sMeasReferenz = VM_CSV_Param_TELRILIN_MEASURE_REF.ParamValue
                End If
                'Search existing Rmeas ID and update
                Dim sRmeasID As String = VM_CSVFeature.CSVFeature.Get_RMEASIDFromPartProgram(cmdFeature.Parent)
                ' The ID computed from the measure reference and the OPR is the one used. The
                ' comparison below treats "<Current Alignment>" as the case where no RMEAS fields
                ' are written.
                sRmeasID = ClsSharedMethods.GetRMEASId(VWFeature, sMeasReferenz, CSVFeature.OPR)
                If Not String.Equals(sRmeasID, "<Current Alignment>") Then
                    Dim cmdRmeas As Command = VWFeature.PCDCmd
                    ' Points the insertion point at the feature command itself, then writes the
                    ' same RMEAS ID into its X, Y and Z relative-measurement fields.
                    Cmds.InsertionPointAfter(VWFeature.PCDCmd)
                    cmdRmeas.SetExpression(sRmeasID, ENUM_FIELD_TYPES.pcdRMeasX, 0)
                    cmdRmeas.SetExpression(sRmeasID, ENUM_FIELD_TYPES.pcdRMeasY, 0)
                    cmdRmeas.SetExpression(sRmeasID, ENUM_FIELD_TYPES.pcdRMeasZ, 0)
                    cmdRmeas.ReDraw()
                End If
                Return True
            End If
            If VM_CSV_Param_TELRILIN_MEASURE_REF IsNot Nothing Then
                ' Second path: runs when the measure reference changed or the caller reports an X,
                ' Y or Z change.
                If VM_CSV_Param_TELRILIN_MEASURE_REF.IsChangeOn_ParamValue OrElse IsChangeOn_XorYorZ Then
                    Dim SMeasureRef As String = VM_CSV_Param_TELRILIN_MEASURE_REF.ParamValue
                    If CSVFeature.IsMeasuredAsFeatureInsideAContourPoint Then
                        'Work already done in Module_Process
                        Return True
                    End If
                    Dim RMEASVM_CSVFeature As ViewModel_CSVFeature = VM_CSVFeature.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_CSVFeature_ById(SMeasureRef)
                    ' The RMEAS ID for the AA and AC strategies is taken from what the part
                    ' program already holds, not from the parameter value.
                    Dim sRmeasID As String = VM_CSVFeature.CSVFeature.Get_RMEASIDFromPartProgram(cmdFeature.Parent)
                    Select Case sMessStrategy
                        Case "TELRILIN_AA", "TELRILIN_AC"
                            Dim DummyCmd As Command = VWFeature.PCDCmd
                            Cmds.InsertionPointAfter(VWFeature.PCDCmd)
                            VWFeature.PCDCmd.SetExpression(sRmeasID, ENUM_FIELD_TYPES.pcdRMeasX, 0)
                            VWFeature.PCDCmd.SetExpression(sRmeasID, ENUM_FIELD_TYPES.pcdRMeasY, 0)
                            VWFeature.PCDCmd.SetExpression(sRmeasID, ENUM_FIELD_TYPES.pcdRMeasZ, 0)
                            VWFeature.PCDCmd.ReDraw()
                        ' These strategies update the alignment instead of the RMEAS fields, and
                        ' only when change-manager support for alignments is enabled.
                        Case "TELRILIN_CA", "TELRILIN_CB", "TELRILIN_CD", "TELRILIN_EG"
                            If i_VM_CSVFeatures.VM_CSVSettings.IsChangemanagerSupportEnabledFor_Alignments Then
                                Update_Alignment(VM_CSVFeature, VM_CSV_Param_TELRILIN_MEASURE_REF.ParamValue)
                            End If
                        ' Other strategies only show a notice. The flag is still cleared and True
                        ' is returned below.
                        Case Else
                            Dim sErrorMsg As String = $"RMEAS not yet supported for type: {sMessStrategy}"
                            PresenterServices.DialogService.ShowInformation(sErrorMsg, $"Module_Update - TELRILIN_MEASURE_REF")
                    End Select
                    ' Resetting IsChangeOn_ParamValue keeps the same reference change from being
                    ' processed again.
                    VM_CSV_Param_TELRILIN_MEASURE_REF.IsChangeOn_ParamValue = False
                    ' Both returns above skip the alignment update below. A changed
                    ' TELRILIN_MEASURE_REF and the translation offset update never run in the same
                    ' call.
                    Return True
                End If
            End If
            ' Third path: translation offsets. It runs only when alignment support is enabled;
            ' otherwise the method returns True without changes.
            If i_VM_CSVFeatures.VM_CSVSettings.IsChangemanagerSupportEnabledFor_Alignments Then
                'Only translation alignments could be updated!
                If VWFeature.ChangeManagerAlignmentCommand IsNot Nothing Then
                    'Insert new trans align commands if not done yet
                    Dim StartCmd As Command = CType(VWFeature.ChangeManagerAlignmentCommand.START_ALIGN, IAlignCommand).Parent
                    Cmds.InsertionPointAfter(StartCmd)
                    'Delete old overwriteable trans align commands 
                    If VWFeature.CM_VWFeatureInPCD.CM_AlignCmds IsNot Nothing Then
                        If VWFeature.CM_VWFeatureInPCD.CM_AlignCmds.Aln_NominalShift IsNot Nothing Then
                            For Each cmdListOfTransAlgn As Command In VWFeature.CM_VWFeatureInPCD.CM_AlignCmds.Aln_NominalShift.ListOfTransAlgns
                                cmdListOfTransAlgn.Remove()
                            Next
                        End If
                    End If
                    ' CDbl throws on non-numeric DX, DY or DZ. That lands in the Catch, which
                    ' shows the error and returns False.
                    Dim dblDX As Double = CDbl(VM_CSVFeature.DX)
                    Dim dblDY As Double = CDbl(VM_CSVFeature.DY)
                    Dim dblDZ As Double = CDbl(VM_CSVFeature.DZ)
                    ' Each axis offset is written only if that axis has a translation-offset
                    ' command. Missing axes are left out without error.
                    If VWFeature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_X IsNot Nothing Then
                        CType(VWFeature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_X, IAlignCommand).Offset = dblDX
                    End If
                    If VWFeature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Y IsNot Nothing Then
                        CType(VWFeature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Y, IAlignCommand).Offset = dblDY
                    End If
                    If VWFeature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Z IsNot Nothing Then
                        CType(VWFeature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Z, IAlignCommand).Offset = dblDZ
                    End If
                    StartCmd.ReDraw()
                    ' The read-point feature's nominal is reset to 0,0,0 in relative coordinates,
                    ' so the translation offsets alone carry the shift.
                    If VWFeature.ChangeManagerAlignmentCommand.READ_POINT IsNot Nothing Then
                        Dim cmdRead As Command = VWFeature.ChangeManagerAlignmentCommand.READ_POINT
                        Dim PCDFeatCmd As FeatCmd = CType(cmdRead.FeatureCommand, FeatCmd)
                        Dim dummy As New ClsPCDPointDataWrapper With {
                            .X = 0,
                            .Y = 0,
                            .Z = 0
                        }
                        PCDFeatCmd.PutData(dummy, FDATA_TYPES.pcdNomPoint, FDATA_DATASET.pcdDatasetNominal, FDATA_COORDSYS.pcdCoordsysRelative, "", ENUM_PLANE_TYPE.pcdPlaneNone)
                        cmdRead.ReDraw()
                        ' The point-data wrapper holds a COM object, and it is released explicitly
                        ' once PutData has consumed it.
                        dummy.FinalReleasePointDataComObject()
                    End If
                End If
                ' A corner point also refreshes the translation offset of the TELRILIN_PRE_PROBING_PT2
                ' feature in the same operation, before its own.
                If VM_CSVFeature.RoleName = "TELRILIN_CORNER_PT" Then
                    Dim VMPreProbingPt2 As ClsVWFeature = VM_CSVFeature.VM_FeatOrOPR.VM_Operation.Find_VM_CSVFeature_ByRoleName("TELRILIN_PRE_PROBING_PT2")?.VWFeature
                    If VMPreProbingPt2 IsNot Nothing Then
                        Update_TransOffsetAlignment(VM_CSVFeature, VMPreProbingPt2)
                    End If
                End If
                ' The feature's own translation offset is always updated last, after the optional
                ' pre-probing point update.
                Update_TransOffsetAlignment(VM_CSVFeature, VWFeature)

            End If
            retVal = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, sFKT)
        End Try
        Return retVal
    End Function

#End Region

End Class
