' Compares the measurement reference that a part program feature uses with the
' TELRILIN_MEASURE_REF value from its CSV row. The main comparison picks a path by toolkit
' command, update case, ES feature, spaghetti-coded DCC feature or alignment offsets, and sends
' auto-feature and contour cases to the helper functions below it. Results are written as change
' flags and reason strings on the view item and on the parameter pair, and the Boolean return says
' whether a change was found. Option Compare Text makes the = operator and string Select Case
' ignore case here, but String.Equals and Contains still compare ordinally.
Option Compare Text
Option Explicit On

Imports System.ComponentModel
Imports CSVConverter.Common
Imports CSVConverter.ViewModel
Imports CSVToPCDConverter_NS.Common.DMIS.Enumerations
Imports CSVToPCDConverter_NS.Properties
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Enumerations
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature
Imports Common.CommonEnumerations
Imports Common.Enumerations.WPF
Imports Common.LocalizedStrategies
Imports Common.PCDCommandsMVVM.Enumerations
Imports Common.PCDCommandsMVVM.FeatureEnumerations
Imports Common.PCDCommandsMVVM.VM
Imports Common.PCDInfo
Imports Common.PlyPCDInfo
Imports Common.ProcessIPDFile.Common.DMIS.Enumerations
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile.Enumerations
Imports Common.ProcessThePPCommands.ProcessThePPCommands.AdditionNapsonCommands
Imports Common.ProcessThePPCommands.ProcessThePPCommands.ProcessThePartProgram
Imports Common.ProcessThePPCommands.ProcessThePPCommands.MeasuredFeatureNaming
Imports Common.MTObservableCollection
Imports Common.LambdaExpressionBuilder

Partial Public Class ClsCompareModule
    Implements INotifyPropertyChanged

#Region "Compare - Return if changed"


    ''' <summary>
    ''' Decides whether the measurement reference (RMEAS) of a part program feature differs from
    ''' the CSV TELRILIN_MEASURE_REF value. It sets change flags and reasons on the view item and the
    ''' parameter pair, and returns True on a change.
    ''' </summary>
    Private Function Compare_IsChangeOnRMEASReference(ByRef CSVFeatureViewItem As ViewModel_CSVFeature,
                                    VW_Feature As ClsVWFeature,
                                    sMessStrategie As String) As Boolean
        ' The result builds up in this flag. Any exception caught below is shown as an error
        ' dialog, and the function then returns this value as it stood at that moment.
        Dim isChange As Boolean = False
        '''  Determine if change in ID-Reference

        Dim sMethod As String = $"{ConstClassName} - Compare_IsChangeOnRMEASReference"
        ' Timing is optional: the Stopwatch exists only when performance measuring is enabled, so
        ' every timer call is guarded by timingEnabled.
        Dim timingEnabled = CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.IsEnabled
        Dim timer = If(timingEnabled, Stopwatch.StartNew(), Nothing)
        Try

            ' Distance dimensions skip the reference comparison and report no change.
            If VW_Feature.IsDistanceDimension Then
                isChange = False
                Exit Try
            End If

            Dim csv_IDREF1 As String = String.Empty
            Dim VW_IDREF As String = VW_Feature.RMeas.ID
            Dim expected_IDREF As String = String.Empty  ' ReferenceTargetFeatureID

            ' The parameter pair can be missing or empty, so the code below checks
            ' RMEAS_Param_Pair for Nothing before most writes.
            Dim RMEAS_Param_Pair As ViewModel_CSV_MSTParamPair = CSVFeatureViewItem.Find_ParamPairByParamName("TELRILIN_MEASURE_REF")
            If RMEAS_Param_Pair Is Nothing Then
                ' With no CSV reference, the translation-offset comparison runs only for its
                ' effect on the view item, and its return value is not used.
                Compare_IsChangeOnTransOffsetAlignment(CSVFeatureViewItem, VW_Feature, Nothing)
            Else
                csv_IDREF1 = RMEAS_Param_Pair.ParamValue
                If String.IsNullOrEmpty(csv_IDREF1) Then Compare_IsChangeOnTransOffsetAlignment(CSVFeatureViewItem, VW_Feature, Nothing)
            End If

            ' Stays 0 when there is no RMeas list; IndexOf gives -1 when the feature is not in the
            ' list, so only "first in list" and "no list" share the value 0.
            Dim idxInRmeasList As Integer = 0
            If VW_Feature.VWFeatureFromPPInRMeasList IsNot Nothing Then
                idxInRmeasList = VW_Feature.VWFeatureFromPPInRMeasList.IndexOf(VW_Feature)
            End If

            ' Records the time spent so far as the PreCheck segment and restarts the watch for the
            ' next segment.
            If timingEnabled Then
                timer.Stop()
                CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{sMethod}.PreCheck", timer.ElapsedMilliseconds)
                timer.Restart()
            End If
            ' An empty CSV reference on a feature that is first in its RMeas list, or has no list,
            ' counts as unchanged.
            If (String.IsNullOrEmpty(csv_IDREF1) AndAlso idxInRmeasList = 0) Then
                Return False
            End If
            Dim cmds As PCDLRN.Commands = Nothing

            ' cmds stays Nothing when the feature has no PCD command, and the toolkit AUTO branch
            ' then skips the parent-command lookup.
            If VW_Feature.PCDCmd IsNot Nothing Then
                cmds = VW_Feature.PCDCmd.Parent
                If cmds Is Nothing Then Throw New Exception($"{sMethod}: Cmds Is Nothing for {VW_Feature.ID}")
            End If
            If timingEnabled Then
                timer.Stop()
                CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{sMethod}.CmdParent", timer.ElapsedMilliseconds)
                timer.Restart()
            End If
            ' Toolkit commands are judged here by RMeas type. An AUTO type with a Nothing ID, and
            ' any type not listed, leaves the Select and continues to the general comparison
            ' further down.
            If VW_Feature.IsToolkitCommand Then
                Select Case VW_Feature.RMeas.Type
                    Case oRMEAS.RMEAS_TYPE.RMEAS_AUTO
                        If VW_Feature.RMeas.ID IsNot Nothing Then
                            Dim Id = VW_Feature.RMeas.ID
                            ' Takes the text between the brackets, e.g. "ITEM[F1]" splits into
                            ' "ITEM", "F1" and "" and gives "F1"; the Contains test is
                            ' case-sensitive even under Option Compare Text.
                            If Id.Contains("ITEM") Then
                                Id = Id.Split(New Char() {"["c, "]"c})(1)
                            End If

                            Dim ParentVWFeature As IVWFeature = CSVFeatureViewItem.PPInfo.IVWFeatures.FindParentFeatureByID(Id)
                            If ParentVWFeature IsNot Nothing AndAlso cmds IsNot Nothing Then
                                Dim cmd As PCDLRN.Command = cmds.Item(ParentVWFeature.ID)
                                If cmd IsNot Nothing Then
                                    ' A parent that is not a toolkit command but still carries
                                    ' VWMP toolkit data is treated as an auto feature, and the
                                    ' auto-feature helper decides the result.
                                    If cmd.IsToolkitCommand = False AndAlso Not String.IsNullOrEmpty(cmd.GetToolkitData("VWMP")) Then 'Auto Feature
                                        Return Compare_IsChangeOnRMEAS_AutoFeatureReferencesAutoFeatures(CSVFeatureViewItem, VW_Feature, RMEAS_Param_Pair, csv_IDREF1)
                                    End If
                                End If

                            End If
                            Return False
                        End If

                    ' A toolkit feature whose RMEAS is off counts as changed only when the CSV
                    ' still names a reference.
                    Case oRMEAS.RMEAS_TYPE.RMEAS_OFF
                        If RMEAS_Param_Pair IsNot Nothing AndAlso Not String.IsNullOrEmpty(csv_IDREF1) Then
                            RMEAS_Param_Pair.IsChangeOn_ParamValue_Reason = "Toolkit - RMEAS_OFF"
                            RMEAS_Param_Pair.IsChangeOn_ParamValue = True
                            Return True
                        End If
                        Return False

                    ' Each axis is tested against the one CSV reference, e.g. IDX=A, IDY=A, IDZ=B
                    ' against CSV A is a change with reason "<A, A, B>".
                    Case oRMEAS.RMEAS_TYPE.RMEAS_MULTI
                        Dim IsChange_idx = Not String.Equals(VW_Feature.RMeas.IDX, csv_IDREF1)
                        Dim IsChange_idy = Not String.Equals(VW_Feature.RMeas.IDY, csv_IDREF1)
                        Dim IsChange_idz = Not String.Equals(VW_Feature.RMeas.IDZ, csv_IDREF1)
                        If IsChange_idx Then isChange = True
                        If IsChange_idy Then isChange = True
                        If IsChange_idz Then isChange = True
                        If isChange AndAlso RMEAS_Param_Pair IsNot Nothing Then
                            RMEAS_Param_Pair.IsChangeOn_ParamValue_Reason = $"Toolkit - RMEAS_MULTI <{VW_Feature.RMeas.IDX}, {VW_Feature.RMeas.IDY}, {VW_Feature.RMeas.IDZ}>"
                            RMEAS_Param_Pair.IsChangeOn_ParamValue = True
                        End If
                        Return isChange

                End Select
            Else

                ' Only these update cases compare the reference; the RMeas update case is marked
                ' modified first so later steps see the part program side as changed.
                Select Case VW_Feature.UpdateCase
                    Case ENUM_UPDATE_CASE.PPModify, ENUM_UPDATE_CASE.NewFeatureFromPPInRMeasList, ENUM_UPDATE_CASE.CSVParamsModify_And_PPModify, ENUM_UPDATE_CASE.CSVParamsModify_And_NewFeatureFromPPInRMeasList
                        VW_Feature.RMeas.UpdateCase = oRMEAS.RMEAS_UPDATECASE.RMEASPP_Modified
                        Dim CSVFeature As ClsCSVFeature = CSVFeatureViewItem.CSVFeature
                        ' For features measured inside a contour point, the reference ID is
                        ' resolved through the operation. No ID, or the literal "<Current
                        ' Alignment>", gives no change, and VWMP "BD" also returns False; that =
                        ' test ignores case.
                        If CSVFeature.IsMeasuredAsFeatureInsideAContourPoint Then
                            '' check if RMEAS_id is inside the spagetti code
                            Dim OPR As CSV_OPR = CSVFeature.OPR
                            Dim RmeasId = ClsSharedMethods.GetRMEASId(VW_Feature, csv_IDREF1, OPR)
                            If RmeasId IsNot Nothing AndAlso Not String.Equals(RmeasId, "<Current Alignment>") Then
                                If OPR.CSVFeature.VWMP = "BD" Then Return False
                                ' The helper result is stored on the view item as the internal
                                ' RMEAS change flag as well as returned.
                                CSVFeatureViewItem.IsChangeOn_InternalRMEASFeatureID = Compare_IsChangeOnRMEAS_AutoFeatureReferencesAutoFeatures(CSVFeatureViewItem, VW_Feature, RMEAS_Param_Pair, RmeasId)
                                Return CSVFeatureViewItem.IsChangeOn_InternalRMEASFeatureID
                            End If
                            Return False
                        End If

                        Return Compare_IsChangeOnRMEAS_AutoFeatureReferencesAutoFeatures(CSVFeatureViewItem, VW_Feature, RMEAS_Param_Pair, csv_IDREF1)

                    ' Update cases not listed here leave the Select and fall through to the
                    ' general comparison below.
                    Case ENUM_UPDATE_CASE.NoUpdate
                        Return False
                End Select

            End If

            '''  Determine if change in ID-Reference
            Dim VM_RMEASFeature As ViewModel_CSVFeature = CSVFeatureViewItem.VM_CSVFeatures.FindByID_VMCSVFeature(csv_IDREF1)
            ' A CSV reference with no matching CSV feature is thrown as an error, which the Catch
            ' turns into a dialog.
            If VM_RMEASFeature Is Nothing Then Throw New Exception($"{sMethod}: VM_RMEASFeature Is Nothing for {VW_Feature.ID}")

            ' By default the expected reference is the CSV value. It is replaced below when the
            ' referenced command is a toolkit command with VWMP data, and then comes from the part
            ' program.
            expected_IDREF = RMEAS_Param_Pair.ParamValue
            ' When no command has the CSV ID, a contour-point feature retries with its operation
            ' name. If both fail, the reference is flagged as not found and reported as a change.
            Dim cmdRmeas As PCDLRN.Command = cmds.Item(csv_IDREF1)
            If cmdRmeas Is Nothing Then
                If CSVFeatureViewItem.CSVFeature.IsMeasuredAsFeatureInsideAContourPoint Then
                    Dim OPRName = CSVFeatureViewItem.CSVFeature.OPR.Name
                    cmdRmeas = cmds.Item(OPRName)
                End If
                If cmdRmeas Is Nothing Then
                    CSVFeatureViewItem("TELRILIN_MEASURE_REF") = True
                    If RMEAS_Param_Pair IsNot Nothing Then
                        RMEAS_Param_Pair.IsChangeOn_ParamValue = True
                        RMEAS_Param_Pair.IsChangeOn_ParamValue_Reason = "Not found in PositionedPart ApplicationStarter"
                    End If

                    Return True
                End If
            ElseIf cmdRmeas.IsToolkitCommand AndAlso
                   Not String.IsNullOrEmpty(cmdRmeas.GetToolkitData("VWMP")) Then
                ' Parent VWFeature has toolkitCommand
                expected_IDREF = VM_RMEASFeature.CSVFeature.Get_IDFromPartProgram(cmds)
            End If

            ' ES features compare their RMEAS IDs with expected_IDREF per axis and return from
            ' inside this block in every case. A Nothing RMeas ID means no change.
            If VerifyIf.IsESFeatureForVW(VW_Feature.PCDCmd) Then

                '' or SG(se) has to be compared
                If VW_Feature.RMeas.ID Is Nothing Then Return False

                Select Case VW_Feature.RMeas.Type
                    Case oRMEAS.RMEAS_TYPE.RMEAS_MULTI
                        Dim bIsChange_idx = Not String.Equals(VW_Feature.RMeas.IDX, expected_IDREF)
                        Dim bIsChange_idy = Not String.Equals(VW_Feature.RMeas.IDY, expected_IDREF)
                        Dim bIsChange_idz = Not String.Equals(VW_Feature.RMeas.IDZ, expected_IDREF)
                        ' Each differing axis gets its own X, Y or Z flag, with the alignment
                        ' prefix and that axis ID as reason.
                        If bIsChange_idx Then
                            CSVFeatureViewItem.IsChangeOn_X_Reason = sAlignment + $"RMEAS ID = {VW_Feature.RMeas.IDX}"
                            CSVFeatureViewItem.IsChangeOn_X = True
                            isChange = True
                        End If
                        If bIsChange_idy Then
                            CSVFeatureViewItem.IsChangeOn_Y_Reason = sAlignment + $"RMEAS ID = {VW_Feature.RMeas.IDY}"
                            CSVFeatureViewItem.IsChangeOn_Y = True
                            isChange = True
                        End If
                        If bIsChange_idz Then
                            CSVFeatureViewItem.IsChangeOn_Z_Reason = sAlignment + $"RMEAS ID = {VW_Feature.RMeas.IDZ}"
                            CSVFeatureViewItem.IsChangeOn_Z = True
                            isChange = True
                        End If
                        ' The same condition as the three per-axis tests, so the offset comparison
                        ' runs once whenever any axis differs.
                        If Not String.Equals(VW_Feature.RMeas.IDX, expected_IDREF) OrElse Not String.Equals(VW_Feature.RMeas.IDY, expected_IDREF) OrElse Not String.Equals(VW_Feature.RMeas.IDZ, expected_IDREF) Then
                            Compare_IsChangeOnTransOffsetAlignment(CSVFeatureViewItem, VW_Feature, Nothing)
                            isChange = True
                        End If
                        Return isChange

                    ' For AUTO the single ID stands for all axes: the X reason shows ShortID and Y
                    ' and Z show the full ID, and the MEASURE_REF indexer flag is set too.
                    Case oRMEAS.RMEAS_TYPE.RMEAS_AUTO
                        If Not String.Equals(VW_Feature.RMeas.ID, expected_IDREF) Then
                            CSVFeatureViewItem.IsChangeOn_X_Reason = sAlignment + $"RMEAS ID = {VW_Feature.RMeas.ShortID}"
                            CSVFeatureViewItem.IsChangeOn_X = True

                            CSVFeatureViewItem.IsChangeOn_Y_Reason = sAlignment + $"RMEAS ID = {VW_Feature.RMeas.ID}"
                            CSVFeatureViewItem.IsChangeOn_Y = True

                            CSVFeatureViewItem.IsChangeOn_Z_Reason = sAlignment + $"RMEAS ID = {VW_Feature.RMeas.ID}"
                            CSVFeatureViewItem.IsChangeOn_Z = True

                            CSVFeatureViewItem("TELRILIN_MEASURE_REF") = True
                            Return True
                        End If
                        Return isChange

                    ' An ES feature with RMEAS off is always reported as changed on all three axes
                    ' and on the parameter pair.
                    Case oRMEAS.RMEAS_TYPE.RMEAS_OFF
                        CSVFeatureViewItem.IsChangeOn_X_Reason = "RMEAS OFF"
                        CSVFeatureViewItem.IsChangeOn_X = True

                        CSVFeatureViewItem.IsChangeOn_Y_Reason = "RMEAS OFF"
                        CSVFeatureViewItem.IsChangeOn_Y = True

                        CSVFeatureViewItem.IsChangeOn_Z_Reason = "RMEAS OFF"
                        CSVFeatureViewItem.IsChangeOn_Z = True

                        RMEAS_Param_Pair.IsChangeOn_ParamValue = True
                        RMEAS_Param_Pair.IsChangeOn_ParamValue_Reason = "RMEAS OFF"

                        Return True
                End Select
                ' RMEAS types not handled above return the current result, which is still False on
                ' this path.
                Return isChange
            End If

            ' Check the special case of Feature in spagetti code
            Dim RMEASFeatureInSpagettiCode As Boolean = False
            ' A DCC feature with no auto feature command is taken as measured in spaghetti code
            ' and goes to the per-axis ID comparison in the Else branch.
            If VW_Feature.IsCmdIsDCCFeature AndAlso VW_Feature.PCDAutoFeatCmd Is Nothing Then
                ' It is a measured DCC Feature
                RMEASFeatureInSpagettiCode = True
            End If

            ' Walks the nominal-shift alignment commands in order and stops at the first pcdANGRA.
            ' It collects the feature IDs of LRNALIGN commands and stores each TRANSOFF command by
            ' axis, where a later command for the same axis replaces an earlier one.
            If Not RMEASFeatureInSpagettiCode AndAlso Not VW_Feature.IsDMISElement Then
                Dim Aln_NominalShift As Global.Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass = VW_Feature.CM_VWFeatureInPCD.CM_AlignCmds.Aln_NominalShift
                Dim Offset_idRefs As List(Of String) = New List(Of String)
                Dim isIDRefUsed As Boolean = True
                For Each Offset_cmd As PCDLRN.Command In Aln_NominalShift
                    With Offset_cmd
                        Select Case .Type
                            Case PCDLRN.OBTYPE.pcdANGRA
                                Exit For
                            Case PCDLRN.OBTYPE.pcdLRNALIGN
                                ' Auto Alignment
                                Offset_idRefs.Add(Offset_cmd.AlignmentCommand.FeatID)
                            Case PCDLRN.OBTYPE.pcdTRANSOFF
                                ' oll AXis
                                Dim TransOffCmd As PCDLRN.AlignCmnd = Offset_cmd.AlignmentCommand
                                Select Case TransOffCmd.AXIS
                                    Case PCDLRN.ENUM_AXIS_TYPE.Xm, PCDLRN.ENUM_AXIS_TYPE.X
                                        VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_X = TransOffCmd
                                    Case PCDLRN.ENUM_AXIS_TYPE.Ym, PCDLRN.ENUM_AXIS_TYPE.Y
                                        VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Y = TransOffCmd
                                    Case PCDLRN.ENUM_AXIS_TYPE.Zm, PCDLRN.ENUM_AXIS_TYPE.Z
                                        VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Z = TransOffCmd
                                End Select
                        End Select
                    End With
                Next

                ' The CSV reference counts as used only when exactly three alignment IDs were
                ' collected and all equal it, e.g. P1, P1, P1 with CSV P1; two IDs, or P1, P1, P2,
                ' mean not used.
                If Offset_idRefs.Count = 3 Then
                    For Each Offset_idRef As String In Offset_idRefs
                        If Not String.Equals(Offset_idRef, csv_IDREF1) Then
                            isIDRefUsed = False
                        End If
                    Next
                Else
                    isIDRefUsed = False
                End If
                If Not isIDRefUsed Then
                    ' This string Select ignores case because of Option Compare Text. For the AA
                    ' and AC strategies a False helper result falls through to the final return of
                    ' isChange.
                    Dim Toolkit_VMP As String = sMessStrategie
                    Select Case Toolkit_VMP
                        Case "TELRILIN_AA", "TELRILIN_AC"
                            If Compare_IsChangeOnRMEASIDInAutoFeatures(CSVFeatureViewItem, VW_Feature, RMEAS_Param_Pair, csv_IDREF1) Then Return True

                        Case Else
                            isChange = True

                            ' With no alignment IDs at all, the reason shows all three axes as
                            ' missing.
                            If Offset_idRefs.Count = 0 Then
                                RMEAS_Param_Pair.IsChangeOn_ParamValue_Reason = "<Missing, Missing, Missing>"
                                RMEAS_Param_Pair.IsChangeOn_ParamValue = True
                                Return True
                            End If

                            ' Builds the reason from the collected alignment feature IDs. For
                            ' example, A, B, C gives "<" & A, then ",B", then ",C", then ">", which
                            ' makes "<A,B,C>".
                            For i As Integer = 0 To Offset_idRefs.Count - 1
                                ' Case 0 opens the reason with "<" and each later ID is appended
                                ' after a comma.
                                Select Case i
                                    Case 0
                                        RMEAS_Param_Pair.IsChangeOn_ParamValue_Reason = "<" & Offset_idRefs(i)

                                    Case Else
                                        RMEAS_Param_Pair.IsChangeOn_ParamValue_Reason &= "," & Offset_idRefs(i)
                                End Select
                            Next
                            RMEAS_Param_Pair.IsChangeOn_ParamValue_Reason &= ">"
                            RMEAS_Param_Pair.IsChangeOn_ParamValue = True
                            Return True
                    End Select
                Else
                    ' When the reference is used, only the offset values are compared against the
                    ' referenced CSV feature; that call's return value is not used.
                    Compare_IsChangeOnTransOffsetAlignment(CSVFeatureViewItem, VW_Feature, VM_RMEASFeature)

                End If
            Else

                ' Spaghetti-coded and DMIS features compare the RMEAS axis IDs directly, or use
                ' the auto-feature helper for the AA and AC strategies.
                Dim Toolkit_VMP = sMessStrategie
                Select Case Toolkit_VMP
                    Case "TELRILIN_AA", "TELRILIN_AC"
                        If Compare_IsChangeOnRMEASIDInAutoFeatures(CSVFeatureViewItem, VW_Feature, RMEAS_Param_Pair, csv_IDREF1) Then Return True

                    Case Else
                        ' Spagetti Code - only IDRef in no VWTEXT
                        Dim IsDifferent_X = String.Equals(VW_Feature.RMeas.IDX, csv_IDREF1)
                        Dim IsDifferent_Y = String.Equals(VW_Feature.RMeas.IDY, csv_IDREF1)
                        Dim IsDifferent_Z = String.Equals(VW_Feature.RMeas.IDZ, csv_IDREF1)

                        If Not IsDifferent_X OrElse Not IsDifferent_Y OrElse Not IsDifferent_Z Then
                            ' The reason lists the three part program axis IDs in X, Y, Z order.
                            RMEAS_Param_Pair.IsChangeOn_ParamValue_Reason = $"{VW_Feature.RMeas.IDX}, {VW_Feature.RMeas.IDY}, {VW_Feature.RMeas.IDZ}"
                            RMEAS_Param_Pair.IsChangeOn_ParamValue = True
                            isChange = True
                        End If
                End Select
            End If

        Catch ex As Exception
            ' The error dialog shows the feature ID under the message, and the function then
            ' returns the result reached so far.
            PresenterServices.DialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{CSVFeatureViewItem.ID}", sMethod)
        End Try
        Return isChange
    End Function

    ' sMessStrategie must be on level of feature to compare since function is also called for contour point features
    ''' <summary>
    ''' ist nur für Contour spagetti nötig!
    ''' </summary>
    ''' <param name="CSVFeatureViewItem"></param>
    ''' <param name="VW_Feature"></param>
    ''' <returns></returns>
    Private Function Compare_IsChangeOnRMEASReference_OnSpaghettiCodedContourpoints(ByRef CSVFeatureViewItem As ViewModel_CSVFeature,
                                    VW_Feature As ClsVWFeature, sMessStrategie As String) As Boolean
        ' The outcome is reported only through the view item's ID flags; isChange is never set
        ' here, so the returned value is False.
        Dim isChange As Boolean = False
        ' if VwMP = "AA" -> means there is no VWText but IDRef exist and must be compared
        ' if IDRef is changed, it will be handled in CompareRMEASFeatureChanges
        Dim sMethod As String = $"{ConstClassName} - Compare_IsChangeOnRMEASReference_OnSpaghettiCodedContourpoints"
        Try
            ' --------------- ID Reference -------------------

            If CSVFeatureViewItem.VM_CSVFeature_RMEAS IsNot Nothing Then

                ' The expected reference comes from the CSV feature linked as RMEAS. Without such
                ' a link nothing is compared.
                Dim Expected_IDREF = CSVFeatureViewItem.VM_CSVFeature_RMEAS.ID

                Dim IsDifferent_X = Not String.Equals(VW_Feature.RMeas.IDX, Expected_IDREF)
                Dim IsDifferent_Y = Not String.Equals(VW_Feature.RMeas.IDY, Expected_IDREF)
                Dim IsDifferent_Z = Not String.Equals(VW_Feature.RMeas.IDZ, Expected_IDREF)

                If IsDifferent_X OrElse IsDifferent_Y OrElse IsDifferent_Z Then
                    ' When all three axes share one ID the reason shows it once, e.g.
                    ' IDX=IDY=IDZ=A1 against B1 gives "RMEAS - A1". Otherwise all three IDs are
                    ' listed.
                    If String.Equals(VW_Feature.RMeas.IDX, VW_Feature.RMeas.IDY) AndAlso String.Equals(VW_Feature.RMeas.IDY, VW_Feature.RMeas.IDZ) AndAlso
                       String.Equals(VW_Feature.RMeas.IDX, VW_Feature.RMeas.IDZ) Then
                        CSVFeatureViewItem.IsChangeOn_ID_Reason = $"RMEAS - {VW_Feature.RMeas.IDX}"
                    Else
                        CSVFeatureViewItem.IsChangeOn_ID_Reason = $"RMEAS - {VW_Feature.RMeas.IDX}, {VW_Feature.RMeas.IDY}, {VW_Feature.RMeas.IDZ}"
                    End If

                    CSVFeatureViewItem.IsChangeOn_ID = True
                    CSVFeatureViewItem.IsChangeOn_InternalRMEASFeatureID = True
                End If
            End If

        Catch ex As Exception
            PresenterServices.DialogService.ShowError($"{ex.Message}", $"{sMethod}")
        End Try
        Return isChange
    End Function

    ''' <summary>
    ''' Checks for the AA and AC strategies. A reference that comes after the feature in part
    ''' program order is reported as a change before any ID is compared. Otherwise, any axis ID
    ''' unlike the CSV reference sets the parameter pair's flag and reason.
    ''' </summary>
    Private Function Compare_IsChangeOnRMEASIDInAutoFeatures(ByRef CSVFeatureViewItem As ViewModel_CSVFeature, VW_Feature As ClsVWFeature, ByRef VM_ParamPair As ViewModel_CSV_MSTParamPair, RMEAS_CSV As String) As Boolean
        Dim isChange As Boolean = False
        Dim sMethod As String = $"{ConstClassName} - Compare_IsChangeOnRMEASIDInAutoFeatures"

        Try
            Dim indexRMEAS = CSVFeatureViewItem.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_CSVFeature_ById(RMEAS_CSV).VM_FeatOrOPR.IndexInPP
            Dim indexFeature = CSVFeatureViewItem.VM_FeatOrOPR.IndexInPP
            If indexRMEAS > indexFeature Then
                VM_ParamPair.IsChangeOn_ParamValue_Reason = "In wrong order in part program"

                VM_ParamPair.IsChangeOn_ParamValue = True
                Return True
            End If

            ' As in the main function, these flags are True on a match, so the Not test marks a
            ' change when any axis differs.
            Dim IsDifferent_X = String.Equals(VW_Feature.RMeas.IDX, RMEAS_CSV)
            Dim IsDifferent_Y = String.Equals(VW_Feature.RMeas.IDY, RMEAS_CSV)
            Dim IsDifferent_Z = String.Equals(VW_Feature.RMeas.IDZ, RMEAS_CSV)

            If Not IsDifferent_X OrElse Not IsDifferent_Y OrElse Not IsDifferent_Z Then
                VM_ParamPair.IsChangeOn_ParamValue_Reason = $"{VW_Feature.RMeas.IDX}, {VW_Feature.RMeas.IDY}, {VW_Feature.RMeas.IDZ}"
                VM_ParamPair.IsChangeOn_ParamValue = True
                isChange = True
            End If

        Catch ex As Exception
            PresenterServices.DialogService.ShowError($"{ex.Message}", $"{sMethod}")
        End Try
        Return isChange
    End Function

    ''' <summary>
    ''' Checks a reference between auto features in three steps: is the referenced feature in the
    ''' part program, does it come before the feature, and do all three RMEAS axis IDs match it.
    ''' Each failure writes the same reason to the parameter pair, when present, and to the view
    ''' item's ID and internal RMEAS reasons.
    ''' </summary>
    Private Function Compare_IsChangeOnRMEAS_AutoFeatureReferencesAutoFeatures(ByRef CSVFeatureViewItem As ViewModel_CSVFeature, VW_Feature As ClsVWFeature, ByRef VM_ParamPair As ViewModel_CSV_MSTParamPair, sRmeasIDOnTargetFeature As String) As Boolean
        Dim isChange As Boolean = False
        Dim sMethod As String = $"{ConstClassName} - Compare_IsChangeOnRMEAS_AutoFeatureReferencesAutoFeatures"
        Try

            Dim VM_CSVFeatures = CSVFeatureViewItem.VM_CSVFeatures
            Dim VM_FeaturesAndOperationsInExecutionOrder = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder


            Dim VM_RMEASFeature_aux = VM_FeaturesAndOperationsInExecutionOrder.Find_VM_FeatureAndOPR_ById(sRmeasIDOnTargetFeature)
            Dim VM_FeatureToCompare_aux = VM_FeaturesAndOperationsInExecutionOrder.Find_VM_FeatureAndOPR_ById(VW_Feature.ID)
            ' Find the RMeas VWFeature
            ' Find the index of the Rmeas VM feature and the  VWFeature
            Dim RMEAS_VWFeature = ClsSharedMethods.GetRMeasVWFeature(VW_Feature, sRmeasIDOnTargetFeature)

            ' Both indexes are looked up in the command collection two levels above the feature's
            ' command.
            Dim cmds = VW_Feature.PCDCmd.Parent.Parent
            Dim index_VWFeature = VM_CSVFeatures.Find_FeatureIndexInPartProgram_ByID(VW_Feature.ID, cmds)
            Dim index_RMEAS_VWFeature = VM_CSVFeatures.Find_FeatureIndexInPartProgram_ByID(sRmeasIDOnTargetFeature, cmds)

            ' Int32.MaxValue means the ID was not found. This test must come before the order
            ' test, which would otherwise report a missing feature as being in wrong order.
            If index_RMEAS_VWFeature = ViewModel_FeatureAndOperation.INDEX_Int32MaxValue Then
                Dim ErrorMsg = $"{sRmeasIDOnTargetFeature} - feature not found in part program"
                If VM_ParamPair IsNot Nothing Then
                    VM_ParamPair.IsChangeOn_ParamValue = True
                    VM_ParamPair.IsChangeOn_ParamValue_Reason = ErrorMsg
                End If
                CSVFeatureViewItem.IsChangeOn_ID_Reason = ErrorMsg
                CSVFeatureViewItem.IsChangeOn_InternalRMEASFeatureID_Reason = ErrorMsg
                Return True
            End If
            ' A reference whose index is greater than the feature's comes later in the part
            ' program and cannot serve as its measurement reference.
            If index_RMEAS_VWFeature > index_VWFeature Then
                Dim ErrorMsg = $"{If(RMEAS_VWFeature IsNot Nothing, RMEAS_VWFeature.ID, sRmeasIDOnTargetFeature)}, {VW_Feature.ID} - in wrong order in part program"
                If VM_ParamPair IsNot Nothing Then
                    VM_ParamPair.IsChangeOn_ParamValue_Reason = ErrorMsg
                    VM_ParamPair.IsChangeOn_ParamValue = True
                End If
                CSVFeatureViewItem.IsChangeOn_ID_Reason = ErrorMsg
                CSVFeatureViewItem.IsChangeOn_InternalRMEASFeatureID_Reason = ErrorMsg
                Return True
            End If

            Dim sRmeasID = sRmeasIDOnTargetFeature
            ' An ITEM[...] form is reduced to the bracketed ID before the axis comparison, e.g.
            ' "ITEM[F1]" becomes "F1".
            If sRmeasIDOnTargetFeature.Contains("ITEM") Then
                sRmeasID = sRmeasIDOnTargetFeature.Split(New Char() {"["c, "]"c})(1)
            End If

            ' True means the axis ID matches the reference; a change is any axis that does not.
            Dim IsDifferent_X = String.Equals(VW_Feature.RMeas.IDX, sRmeasID)
            Dim IsDifferent_Y = String.Equals(VW_Feature.RMeas.IDY, sRmeasID)
            Dim IsDifferent_Z = String.Equals(VW_Feature.RMeas.IDZ, sRmeasID)

            If Not IsDifferent_X OrElse Not IsDifferent_Y OrElse Not IsDifferent_Z Then
                ' Equal axes give a reason naming the feature and its one reference, e.g. feature
                ' F10 with all axes on A1 gives "F10 - A1"; otherwise the three axis IDs are
                ' listed.
                If String.Equals(VW_Feature.RMeas.IDX, VW_Feature.RMeas.IDY) AndAlso String.Equals(VW_Feature.RMeas.IDX, VW_Feature.RMeas.IDZ) Then
                    Dim ChangeOn_ID_Reason = $"{VW_Feature.ID} - {VW_Feature.RMeas.IDX}"
                    If VM_ParamPair IsNot Nothing Then VM_ParamPair.IsChangeOn_ParamValue_Reason = ChangeOn_ID_Reason
                    CSVFeatureViewItem.IsChangeOn_ID_Reason = ChangeOn_ID_Reason
                    CSVFeatureViewItem.IsChangeOn_InternalRMEASFeatureID_Reason = ChangeOn_ID_Reason
                Else
                    Dim ChangeOn_ID_Reason = $"{VW_Feature.RMeas.IDX}, {VW_Feature.RMeas.IDY}, {VW_Feature.RMeas.IDZ}"
                    If VM_ParamPair IsNot Nothing Then VM_ParamPair.IsChangeOn_ParamValue_Reason = ChangeOn_ID_Reason
                    CSVFeatureViewItem.IsChangeOn_ID_Reason = ChangeOn_ID_Reason
                    CSVFeatureViewItem.IsChangeOn_InternalRMEASFeatureID_Reason = ChangeOn_ID_Reason
                End If
                If VM_ParamPair IsNot Nothing Then VM_ParamPair.IsChangeOn_ParamValue = True
                isChange = True
            End If
        Catch ex As Exception
            ' Errors are shown with the CSV feature ID, and the function returns the result
            ' reached before the failure.
            PresenterServices.DialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{CSVFeatureViewItem.ID}", $"{sMethod}")
        End Try
        Return isChange
    End Function

#End Region 'on Rmeas reference

End Class
