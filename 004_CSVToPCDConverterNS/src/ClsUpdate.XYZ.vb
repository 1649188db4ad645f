' Writes updated XYZ coordinates from a CSV-derived feature view model into part program commands
' through the PCDLRN automation objects. Update_XYZ_Feature is the main path: it may first
' recompute constructed plane and pierce-point commands, then hands DMIS elements to
' Update_XYZ_DMISFeature, and for other features writes the class fields i_Update_TheoXYZ and
' i_Update_TargXYZ into the command in a way that depends on the command type. Callers fill those
' two fields first, and Update_XYZ_Feature may replace either before writing.
' Update_XYZ_DimensionLanromex separately reads the feature's theoretical point back from the
' program and copies it into the X, Y and Z location dimension nominals. Each method starts at
' False, becomes True only when it reaches its end, and reports exceptions through the dialog
' service instead of rethrowing.
Option Compare Text

Imports PCDLRN

Imports Microsoft.Office.Interop
Imports System.Reflection

Imports Common.Math.WAI
Imports Common.Helper
Imports Common.PCDWrapper
Imports Common.PCDInfo
Imports Common.CADAccessLibrary
Imports Common.PCDConnect
Imports Common.CommonEnumerations
Imports Common.Presentation
Imports Common.ProcessThePPCommands
Imports Common.WriteToPCD

Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services

Imports Common.ProcessINSFile.ProcessINSFile

Partial Public Class ClsUpdate

#Region "File private(module) Members"

#End Region 'File private(module) Members

#Region "File private(module) Constructors"

#End Region 'File private(module) Constructors

#Region "File private(module) Properties"

#End Region 'File private(module) Properties

#Region "File private(module) Event handlers"

#End Region 'File private(module) Event handlers

#Region "File private(module) Methods"

#Region "Const definitions"

#End Region 'Const definitions

    ''' <summary>
    ''' Returns False at once for non-feature commands. Otherwise, for each location dimension whose
    ''' start location lies in the active part program, it reads the feature's theoretical point in
    ''' the alignment current at that dimension. It replaces an axis nominal only when it differs by
    ''' more than TRESH_COORD, and then sets both the upper and lower change flags of item 1, 2 or 3
    ''' for X, Y or Z. Example: nominal X 100.00, read 100.02, threshold 0.01 gives a difference of
    ''' 0.02, so X becomes 100.02 and both item 1 flags are set.
    ''' </summary>
    Private Function Update_XYZ_DimensionLanromex(ByRef VM_CSVFeature As ViewModel_CSVFeature) As Boolean
        Update_XYZ_DimensionLanromex = False
        'Properties
        Dim key As String = $"{ConstClassName} - Update_XYZ_DimensionLanromex"
        Try
            Dim VWFeature_ As ClsVWFeature = VM_CSVFeature.VWFeature
            Dim ptDMIS As Point = Nothing
            Dim pdTargTheo As ClsPCDPointDataWrapper = New ClsPCDPointDataWrapper
            Dim featCmd As FeatCmd = Nothing
            If Not VWFeature_.PCDCmd.IsFeature Then Return False
            featCmd = VWFeature_.PCDCmd.FeatureCommand
            For Each ccmd In VWFeature_.ChangeManagerLocationDimensionCommands
                ' Dimensions without a location command, or whose location command is not in
                ' the active part program, are left unchanged.
                If ccmd.DIMENSION_START_LOCATION Is Nothing OrElse Not ClsVerify.IsPCDCommandInActivePP(ccmd.DIMENSION_START_LOCATION.Parent, i_VM_CSVFeatures.VM_PCD.PCD.ActivePartProgram) Then Continue For
                If ccmd.DIMENSION_START_LOCATION IsNot Nothing Then
                    Dim PT As Command = ccmd.DIMENSION_START_LOCATION.Parent
                    Dim PT_Commands As Commands = PT.Parent
                    ' The insertion point is moved to just after the dimension's parent command so
                    ' CurrentAlignment is taken at that position; the moved insertion point stays
                    ' in effect after this method returns.
                    PT_Commands.InsertionPointAfter(PT)
                    Dim PPCMD_Paren As Command = PT_Commands.CurrentAlignment
                    ' Passing the alignment's ID makes the point come back in the coordinate
                    ' system that this dimension reports in, so nominal and point are compared in
                    ' the same frame. The same wrapper is refilled on each pass.
                    featCmd.GetData(pdTargTheo, CType(0, FDATA_TYPES), CType(2, FDATA_DATASET), CType(13, FDATA_COORDSYS),
                                    PPCMD_Paren.ID, CType(0, ENUM_PLANE_TYPE))
                    ptDMIS = New Point(pdTargTheo.X, pdTargTheo.Y, pdTargTheo.Z)
                End If
                If ccmd.DIMENSION_X_LOCATION IsNot Nothing Then
                    ' Only a difference strictly greater than the threshold counts; a difference
                    ' exactly equal to TRESH_COORD leaves the nominal and flags untouched.
                    If Math.Abs(ccmd.DIMENSION_X_LOCATION.NOMINAL - ptDMIS.X) > SharedProperties.TRESH_COORD Then
                        ccmd.DIMENSION_X_LOCATION.NOMINAL = ptDMIS.X
                        VM_CSVFeature.IsChangeOn_UpTolItem_1 = True
                        VM_CSVFeature.IsChangeOn_LoTolItem_1 = True
                    End If
                End If
                If ccmd.DIMENSION_Y_LOCATION IsNot Nothing Then
                    If Math.Abs(ccmd.DIMENSION_Y_LOCATION.NOMINAL - ptDMIS.Y) > SharedProperties.TRESH_COORD Then
                        ccmd.DIMENSION_Y_LOCATION.NOMINAL = ptDMIS.Y
                        VM_CSVFeature.IsChangeOn_UpTolItem_2 = True
                        VM_CSVFeature.IsChangeOn_LoTolItem_2 = True
                    End If
                End If
                If ccmd.DIMENSION_Z_LOCATION IsNot Nothing Then
                    If Math.Abs(ccmd.DIMENSION_Z_LOCATION.NOMINAL - ptDMIS.Z) > SharedProperties.TRESH_COORD Then
                        ccmd.DIMENSION_Z_LOCATION.NOMINAL = ptDMIS.Z
                        VM_CSVFeature.IsChangeOn_UpTolItem_3 = True
                        VM_CSVFeature.IsChangeOn_LoTolItem_3 = True
                    End If
                End If
            Next
            ' The point-data COM wrapper is released once, after every dimension has used it.
            pdTargTheo.FinalReleasePointDataComObject()
            Update_XYZ_DimensionLanromex = True
        Catch ex As Exception
            ' The error is shown keyed by class and method name, and the function result stays
            ' False.
            PresenterServices.DialogService.ShowError(ex.Message, key)
        End Try
    End Function
    ''' <summary>
    ''' Returns False only when the view has no DMIS feature. When the CSV feature and its
    ''' constant-offset point carry the same ID, the CSV feature gets the next free point ID for
    ''' this command and the offset point is redrawn; any other state is left as is and True is
    ''' returned.
    ''' </summary>
    Private Function Update_XYZ_DMISFeature(ByRef VM_CSVFeature As ViewModel_CSVFeature, ByVal cmdFeature As Command) As Boolean
        Update_XYZ_DMISFeature = False
        'Properties
        Dim key As String = $"{ConstClassName} - Update_XYZ_DMISFeature"
        Try
            Dim DMISFeature_ As DMISFeature = VM_CSVFeature.VWFeature.DMISFeature
            If DMISFeature_ Is Nothing Then Return False
            ' String.Equals with two strings compares ordinally, so Option Compare Text does not
            ' apply here: "P12" and "p12" count as different IDs and trigger no renaming.
            If DMISFeature_.CSVFeature IsNot Nothing AndAlso _
               DMISFeature_.CSVFeatureConstOffPoint IsNot Nothing AndAlso _
                String.Equals(DMISFeature_.CSVFeature.ID, DMISFeature_.CSVFeatureConstOffPoint.ID) Then
                Dim ID As String
                ID = WriteFeaturesToPP.GetNextID.GetNextPointID( _
                                                VM_CSVFeature.CSVFeature, _
                                                cmdFeature)
                DMISFeature_.CSVFeature.ID = ID
                DMISFeature_.CSVFeatureConstOffPoint.ReDraw()
            End If
            Update_XYZ_DMISFeature = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, key)
        End Try
    End Function
    ''' <summary>
    ''' The update case selects extra steps, and the command type chooses how coordinates are
    ''' written; see the branches below.
    ''' </summary>
    Private Function Update_XYZ_Feature(ByRef VM_CSVFeature As ViewModel_CSVFeature, ByVal cmdFeature As Command, UpdateCase As ENUM_UPDATE_CASE) As Boolean
        Update_XYZ_Feature = False
        'Properties
        Dim key As String = $"{ConstClassName} - Update_XYZ_Feature"
        Try
            Dim VWFeature_ As ClsVWFeature = VM_CSVFeature.VWFeature
            'Special Handling, CONST OFF for line and plan feature
            Select Case UpdateCase
                ' Only in this case are the constructed align plane and pierce point recomputed
                ' and redrawn, and this happens before the feature command itself is changed.
                Case ENUM_UPDATE_CASE.DECIDED_IGNORE_OUTSIDE_AND_INSIDE_TOLERANCE
                    If VWFeature_.PCDConstAlignPlane IsNot Nothing Then
                        VWFeature_.PCDConstAlignPlane.Parent.Compute()
                        VWFeature_.PCDConstAlignPlane.Parent.ReDraw()
                    End If
                    If VWFeature_.PCDConstPiercePoint IsNot Nothing Then
                        VWFeature_.PCDConstPiercePoint.Parent.Compute()
                        VWFeature_.PCDConstPiercePoint.Parent.ReDraw()
                    End If
            End Select
            If VWFeature_.IsDMISElement Then
                'Update DMIS Elment
                Update_XYZ_DMISFeature(VM_CSVFeature, cmdFeature)
            Else
                ' The current value of toggle field 794 is saved before being forced to 0, so it
                ' can be restored once the coordinates have been written.
                Dim nProbe As Integer = cmdFeature.GetToggleValue(CType(794, ENUM_FIELD_TYPES), 1)
                cmdFeature.SetToggleString(1, CType(794, ENUM_FIELD_TYPES), 0)
                Dim nProbeCheck As Integer = cmdFeature.GetToggleValue(CType(794, ENUM_FIELD_TYPES), 1)
                'Special Handling BK-STRUKTUR
                Select Case cmdFeature.Type
                    ' These two types are evaluated, computed and redrawn, then the method returns
                    ' without writing coordinates and before the toggle restore further down, so
                    ' field 794 stays at its forced value for them.
                    Case CType(508, OBTYPE), CType(513, OBTYPE)
                        cmdFeature.FeatureCommand.Evaluate(CType(1, EVALUATION_TYPES))
                        cmdFeature.Compute()
                        cmdFeature.ReDraw()
                        Update_XYZ_Feature = True
                        Return True
                End Select
                'Special Handling, when cutting directions are variable in PP an target point is dependent
                Dim thick As Double = VWFeature_.PCDFeatCmd.Thickness
                ' Toggle field 41 is read as the measurement type and checked against
                ' ENUM_MT.MT_PLANE below.
                Dim iMTemp As Integer = VWFeature_.PCDFeatCmd.Parent.GetToggleValue(CType(41, ENUM_FIELD_TYPES), 0)
                ' Under Option Compare Text this Select Case on role names ignores letter case.
                Select Case VM_CSVFeature.RoleName
                    Case "TELRILIN_CUT_PT", "TELRILIN_PRE_PROBING_CUT_PT"
                        If VM_CSVFeature.VM_FeatOrOPR.IsMarkedForFlipVector Then
                        End If
                    Case Else
                        ' For plane measurements marked for flipping, the target is the
                        ' theoretical point moved against the report vector by the thickness.
                        ' Example: theo (10,0,5), vector (0,0,1), thickness 2 gives target
                        ' (10,0,3).
                        If iMTemp = ENUM_MT.MT_PLANE AndAlso VM_CSVFeature.IsMarkedForFlipVector Then
                            i_Update_TargXYZ = New ClsPCDPointDataWrapper(i_Update_TheoXYZ.ToPoint - VM_CSVFeature.CSVFeature.ReportVectorSoll * thick)
                        End If
                End Select
                Dim edge As Point = Nothing
                Dim edgeTarget As Point = Nothing
                Dim OPR_ As CSV_OPR = VM_CSVFeature.CSVFeature.OPR
                ' Edge points replace the coordinates only for an OPR measured as a laser feature
                ' whose strategy name equals TELRILIN_BK (case-insensitive). Theo and target are
                ' replaced independently, each only when its edge point could be computed.
                If OPR_ IsNot Nothing Then
                    If OPR_.IsMeasuredAsLaserFeature Then
                        If OPR_.CSVFeature.MST.StrategyName = "TELRILIN_BK" Then
                            edge = VM_CSVFeature.CSVFeature.Compute_EdgePointForBK_THEO
                            edgeTarget = VM_CSVFeature.CSVFeature.Compute_EdgePointForBK_TARG
                            If edge IsNot Nothing Then
                                i_Update_TheoXYZ = New ClsPCDPointDataWrapper(edge.ToPCDPointData)
                            End If
                            If edgeTarget IsNot Nothing Then
                                i_Update_TargXYZ = New ClsPCDPointDataWrapper(edgeTarget.ToPCDPointData)
                            End If
                        End If
                    End If
                End If
                Select Case cmdFeature.Type
                    ' This type goes through the auto-feature update, when an auto-feature command
                    ' exists, and the constant-offset point update instead of the PutPoint calls
                    ' below.
                    Case CType(511, OBTYPE)
                        If VWFeature_.PCDAutoFeatCmd IsNot Nothing Then
                            Update_AutoFeature(VM_CSVFeature)
                        End If
                        Update_CONST_OFFSET_POINT(VWFeature_.PCDFeatCmd.Parent, VM_CSVFeature)
                    Case CType(508, OBTYPE), CType(515, OBTYPE)
                        cmdFeature.FeatureCommand.Evaluate(CType(1, EVALUATION_TYPES))
                        cmdFeature.ReDraw()
                    ' Edge points are computed and written here without the laser or strategy
                    ' check above, to the same datasets the general case uses for theoretical (2)
                    ' and target (27). A missing edge point leaves its dataset as it is.
                    Case CType(276, OBTYPE)
                        Dim edgeTemp As Point = VM_CSVFeature.CSVFeature.Compute_EdgePointForBK_THEO
                        Dim edgeTargetTemp As Point = VM_CSVFeature.CSVFeature.Compute_EdgePointForBK_TARG
                        If edgeTemp IsNot Nothing Then VWFeature_.PCDFeatCmd.PutData(edgeTemp.ToPCDPointData, CType(0, FDATA_TYPES), CType(2, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                        If edgeTargetTemp IsNot Nothing Then VWFeature_.PCDFeatCmd.PutData(edgeTargetTemp.ToPCDPointData, CType(0, FDATA_TYPES), CType(27, FDATA_DATASET), CType(13, FDATA_COORDSYS), "", CType(0, ENUM_PLANE_TYPE))
                    ' Both lists of contour point moves are processed before the feature's own
                    ' points are written.
                    Case Else
                        'Process Konturpunkt moves if any
                        If VWFeature_.ChangeManager_KonturPunktMoves IsNot Nothing AndAlso VWFeature_.ChangeManager_KonturPunktMoves.Count > 0 Then
                            For Each kcmd In VWFeature_.ChangeManager_KonturPunktMoves
                                Update_KonturPunktMove(VM_CSVFeature, kcmd)
                            Next
                        End If
                        If VWFeature_.ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel IsNot Nothing AndAlso VWFeature_.ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel.Count > 0 Then
                            For Each kcmd In VWFeature_.ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel
                                Update_KonturPunktMove(VM_CSVFeature, kcmd)
                            Next
                        End If
                        ' The theoretical point goes to dataset 2 and the target point to dataset
                        ' 27.
                        VWFeature_.PCDFeatCmd.PutPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), i_Update_TheoXYZ.X, i_Update_TheoXYZ.Y, i_Update_TheoXYZ.Z)
                        VWFeature_.PCDFeatCmd.PutPoint(CType(0, FPOINT_TYPES), CType(27, FDATA_DATASET), i_Update_TargXYZ.X, i_Update_TargXYZ.Y, i_Update_TargXYZ.Z)
                        ' Fields 19 to 21 first get the theoretical values and are redrawn; the
                        ' unconditional writes below then overwrite them with the target values,
                        ' so the target coordinates are what finally remain.
                        If UpdateCase = ENUM_UPDATE_CASE.DECIDED_USE_ONLY_FOR_Vx_POSTOBJECTS Then
                            VWFeature_.PCDFeatCmd.Parent.PutText(i_Update_TheoXYZ.X.ToString, CType(19, ENUM_FIELD_TYPES), 0)
                            VWFeature_.PCDFeatCmd.Parent.PutText(i_Update_TheoXYZ.Y.ToString, CType(20, ENUM_FIELD_TYPES), 0)
                            VWFeature_.PCDFeatCmd.Parent.PutText(i_Update_TheoXYZ.Z.ToString, CType(21, ENUM_FIELD_TYPES), 0)
                            VWFeature_.PCDFeatCmd.Parent.ReDraw()
                        End If
                        'Update AUX data in Expert Window of feature command - DownCaseNotInDecided
                        If UpdateCase = ENUM_UPDATE_CASE.DOWN_CASE_NOT_IN_DECIDED Then
                            ' Double.ToString formats with the current culture, so the decimal
                            ' separator in fields 7 to 9 follows the system settings.
                            Dim cmdTemp As ClsCommandWrapper = New ClsCommandWrapper(VWFeature_.PCDFeatCmd.Parent, Nothing)
                            cmdTemp.PutText(i_Update_TheoXYZ.X.ToString, CType(7, ENUM_FIELD_TYPES), 0)
                            cmdTemp.PutText(i_Update_TheoXYZ.Y.ToString, CType(8, ENUM_FIELD_TYPES), 0)
                            cmdTemp.PutText(i_Update_TheoXYZ.Z.ToString, CType(9, ENUM_FIELD_TYPES), 0)
                            cmdTemp.ReDraw()
                        End If
                        VWFeature_.PCDFeatCmd.Parent.PutText(i_Update_TargXYZ.X.ToString, CType(19, ENUM_FIELD_TYPES), 0)
                        VWFeature_.PCDFeatCmd.Parent.PutText(i_Update_TargXYZ.Y.ToString, CType(20, ENUM_FIELD_TYPES), 0)
                        VWFeature_.PCDFeatCmd.Parent.PutText(i_Update_TargXYZ.Z.ToString, CType(21, ENUM_FIELD_TYPES), 0)
                        VWFeature_.PCDFeatCmd.Parent.ReDraw()
                End Select
                ' The saved toggle value is written back for every type except 508; 513 never gets
                ' here because of the early return above.
                Select Case cmdFeature.Type
                    Case CType(508, OBTYPE)
                    Case Else
                        'set back the toggle state
                        cmdFeature.SetToggleString(nProbe, CType(794, ENUM_FIELD_TYPES), 0)
                End Select
            End If
            Update_XYZ_Feature = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, key)
        End Try
    End Function


#End Region 'File private(module) Methods

End Class 'ClsUpdate
