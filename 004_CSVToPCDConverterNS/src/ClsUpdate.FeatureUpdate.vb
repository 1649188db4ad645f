' Updates an existing PC-DMIS feature command, and the commands around it, from the CSV feature
' held in a view model. The main sub first decides whether the feature takes part at all. It then
' fills class-level point and vector buffers from the CSV values, flipping them when the feature
' is marked, and converts them into part coordinates unless the values are already in CAD
' coordinates. After that it applies each pending change in a fixed order: comment lines,
' tolerance-type dimensions, thickness toggles, IJK, XYZ, thickness, dimension nominals,
' tolerances and VAR fields. Most steps take a different path when the feature carries a Fides
' comment block. It ends by recomputing, refreshing and comparing the result. Option Compare Text
' makes every string Select Case here, such as the role-name matches, case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports CSVToPCDConverter_NS.ClsControlProperties
Imports CSVToPCDConverter_NS.ClsControlServices
Imports CSVToPCDConverter_NS.ClsPCDLaserDatenServices
Imports CSVToPCDConverter_NS.ClsGlobalVarHelper
Imports CSVToPCDConverter_NS.ViewModel.Services

Imports Common.CommonEnumerations
Imports Common.Math.SOLLETIX
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports CSVToPCDConverter_NS.ClsUpdate_Aufmass

Imports CSVToPCDConverter_NS.ClsUtility

Imports PCDLRN

Imports SOLLETIX.Helper
Imports Common.ProcessThePPCommands
Imports Common.Math
Imports Common.Math.WAI
Imports SOLLETIX.Enumerations

Partial Public Class ClsUpdate

#Region "Update_FeatureInPPWithFeatureInList"

    ''' <summary>
    ''' The function updates a feature from the PCDmis program with the changes of the CSV feature
    ''' (XYZ, IJK, thickness, dimensions, tolerances, VAR fields and comments).
    ''' </summary>
    ''' <param name="cmdFeature">PCDLRN Feat command</param>
    ''' <param name="VM_CSVFeature">ViewModel CSV Feature to update</param>

    Public Sub Update_FeatureInPPWithFeatureInList(cmdFeature As PCDLRN.Command, ByRef VM_CSVFeature As ViewModel.ViewModel_CSVFeature, AsyncBackgroundWorker As BackgroundWorker)

        Dim CurrentSubName As String = $"{ConstClassName} - {"Update_FeatureInPPWithFeatureInList"}"

        ' Any exception in the steps below ends the update at that point and is reported at the
        ' bottom of the sub; steps already applied to the part program stay applied.
        Try
            ' The feature list, Firma and worker are stored in class fields at the start of every
            ' call, so they describe the current feature for the rest of this call.
            i_VM_CSVFeatures = VM_CSVFeature.VM_CSVFeatures
            Dim VW As ClsVWFeature = VM_CSVFeature.VWFeature
            Dim VM_FeaturesAndOperationsInExecutionOrder = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
            Dim VM_FeatOrOPR As ViewModel.ViewModel_FeatureAndOperation = VM_CSVFeature.VM_FeatOrOPR
            Dim IsESFeature As Boolean
            i_Firma = i_VM_CSVFeatures.VM_CSVSettings.Firma
            i_AsyncWorker = AsyncBackgroundWorker

            Dim VWFeatureInPCD_Changes As ChangeManager_VWFeatureInPCD = VW.CM_VWFeatureInPCD
            Dim VWFeatureCommands As ChangeManager_VWFeatureCommands = VWFeatureInPCD_Changes.CM_VWFeatureCommands
            Dim CMFeatCmds As ChangeManager_VWFeatureInPCD_CMD = VWFeatureInPCD_Changes.CM_FeatCmds

            ' The program's current command is recorded on the change manager before any of the
            ' insertion-point moves below change it.
            VWFeatureInPCD_Changes.PCDCurrentCommand = cmdFeature.Parent.CurrentCommand

            VW.CSVFeature = VM_CSVFeature.CSVFeature
            Dim FeatureLabel As String = VM_CSVFeature.CSVFeature.GetMessStrategyNameFromCSVFeatureOrOPR

            'Holes Slots Standardteile
            If IsVWHoleOrSlot(FeatureLabel) OrElse
            IsVWStandardpart(FeatureLabel) OrElse
            IsLaserFeature(cmdFeature) Then
                ' Nominals are reread only for hole, slot, standard-part or laser features; for
                ' other features the change manager keeps what it already holds.
                VWFeatureInPCD_Changes.ReadNominals()
            End If
            ' If the view model's own entry does not support change management, the entry is
            ' looked up again by ID in the execution-order list; when none is found, or it is
            ' still unsupported, nothing is updated.
            If VM_FeatOrOPR.IsNotChangeManagementSupported Then
                VM_FeatOrOPR = VM_FeaturesAndOperationsInExecutionOrder.FindByID(VM_CSVFeature.ID)
                If VM_FeatOrOPR Is Nothing OrElse VM_FeatOrOPR.IsNotChangeManagementSupported Then Exit Sub
            End If
            ' IgnoreFeature leaves the program untouched; every other update case continues.
            Select Case VM_CSVFeature.VWFeature.UpdateCase
                Case ENUM_UPDATE_CASE.IgnoreFeature
                    Exit Sub
            End Select

            Dim IsXYZChange As Boolean = False

            ' The skip flag is written on both branches, so a feature skipped on an earlier run is
            ' cleared once it no longer qualifies.
            If ClsVerify.IsSkippedForChangeManagement(VW.PCDCmd, VM_FeatOrOPR) Then
                VM_FeatOrOPR.IsSkippedForChangeManagement = True
                Exit Sub
            Else
                VM_FeatOrOPR.IsSkippedForChangeManagement = False
            End If

            ' IsESFeature is only ever set here; later it suppresses the comment-line and
            ' feature-XYZ updates and is passed to Update_Toleranzen.
            If IsESFeatureForVW(VW.PCDCmd) Then 'Aufmass
                IsESFeature = True
            End If

            ' The theoretical and target buffers both start at the CSV center, and both vectors
            ' start at the report vector. These class-level buffers are read by the later steps.
            i_Update_TheoXYZ.XYZ(VM_CSVFeature.CSVFeature.Center)
            i_Update_TargXYZ.XYZ(VM_CSVFeature.CSVFeature.Center)

            i_Update_TheoIJK.IJK(VM_CSVFeature.CSVFeature.ReportVectorSoll)

            i_Update_RprtIJK.IJK(VM_CSVFeature.CSVFeature.ReportVectorSoll)

            ' For a flipped feature, except the two TELRILIN roles, the target moves back along
            ' the vector by DThick and the theoretical vector is reversed; the report vector is
            ' kept. Example: center (100,0,0), vector (0,0,1), DThick 2 gives target (100,0,-2)
            ' and theoretical IJK (0,0,-1).
            If VM_CSVFeature.IsMarkedForFlipVector Then
                Select Case VM_CSVFeature.RoleName
                    Case "TELRILIN_CUT_PT", "TELRILIN_PRE_PROBING_CUT_PT"
                    Case Else
                        Dim TargXYZ = VM_CSVFeature.CSVFeature.Center - VM_CSVFeature.CSVFeature.ReportVectorSoll * VM_CSVFeature.CSVFeature.DThick
                        i_Update_TargXYZ.XYZ(TargXYZ)
                        i_Update_TheoIJK.IJK(-VM_CSVFeature.CSVFeature.ReportVectorSoll)
                End Select
            End If

            Dim PCDCmd_CMDS As PCDLRN.Commands = cmdFeature.Parent
            Dim PartProgramm As PCDLRN.PartProgram = PCDCmd_CMDS.Parent

            ' From here on, new commands are inserted directly after the feature.
            PCDCmd_CMDS.InsertionPointAfter(cmdFeature)

            ' If the feature is not assigned to the current arm, the program switches to the other
            ' arm. For example, arm 1 with MasterArm False becomes arm 2. Other arm values are
            ' left unchanged.
            Select Case PartProgramm.CurrentArm
                Case 1
                    If Not cmdFeature.MasterArm Then PartProgramm.CurrentArm = 2
                Case 2
                    If Not cmdFeature.SlaveArm Then PartProgramm.CurrentArm = 1
            End Select

            ' When the feature has an alignment plane construction, the insertion point moves
            ' after it. The plane is evaluated, computed and redrawn only if setting its toggle
            ' succeeds.
            If VW.PCDConstAlignPlane IsNot Nothing Then
                Dim constPlaneCommand = VW.PCDConstAlignPlane.Parent
                PCDCmd_CMDS.InsertionPointAfter(constPlaneCommand)
                If constPlaneCommand.SetToggleString(1, CType(794, PCDLRN.ENUM_FIELD_TYPES), 0) Then
                    VW.PCDConstAlignPlane.Evaluate(CType(3, PCDLRN.EVALUATION_TYPES))
                    constPlaneCommand.Compute()
                    constPlaneCommand.ReDraw()
                End If
            End If

            'UpdateComment
            If VM_CSVFeature.IsChangeOn_FidesLines Then
                If VW.CM_VWFeatureInPCD IsNot Nothing Then

                    Dim PCDCmd_FidesComment As ChangeManager_CommentCmdClass = VW.CM_VWFeatureInPCD.CM_FidesComment

                    ' The comment block is handled only when the command found under the view
                    ' model's ID belongs to the active part program.
                    If ClsVerify.IsPCDCommandInActivePP(PCDCmd_CMDS.Item(VM_CSVFeature.ID), i_VM_CSVFeatures.VM_PCD.PCD.ActivePartProgram) Then
                        ' With no comment command yet, the comment lines are written at the
                        ' current insertion point, and the command they leave as current is
                        ' wrapped as the new comment manager. The feature is then flagged as
                        ' Fides, which diverts most of the later steps.
                        If PCDCmd_FidesComment Is Nothing Then
                            VM_FeatOrOPR.Write_CommentCommands(PCDCmd_CMDS)
                            VW.CM_VWFeatureInPCD.CM_FidesComment =
                                New ChangeManager_CommentCmdClass(PCDCmd_CMDS.CurrentCommand,
                                                                  VW.CM_VWFeatureInPCD)
                            VW.IsFidesFeature = True
                        Else
                            'Update comment
                            PCDCmd_FidesComment.UpdateFidesComment(VM_CSVFeature.VM_FeatOrOPR.VM_CSV.CSVInputLines)
                        End If
                    End If
                End If
            End If

            ' The insertion point is reset to the feature, because the plane and comment steps may
            ' have moved it; the alignment is read only after that.
            PCDCmd_CMDS.InsertionPointAfter(cmdFeature)
            Dim Alignment As PCDLRN.Command = PCDCmd_CMDS.CurrentAlignment
            ' Unless the CSV values are already in CAD coordinates, all four buffers are mapped
            ' through the current alignment's CAD-to-part matrix, with points and vectors passed
            ' as different transformation types. This runs after the flip, so the offset target
            ' and the reversed vector are mapped too.
            If Not VM_CSVFeature.CSVFeature.IsUpdateInCADCoordinates Then
                'CAD - Werte transformieren
                Alignment.AlignmentCommand.CadToPartMatrix.TransformDataForward(i_Update_TheoXYZ.PointData, CType(0, PCDLRN.ENUM_TRANSFORMATION_TYPES), CType(0, PCDLRN.ENUM_PLANE_TYPE))
                Alignment.AlignmentCommand.CadToPartMatrix.TransformDataForward(i_Update_TargXYZ.PointData, CType(0, PCDLRN.ENUM_TRANSFORMATION_TYPES), CType(0, PCDLRN.ENUM_PLANE_TYPE))
                Alignment.AlignmentCommand.CadToPartMatrix.TransformDataForward(i_Update_TheoIJK.PointData, CType(1, PCDLRN.ENUM_TRANSFORMATION_TYPES), CType(0, PCDLRN.ENUM_PLANE_TYPE))
                Alignment.AlignmentCommand.CadToPartMatrix.TransformDataForward(i_Update_RprtIJK.PointData, CType(1, PCDLRN.ENUM_TRANSFORMATION_TYPES), CType(0, PCDLRN.ENUM_PLANE_TYPE))
            End If

            ' Comment lines are rewritten on any T1 to T3 change, except for ES features. The
            ' flags are cleared in both cases so that the change is not applied again.
            If VM_CSVFeature.IsChangeOn_T1 OrElse
            VM_CSVFeature.IsChangeOn_T2 OrElse
            VM_CSVFeature.IsChangeOn_T3 Then
                If Not IsESFeature Then Update_Kommentarzeilen(VM_CSVFeature)
                VM_CSVFeature.IsChangeOn_T1 = False
                VM_CSVFeature.IsChangeOn_T2 = False
                VM_CSVFeature.IsChangeOn_T3 = False
            End If

            'Lösung: Die Dimensionen welche Tx sind werden kontrolliert und in RTx geändert

            If VM_CSVFeature.CSVFeature.IsMarkedForFlipVector = True Then
                ' For a flipped feature, each location dimension that has a T entry, no RT entry,
                ' and a start location whose ID does not begin with "ESP" is replaced, provided
                ' its start lies in the active program. Once RT is set, later runs skip that
                ' dimension.
                For Each Change_LocationDimension In VM_CSVFeature.VWFeature.ChangeManagerLocationDimensionCommands

                    If Change_LocationDimension IsNot Nothing AndAlso
                    Change_LocationDimension.DIMENSION_T_LOCATION IsNot Nothing AndAlso
                    Change_LocationDimension.DIMENSION_RT_LOCATION Is Nothing AndAlso
                    Change_LocationDimension.DIMENSION_START_LOCATION IsNot Nothing AndAlso
                    Not Change_LocationDimension.DIMENSION_START_LOCATION.ID.StartsWith("ESP") Then

                        If ClsVerify.IsPCDCommandInActivePP(Change_LocationDimension.DIMENSION_START_LOCATION, i_VM_CSVFeatures.VM_PCD.PCD.ActivePartProgram) Then
                            Dim TargetDimensionCmd As PCDLRN.DimensionCmd = Change_LocationDimension.DIMENSION_T_LOCATION
                            Dim OBCmd = TargetDimensionCmd.Parent
                            PCDCmd_CMDS = OBCmd.Parent
                            PCDCmd_CMDS.InsertionPointAfter(OBCmd)

                            ' The new dimension is added right after the T dimension's command and
                            ' copies its plus and minus tolerances. Removing the old command at
                            ' the end leaves the new one in its place, and the manager's
                            ' references are switched to match.
                            Dim RTDimensionCmd As PCDLRN.DimensionCmd = PCDCmd_CMDS.Add(CType(1014, PCDLRN.OBTYPE), True).DimensionCommand
                            RTDimensionCmd.Minus = TargetDimensionCmd.Minus
                            RTDimensionCmd.Plus = TargetDimensionCmd.Plus
                            Change_LocationDimension.DIMENSION_RT_LOCATION = RTDimensionCmd
                            Change_LocationDimension.DIMENSION_T_LOCATION = Nothing
                            OBCmd.Remove()
                        End If
                    End If
                Next
            End If
            ' Non-Fides features get their thickness toggles here. TELRILIN roles take toggle 3
            ' and the thickness from ThicknessOffset. Flipped types 615 and 616 take toggle 3 with
            ' thickness 0, other flipped types take toggle 2, and unflipped features take toggle
            ' 3.
            If Not VW.IsFidesFeature Then
                Dim CSVFeatureRoleName As String = VM_CSVFeature.CSVFeature.RoleName
                Select Case CSVFeatureRoleName
                    Case "TELRILIN_CUT_PT", "TELRILIN_PRE_PROBING_CUT_PT"
                        VW.PCDFeatCmd.Parent.SetToggleString(3, CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
                        VW.PCDFeatCmd.Thickness = CDbl(VM_CSVFeature.CSVFeature.ThicknessOffset)
                    Case Else
                        If VM_CSVFeature.CSVFeature.IsMarkedForFlipVector Then
                            Select Case VM_CSVFeature.VWFeature.PCDFeatCmd.Parent.Type
                                Case CType(615, PCDLRN.OBTYPE),
                                     CType(616, PCDLRN.OBTYPE)
                                    VW.PCDFeatCmd.Parent.SetToggleString(3, CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)

                                    VW.PCDFeatCmd.Thickness = 0

                                Case Else
                                    VW.PCDFeatCmd.Parent.SetToggleString(2, CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
                            End Select
                        Else
                            ' Exit Select leaves the role-name Select when there is no auto
                            ' feature command. Exceptions from these toggle writes are discarded,
                            ' so the update goes on.
                            Try
                                VW.PCDFeatCmd.Parent.SetToggleString(3, CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
                                Dim featCmd = VW.PCDAutoFeatCmd
                                If featCmd Is Nothing Then Exit Select
                                featCmd.Parent.SetToggleString(3, CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)

                            Catch ex As Exception
                            End Try
                        End If
                End Select
            End If
            'Updates IJK
            If VM_CSVFeature.IsChangeOn_I OrElse
                VM_CSVFeature.IsChangeOn_J OrElse
                VM_CSVFeature.IsChangeOn_K Then
                ' Non-Fides features get Update_IJK on any I, J or K change. Fides features get it
                ' only when marked for XYZ update, but their report vector is always written into
                ' the feature data and into three text fields with six decimals; for example,
                ' 0.7071068 becomes "0.707107".
                If VW.IsFidesFeature = False Then
                    Update_IJK(VM_CSVFeature, cmdFeature, FeatureLabel)
                Else
                    'VM_FeatOrOPR Markierung ist für KeepXYZ bzw. IJK Update zuständig
                    If VM_CSVFeature.VM_FeatOrOPR.IsMarkedForXYZUpdate Then
                        Update_IJK(VM_CSVFeature, cmdFeature, FeatureLabel)
                    End If
                    VW.PCDFeatCmd.PutData(i_Update_RprtIJK, CType(36, PCDLRN.FDATA_TYPES), CType(2, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), "", CType(0, PCDLRN.ENUM_PLANE_TYPE))
                    VW.WPCDCmd.PutText(i_Update_RprtIJK.I.ToString("F6"), CType(121, PCDLRN.ENUM_FIELD_TYPES), 0)
                    VW.WPCDCmd.PutText(i_Update_RprtIJK.J.ToString("F6"), CType(122, PCDLRN.ENUM_FIELD_TYPES), 0)
                    VW.WPCDCmd.PutText(i_Update_RprtIJK.K.ToString("F6"), CType(123, PCDLRN.ENUM_FIELD_TYPES), 0)
                    VW.WPCDCmd.ReDraw()
                End If
            End If
            '* Update Ipp-DMS Measurement Routine
            Dim ClsIppDMSFeaturePresenter = VM_CSVFeature.VM_FeatOrOPR.IppDmsFeatureView
            ' The Ipp-DMS measurement routine is refreshed whenever one exists, whatever the
            ' change flags say.
            If ClsIppDMSFeaturePresenter IsNot Nothing Then
                ClsIppDMSFeaturePresenter.UpdateMeasurementRoutine(VW)
            End If
            '* X, Y, Z , Start Point
            If VM_CSVFeature.IsChangeOn_X OrElse
                VM_CSVFeature.IsChangeOn_Y OrElse
                VM_CSVFeature.IsChangeOn_Z Then
                ' IsXYZChange is also set by a thickness change further down, but Update_RMEAS
                ' receives the flag before thickness is checked.
                IsXYZChange = True
            End If
            If Not VW.IsFidesFeature Then
                Update_RMEAS(VM_CSVFeature, cmdFeature, FeatureLabel, IsXYZChange)
            End If
            'THICKNESS
            If VM_CSVFeature.IsChangeOn_Thick AndAlso ClsVerify.IsPCDCommandInActivePP(PCDCmd_CMDS.Item(VM_CSVFeature.ID), i_VM_CSVFeatures.VM_PCD.PCD.ActivePartProgram) Then
                Update_Thickness(VM_CSVFeature)
                IsXYZChange = True
            End If

            ' Non-Fides features update the feature XYZ unless they are ES features, and always
            ' update the dimensions. Fides features update the feature XYZ only when marked, and
            ' then clear the mark; their dimensions go through the Lanromex variant. The X, Y and
            ' Z flags are cleared afterwards, while the thickness flag is left as it is.
            If IsXYZChange Then
                If Not VW.IsFidesFeature Then
                    If IsESFeature = False Then Update_XYZ_Feature(VM_CSVFeature, cmdFeature, VM_FeatOrOPR.UpdateCase)
                    Update_XYZ_Dimension(VM_CSVFeature)

                Else
                    If VM_CSVFeature.VM_FeatOrOPR.IsMarkedForXYZUpdate Then
                        Update_XYZ_Feature(VM_CSVFeature, cmdFeature, VM_FeatOrOPR.UpdateCase)
                        VM_CSVFeature.VM_FeatOrOPR.IsMarkedForXYZUpdate = False
                    End If

                    Update_XYZ_DimensionLanromex(VM_CSVFeature)

                End If

                VM_CSVFeature.IsChangeOn_X = False
                VM_CSVFeature.IsChangeOn_Y = False
                VM_CSVFeature.IsChangeOn_Z = False
            End If
            ' Any RT dimension whose nominal differs from zero by more than TRESH_COORD is reset
            ' to 0, and tolerance item 4 is flagged before Update_Toleranzen runs.
            For Each VW_ChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VW.ChangeManagerLocationDimensionCommands
                If VW_ChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION IsNot Nothing Then
                    If Math.Abs(VW_ChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION.NOMINAL) > SharedProperties.TRESH_COORD Then
                        VW_ChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION.NOMINAL = 0
                        VM_CSVFeature.IsChangeOn_UpTolItem_4 = True
                        VM_CSVFeature.IsChangeOn_LoTolItem_4 = True
                    End If
                End If
            Next

            ' The tolerances are updated after all nominal changes, so the tolerance-item flags
            ' set above are already in place. VAR fields are written only for non-Fides features.
            Update_IJK_1(VM_CSVFeature, VW)
            Update_Toleranzen(VM_CSVFeature, IsESFeature)
            'UPDATE VAR-Feld ONLY FOR STANDARD CASES
            If Not VW.IsFidesFeature Then
                '*Update VARx* x=1
                Update_VAR1(VM_CSVFeature, cmdFeature)
            End If
            If Not VW.IsFidesFeature Then
                '*Update VARx* x=2
                Update_VAR2(VM_CSVFeature, cmdFeature)
            End If

            VW.PCDFeatCmd.Parent.ReDraw()

#Region "Recalculate Feature and Dimensions if necessary"

            'Recalculate Feature and Dimensions
            cmdFeature.SetToggleString(1, CType(794, PCDLRN.ENUM_FIELD_TYPES), 0)
            ' Types 508 and 515 are evaluated, computed and redrawn. Type 597 is not recomputed,
            ' and after an XYZ change the user is told to execute it. Other types get no
            ' recompute.
            Select Case cmdFeature.Type
                Case CType(508, PCDLRN.OBTYPE), CType(515, PCDLRN.OBTYPE)
                    cmdFeature.FeatureCommand.Evaluate(CType(1, PCDLRN.EVALUATION_TYPES))
                    cmdFeature.Compute()
                    cmdFeature.ReDraw()
                Case CType(597, PCDLRN.OBTYPE)
                    If IsXYZChange Then
                        PresenterServices.DialogService.ShowInformation("Feature must be executed to update related dimension commands", cmdFeature.ID)
                    End If

            End Select
#End Region

            ' For hole, slot and standard-part features, the feature commands are refreshed unless
            ' the update case is one of the listed ones, while the dimensions are always
            ' refreshed.
            If IsVWHoleOrSlot(FeatureLabel) OrElse IsVWStandardpart(FeatureLabel) Then
                Select Case VM_CSVFeature.VWFeature.UpdateCase
                    Case ENUM_UPDATE_CASE.None, ENUM_UPDATE_CASE.IppDms_NameChanged, ENUM_UPDATE_CASE.CommentAdded, ENUM_UPDATE_CASE.CommentDeleted, ENUM_UPDATE_CASE.Create_NewControlPointCoordinates

                    Case Else
                        VWFeatureCommands.RefreshVWFeature()
                End Select
                'UpdateDimensions
                VWFeatureInPCD_Changes.RefreshDimensions()
            End If
            '* Trace Update
            Update_TraceField(VM_CSVFeature)
            'Dimension ID Update
            Update_DimensionIDLanromex(VM_CSVFeature)
            'Fehlendes Labelfeld für BMW
            Update_MissingFeatureLabelForIXVIVAN(VM_CSVFeature)
            ' These follow-up updates run for every feature that gets this far.
            Update_MissingFeatureCommentsForIXVIVAN(VM_CSVFeature)
            Update_MissingReferencePlanes(VM_CSVFeature)

            ' The comparison runs last, so it sees the program after every update above.
            CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSVFeature)

        Catch ex As Exception
            ' The error dialog is captioned with CurrentSubName, and the exception is not
            ' rethrown.
            PresenterServices.DialogService.ShowError(ex.Message, CurrentSubName)
        End Try
    End Sub
#End Region

#Region "Update_XYZ_Dimension"
    ''' <summary>
    ''' The function updates all dimensions which are Linear Dimensions and the end point is at feature center
    ''' </summary>
    ''' <param name="VM_CSVFeature">ViewModel CSV Feature to update</param>
    ''' <returns><see cref="Boolean"/></returns>
    Private Function Update_XYZ_Dimension(ByRef VM_CSVFeature As ViewModel.ViewModel_CSVFeature) As Boolean
        ' The function returns False only when an exception is caught. An early exit for type 276
        ' without an edge point still counts as success.
        Update_XYZ_Dimension = False
        Dim CurrentSubName As String = $"{ConstClassName} - {"Update_XYZ_Dimension"}"
        Try
            Dim VW As ClsVWFeature = VM_CSVFeature.VWFeature
            ' The nominal center comes from the view model X, Y and Z. For type 276 it is replaced
            ' by the computed edge point; without one the nominals stay as they are, as the
            ' feature's own point does.
            Dim TheoCenter As New Point(VM_CSVFeature.X, VM_CSVFeature.Y, VM_CSVFeature.Z)
            Select Case VM_CSVFeature.VWFeature.PCDCmd.Type
                Case CType(276, PCDLRN.OBTYPE)
                    TheoCenter = VM_CSVFeature.CSVFeature.Compute_EdgePointForBK_THEO
                    If TheoCenter Is Nothing Then Return True
            End Select
            ' For each location dimension, X, Y and Z are handled independently. A nominal is
            ' replaced, and its tolerance items flagged (1 for X, 2 for Y, 3 for Z), only when it
            ' differs from the center by more than TRESH_COORD. Example: a nominal of 250.0
            ' against a center X of 250.3 becomes 250.3 if TRESH_COORD is below 0.3.
            For Each VW_ChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VW.ChangeManagerLocationDimensionCommands
                If VW_ChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION IsNot Nothing Then
                    If Math.Abs(VW_ChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION.NOMINAL - TheoCenter.X) > SharedProperties.TRESH_COORD Then
                        VW_ChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION.NOMINAL = TheoCenter.X
                        VM_CSVFeature.IsChangeOn_UpTolItem_1 = True
                        VM_CSVFeature.IsChangeOn_LoTolItem_1 = True
                    End If
                End If
                If VW_ChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION IsNot Nothing Then
                    If Math.Abs(VW_ChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION.NOMINAL - TheoCenter.Y) > SharedProperties.TRESH_COORD Then
                        VW_ChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION.NOMINAL = TheoCenter.Y
                        VM_CSVFeature.IsChangeOn_UpTolItem_2 = True
                        VM_CSVFeature.IsChangeOn_LoTolItem_2 = True
                    End If
                End If
                If VW_ChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION IsNot Nothing Then
                    If Math.Abs(VW_ChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION.NOMINAL - TheoCenter.Z) > SharedProperties.TRESH_COORD Then
                        VW_ChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION.NOMINAL = TheoCenter.Z
                        VM_CSVFeature.IsChangeOn_UpTolItem_3 = True
                        VM_CSVFeature.IsChangeOn_LoTolItem_3 = True
                    End If
                End If
            Next
            ' True is returned once every dimension has been checked.
            Update_XYZ_Dimension = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, CurrentSubName)
        End Try
    End Function

#End Region

End Class
