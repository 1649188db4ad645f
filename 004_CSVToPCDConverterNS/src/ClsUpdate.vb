' Rewrites existing PCDLRN part-program commands for one feature after its CSV data has changed.
' Update_Alignment swaps the inner commands of the nominal-shift alignment for freshly written
' RMEAS alignment commands. Update_AlignmentForIJKChange trims rotate-offset alignments out of the
' change managers and the program before writing a new rotation. Update_AutoFeature and
' Update_CONST_OFFSET_POINT push new construction vectors and offsets into feature commands. The
' point-data fields serve as scratch buffers shared across these methods. Each method catches its
' own exceptions and reports them through ShowError instead of rethrowing.
Imports CSVToPCDConverter_NS.ClsCSVImportExport
Imports CSVToPCDConverter_NS.CSVNames
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.PCDWrapper
Imports Common.Math
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports PCDLRN
Imports Common.WriteToPCD
Imports Common.WriteToPCD.WriteAusrichtungNS.Module_RMEASAusrichtung
Imports Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP
Imports Common.PCDInfo
Imports Common.MeasuredFeatures.View
Imports Common.BasisKlassen
Imports Common.Math.WAI
Imports Common.Helper.ClsHelper
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.DialogService
Imports System.ComponentModel.BackgroundWorker
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature
Imports Common.PCDWrapper.SekPCDCommands
Imports Common.Localization.Localize
Imports Common.WriteToPCD.WriteGewindetiefeNS
Imports Common.PCDConnect.PCDmis.Connect
Imports CSVToPCDConverter_NS.ViewModel.Du
Imports System.Text.RegularExpressions
Imports System.Reflection.Emit
Imports Common.PCDWrapperPresenter.ClsPCDCmdsWrapperPresenter
Imports CSVToPCDConverter_NS.CSVToPCDConverter_Main.UC_CSVConverter_ResultPresenter


Partial Public Class ClsUpdate

    ''' <summary>
    ''' Scratch point buffers shared by the update methods. Update_AutoFeature and
    ''' Update_CONST_OFFSET_POINT zero or replace the ones they use before writing them with
    ''' PutData, so no value carries over between calls.
    ''' </summary>
    Private i_Update_TheoXYZ As ClsPCDPointDataWrapper
    Private i_Update_TargXYZ As ClsPCDPointDataWrapper
    Private i_Update_TheoIJK As ClsPCDPointDataWrapper
    Private i_Update_RprtIJK As ClsPCDPointDataWrapper
    Private i_Update_Vector As ClsPCDPointDataWrapper
    Private i_Update_Offset As ClsPCDPointDataWrapper
    Private THEO_SLOT_VECTOR As ClsPCDPointDataWrapper
    Private ReadOnly ReportVector As ClsPCDPointDataWrapper
    Private i_CAD_TheoXYZ As ClsPCDPointDataWrapper
    Private ReadOnly i_CAD_TargXYZ As ClsPCDPointDataWrapper
    Private ReadOnly i_Update_MoveXYZ As ClsPCDPointDataWrapper
    Private i_Firma As ENUM_COMPANIES

    Private i_VM_CSVFeatures As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures

    Private i_AsyncWorker As System.ComponentModel.BackgroundWorker
    Private ReadOnly CSVFeaturesPresenter As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
    Private ReadOnly CompareModule As ClsCompareModule
    Private ReadOnly regexLanromexID As Regex

    ''' <summary>
    ''' Prefixes the source text handed to ShowError so reported errors name this class and the
    ''' failing method.
    ''' </summary>
    Private Const ConstClassName As String = "ClsUpdate"

    ''' <summary>
    ''' Aktualisiert die Ausrichtungen
    ''' </summary>
    ''' <param name="VM_CSVFeature"></param>
    ''' <param name="sID_RMEASFeatureID"></param>
    ''' <returns></returns>
    Private Function Update_Alignment(ByRef VM_CSVFeature As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature, sID_RMEASFeatureID As String) As Boolean
        ' OK becomes True only after the whole rebuild has run; any exception is reported and the
        ' caller receives False.
        Dim OK As Boolean = False
        Dim func = $"{ConstClassName} - {NameOf(Update_Alignment)}"

        Try
            Dim ChangeManager_AlignCmds = VM_CSVFeature.VWFeature.CM_VWFeatureInPCD.CM_AlignCmds

            Dim VWFeature = VM_CSVFeature.VWFeature
            Dim cmds = VWFeature.PCDCmd.Parent

            ' Throwing here routes a missing parent or a missing RMEAS feature into the shared
            ' catch block, so nothing has been removed yet when it fails.
            If cmds Is Nothing Then Throw New Exception($"Module_Update - Update_Alignment(): Cmds Is Nothing for {VWFeature.ID}")
            Dim RMEASCSVFeature = VM_CSVFeature.VM_CSVFeatures.CSVFeatures.FindCSVFeatureByName(sID_RMEASFeatureID)
            If RMEASCSVFeature Is Nothing Then Throw New Exception($"Module_Update - Update_Alignment(): RMEAS CSV Feature not found for {VWFeature.ID}")
            Dim Aligncmd = ChangeManager_AlignCmds.Aln_NominalShift

            ' Keeps the first and last entries and replaces everything between them. With six
            ' entries (0..5), StartAlignCMD is item 1 and EndAlignCMD is item 4, so items 1 to 4
            ' are removed.
            Dim StartAlignCMD = Aligncmd(1)
            Dim EndAlignCMD = Aligncmd(Aligncmd.Count - 2)

            Dim ListOfEndStartCmds As New List(Of Command)
            Dim II As Integer = Aligncmd.IndexOf(StartAlignCMD)
            Dim JJ As Integer = Aligncmd.IndexOf(EndAlignCMD)

            ' The range is copied into a separate list first, because removing from Aligncmd while
            ' indexing it would shift later entries and skip commands.
            For I As Integer = II To JJ
                ListOfEndStartCmds.Add(Aligncmd(I))
            Next

            ' Each command is dropped both from the change-manager list and from the part program,
            ' which keeps the two in step.
            For Each CMD As Command In ListOfEndStartCmds
                Aligncmd.Remove(CMD)
                CMD.Remove()
            Next

            ' Moving the insertion point after START_ALIGN makes Schreibe_RMEASAusrichtung place
            ' the new alignment commands inside the surviving start/end pair.
            Aligncmd.START_ALIGN.ReDraw()
            cmds.InsertionPointAfter(Aligncmd.START_ALIGN)
            Call Schreibe_RMEASAusrichtung(Aligncmd.START_ALIGN, RMEASCSVFeature, VM_CSVFeature.CSVFeature, Aligncmd)

            ' Redraws the first remaining entry so the program display reflects the rewritten
            ' alignment.
            CType(Aligncmd(0), Command).ReDraw()
            OK = True

        Catch ex As Exception
            ShowError(ex.Message, func)
        End Try

        Return OK
    End Function

    ''' <summary>
    ''' Update_Ausrichtung - Eindrehen über Winkel für IJK-Change
    ''' </summary>
    ''' <param name="VWFeature">  </param>
    ''' <param name="UpDateCase"></param>
    Public Sub Update_AlignmentForIJKChange(ByRef VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature, UpDateCase As Common.ProcessINSFile.ProcessINSFile.ENUM_UPDATE_CASE)

        Dim Func = $"{ConstClassName} - {NameOf(Update_AlignmentForIJKChange)}"

        Try
            Dim ChangeManager_VWFeatureInPCD = VWFeature.CM_VWFeatureInPCD
            Dim ChangeManager_AlignCmds = ChangeManager_VWFeatureInPCD.CM_AlignCmds
            Dim ChangeManager_FeatCmds = ChangeManager_VWFeatureInPCD.CM_FeatCmds
            Dim ChangeManager_PPCmds As PCDCommandClass = ChangeManager_VWFeatureInPCD.CM_PPCmds

            Dim ChangeManager_VWFeatureCommands = ChangeManager_VWFeatureInPCD.CM_VWFeatureCommands
            Dim ChangeManager_RotateOffsetAlignCmds = ChangeManager_VWFeatureInPCD.CM_RotateOffset_AlignCmds
            Dim CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = VWFeature.CSVFeature

            ' NextCMD is the first program command after the nominal-shift END_ALIGN. It is
            ' captured before any deletion and later marks the start of the command range that
            ' gets removed.
            Dim END_ALIGN_CMD As Command = ChangeManager_AlignCmds.Aln_NominalShift.END_ALIGN
            Dim Cmds As PCDLRN.Commands = END_ALIGN_CMD.Parent
            Dim Idx As Integer = ChangeManager_PPCmds.IndexOf(END_ALIGN_CMD)
            Dim NextCMD As Command = ChangeManager_PPCmds.Item(Idx + 1)

            ' Deletion happens only when rotate-offset alignments exist; otherwise control goes
            ' straight to writing the new rotation at the end.
            If ChangeManager_RotateOffsetAlignCmds IsNot Nothing AndAlso ChangeManager_RotateOffsetAlignCmds.Count > 0 Then
                Dim FirstAlignCmd As ChangeManager_RotateOffset_AlignCmd = ChangeManager_RotateOffsetAlignCmds.Item(0)

                Dim LastAlignCmd As ChangeManager_RotateOffset_AlignCmd = ChangeManager_RotateOffsetAlignCmds.Item(ChangeManager_RotateOffsetAlignCmds.Count - 1)
                Dim EndAlignmentCmd As ChangeManager_RotateOffset_AlignCmd = Nothing

                ' Picks the last rotate-offset alignment to delete; every entry from the first one
                ' up to it is removed. If none is chosen (Projection_Common, or no match), nothing
                ' is deleted.
                Select Case UpDateCase
                    Case ENUM_UPDATE_CASE.Projection_Common
                        ' Do nothing
                    Case ENUM_UPDATE_CASE.Projection_NICHTCommon
                        ' Keeps only the newest rotate-offset alignment. With three entries, item
                        ' 1 is chosen, so items 0 and 1 are deleted and item 2 survives.
                        If ChangeManager_VWFeatureInPCD.CM_RotateOffset_AlignCmds.Count > 1 Then
                            EndAlignmentCmd = ChangeManager_RotateOffsetAlignCmds.Item(ChangeManager_RotateOffsetAlignCmds.Count - 2)
                        End If
                    Case ENUM_UPDATE_CASE.VWfeature_ÄndernIJK
                        ' For holes on the second row, deletion stops just before the alignment
                        ' whose ID FindLastRotAlgnID returns. An index of -1 (not found) or 0
                        ' (already first) leaves EndAlignmentCmd empty, so nothing is removed.
                        If VerifyIf.IsVWHoleOnSecondRow(CSVFeature.MST.StrategyName) Then
                            Dim SearchCSVGleicheRichtungID As String = ChangeManager_VWFeatureCommands.FindLastRotAlgnID
                            Dim SearchAlignCmd As ChangeManager_RotateOffset_AlignCmd = ChangeManager_RotateOffsetAlignCmds.FindByAlignmentID(SearchCSVGleicheRichtungID)
                            Dim iIdx As Integer = ChangeManager_RotateOffsetAlignCmds.IndexOf(SearchAlignCmd)
                            If iIdx > 0 Then EndAlignmentCmd = ChangeManager_RotateOffsetAlignCmds.Item(iIdx - 1)
                        Else
                            If ChangeManager_VWFeatureInPCD.CM_RotateOffset_AlignCmds.Count > 0 Then
                                EndAlignmentCmd = ChangeManager_RotateOffsetAlignCmds.Item(ChangeManager_RotateOffsetAlignCmds.Count - 1)
                            End If
                        End If
                    ' Unsupported cases return before the final write, so the program is left
                    ' unchanged.
                    Case Else
                        ShowError($"Not yet supported: {UpDateCase.ToString}", $"Module_Methods  - {NameOf(Update_AlignmentForIJKChange)}()")
                        Exit Sub
                End Select

                ' Objekte löschen!!!
                Dim TmpAlignCmdToRemove As New List(Of ChangeManager_RotateOffset_AlignCmd)

                If EndAlignmentCmd IsNot Nothing Then ' Alles löschen bis Slot Vector
                    Dim END_StartAlign_IDX = ChangeManager_PPCmds.IndexOf(EndAlignmentCmd.END_ALIGN)
                    Dim StartIDX As Integer = ChangeManager_RotateOffsetAlignCmds.IndexOf(FirstAlignCmd)
                    Dim EndIDX As Integer = ChangeManager_RotateOffsetAlignCmds.IndexOf(EndAlignmentCmd)

                    ' Each rotate-offset alignment in the range is also removed, by its
                    ' START_ALIGN ID, from the alignment and feature-command change managers. This
                    ' keeps every manager consistent with the program.
                    For iIDx As Integer = StartIDX To EndIDX
                        Dim SearchCmd As ChangeManager_RotateOffset_AlignCmd = ChangeManager_RotateOffsetAlignCmds.Item(iIDx)
                        TmpAlignCmdToRemove.Add(SearchCmd)

                        If ChangeManager_VWFeatureInPCD IsNot Nothing AndAlso ChangeManager_AlignCmds IsNot Nothing Then
                            Dim SearchID As String = SearchCmd.START_ALIGN.ID

                            Dim AlignCMD As ChangeManager_AlignCmd = ChangeManager_AlignCmds.FindByAlignmentID(SearchID)
                            If AlignCMD IsNot Nothing Then
                                ChangeManager_AlignCmds.Remove(AlignCMD)
                            End If

                            AlignCMD = ChangeManager_VWFeatureCommands.FindAlgnCmdByID(SearchID)
                            If AlignCMD IsNot Nothing Then
                                Dim CmdIDX As Integer = ChangeManager_VWFeatureCommands.IndexOf(AlignCMD)
                                ChangeManager_VWFeatureCommands.Remove(AlignCMD)
                            End If
                        End If

                    Next

                    ' Entries are removed from the rotate-offset list only after the index loop,
                    ' so StartIDX and EndIDX stay valid while it runs.
                    For Each AlignCmd As ChangeManager_RotateOffset_AlignCmd In TmpAlignCmdToRemove
                        ChangeManager_RotateOffsetAlignCmds.Remove(AlignCmd)
                    Next

                    ' Deletes the program commands from just after the nominal-shift end through
                    ' the chosen END_ALIGN. This relies on the rotate-offset alignments following
                    ' the nominal shift directly in program order.
                    Cmds.RemoveCommandRange(NextCMD, EndAlignmentCmd.END_ALIGN)
                End If

            End If

            ' Runs for every case that did not exit, including the case where nothing was deleted.
            Call Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_Two(VWFeature)

        Catch ex As Exception
            ShowError(ex.Message, Func)
        End Try

    End Sub

    ''' <summary>
    ''' Update AutoFeature
    ''' </summary>
    ''' <param name="VM_CSVFeature"></param>
    Private Sub Update_AutoFeature(VM_CSVFeature As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature)
        Dim Func = $"{ConstClassName} - {NameOf(Update_AutoFeature)}"
        Try
            Dim CSVLevelAxisType As ENUM_AXIS_TYPE = VM_CSVFeature.CSVFeature.Get_FeaturePCDLevelAxis
            Dim IJK_10würfelIn_Vector3 As New Vektor3
            Dim IJK_10würfelOut_Vector3 As New Vektor3

            ' Auto AlignCmd
            Select Case CSVLevelAxisType
                ' Turns the feature's level axis into a unit IJK vector, for example MINUSY
                ' becomes (0,-1,0). An axis not listed leaves the vector as newly constructed.
                Case ENUM_AXIS_TYPE.PLUSZ : IJK_10würfelIn_Vector3.IJK(0, 0, 1)
                Case ENUM_AXIS_TYPE.PLUSX : IJK_10würfelIn_Vector3.IJK(1, 0, 0)
                Case ENUM_AXIS_TYPE.PLUSY : IJK_10würfelIn_Vector3.IJK(0, 1, 0)
                Case ENUM_AXIS_TYPE.MINUSZ : IJK_10würfelIn_Vector3.IJK(0, 0, -1)
                Case ENUM_AXIS_TYPE.MINUSX : IJK_10würfelIn_Vector3.IJK(-1, 0, 0)
                Case ENUM_AXIS_TYPE.MINUSY : IJK_10würfelIn_Vector3.IJK(0, -1, 0)
            End Select

            Dim NewFeatCmd As FeatCmd = VM_CSVFeature.VWFeature.PCDAutoFeatCmd
            ' Moves the insertion point after the feature's own command so any commands created
            ' during the update land right behind it.
            NewFeatCmd.Parent.Parent.InsertionPointAfter(NewFeatCmd.Parent)
            ' The current IJK-values toggle is saved so it can be restored later. It is then set
            ' to 3 while the vectors are written.
            Dim TypeOfConstructionState = NewFeatCmd.Parent.GetToggleValue(ENUM_FIELD_TYPES.CONSTRUCTION_VEC_IJK_VALUES, 1)
            NewFeatCmd.Parent.SetToggleString(3, ENUM_FIELD_TYPES.CONSTRUCTION_VEC_IJK_VALUES)
            NewFeatCmd.Parent.ReDraw()

            ' The auxiliary X coordinate is written as the origin, while the level-axis vector
            ' goes into both the construction and the auxiliary datasets.
            i_Update_TheoXYZ.X = 0
            i_Update_TheoXYZ.Y = 0
            i_Update_TheoXYZ.Z = 0
            i_Update_Vector = New ClsPCDPointDataWrapper(IJK_10würfelIn_Vector3.ToPCDPointData)
            NewFeatCmd.PutData(i_Update_Vector, ENUM_FDATA_TYPES.VECTOR, ENUM_FDATA_DATASETS.DATASETCONSTRUCT, ENUM_FDATA_COORDSYS.WORKPART)
            NewFeatCmd.PutData(i_Update_Vector, ENUM_FDATA_TYPES.VECTOR, ENUM_FDATA_DATASETS.DATASETAUXILIARY, ENUM_FDATA_COORDSYS.WORKPART)
            NewFeatCmd.PutData(i_Update_TheoXYZ, ENUM_FDATA_TYPES.X_COORDINATE, ENUM_FDATA_DATASETS.DATASETAUXILIARY, ENUM_FDATA_COORDSYS.WORKPART)
            NewFeatCmd.Parent.ReDraw()

            ' The thickness shift applies only when the feature is marked for flipping and exactly
            ' one thickness alignment exists. For example, with PLUSZ and a ThicknessOffset of 2,
            ' the target becomes (0,0,2) and the toggle switches to 2.
            If VM_CSVFeature.IsMarkedForFlipVector AndAlso VM_CSVFeature.VWFeature.ChangeManager_ThicknessAlignmentCommand.Count = 1 Then
                IJK_10würfelOut_Vector3 = IJK_10würfelIn_Vector3 * VM_CSVFeature.CSVFeature.ThicknessOffset
                NewFeatCmd.Parent.SetToggleString(2, ENUM_FIELD_TYPES.CONSTRUCTION_VEC_IJK_VALUES)
                NewFeatCmd.Thickness = VM_CSVFeature.CSVFeature.ThicknessOffset
            End If

            NewFeatCmd.Parent.ReDraw()

            ' Without the flip branch, IJK_10würfelOut_Vector3 is still the freshly constructed
            ' vector, and that value is written as the construction X coordinate.
            i_Update_TargXYZ = New ClsPCDPointDataWrapper(IJK_10würfelOut_Vector3.ToPCDPointData)
            NewFeatCmd.PutData(i_Update_TargXYZ, ENUM_FDATA_TYPES.X_COORDINATE, ENUM_FDATA_DATASETS.DATASETCONSTRUCT, ENUM_FDATA_COORDSYS.WORKPART)
            NewFeatCmd.Parent.ReDraw()

            ' The saved toggle is restored only when there is no thickness alignment. With one or
            ' more, the toggle keeps the value set above (3, or 2 after a flip).
            If VM_CSVFeature.VWFeature.ChangeManager_ThicknessAlignmentCommand.Count = 0 Then
                NewFeatCmd.Parent.SetToggleString(TypeOfConstructionState, ENUM_FIELD_TYPES.CONSTRUCTION_VEC_IJK_VALUES)
                NewFeatCmd.Parent.ReDraw()
            End If

            VM_CSVFeature.VWFeature.PCDCmd.ReDraw()

        Catch ex As Exception
            ShowError(ex.Message, Func)
        End Try

    End Sub

    Private Sub Update_CONST_OFFSET_POINT(cmd As PCDLRN.Command, VM_CSVFeature As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature)

        Dim Func = $"{ConstClassName} - {NameOf(Update_CONST_OFFSET_POINT)}"
        Try
            Dim CSVLevelAxisType = VM_CSVFeature.CSVFeature.Get_FeaturePCDLevelAxis()
            Dim Moving_Level_IJK_Vektor As New Vektor3

            ' Zeroing first means an unflipped feature writes a zero offset, not a value left over
            ' from an earlier call.
            i_Update_Offset.X = 0
            i_Update_Offset.Y = 0
            i_Update_Offset.Z = 0

            ' Each axis type sets its direction here.
            Select Case CSVLevelAxisType
                Case ENUM_AXIS_TYPE.PLUSZ : Moving_Level_IJK_Vektor.IJK(0, 0, 1)
                Case ENUM_AXIS_TYPE.PLUSX : Moving_Level_IJK_Vektor.IJK(1, 0, 0)
                Case ENUM_AXIS_TYPE.PLUSY : Moving_Level_IJK_Vektor.IJK(0, 1, 0)
                Case ENUM_AXIS_TYPE.MINUSZ : Moving_Level_IJK_Vektor.IJK(0, 0, -1)
                Case ENUM_AXIS_TYPE.MINUSX : Moving_Level_IJK_Vektor.IJK(-1, 0, 0)
                Case ENUM_AXIS_TYPE.MINUSY : Moving_Level_IJK_Vektor.IJK(0, -1, 0)
            End Select

            ' The offset points against the level axis and is scaled by Thick. For example, with
            ' MINUSX and a Thick of 1.5, -(-1,0,0)*1.5 gives (1.5,0,0).
            If VM_CSVFeature.CSVFeature.IsMarkedForFlipVector Then
                i_Update_Offset = (-Moving_Level_IJK_Vektor * VM_CSVFeature.Thick).ToPCDPointData
            End If
            cmd.FeatureCommand.PutData(i_Update_Offset, ENUM_FDATA_TYPES.X_COORDINATE, ENUM_FDATA_DATASETS.DATASETCONSTRUCT, ENUM_FDATA_COORDSYS.WORKPART)

            ' The construction pierce point, if the feature has one, gets the same direction flag
            ' and is re-evaluated before the offset command. The offset point therefore recomputes
            ' with it already updated.
            If VM_CSVFeature.VWFeature.PCDConstPiercePoint IsNot Nothing Then
                Dim ConstPierceCMD As FeatCmd = VM_CSVFeature.VWFeature.PCDConstPiercePoint
                ConstPierceCMD.Parent.SetToggleString(1, ENUM_FIELD_TYPES.PP_CPP_FLAG_1_DIR, 0)
                ConstPierceCMD.Evaluate(EVALUATION_TYPES.MEASURE_AND_GEOM_RECALC)

                ConstPierceCMD.Parent.Compute()
                ConstPierceCMD.Parent.ReDraw()
            End If

            ' Sets the direction flag on the offset command, then evaluates, computes and redraws
            ' it so the new offset takes effect in the program.
            cmd.SetToggleString(1, ENUM_FIELD_TYPES.PP_CPP_FLAG_1_DIR, 0)
            cmd.FeatureCommand.Evaluate(EVALUATION_TYPES.MEASURE_AND_GEOM_RECALC)
            cmd.Compute()
            cmd.ReDraw()
        Catch ex As Exception
            ShowError(ex.Message, Func)
        End Try

    End Sub


End Class
