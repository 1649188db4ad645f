' Edits part-program commands through the PCDLRN automation objects when values from the CSV
' feature data change. It adds missing axis lines to a location dimension, renames dimension IDs,
' and rewrites the nominal, report and slot vectors of features. Add_DimensionAxis asks
' Get_CommandToInsert for the line after which a new axis goes, so axis lines stay in the order X,
' Y, Z, T, RT, D, L, and it copies that line's arm through Get_ArmAssignmentFromCommand. Every
' function reports exceptions through the dialog service instead of rethrowing them. Option
' Compare Text makes the string Select Case tests on axis names and measurement strategies ignore
' case.
Option Compare Text

Imports System.Text.RegularExpressions
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports PCDLRN
Imports Common.PCDWrapper
Imports Common.CommonEnumerations
Imports Common
Imports Common.WriteToPCD
Imports Common.CADAccessLib

Partial Public Class ClsUpdate


    ''' <summary>
    ''' Adds one axis line (X, Y, Z, RT, D or L) with the given nominal and tolerances to an
    ''' existing location dimension, and records the new DimensionCmd in the matching
    ''' DIMENSION_*_LOCATION property of DimensionCommand.
    ''' </summary>
    Private Function Add_DimensionAxis(ByRef DimensionCommand As ProcessINSFile.ChangeManager_LocationDimensionCommand,
                                       sAxis As String, Tol_Item As ProcessINSFile.CSV_TOL) As Boolean
        Add_DimensionAxis = False
        Dim strConstName As String = String.Format("{0} - {1}", ConstClassName, "Add_DimensionAxis")
        Try
            ' The result becomes True as soon as the Try is entered. It therefore stays True when
            ' sAxis matches no case or when no anchor line is found. Only a missing start location
            ' or an exception returns False.
            Add_DimensionAxis = True
            Dim oVMDimCmd As PCDLRN.Command = Nothing
            ' The start location's Parent is the dimension command. That command's own Parent is
            ' the command collection that receives the new line.
            If DimensionCommand.DIMENSION_START_LOCATION IsNot Nothing Then
                oVMDimCmd = DimensionCommand.DIMENSION_START_LOCATION.Parent
            End If
            Dim objParentCommands As PCDLRN.Commands = Nothing
            If oVMDimCmd Is Nothing Then
                Add_DimensionAxis = False
                Exit Function
            Else
                objParentCommands = oVMDimCmd.Parent
            End If
            ' sAxisArr lists, nearest first, the axes that must come before the new one.
            ' Get_CommandToInsert returns the line of the first of them that already exists.
            Dim sAxisArr(-1) As String
            Select Case sAxis
                Case "X"
                    ' For X the list is empty, so the new line always goes straight after the
                    ' start location.
                    ReDim sAxisArr(-1)
                    oVMDimCmd = Get_CommandToInsert(sAxisArr, DimensionCommand)
                    If oVMDimCmd IsNot Nothing Then
                        ' The insertion point must be set before Add so the new command lands
                        ' right after the anchor. The arm assignment is read from the anchor
                        ' before oVMDimCmd is overwritten with the new command.
                        objParentCommands.InsertionPointAfter(oVMDimCmd)
                        Dim eArmAssignment As ENUM_ARMASSIGNMENT = Get_ArmAssignmentFromCommand(oVMDimCmd)
                        oVMDimCmd = objParentCommands.Add(1002, True)
                        WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(oVMDimCmd, eArmAssignment, False)
                        Dim oPCDDimCmd As DimensionCmd = oVMDimCmd.DimensionCommand
                        With oPCDDimCmd
                            .NOMINAL = Tol_Item.Nominal
                            .Plus = Tol_Item.Upper
                            ' Lower is negated before it is written to Minus, so a Lower of -0.2
                            ' becomes a Minus of 0.2.
                            .Minus = -Tol_Item.Lower
                        End With
                        oVMDimCmd.ReDraw()
                        ' Storing the new line here lets a later call for a following axis find it
                        ' as its anchor.
                        DimensionCommand.DIMENSION_X_LOCATION = oPCDDimCmd
                    End If

                Case "Y"
                    ReDim sAxisArr(0)
                    sAxisArr(0) = "X"
                    oVMDimCmd = Get_CommandToInsert(sAxisArr, DimensionCommand)
                    If oVMDimCmd IsNot Nothing Then
                        objParentCommands.InsertionPointAfter(oVMDimCmd)
                        Dim eArmAssignment As ENUM_ARMASSIGNMENT = Get_ArmAssignmentFromCommand(oVMDimCmd)
                        oVMDimCmd = objParentCommands.Add(1003, True)
                        WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(oVMDimCmd, eArmAssignment, False)
                        Dim oPCDDimCmd As DimensionCmd = oVMDimCmd.DimensionCommand
                        With oPCDDimCmd
                            .NOMINAL = Tol_Item.Nominal
                            .Plus = Tol_Item.Upper
                            .Minus = -Tol_Item.Lower
                        End With
                        oVMDimCmd.ReDraw()
                        DimensionCommand.DIMENSION_Y_LOCATION = oPCDDimCmd
                    End If

                Case "Z"
                    ' Example: adding Z when X exists but Y does not. Y is checked and found
                    ' missing, then X is found, so the Z line goes right after the X line.
                    sAxisArr = {"Y", "X"}
                    oVMDimCmd = Get_CommandToInsert(sAxisArr, DimensionCommand)
                    If oVMDimCmd IsNot Nothing Then
                        objParentCommands.InsertionPointAfter(oVMDimCmd)
                        Dim eArmAssignment As ENUM_ARMASSIGNMENT = Get_ArmAssignmentFromCommand(oVMDimCmd)
                        oVMDimCmd = objParentCommands.Add(1004, True)
                        WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(oVMDimCmd, eArmAssignment, False)
                        Dim oPCDDimCmd As DimensionCmd = oVMDimCmd.DimensionCommand
                        With oPCDDimCmd
                            .NOMINAL = Tol_Item.Nominal
                            .Plus = Tol_Item.Upper
                            .Minus = -Tol_Item.Lower
                        End With
                        oVMDimCmd.ReDraw()
                        DimensionCommand.DIMENSION_Z_LOCATION = oPCDDimCmd
                    End If

                Case "RT"
                    ' T is searched as an anchor even though this function never adds a T line
                    ' itself.
                    sAxisArr = {"T", "Z", "Y", "X"}
                    oVMDimCmd = Get_CommandToInsert(sAxisArr, DimensionCommand)
                    If oVMDimCmd IsNot Nothing Then
                        objParentCommands.InsertionPointAfter(oVMDimCmd)
                        Dim eArmAssignment As ENUM_ARMASSIGNMENT = Get_ArmAssignmentFromCommand(oVMDimCmd)
                        oVMDimCmd = objParentCommands.Add(1014, True)
                        WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(oVMDimCmd, eArmAssignment, False)
                        Dim oPCDDimCmd As DimensionCmd = oVMDimCmd.DimensionCommand
                        With oPCDDimCmd
                            .NOMINAL = Tol_Item.Nominal
                            .Plus = Tol_Item.Upper
                            .Minus = -Tol_Item.Lower
                        End With
                        oVMDimCmd.ReDraw()
                        DimensionCommand.DIMENSION_RT_LOCATION = oPCDDimCmd
                    End If

                Case "D"
                    ' Unlike X, Y, Z and RT, the D and L lines get no arm assignment copied from
                    ' their anchor.
                    sAxisArr = {"RT", "T", "Z", "Y", "X"}
                    oVMDimCmd = Get_CommandToInsert(sAxisArr, DimensionCommand)
                    If oVMDimCmd IsNot Nothing Then
                        objParentCommands.InsertionPointAfter(oVMDimCmd)
                        oVMDimCmd = objParentCommands.Add(1005, True)
                        Dim oPCDDimCmd As DimensionCmd = oVMDimCmd.DimensionCommand
                        With oPCDDimCmd
                            .NOMINAL = Tol_Item.Nominal
                            .Plus = Tol_Item.Upper
                            .Minus = -Tol_Item.Lower
                        End With
                        oVMDimCmd.ReDraw()
                        DimensionCommand.DIMENSION_D_LOCATION = oPCDDimCmd
                    End If

                Case "L"
                    sAxisArr = {"D", "RT", "T", "Z", "Y", "X"}
                    oVMDimCmd = Get_CommandToInsert(sAxisArr, DimensionCommand)
                    If oVMDimCmd IsNot Nothing Then
                        objParentCommands.InsertionPointAfter(oVMDimCmd)
                        oVMDimCmd = objParentCommands.Add(1012, True)
                        Dim oPCDDimCmd As DimensionCmd = oVMDimCmd.DimensionCommand
                        With oPCDDimCmd
                            .NOMINAL = Tol_Item.Nominal
                            .Plus = Tol_Item.Upper
                            .Minus = -Tol_Item.Lower
                        End With
                        oVMDimCmd.ReDraw()
                        DimensionCommand.DIMENSION_L_LOCATION = oPCDDimCmd
                    End If
            End Select
        Catch ex As Exception
            ' On failure the error is shown and False is returned. Lines added before the
            ' exception stay in the program.
            Add_DimensionAxis = False
            PresenterServices.DialogService.ShowError(ex.Message, strConstName)
        End Try
    End Function

    ''' <summary>
    ''' Walks sAxisArr in the given order and returns the parent command of the first axis line that
    ''' is already present. When none is present, it returns the start location's parent.
    ''' </summary>
    Private Function Get_CommandToInsert(sAxisArr() As String,
                                         DimensionCommand As ProcessINSFile.ChangeManager_LocationDimensionCommand) As PCDLRN.Command
        Get_CommandToInsert = Nothing
        Try
            For Each sAxis As String In sAxisArr
                Select Case sAxis
                    Case "L"
                        If DimensionCommand.DIMENSION_L_LOCATION IsNot Nothing Then
                            Get_CommandToInsert = DimensionCommand.DIMENSION_L_LOCATION.Parent
                            Exit Function
                        End If
                    Case "D"
                        If DimensionCommand.DIMENSION_D_LOCATION IsNot Nothing Then
                            Get_CommandToInsert = DimensionCommand.DIMENSION_D_LOCATION.Parent
                            Exit Function
                        End If
                    Case "RT"
                        If DimensionCommand.DIMENSION_RT_LOCATION IsNot Nothing Then
                            Get_CommandToInsert = DimensionCommand.DIMENSION_RT_LOCATION.Parent
                            Exit Function
                        End If
                    Case "T"
                        If DimensionCommand.DIMENSION_T_LOCATION IsNot Nothing Then
                            Get_CommandToInsert = DimensionCommand.DIMENSION_T_LOCATION.Parent
                            Exit Function
                        End If
                    Case "Z"
                        If DimensionCommand.DIMENSION_Z_LOCATION IsNot Nothing Then
                            Get_CommandToInsert = DimensionCommand.DIMENSION_Z_LOCATION.Parent
                            Exit Function
                        End If
                    Case "Y"
                        If DimensionCommand.DIMENSION_Y_LOCATION IsNot Nothing Then
                            Get_CommandToInsert = DimensionCommand.DIMENSION_Y_LOCATION.Parent
                            Exit Function
                        End If
                    Case "X"
                        If DimensionCommand.DIMENSION_X_LOCATION IsNot Nothing Then
                            Get_CommandToInsert = DimensionCommand.DIMENSION_X_LOCATION.Parent
                            Exit Function
                        End If
                End Select
            Next
            ' This fallback needs DIMENSION_START_LOCATION to be set. Otherwise the exception is
            ' caught and Nothing is returned, because the function was initialised to Nothing.
            Get_CommandToInsert = DimensionCommand.DIMENSION_START_LOCATION.Parent
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, "Module_Update - Get_CommandToInsert()")
        End Try
    End Function

    ''' <summary>
    ''' Tests MasterArm, then SetSlaveArm, then BothArms, and returns the first that is True. If
    ''' none is True, or the command throws, the result stays ENUM_ARMASSIGNMENT.Error.
    ''' </summary>
    Private Function Get_ArmAssignmentFromCommand(cmd As PCDLRN.Command) As ProcessINSFile.ENUM_ARMASSIGNMENT
        Get_ArmAssignmentFromCommand = ENUM_ARMASSIGNMENT.Error
        Try
            If cmd.MasterArm = True Then
                Get_ArmAssignmentFromCommand = ENUM_ARMASSIGNMENT.MASTER
                Exit Function
            End If
            If cmd.SetSlaveArm = True Then
                Get_ArmAssignmentFromCommand = ENUM_ARMASSIGNMENT.SLAVE
                Exit Function
            End If
            If cmd.BothArms = True Then
                Get_ArmAssignmentFromCommand = ENUM_ARMASSIGNMENT.BOTH
                Exit Function
            End If
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, "Module_Update - Get_ArmAssignmentFromCommand()")
        End Try
    End Function

    ''' <summary>
    ''' Renames dimension IDs only for the LANROMEX company setting and only when the feature's
    ''' dimension ID was changed. Otherwise it returns False without touching the program.
    ''' </summary>
    Private Function Update_DimensionIDLanromex(VM_CSVFeature As ViewModel.ViewModel_CSVFeature) As Boolean
        Update_DimensionIDLanromex = False
        Dim strConstName As String = String.Format("{0} - {1}", ConstClassName, "Update_DimensionIDLanromex")
        Try
            Dim m_VWFeature As ProcessINSFile.ClsVWFeature = VM_CSVFeature.VWFeature
            Dim m_VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures = VM_CSVFeature.VM_CSVFeatures
            ' The company setting comes from the settings view that belongs to the feature's
            ' parent collection.
            Dim eFirma As CommonEnumerations.ENUM_COMPANIES = m_VM_CSVFeatures.VM_CSVSettingsCoreView.Firma

            If eFirma <> ENUM_COMPANIES.LANROMEX Then
                Update_DimensionIDLanromex = False
                Exit Function
            End If
            If Not VM_CSVFeature.IsChangeOn_DimensionID Then
                Update_DimensionIDLanromex = False
                Exit Function
            End If
            With m_VWFeature
                With CType(.CM_VWFeatureInPCD, ProcessINSFile.ChangeManager_VWFeatureInPCD)
                    Dim cm_VWFeatureCommands As ProcessINSFile.ChangeManager_VWFeatureCommands = .CM_VWFeatureCommands
                    Dim cm_DimCmds As ProcessINSFile.ChangeManager_DimCmds = .CM_DimCmds
                    Dim sID As String = String.Empty
                    ' Each dimension in the change manager's dimension list is checked on its own.
                    ' Dimensions outside the active part program are skipped.
                    For Each cm_DimCmd As ProcessINSFile.ChangeManager_DimCmd In cm_DimCmds
                        Dim sDimID As String = CType(cm_DimCmd.PCDCmd, PCDLRN.Command).ID
                        ' Only dimensions in the active part program whose ID matches
                        ' regexLanromexID are renamed; all others keep their ID.
                        If ClsVerify.IsPCDCommandInActivePP(cm_DimCmd(0), m_VM_CSVFeatures.VM_PCD.PCD.ActivePartProgram) AndAlso regexLanromexID.Match(sDimID).Success Then
                            ' Keeps the first five characters of the current ID and appends the
                            ' feature ID. For example, "ABCDE_01" with feature ID "P12" becomes
                            ' "ABCDEP12".
                            Dim sID1 As String = sDimID.Substring(0, 5)
                            CType(cm_DimCmd.PCDCmd, PCDLRN.Command).ID = String.Concat(sID1, VM_CSVFeature.ID)
                        End If
                    Next
                End With
            End With
            ' True is returned once the loop finishes, even if no dimension matched and nothing
            ' was renamed.
            Update_DimensionIDLanromex = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, strConstName)
        End Try
    End Function

#Region "IJK changed"
    ''' <summary>
    ''' Applies a changed I/J/K vector to a feature. It reads the new theoretical and report vectors
    ''' from the class fields i_Update_TheoIJK and i_Update_RprtIJK, which must be filled before the
    ''' call. On success it clears the I, J and K change flags.
    ''' </summary>
    Private Function Update_IJK(ByRef VM_CSVFeature As ViewModel.ViewModel_CSVFeature, cmdFeature As PCDLRN.Command, sMessStrategy As String) As Boolean

        Update_IJK = False
        Dim strConstName As String = String.Format("{0} - {1}", ConstClassName, "Update_IJK")
        Try

            Dim VWFeature As ProcessINSFile.ClsVWFeature = VM_CSVFeature.VWFeature
            Dim parent_Cmds As PCDLRN.Commands = CType(cmdFeature.Parent, PCDLRN.Commands)

            ' For the three feature-option update cases, the CSV item is attached to the feature
            ' only when it really is a ClsCSVFeature. The alignment update then runs only if
            ' change-manager support for alignments is enabled in the settings.
            Select Case VM_CSVFeature.VM_FeatOrOPR.UpdateCase
                Case ProcessINSFile.ENUM_UPDATE_CASE.FEAT_FEATURE_OPTIONS_CONSTRUCTED, ProcessINSFile.ENUM_UPDATE_CASE.FEAT_FEATURE_OPTIONS_NO_FEATURE_TYPE_CHANGE, ProcessINSFile.ENUM_UPDATE_CASE.FEAT_FEATURE_OPTIONS_PCDNOMINAL_CONSTRUCTED_ONLY
                    Dim _feat As ProcessINSFile.ClsCSVFeature = TryCast(VM_CSVFeature.VM_FeatOrOPR.ICSVFeatureItem, ProcessINSFile.ClsCSVFeature)
                    If _feat IsNot Nothing Then
                        VWFeature.CSVFeature = _feat
                        Dim updateCase As ProcessINSFile.ENUM_UPDATE_CASE = VM_CSVFeature.VM_FeatOrOPR.UpdateCase
                        If VM_CSVFeature.VM_CSVFeatures.VM_CSVSettings.IsChangemanagerSupportEnabledFor_Alignments Then
                            Update_AlignmentForIJKChange(VWFeature, updateCase)
                        End If
                    End If

            End Select

            ' For command type 508 no vectors are written. The command is only re-evaluated for
            ' reporting and redrawn, with the insertion point set after it first.
            If cmdFeature.Type = 508 Then
                parent_Cmds.InsertionPointAfter(cmdFeature)
                CType(cmdFeature.FeatureCommand, PCDLRN.FeatCmd).Evaluate(PCDLRN.EVALUATION_TYPES.EVALUATE_REPORT_COMMAND)
                cmdFeature.ReDraw()
            Else
                ' The theoretical vector is written as the actual-type vector for both the nominal
                ' and the actual data sets.
                VWFeature.PCDFeatCmd.PutVector(FVECTOR_TYPES.FVECTOR_ACTUAL, FDATA_DATASET.FDATA_NOMINAL, i_Update_TheoIJK.I, i_Update_TheoIJK.J, i_Update_TheoIJK.K)
                VWFeature.PCDFeatCmd.PutVector(FVECTOR_TYPES.FVECTOR_ACTUAL, FDATA_DATASET.FDATA_ACTUAL, i_Update_TheoIJK.I, i_Update_TheoIJK.J, i_Update_TheoIJK.K)
                Select Case CType(VWFeature.PCDFeatCmd.Parent, PCDLRN.Command).Type
                    ' When the feature's parent command has type 511, the same vector also goes
                    ' into the FDATA_ADJUST_AA data set, and the constructed offset point is
                    ' updated for the feature.
                    Case 511
                        VWFeature.PCDFeatCmd.PutVector(FVECTOR_TYPES.FVECTOR_ACTUAL, FDATA_DATASET.FDATA_ADJUST_AA, i_Update_TheoIJK.I, i_Update_TheoIJK.J, i_Update_TheoIJK.K)
                        Update_CONST_OFFSET_POINT(VWFeature.PCDFeatCmd.Parent, VM_CSVFeature)
                End Select

                ' The report vector is written both as vector data and as text into fields 121 to
                ' 123 of the wrapper command, which is then redrawn.
                VWFeature.PCDFeatCmd.PutVector(FVECTOR_TYPES.FVECTOR_REPORT, FDATA_DATASET.FDATA_NOMINAL, i_Update_RprtIJK.I, i_Update_RprtIJK.J, i_Update_RprtIJK.K)
                ' F6 formats with six decimals using the current culture, so 0.7071067 becomes
                ' "0.707107".
                VWFeature.WPCDCmd.PutText(i_Update_RprtIJK.I.ToString("F6"), 121, 0)
                VWFeature.WPCDCmd.PutText(i_Update_RprtIJK.J.ToString("F6"), 122, 0)
                VWFeature.WPCDCmd.PutText(i_Update_RprtIJK.K.ToString("F6"), 123, 0)
                VWFeature.WPCDCmd.ReDraw()
                Select Case sMessStrategy
                    Case "TELRILIN_DG", "TELRILIN_EG", "TELRILIN_IG"
                End Select
            End If
            ' The flags are cleared only after every write succeeded. If an exception occurs they
            ' stay set and False is returned.
            VM_CSVFeature.IsChangeOn_I = False
            VM_CSVFeature.IsChangeOn_J = False
            VM_CSVFeature.IsChangeOn_K = False
            Update_IJK = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, strConstName)
        End Try
    End Function

    ''' <summary>
    ''' Applies a changed I1/J1/K1 slot vector to the feature. It does nothing, and returns True,
    ''' for Fides features or when none of the three values changed.
    ''' </summary>
    Private Function Update_IJK_1(VM_CSVFeature As ViewModel.ViewModel_CSVFeature, ByRef VWFeature As ProcessINSFile.ClsVWFeature) As Boolean
        Update_IJK_1 = False
        Dim strConstName As String = String.Format("{0} - {1}", ConstClassName, "Update_IJK_1")
        Try
            If VWFeature.IsFidesFeature Then
                Update_IJK_1 = True
                Exit Function
            End If
            ' The measurement strategy name is read before the change check because only the
            ' TELRILIN_EG branch below uses it.
            Dim sMessStrategy As String = VM_CSVFeature.CSVFeature.GetMessStrategyNameFromCSVFeatureOrOPR()
            If VM_CSVFeature.IsChangeOn_I1 OrElse VM_CSVFeature.IsChangeOn_J1 OrElse VM_CSVFeature.IsChangeOn_K1 Then
                ' THEO_SLOT_VECTOR is a class-level object that is loaded here with the new
                ' values. The rest of this method reads it from there.
                Me.THEO_SLOT_VECTOR.IJK(VM_CSVFeature.I1, VM_CSVFeature.J1, VM_CSVFeature.K1)
                Select Case VWFeature.UpdateCase
                    Case ProcessINSFile.ENUM_UPDATE_CASE.SLOT_WITH_TRANSFER_VECTOR_FROM_SLOT_CANONICAL, ProcessINSFile.ENUM_UPDATE_CASE.SLOT_WITH_TRANSFER_VECTOR_FROM_SLOT_FEAT_AXIS
                        ' For the slot transfer-vector cases the components are written as plain
                        ' ToString text into the X, Y and Z vector fields, without a fixed number
                        ' of decimals.
                        CType(VWFeature.PCDCmd, PCDLRN.Command).PutText(Me.THEO_SLOT_VECTOR.I.ToString(), PCDLRN.ENUM_FIELD_TYPES.FIELD_X_VECTOR, 0)
                        CType(VWFeature.PCDCmd, PCDLRN.Command).PutText(Me.THEO_SLOT_VECTOR.J.ToString(), PCDLRN.ENUM_FIELD_TYPES.FIELD_Y_VECTOR, 0)
                        CType(VWFeature.PCDCmd, PCDLRN.Command).PutText(Me.THEO_SLOT_VECTOR.K.ToString(), PCDLRN.ENUM_FIELD_TYPES.FIELD_Z_VECTOR, 0)
                        Select Case CType(VWFeature.PCDCmd, PCDLRN.Command).Type
                            ' Command types 276 and 604 also receive the slot vector as data in
                            ' part coordinates, tied to the ID of the current alignment. The
                            ' insertion point is set after the command before CurrentAlignment is
                            ' read.
                            Case 276, 604
                                CType(CType(VWFeature.PCDCmd, PCDLRN.Command).Parent, PCDLRN.Commands).InsertionPointAfter(VWFeature.PCDCmd)
                                CType(VWFeature.PCDCmd, PCDLRN.Command).FeatureCommand.PutData(Me.THEO_SLOT_VECTOR, PCDLRN.FDATA_TYPES.FDATA_THEO_SLOT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_NOMINAL, PCDLRN.FDATA_COORDSYS.CSER_PART, CType(CType(VWFeature.PCDCmd, PCDLRN.Command).Parent, PCDLRN.Commands).CurrentAlignment.ID, 0)
                        End Select
                    Case Else
                        Select Case sMessStrategy
                            ' For TELRILIN_EG, the ID held in the command's ID field (index 1)
                            ' names another command in the same collection. The slot vector is
                            ' written to that command if it exists.
                            Case "TELRILIN_EG"
                                Dim Parent_CmdCol As PCDLRN.Commands = CType(VWFeature.PCDCmd, PCDLRN.Command).Parent
                                Dim oAlignID As String = CType(VWFeature.PCDCmd, PCDLRN.Command).GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_ID, 1)
                                Dim oVMAlign As PCDLRN.Command = Parent_CmdCol.Item(oAlignID)
                                If oVMAlign IsNot Nothing Then
                                    Parent_CmdCol.InsertionPointAfter(oVMAlign)
                                    ' The vector is transformed forward through the current
                                    ' alignment's CAD-to-part matrix before it is stored as the
                                    ' CAD slot vector.
                                    Parent_CmdCol.CurrentAlignment.AlignmentCommand.CadToPartMatrix.TransformDataForward(Me.THEO_SLOT_VECTOR, 1, 0)
                                    CType(oVMAlign, PCDLRN.Command).FeatureCommand.PutData(Me.THEO_SLOT_VECTOR, PCDLRN.FDATA_TYPES.FDATA_THEO_CAD_SLOT_VECTOR, PCDLRN.FDATA_DATASET.FDATA_NOMINAL, 13, "", 0)
                                End If
                        End Select
                        ' Every other update case ends by evaluating all commands of the feature
                        ' and redrawing its parent command, whether or not the strategy branch
                        ' above ran.
                        VWFeature.PCDFeatCmd.Evaluate(PCDLRN.EVALUATION_TYPES.EVALUATE_ALL_COMMANDS)
                        CType(VWFeature.PCDFeatCmd.Parent, PCDLRN.Command).ReDraw()
                End Select
            End If
            Update_IJK_1 = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, strConstName)
        End Try
    End Function
#End Region


End Class
