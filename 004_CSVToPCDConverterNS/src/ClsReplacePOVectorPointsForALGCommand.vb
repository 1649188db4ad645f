' Replaces the vector points that stand in for alignment features in an open part program with
' fully written features or OPR groups, then rebuilds the dimension output around the 3-2-1
' alignment. Replace_ThePOFeaturesAsync runs on the calling thread: it gathers the view models,
' imports the IPD file, marks only the alignment features for writing and checks them. It then
' hands off to DoWork_ReplacePOPoints on a worker thread. The two methods share state through
' instance fields: the PCDLRN application, part program and command objects, the ordered feature
' list, the operation and the label presenter. Progress travels back to the status bar through an
' IProgress callback, and a cancellation token is checked once per feature.
Imports CSVConverter.Viewmodel
Imports CSVConverter.Viewmodel.Base
Imports CSVToPCDConverter_NS.CommandView
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.CommonEnumerations
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports PCDLRN

Public Class ClsReplacePOVectorPointsForALGCommand
    Private Const ConstClassName As String = NameOf(ClsReplacePOVectorPointsForALGCommand)
    ''' <summary>
    ''' Shared by every instance and replaceable through SetDialogService; errors from the
    ''' constructor and both public paths are shown through it instead of being thrown.
    ''' </summary>
    Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
    ''' <summary>
    ''' Shared by every instance and replaceable through SetLocalizationService; it supplies the
    ''' status bar and warning texts.
    ''' </summary>
    Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private ReadOnly SchreibeOPRFeature As ClsSchreibeOPR
    Private ReadOnly SchreibeCSVFeature As ClsSchreibeCSVFeature
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands
    ''' <summary>
    ''' A new source is created for each run in Replace_ThePOFeaturesAsync, and its token is passed
    ''' to the worker.
    ''' </summary>
    Private i_CTS As Threading.CancellationTokenSource
    ''' <summary>
    ''' These PCDLRN objects are handed to InitializePCD before they are used, and all later steps
    ''' read them through these fields.
    ''' </summary>
    Private i_PCD As PCDLRN.Application = Nothing
    Private i_Pp As PartProgram = Nothing
    Private i_Cmds As Commands = Nothing
    ''' <summary>
    ''' Acts as the moving cursor of the run: most steps reposition it, write at it, and leave it
    ''' for the next step.
    ''' </summary>
    Private i_Cmd As Command = Nothing
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder
    Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Private i_IsNebenRPS As Boolean
    Private i_Operation As ENUM_OPERATION
    ''' <summary>
    ''' Built in Replace_ThePOFeaturesAsync in part-program order of each feature's PO vector point,
    ''' and then read by the worker thread.
    ''' </summary>
    Private orderedAlignmentFeatAndOprList As List(Of ViewModel_FeatureAndOperation)
    Private ALGCommandView As ClsALGCommandPresenter

    ''' <summary>
    ''' Runs on a thread-pool thread. It saves a WKS alignment and then, feature by feature, writes
    ''' the replacement at each vector point, repoints the commands that referenced it, and removes
    ''' the vector point and any temporary commands. After the loop it collects the feature labels
    ''' of the 3-2-1 alignment and writes their dimensions around the HRPS and Alignment_E labels.
    ''' The outer Finally restores the group collapse state and the IsWriteTip setting, even when an
    ''' exception ends the run.
    ''' </summary>
    Private Sub DoWork_ReplacePOPoints(progress As IProgress(Of Common.BasisKlassen.ClsStatusBarInfo), token As Threading.CancellationToken)
        Dim cnt As Integer = 0
        Dim w As String

        Dim cmd321Align As Cls321Alignment = Nothing

        ' Without an ALG command, cmd321Align stays Nothing. Every OPR is then written with IsRPS
        ' False, no alignment update takes place and the label block after the loop is skipped.
        If ALGCommandView.WCmdALGCommand IsNot Nothing Then
            cmd321Align = New Cls321Alignment(ALGCommandView.WCmdALGCommand.Command, ALGCommandView.Label)
        End If

        ' An empty list leaves before IsWriteTip is touched and before the group is expanded, so
        ' nothing needs restoring.
        If orderedAlignmentFeatAndOprList.Count = 0 Then Exit Sub

        Dim cBMWSymbol As ENUM_COMPANIES
        Dim wcmdPOPunkt As ClsCommandWrapper
        Dim wwks As Command

        Dim statusInfo As Common.BasisKlassen.ClsStatusBarInfo

        ' The header assignments and the import comments are written at the program's last command
        ' before any replacement, using the first feature in execution order.
        Schreibe_BMWIpp.Schreibe_BMWIppHeaderAssignments(i_Cmds.LastCommand, CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.FirstOrDefault, CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles)
        Schreibe_BMWIpp.Schreibe_BMWIppImportComments(i_Cmds, CSVFeaturesPresenter.CSVFeatures, 0, Nothing, CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles)

        cBMWSymbol = CSVFeaturesPresenter.VM_CSVSettings.Firma

        ' The RPS group is expanded so that its commands can be reached. pmgRPSHelper is Nothing
        ' when the program has no command under that label.
        Dim cmdRPS As Command = i_Cmds.Item(ALGCommandView.Label.Label_Group)
        Dim pmgRPSHelper = If(cmdRPS IsNot Nothing, New PCDMISGroup(cmdRPS), Nothing)
        pmgRPSHelper?.ExpandGroup()

        ' The cursor is placed behind the first feature's vector point so that the WKS alignment
        ' saved below lands there, ahead of every replacement.
        wcmdPOPunkt = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, orderedAlignmentFeatAndOprList.Item(0).ID, cBMWSymbol)
        If wcmdPOPunkt IsNot Nothing Then
            i_Cmd = wcmdPOPunkt.Uid.FindCommandAndPositionCursorBehindIt
        End If
        wwks = i_Cmds.Item("WKS")

        '============================================================
        ' Messung eines RPS-Punktes
        ' Verzeichnis Punkammer Einrichten
        '============================================================
        Dim vwks As Command = Nothing
        ' Only the companies in this condition get a saved WKS alignment. For the others vwks
        ' stays Nothing, and the Finally block has nothing to remove.
        If cBMWSymbol = ENUM_COMPANIES.BMW OrElse cBMWSymbol = ENUM_COMPANIES.AUDI OrElse cBMWSymbol = ENUM_COMPANIES.VW Then
            If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then i_Cmds.Application.Visible = False

            ' The replaced features recall this alignment by the name "WKS" (see RecallAlignmentID
            ' below). It is removed again in the inner Finally block once the loop ends.
            vwks = ClsWriteFeaturesToPP.Schreibe_WKS_SaveAlignment(i_Cmd, "WKS")

            If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then i_Cmds.Application.Visible = True
        End If

        statusInfo = New Common.BasisKlassen.ClsStatusBarInfo With {
            .PGBMaximum = orderedAlignmentFeatAndOprList.Count
        }

        ' The tip setting is switched off for the run and restored when the run ends.
        Dim isWriteTip As Boolean = CSVFeaturesPresenter.CSVFeatures.CSVSettings.IsWriteTip
        CSVFeaturesPresenter.CSVFeatures.CSVSettings.IsWriteTip = False

        Try
        ' initialise PCDLRN Programm
        If WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) = False Then Throw New System.Exception("Can't access PC-DMIS")

        i_Cmd = i_Cmds.CurrentCommand

        Try
        For Each VM_Feature As ViewModel_FeatureAndOperation In orderedAlignmentFeatAndOprList
            ' Cancellation is checked once per feature. The OperationCanceledException it raises
            ' is caught silently by Replace_ThePOFeaturesAsync.
            token.ThrowIfCancellationRequested()
            cnt = orderedAlignmentFeatAndOprList.IndexOf(VM_Feature) + 1

            Dim cmdPOPunkt = VM_Feature.FeatureOrOperation.GetCSVFeature

            Dim writePCDCommandsFromCSVFeature As ClsWritePCDCommandsFromCSVFeature = New ClsWritePCDCommandsFromCSVFeature(cmdPOPunkt, Nothing)
            wcmdPOPunkt = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, VM_Feature.ID, cBMWSymbol)

            ' A feature whose vector point can't be found ends the whole run; the features before
            ' it stay replaced.
            If wcmdPOPunkt Is Nothing Then Throw New System.Exception($"wcmdPOPunkt Is Nothing - {VM_Feature.ID}")

            VM_Feature.IsAlreadyPresentInPP = False
            VM_Feature.IsMarkedForWriteIt = True

            Select Case i_Operation
                Case ENUM_OPERATION.REPLACE_FE_BY_PO_FOR_REPLACEFEATURE_IN_INS
                    ' A feature outside the list required for the operation is skipped. It keeps
                    ' the two flags just set, and no progress is reported for it.
                    If i_VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.IndexOf(VM_Feature) = -1 Then Continue For
                Case ENUM_OPERATION.REPLACE_FE_BY_PO_FOR_REPLACEFEATURE_IN_ALG
                    If i_VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.IndexOf(VM_Feature) = -1 Then Continue For
            End Select

            w = String.Empty
            ' The cursor moves behind the PO point instance with this ID. Its ID, w, is used in
            ' the status text and as the old name when the RPS alignment command is updated.
            i_Cmd = i_Cmds.FindCmdInstanceOfPOPunktByIDAndPositionCursorBehind(VM_Feature.ID)
            w = i_Cmd.ID

            statusInfo.Message = String.Concat(s_localizationService.GetString("Activity_ReplacingVectorPointFor"), " ", w, "... ")

            Dim wcmdArmAssignmentAbove As ClsCommandWrapper = Nothing
            Dim wcmdArmAssignmentUnten As ClsCommandWrapper = Nothing
            Dim wcmdArmAssignment As ClsCommandWrapper = Nothing

            If cBMWSymbol = ENUM_COMPANIES.BMW OrElse cBMWSymbol = ENUM_COMPANIES.AUDI OrElse cBMWSymbol = ENUM_COMPANIES.VW Then

                ' For the listed companies and non-laser features, the arm assignment of the
                ' existing vector point is read. Two Move commands and an external WKS recall with
                ' that arm are then written around it, and all of them are removed after the
                ' feature is written.
                If Not VerifyIf.IsLaserFeature(i_Cmd) Then

                    Dim cFeat As ClsCSVFeature = VM_Feature.FeatureOrOperation.GetCSVFeature

                    cFeat.Schreibe = New ClsSchreibeNachPCD(cFeat)

                    Dim dcmsLikeArmAssignmentForFeature = cFeat.Schreibe.Move.ReadArmAssignmentFromCommand(wcmdPOPunkt.Uid.FindCommandFromUid)

                    wcmdArmAssignmentAbove = cFeat.Schreibe.Move.Nach(i_Cmd, New Point(0, 0, 0), dcmsLikeArmAssignmentForFeature)

                    ' The second Move is written with the cursor placed above the first one.
                    i_Cmd = wcmdArmAssignmentAbove.Uid.FindCommandAndPositionCursorAboveIt
                    wcmdArmAssignmentUnten = cFeat.Schreibe.Move.Nach(i_Cmd, New Point(0, 0, 0), dcmsLikeArmAssignmentForFeature)

                    i_Cmds.Application.Visible = False

                    ' The application is hidden before this external WKS recall is written. It is
                    ' shown again only when IsPCDVisible is set.
                    Dim wks1 = Schreibe_DMISLikeToPP.Schreibe_WKS_RecallAlignmentExternal(i_Cmd)

                    Schreibe_DMISLikeToPP.Sub_AssignArm(wks1, dcmsLikeArmAssignmentForFeature, True)
                    wcmdArmAssignment = New ClsCommandWrapper(wks1, Nothing)

                    If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then i_Cmds.Application.Visible = True
                End If

            End If

            ' The cursor returns behind the vector point, so the new feature is written directly
            ' after it. The vector point itself is removed further down, which leaves the feature
            ' in its place.
            i_Cmd = DirectCast(wcmdPOPunkt.Uid, ClsUidBase).FindCommandAndPositionCursorBehindIt

            ' The arm assignment is copied from the vector point before that point is removed.
            VM_Feature.FeatureOrOperation.ArmAssignment = wcmdPOPunkt.Uid.GetArmAssignment

            ' The first matching TypeOf wins, so an OPR is never handled as a plain feature. An
            ' item of neither type writes nothing here, but the removal and flag steps after End
            ' Select still run.
            Select Case True
                Case TypeOf VM_Feature.FeatureOrOperation Is CSV_OPR
                    'OPR
                    Dim cOPROriginal As CSV_OPR = TryCast(VM_Feature.FeatureOrOperation, CSV_OPR)

                    cOPROriginal.CSVFeature.AssignWrappedPOPointCommand(i_Cmd)
                    cOPROriginal.CSVFeature.IsInReplaceByFeatureMode = True

                    Dim das_CSVAlignmentFeature As o321AlignmentFeature = Nothing

                    If cmd321Align IsNot Nothing Then
                        ' The alignment is searched for the OPR name with "_PO" appended; for
                        ' example, OPR "A1" is looked up as "A1_PO". A match marks the OPR's
                        ' feature as RPS.
                        das_CSVAlignmentFeature = cmd321Align.FindFeatureIn321AlignmentByName($"{cOPROriginal.Name}_PO", cmd321Align.FeaturesIn321Alignment)
                    End If

                    If das_CSVAlignmentFeature IsNot Nothing Then
                        cOPROriginal.CSVFeature.IsRPS = True
                    Else
                        cOPROriginal.CSVFeature.IsRPS = False
                    End If

                    cOPROriginal.CSVFeature.Iterat321Alignment = cmd321Align

                    ' IsRPSAusrichtelement returns the feature it checked, and the result replaces
                    ' the one held by the OPR.
                    cOPROriginal.CSVFeature = VerifyIf.IsRPSAusrichtelement(cOPROriginal.CSVFeature, i_Cmds)
                    VerifyIf.IsFeatureNebenRPSOrEinstellpunkt(cOPROriginal.CSVFeature, i_Cmds)

                    SchreibeOPRFeature.Schreibe_OPR(VM_Feature, cOPROriginal, i_Cmd, True, statusInfo, progress)

                    ' IsInReplaceByFeatureMode is only True while Schreibe_OPR runs.
                    cOPROriginal.CSVFeature.IsInReplaceByFeatureMode = False
                    ' The RPS alignment command is updated to use the newly written feature in
                    ' place of the vector point named w.
                    If cmd321Align IsNot Nothing Then cmd321Align.UpdateTheRPSAlignmentCommand(w, cOPROriginal.CSVFeature)

                    If cOPROriginal.IsReferencedByZZ Then
                        ' Only the members of the OPR that are referenced by ZZ commands get their
                        ' references updated.
                        For Each cmdFeat As ClsCSVFeature In cOPROriginal.FeatureInExecutionOrder
                            If cmdFeat.IsReferencedByZZ Then
                                Update_ReferenzedZZCmdsInPartProgram(cmdFeat, i_Cmds)
                            End If
                        Next
                    End If

                Case TypeOf VM_Feature.FeatureOrOperation Is ClsCSVFeature
                    'Feature
                    Dim cFeatureOriginal As ClsCSVFeature = TryCast(VM_Feature.FeatureOrOperation, ClsCSVFeature)

                    cFeatureOriginal.Iterat321Alignment = cmd321Align

                    ' This name matches the WKS alignment saved before the loop, so the written
                    ' feature recalls that alignment.
                    cFeatureOriginal.RecallAlignmentID = "WKS"

                    cFeatureOriginal.IsInReplaceByFeatureMode = True

                    ' IsRPSAusrichtelement returns the checked feature, and that result is kept as
                    ' cFeatureOriginal.
                    cFeatureOriginal = VerifyIf.IsRPSAusrichtelement(cFeatureOriginal, i_Cmds)
                    VerifyIf.IsFeatureNebenRPSOrEinstellpunkt(cFeatureOriginal, i_Cmds)
                    cFeatureOriginal.AssignWrappedPOPointCommand(i_Cmd)

                    ' A False result ends the run at this feature. Later features and the label
                    ' block after the loop are skipped; the WKS removal, the group collapse and
                    ' the IsWriteTip restore still run.
                    If Not SchreibeCSVFeature.Schreibe_CSVFeature(VM_Feature, cFeatureOriginal, i_Cmd, True, statusInfo, progress) Then Exit Sub

                    ' The application stays hidden during the updates below and is shown again
                    ' near the end of this case when IsPCDVisible is set.
                    i_Cmd.Application.Visible = False

                    cFeatureOriginal.IsInReplaceByFeatureMode = False
                    If cmd321Align IsNot Nothing Then cmd321Align.UpdateTheRPSAlignmentCommand(w, cFeatureOriginal)

                    If cFeatureOriginal.IsReferencedByZZ Then
                        Update_ReferenzedZZCmdsInPartProgram(cFeatureOriginal, i_Cmds)
                    End If

                    ' Each command that referenced this feature's ID is repointed to the name of
                    ' the new feature. A UID that no longer resolves to a command is skipped.
                    For Each wcmd As ClsUID In VM_Feature.CmdsWithRefIDToUpdateList
                        Dim existingCMD As Command = i_Cmds.FindByUniqueID(wcmd.Hi, wcmd.Lo)

                        If existingCMD IsNot Nothing Then
                            Dim pdata As New ClsPCDPointDataWrapper
                            ' The location is read in the current alignment before the reference
                            ' ID changes and written back afterwards, so the command keeps the
                            ' coordinates it had.
                            existingCMD.FeatureCommand.GetData(pdata, FDATA_TYPES.FDATA_LOCATION, FDATA_DATASET.FDATA_DCS, FDATA_COORDSYS.FDATA_WORKPLANE, i_Cmds.CurrentAlignment.ID, ENUM_PLANE_TYPE.PLANE_TYPE_WORKPLANE)
                            existingCMD.SetExpression(cFeatureOriginal.IDFullNameInPP, ENUM_FIELD_TYPES.REF_ID, 0)
                            existingCMD.FeatureCommand.PutData(pdata, FDATA_TYPES.FDATA_LOCATION, FDATA_DATASET.FDATA_DCS, FDATA_COORDSYS.FDATA_WORKPLANE, i_Cmds.CurrentAlignment.ID, ENUM_PLANE_TYPE.PLANE_TYPE_WORKPLANE)
                            ' The COM point-data object is released on every iteration.
                            pdata.FinalReleasePointDataComObject
                        End If
                    Next

                    If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then i_Cmds.Application.Visible = True

            End Select

            ' Removal order: the two temporary Moves first, then the vector point, then the
            ' external WKS recall.
            If wcmdArmAssignmentAbove IsNot Nothing Then wcmdArmAssignmentAbove.Uid.Remove()
            If wcmdArmAssignmentUnten IsNot Nothing Then wcmdArmAssignmentUnten.Uid.Remove()

            ' The vector point is looked up again by ID after the new commands are written and is
            ' removed only if it is still found.
            wcmdPOPunkt = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, VM_Feature.ID, cBMWSymbol)

            If wcmdPOPunkt IsNot Nothing Then wcmdPOPunkt.Uid.Remove()

            If wcmdArmAssignment IsNot Nothing Then wcmdArmAssignment.Uid.Remove()

            ' The flags now say the feature is in the program, its vector point is gone, and it no
            ' longer needs writing.
            VM_Feature.IsAlreadyPresentInPP = True
            VM_Feature.IsVectorPointAlreadyPresentInPP = False
            VM_Feature.IsMarkedForWriteIt = False

            ' The position is 1-based; the third feature in the list reports 3, so the bar reads
            ' "3 of N".
            Dim index As Integer = orderedAlignmentFeatAndOprList.IndexOf(VM_Feature) + 1
            statusInfo.Value = index
            ' Each report sends a fresh copy, because Progress delivers reports asynchronously and
            ' statusInfo is changed again on the next iteration.
            progress.Report(New Common.BasisKlassen.ClsStatusBarInfo With {
                .Message = statusInfo.Message,
                .Value = statusInfo.Value,
                .PGBMaximum = statusInfo.PGBMaximum
            })
        Next

        Finally
        'remove WKS Alignment
        If vwks IsNot Nothing Then vwks.Remove()
        End Try

        ' Collects each distinct feature label used by the 3-2-1 alignment, in the order first
        ' seen, with at most six entries.
        Dim ALG_Label_List As New List(Of String)

        If cmd321Align IsNot Nothing Then
            Dim csvAlignment As Boolean = False

            ' The command that follows Label_Done decides whether the alignment command gets
            ' redrawn. That happens only when the command's ID equals Label_HRPS.
            i_Cmd = i_Cmds.Item(ALGCommandView.Label.Label_Done)
            i_Cmd.Next()
            If String.Equals(i_Cmd.ID, ALGCommandView.Label.Label_HRPS) Then
                csvAlignment = True
            End If

            ' The search goes back at most 30 commands for the ALG command's ID. If the ID isn't
            ' found, the label list stays empty and no dimensions are written below.
            For incr As Integer = 1 To 30
                i_Cmd.Prev()
                If String.Equals(i_Cmd.ID, ALGCommandView.ID) Then

                    If csvAlignment Then
                        i_Cmd.ReDraw()
                    End If

                    ' The alignment is rebuilt from the located command, so the labels are read
                    ' from what the program now contains.
                    cmd321Align = New Cls321Alignment(i_Cmd, Nothing)

                    'Find all Features inside the ALG Command and create a list of the Label from 3-2-1 Alignment
                    Dim stringvalue As String = String.Empty

                    'GROUP = FEAT/PLANE, RECALL = Y, GROUP = FEAT/PLANE, RECALL = A, GROUP = FEAT/PLANE, RECALL = B

                    stringvalue = cmd321Align.Cmd321Align.GetText(4, 1)
                    ' Duplicates are skipped, so a feature used in more than one field is listed
                    ' once.
                    If ALG_Label_List.IndexOf(stringvalue) = -1 Then
                        ALG_Label_List.Add(stringvalue)
                    End If

                    stringvalue = cmd321Align.Cmd321Align.GetText(4, 2)
                    If ALG_Label_List.IndexOf(stringvalue) = -1 Then
                        ALG_Label_List.Add(stringvalue)
                    End If

                    stringvalue = cmd321Align.Cmd321Align.GetText(4, 3)
                    If ALG_Label_List.IndexOf(stringvalue) = -1 Then
                        ALG_Label_List.Add(stringvalue)
                    End If

                    'AUTO_FIT
                    stringvalue = cmd321Align.Cmd321Align.GetText(5, 1)
                    If ALG_Label_List.IndexOf(stringvalue) = -1 Then
                        ALG_Label_List.Add(stringvalue)
                    End If
                    stringvalue = cmd321Align.Cmd321Align.GetText(5, 2)
                    If ALG_Label_List.IndexOf(stringvalue) = -1 Then
                        ALG_Label_List.Add(stringvalue)
                    End If

                    'TARGET
                    stringvalue = cmd321Align.Cmd321Align.GetText(6, 1)
                    If ALG_Label_List.IndexOf(stringvalue) = -1 Then
                        ALG_Label_List.Add(stringvalue)
                    End If

                    For Each ID As String In ALG_Label_List
                        Dim result As ViewModel_FeatureAndOperation = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(ID)
                        If result IsNot Nothing Then
                            If Not result.FeatureOrOperation.IsHole Then
                                Exit For
                            End If
                        End If
                    Next

                    ' MeasAllFeatAlways is set on the alignment command that was just located.
                    cmd321Align.Cmd321Align.AlignmentCommand.MeasAllFeatAlways = True

                    Exit For
                End If
            Next
            ' The cursor is placed above the HRPS label, which is where the dimensions in the next
            ' loop are written.
            ALGCommandView.Label.UidLabel_ALG_Hrps.FindCommandAndPositionCursorAboveIt

            ' The labels are walked from last to first. A label without a matching view model is
            ' skipped.
            For Each FEAT_ID As String In ALG_Label_List.ToArray.Reverse.ToList
                Dim result As ViewModel_FeatureAndOperation = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(FEAT_ID)
                If result IsNot Nothing Then
                    Dim cmdfeat As ClsCSVFeature = result.FeatureOrOperation.GetCSVFeature
                    Select Case cmdfeat.CSVSettings.Firma
                        Case ENUM_COMPANIES.VW, ENUM_COMPANIES.AUDI, ENUM_COMPANIES.BMW
                            ' For a feature measured inside a contour point, the dimension is
                            ' written for the OPR's alignment feature rather than for the feature
                            ' itself.
                            If cmdfeat.IsMeasuredAsFeatureInsideAContourPoint() Then
                                Dim cmd As ClsCSVFeature = cmdfeat.OPR.GetCSVFeatureForAlignment()
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(i_Cmd, cmd, Nothing, ENUM_DIM_OUTPUTTYPE.DIM_BOTH, Nothing)
                            Else
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(i_Cmd, cmdfeat, Nothing, ENUM_DIM_OUTPUTTYPE.DIM_BOTH, Nothing)
                            End If
                        Case ENUM_COMPANIES.GM, ENUM_COMPANIES.PSA, ENUM_COMPANIES.LANROMEX
                            ' For these companies the dimension comment and the dimension are
                            ' written in sequence, and i_Cmd follows each inserted command.
                            Dim wp As New ClsWritePCDCommandsFromCSVFeature(cmdfeat, Nothing)
                            i_Cmd = wp.Schreibe_DimensionComment(i_Cmd)
                            i_Cmd = wp.Schreibe_Dimension(i_Cmd)

                        Case Else
                            ' An unknown company throws here. The Finally blocks still run, and
                            ' the exception surfaces in Replace_ThePOFeaturesAsync.
                            Throw New System.Exception(String.Concat("Not yet supported company: ", cmdfeat.CSVSettings.Firma.ToString))
                    End Select
                End If
            Next
            ' The cursor moves behind the AllDone label before its following command is inspected.
            ALGCommandView.Label.UidLabel_ALG_AllDone.FindCommandAndPositionCursorBehindIt

            i_Cmd = i_Cmds.Item(ALGCommandView.Label.Label_AllDone)
            ' Next Command
            i_Cmd.Next()

            ' The measured-but-not-aligned dimensions are written only when the command after
            ' AllDone is the flow-control command labelled Alignment_E. The insertion point is set
            ' after the command just before it, so the new commands land ahead of that label.
            If i_Cmd.IsFlowControl AndAlso String.Equals(i_Cmd.FlowControlCommand.Label, ALGCommandView.Label.Label_Alignment_E) Then
                '  If Command is end of Group-Shared then Command found
                'Next or Prev order from the logik in which Command the Global_Ref command is placed
                i_Cmd.Prev()
                i_Cmds.InsertionPointAfter(i_Cmd)
                For Each FEAT_ID As String In ALG_Label_List

                    Dim result As ViewModel_FeatureAndOperation = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(FEAT_ID)
                    If result IsNot Nothing Then
                        Dim cmdfeat As ClsCSVFeature = result.FeatureOrOperation.GetCSVFeature
                        Select Case cmdfeat.CSVSettings.Firma
                            Case ENUM_COMPANIES.VW, ENUM_COMPANIES.AUDI, ENUM_COMPANIES.BMW
                                If cmdfeat.IsMeasuredAsFeatureInsideAContourPoint() Then
                                    ' Only the first company group writes here: one dimension for
                                    ' each feature of the OPR that is measured but not used for
                                    ' alignment. The other three listed companies write nothing.
                                    Dim cmds As List(Of ClsCSVFeature) = cmdfeat.OPR.GetCSVFeaturesMeasuredButNotUsedForAlignment
                                    For Each cmd As ClsCSVFeature In cmds
                                        Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(i_Cmd, cmd, Nothing, ENUM_DIM_OUTPUTTYPE.DIM_BOTH, Nothing)
                                    Next
                                End If
                            Case ENUM_COMPANIES.GM
                            Case ENUM_COMPANIES.PSA
                            Case ENUM_COMPANIES.LANROMEX
                            Case Else
                                Throw New System.Exception(String.Concat("Not yet supported company: ", cmdfeat.CSVSettings.Firma.ToString))
                        End Select
                    End If
                Next

            End If
        End If

        Finally
        ' The group is collapsed again only if it was collapsed before the run expanded it.
        If pmgRPSHelper IsNot Nothing AndAlso pmgRPSHelper.WasGroupCollapsed Then pmgRPSHelper.CollapseGroup()

        ' Restores the IsWriteTip value captured before the run.
        CSVFeaturesPresenter.CSVFeatures.CSVSettings.IsWriteTip = isWriteTip
        End Try


    End Sub

    ''' <summary>
    ''' Replaces the dialog service for every instance. Nothing is rejected with
    ''' ArgumentNullException, so the shared field never holds Nothing.
    ''' </summary>
    Public Shared Sub SetDialogService(dialogService As IUserDialogService)
        ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
        s_dialogService = dialogService
    End Sub

    ''' <summary>
    ''' Replaces the localization service for every instance. A Nothing argument is rejected, just
    ''' as in SetDialogService.
    ''' </summary>
    Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localizationService = localizationService
    End Sub

    ''' <summary>
    ''' A failure while building the writer objects is shown in a dialog instead of being thrown,
    ''' which can leave the ReadOnly fields unset.
    ''' </summary>
    Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim methodName = $"{ConstClassName} - Sub New()"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            SchreibeOPRFeature = New ClsSchreibeOPR
            SchreibeCSVFeature = New ClsSchreibeCSVFeature
            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, methodName)
        End Try
    End Sub

    ''' <summary>
    ''' The flags are checked in the order master, slave, both. When none is set, or when reading
    ''' one throws after the error is shown, the result is MASTER_ARM.
    ''' </summary>
    Private Function Read_ArmAssignmentFromCommand(cmd As Command) As Common.ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT
        Try
            If cmd.MasterArm Then
                Return Common.ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT.MASTER_ARM
            ElseIf cmd.SlaveArm Then
                Return Common.ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT.SLAVE_ARM
            ElseIf cmd.BothArms Then
                Return Common.ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT.BOTH_ARMS
            End If
            Return Common.ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT.MASTER_ARM
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, NameOf(Read_ArmAssignmentFromCommand))
            Return Common.ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT.MASTER_ARM
        End Try
    End Function

    ''' <summary>
    ''' A PROGRESSBAR_TWO report replaces only the second bar's presenter. Any other report updates
    ''' the main bar, the activity text and a counter such as "3 &lt;Message_Of&gt; 10" for Value 3
    ''' and PGBMaximum 10.
    ''' </summary>
    Private Sub UpdateStatusBar_ProgressBar(statusInfo As Common.BasisKlassen.ClsStatusBarInfo)
        Try
            If statusInfo Is Nothing Then Exit Sub

            If statusInfo.ForProgressbar = Common.BasisKlassen.ClsStatusBarInfo.ENUM_PROGRESSBAR.PROGRESSBAR_TWO Then
                i_VM_StatusBar.ProgressBarTwo = New Common.Presentation.StatusBarViewModel.ClsProgressBarPresenter(statusInfo)
                Exit Sub
            End If

            i_VM_StatusBar.ProgressBar.Maximum = statusInfo.PGBMaximum
            i_VM_StatusBar.Hauptaktivität.Text = statusInfo.Message
            i_VM_StatusBar.Progress.Text = CStr(statusInfo.Value) & " " & s_localizationService.GetString("Message_Of") & " " & CStr(statusInfo.PGBMaximum)
            With i_VM_StatusBar.ProgressBar
                .Value = CStr(statusInfo.Value)
                .Visibility = System.Windows.Visibility.Visible
            End With
        Catch ex As Exception
            Dim methodName As String = $"{ConstClassName} - Progress"
            s_dialogService.ShowError(ex.Message, methodName)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares a run and awaits DoWork_ReplacePOPoints on a worker thread, then refreshes the
    ''' alignment views and places the cursor. Cancellation ends it quietly, other exceptions are
    ''' shown in a dialog, and the Finally block always resets the status bar, the mouse cursor and
    ''' the application's visibility.
    ''' </summary>
    Public Async Function Replace_ThePOFeaturesAsync(_ALGCommandView As ClsALGCommandPresenter, Operation As ENUM_OPERATION, Optional IsNebenRPS As Boolean = False) _
        As Task


        Dim progress As IProgress(Of Common.BasisKlassen.ClsStatusBarInfo)
        Dim token As Threading.CancellationToken

        Dim ConstFunctionName As String = $"{ConstClassName} - {NameOf(Replace_ThePOFeaturesAsync)}"
        Try
            i_VM_FeaturesAndOperationsInExecutionOrder = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            i_VM_MainWindow = CSVFeaturesPresenter.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

            ALGCommandView = _ALGCommandView

            i_Operation = Operation
            i_IsNebenRPS = IsNebenRPS

            ' The list is emptied first, so an IPD import that returns NONE leaves no features
            ' from an earlier run.
            orderedAlignmentFeatAndOprList = New List(Of ViewModel_FeatureAndOperation)

            If WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) = False Then Exit Function

            Dim ipdfilename As String = CSVFeaturesPresenter.VM_CSVSettings.IPDFileName
            Dim viewmodelAvalonWorkspace = CSVFeaturesPresenter.VM_AvalonWorkspace
            ' An import result of NONE does nothing further; every other result runs the
            ' replacement.
            Select Case Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults.ImportIPDFileAndManageAllConditions(CSVFeaturesPresenter.CSVFeatures.IPDDefaults, ipdfilename, Avalon_Window.WindowTitle)
                Case Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults.ENUM_IPDFILE.NONE

                Case Else
                    ' Sorting by the index of each feature's PO vector point makes the worker
                    ' process the features in part-program order.
                    orderedAlignmentFeatAndOprList = ALGCommandView.AlignmentFeaturesView.OrderBy(Function(x) x.UidPOVektorPunkt.IndexInPP).ToList

                    Dim activeFeatures = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder _
                    .Where(Function(x) x.IsMarkedForWriteIt).ToList

                    ' All current marks are cleared and only the alignment features are marked, so
                    ' the support check below sees exactly the features this run will write.
                    For Each VM_FeatureAndOperation In activeFeatures
                        VM_FeatureAndOperation.IsMarkedForWriteIt = False
                    Next

                    For Each VM_Feature As ViewModel_FeatureAndOperation In orderedAlignmentFeatAndOprList
                        VM_Feature.IsMarkedForWriteIt = True
                    Next

                    activeFeatures = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder _
                    .Where(Function(x) x.IsMarkedForWriteIt).ToList

                    i_PCD.Maximize()
                    If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False AndAlso
                        CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then i_PCD.Visible = False

                    CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_StoreExpandedStatus()

                    ' When unsupported features are found, the run stops before the worker starts,
                    ' and a hidden application is shown again.
                    If Not WritePCDCommands.Verify_ThatAllMarkedFeaturesAreSupported(CSVFeaturesPresenter, i_Cmds, i_Operation) Then
                        If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then i_PCD.Visible = True
                        Exit Function
                    End If

                    ' Features that need a COP command stop the run with a warning if the program
                    ' has none.
                    If CSVFeaturesPresenter.VM_FeaturesThatNeedsCOPCommand.Count > 0 Then
                        If CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD.IsCOPPresentInPP = False Then
                            s_dialogService.ShowWarning(s_localizationService.GetString("Messagbox_COPCommandIsMissing_Message"), s_localizationService.GetString("Messagbox_COPCommandIsMissing_Caption"))
                            Exit Function
                        End If
                    End If

                    ' The settings edited in the view model are copied into the model that the
                    ' writers read during the run.
                    CSVFeaturesPresenter.CSVFeatures.CSVSettings = CSVFeaturesPresenter.VM_CSVSettings._Settings

                    i_CTS = New Threading.CancellationTokenSource
                    token = i_CTS.Token

                    ' Create a new Progress(Of ClsStatusBarInfo) instance that will execute on the UI thread.
                    progress = New Progress(Of Common.BasisKlassen.ClsStatusBarInfo)(AddressOf UpdateStatusBar_ProgressBar)

                    ' The same token is passed to Task.Run and to the worker, which checks it
                    ' before each feature.
                    Await Task.Run(Sub() DoWork_ReplacePOPoints(progress, token), token)

                    i_VM_StatusBar.Hauptaktivität.Text = s_localizationService.GetString("Activity_Ready")

                    Select Case i_Operation
                        Case ENUM_OPERATION.REPLACE_FE_BY_PO_FOR_REPLACEFEATURE_IN_ALG
                            ' Only the ALG operation clears the flag for a PO-written alignment;
                            ' the INS operation leaves it as it was.
                            i_VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.IsPOWrittenAlignmentPresent = False
                    End Select

                    CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_StoreExpandedStatus()
                    ALGCommandView.VerifyIfAlignmentIsPresent()
                    ALGCommandView.CSVFeatureInALGAlignmentListCollectionView.Refresh()

                    ' When both UIDs exist, the group-end positioning runs last, so the cursor
                    ' ends behind the group end.
                    If ALGCommandView.Label.UidLabel_E IsNot Nothing Then
                        ALGCommandView.Label.UidLabel_E.FindCommandAndPositionCursorBehindIt()
                    End If
                    If ALGCommandView.Label.UidGroupEnd IsNot Nothing Then
                        ALGCommandView.Label.UidGroupEnd.FindCommandAndPositionCursorBehindIt()
                    End If

            End Select

        Catch ex As OperationCanceledException
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstFunctionName)
        Finally
            If i_VM_StatusBar IsNot Nothing Then
                i_VM_StatusBar.ProgressBar.Visibility = System.Windows.Visibility.Hidden
                i_VM_StatusBar.Progress.Text = String.Empty
            End If

            If i_VM_MainWindow IsNot Nothing Then
                i_VM_MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
            End If
            ' The application is always made visible again, whatever visibility the run or a
            ' failure left behind.
            If Not i_PCD Is Nothing Then
                i_PCD.Visible = True
            End If
        End Try

    End Function

End Class
