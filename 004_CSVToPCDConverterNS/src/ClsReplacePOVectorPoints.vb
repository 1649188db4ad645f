' Replaces marked PO vector points in the active PC-DMIS part program with full features or OPRs
' built from the CSV data, then refreshes the alignment and the user interface.
' ReplacePOFeaturesAsync runs on the UI thread: it fills the shared fields, connects to PC-DMIS,
' imports the IPD file, selects and sorts the items, and checks prerequisites. It then runs
' ReplacePOWork on a worker thread, with a Progress callback that drives the status bar.
' ReplacePOWork walks the alignment loop to record references, writes each feature behind its PO
' point, and removes the PO point and any temporary commands. Afterwards it writes comments and
' dimensions behind the done label through SchreibeMerkmalRPSFeatureNachLabelDone. All state
' passes through instance fields, so ReplacePOFeaturesAsync must set them before ReplacePOWork
' runs.
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile.Cls321Alignment
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.ProcessThePPCommands.SharedRegex
Imports Common.WpfCustomControlLib
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports CSVConverter.Common
Imports CSVConverter.Viewmodel.Base
Imports CSVToPCDConverter_NS.ViewModel
Imports PCDLRN
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.Presentation.StatusBarViewModel


''' <summary>
''' Holds the PC-DMIS handles, view models and writer objects for one replace run. Most fields are
''' set at the start of ReplacePOFeaturesAsync and read by ReplacePOWork on a worker thread, so two
''' runs on one instance would share the same fields.
''' </summary>
Public Class ClsReplacePOVectorPoints
    Private _cancellationTokenSource As CancellationTokenSource
    ''' <summary>
    ''' Items from the marked list whose wrapped command is written in the RPS alignment, kept in
    ''' part-program order. After the main loop, ReplacePOWork uses their IDs to write comment and
    ''' dimension behind the done label.
    ''' </summary>
    Private FeaturesInRPSAlignmentSortedList As List(Of ViewModel_FeatureAndOperation)
    Private i_Date1 As Date
    Private i_AsyncWorker As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Reads through AlignmentFeaturesPresenter, which is assigned only in ReplacePOFeaturesAsync;
    ''' reading the property before that call raises a NullReferenceException.
    ''' </summary>
    Public ReadOnly Property AlignmentLabel As ClsAlignmentLabel
        Get
            Return AlignmentFeaturesPresenter.AlignmentLabel
        End Get
    End Property
    Private MainWindowPresenter As ViewModel_MainWindow
    Private CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private AlignmentFeaturesPresenter As ViewModel_AlignmentFeatures
    Private i_VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder
    Private StatusBarPresenter As ClsStatusBarPresenter
    Private i_IsNebenRPS As Boolean = False
    ''' <summary>
    ''' The PC-DMIS application, part program and command list the class works on. They are handed
    ''' to InitializePCD in ReplacePOFeaturesAsync and again in ReplacePOWork before commands are
    ''' read or added.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    ''' <summary>
    ''' Current command cursor. Many steps move it, by positioning above or behind a PO point or
    ''' stepping with Next/Prev, and later steps rely on where the previous step left it.
    ''' </summary>
    Private i_Cmd As PCDLRN.Command
    ''' <summary>
    ''' Operation chosen by the caller; it selects which examination runs in ReplacePOFeaturesAsync
    ''' and which marked items ReplacePOWork writes.
    ''' </summary>
    Private i_Operation As ENUM_OPERATION
    ''' <summary>
    ''' These writers are created once in the constructor and reused for every item of every run.
    ''' </summary>
    Private ReadOnly SchreibeOPRFeature As ClsSchreibeOPR
    Private ReadOnly SchreibeCSVFeature As ClsSchreibeCSVFeature
    Private ReadOnly CSVFeatures As ProcessINSFile.ClsCSVFeatures
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands
    Private i_GroupsToWrite As List(Of ProcessINSFile.PCDMISGroup) = New List(Of ProcessINSFile.PCDMISGroup)
    Private i_sOf As String
    ''' <summary>
    ''' Items to replace, sorted by IndexInPP in ReplacePOFeaturesAsync. ReplacePOWork does nothing
    ''' when the list is empty, and its first entry decides where the cursor starts.
    ''' </summary>
    Private MarkedFeatAndOprList As List(Of ViewModel_FeatureAndOperation)

    Private Const ConstClassName As String = "ClsReplacePOVectorPoints"

    ''' <summary>
    ''' Shared by all instances. SetLocalizationService swaps it for every instance at once and
    ''' rejects Nothing, so the GetString calls in ReplacePOWork always have a service.
    ''' </summary>
    Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()

    Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localizationService = localizationService
    End Sub
    ''' <summary>
    ''' Worker-thread body of a run. It needs MarkedFeatAndOprList, the presenters and the PC-DMIS
    ''' handles set by ReplacePOFeaturesAsync. Exceptions and cancellation propagate to the awaiting
    ''' caller. On the way out, the nested Finally blocks first remove the saved alignment and then
    ''' restore the group state and IsWriteTip.
    ''' </summary>
    Private Sub ReplacePOWork(ByVal progress As IProgress(Of ClsStatusBarInfo), cancellationToken As CancellationToken)

        Dim cmd As ClsCommandWrapper
        Dim OPRCSVFeature As ProcessINSFile.CSV_OPR
        Dim CSVFeature As ProcessINSFile.ClsCSVFeature
        Dim InfoProgressbar As ClsStatusBarInfo


        ' Stays Nothing when the alignment labels are absent or the alignment command is not found
        ' within 100 steps; every later use is guarded with IsNot Nothing or ?.
        Dim Cls321AL As Cls321Alignment = Nothing
        ' An empty list skips the whole run, which also keeps Item(0) at the cursor positioning
        ' below in range.
        If MarkedFeatAndOprList.Count <> 0 Then
'--- Reset Cmd Pointer for a new PartProgram ---
            Schreibe_BMWIpp.Schreibe_BMWIppHeaderAssignments(i_Cmds.LastCommand, CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.FirstOrDefault, CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles)
            Schreibe_BMWIpp.Schreibe_BMWIppImportComments(i_Cmds, CSVFeaturesPresenter.CSVFeatures, ProcessINSFile.ENUM_ARMASSIGNMENT.MASTER_ARM, Nothing, CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles)
            Dim Company As ENUM_COMPANIES = CSVFeaturesPresenter.VM_CSVSettings.Firma
            Dim RPSLabelCmd As PCDLRN.Command
            ' When the group labelled Label_Group exists, it is expanded so its commands can be
            ' walked and edited. The outer Finally collapses it again only if it was collapsed
            ' before.
            RPSLabelCmd = i_Cmds.Item(AlignmentFeaturesPresenter.Label_Group)
            Dim CurrentGroup As ProcessINSFile.PCDMISGroup = Nothing
            If RPSLabelCmd IsNot Nothing Then
                CurrentGroup = New ProcessINSFile.PCDMISGroup(RPSLabelCmd)
                CurrentGroup.ExpandGroup()
            End If

            ' Set IsPOVectorPointInsideAlignmentLoop = true for each feature in the main alignment loop
            If i_Cmds.Item(AlignmentFeaturesPresenter.Label_Alignment_S) IsNot Nothing Then
                Dim AlignmentLoopCmd As PCDLRN.Command = i_Cmds.Item(AlignmentFeaturesPresenter.Label_Done)
                If AlignmentLoopCmd Is Nothing Then
                    Dim InnerException As New Exception(String.Format("Label {0} was found but label {1} is missing", AlignmentFeaturesPresenter.Label_Alignment_S, AlignmentFeaturesPresenter.Label_Done))
                    Throw New Exception("Incomplete WKS alignment", InnerException)
                End If
                ' Starts at the start label and steps forward until the done label. The done label
                ' was checked above, so this loop ends on it.
                AlignmentLoopCmd = i_Cmds.Item(AlignmentFeaturesPresenter.Label_Alignment_S)
                Do
                    AlignmentLoopCmd.Next()
                    If String.Equals(AlignmentLoopCmd.ID, AlignmentFeaturesPresenter.Label_Done) Then Exit Do
                    ' Each PO command inside the loop marks its view-model item as lying inside
                    ' the alignment loop; the item is found by the first 14 characters of the
                    ' command ID.
                    If SharedCompiledRegex.RegexVWFeature_PO.Match(AlignmentLoopCmd.ID).Success Then
                        Dim LoopFeatAndOpr As ViewModel_FeatureAndOperation = ViewModel_FeaturesAndOperationsInExecutionOrder.FindByID(AlignmentLoopCmd.ID.Substring(0, 14), i_VM_FeaturesAndOperationsInExecutionOrder)
                        If LoopFeatAndOpr IsNot Nothing Then
                            LoopFeatAndOpr.FeatureOrOperation.IsPOVectorPointInsideAlignmentLoop = True
                        End If
                    End If
                    Dim LoopCmdType As OBTYPE = AlignmentLoopCmd.Type
                    ' For commands of this type, the text in field 3 is the ID of a referenced
                    ' command. When that command is a PO point, the referencing command's unique
                    ' ID is stored on the matching item, so the reference loop after writing can
                    ' point it at the new feature.
                    If LoopCmdType = CType(511, OBTYPE) Then
                        Dim RefID As String = AlignmentLoopCmd.GetText(CType(3, ENUM_FIELD_TYPES), 1)
                        Dim RefCmd As PCDLRN.Command = i_Cmds.Item(RefID)
                        If RefCmd IsNot Nothing Then
                            If SharedCompiledRegex.RegexVWFeature_PO.Match(RefCmd.ID).Success Then
                                RefCmd.ID.Substring(0, 14)
                                Dim RefFeatAndOpr As ViewModel_FeatureAndOperation = Nothing
                                ' The exact ID is tried first, then the ID with "_PO" appended; in
                                ' each pass the last matching item wins. Example: RefID "P1"
                                ' matches an item "P1" if there is one, otherwise an item "P1_PO".
                                For Each FeatAndOprItem As ViewModel_FeatureAndOperation In i_VM_FeaturesAndOperationsInExecutionOrder
                                    If String.Equals(FeatAndOprItem.ID, RefID) Then
                                        RefFeatAndOpr = FeatAndOprItem
                                    End If
                                Next
                                If RefFeatAndOpr Is Nothing Then
                                    For Each FeatAndOprItem As ViewModel_FeatureAndOperation In i_VM_FeaturesAndOperationsInExecutionOrder
                                        If String.Equals(FeatAndOprItem.ID, RefID & "_PO") Then
                                            RefFeatAndOpr = FeatAndOprItem
                                        End If
                                    Next
                                End If
                                If RefFeatAndOpr IsNot Nothing Then
                                    Dim RefUid As New ClsUID(AlignmentLoopCmd)
                                    RefFeatAndOpr.CmdsWithRefIDToUpdateList.Add(RefUid)
                                End If
                            End If
                        End If
                    End If
                Loop
                ' Walks back from the done label for at most 100 commands to find the command
                ' named Alignment_Name, and wraps it as a 3-2-1 alignment.
                AlignmentLoopCmd = i_Cmds.Item(AlignmentFeaturesPresenter.Label_Done)
                For Counter As Integer = 1 To 100
                    AlignmentLoopCmd.Prev()
                    If String.Equals(AlignmentLoopCmd.ID, AlignmentFeaturesPresenter.Alignment_Name) Then
                        Cls321AL = New Cls321Alignment(AlignmentLoopCmd, Nothing)
                        Exit For
                    End If
                Next
            End If

            ' Position the cursor above the first PO vector point
            Dim VectorPointCmd As ClsCommandWrapper
            ' The first marked item, in part-program order, places the cursor above its PO vector
            ' point; if that point is not found, i_Cmd is not changed here.
            VectorPointCmd = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, MarkedFeatAndOprList.Item(0).ID, Company)
            If VectorPointCmd IsNot Nothing AndAlso VectorPointCmd.Command IsNot Nothing Then
                VectorPointCmd.Uid.FindCommandAndPositionCursorAboveIt()
                i_Cmd = i_Cmds.CurrentCommand
            End If

            Dim tmpCmd_ReferenceAlignment_PC As PCDLRN.Command = i_Cmds.Item(AlignmentFeaturesPresenter.Alignment_Reference)
            Dim tmpCmd_0_0_0_2 As PCDLRN.Command = Nothing
            ' For the three company settings tested here, an alignment is saved before the loop.
            ' When neither the reference label nor the alignment exists, WKS is written and then
            ' saved. When the reference label exists, the reference alignment is saved. When the
            ' alignment exists but the reference label does not, nothing is saved.
            If (Company = ENUM_COMPANIES.AUDI_HC_CSV_SORTING) OrElse (Company = ENUM_COMPANIES.DCX_SHIFTED_CSV_SORTING) OrElse (Company = ENUM_COMPANIES.DCX_BRACKET_CSV_SORTING) Then
                If CSVFeaturesPresenter.CSVSettings.IsPCDVisible = False Then i_Cmds.Application.Visible = False
                If tmpCmd_ReferenceAlignment_PC Is Nothing Then                                     ' Das Label PC ist nicht da
                    ' If Alignment (Workplane Alignment) is not yet preset in PP, then write it
                    If i_Cmds.Item(AlignmentFeaturesPresenter.Alignment_Name) Is Nothing Then       ' WKS ist nicht da und auch kein Label PC
                        ClsWriteFeaturesToPP.Schreibe_WKS_IfNotYetPresent(i_Cmd, AlignmentFeaturesPresenter.Alignment_Name)
                        tmpCmd_0_0_0_2 = ClsWriteFeaturesToPP.Schreibe_WKS_SaveAlignment(i_Cmd, AlignmentFeaturesPresenter.Alignment_Name)
                    End If
                Else                                                                                ' Label PC existiert, das heisst WKS existiert auch
                    tmpCmd_0_0_0_2 = ClsWriteFeaturesToPP.Schreibe_WKS_SaveAlignment(i_Cmd, AlignmentFeaturesPresenter.Alignment_Reference)
                End If
            End If
            ' 2) Because of Pre run nechanisem will be set IsWriteTip = false
            '    The following line of code with IsWriteTip = false is necessary for reciving the message box "Sorry, adding new commands to part program is not allowed..." in DoPreRunByMeasureVectorPointsFromRuningProgram event
            InfoProgressbar = New ClsStatusBarInfo
            ' The setting is saved here and restored at the end of the run, also when it is
            ' cancelled or fails, so the temporary False does not outlive this run.
            Dim IsWriteTip As Boolean = CSVFeatures.CSVSettings.IsWriteTip
            CSVFeatures.CSVSettings.IsWriteTip = False          ' In KLPP will be set IsWriteTip = true

            Try
            ' Try to connect to PCDMIS
            If WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) = False Then
                Throw New Exception("Can't access PC-DMIS")
            End If
            ' Set current instance of pcd command
            i_Cmd = i_Cmds.CurrentCommand

            ' Instantiate the ClsWriteFeaturesToPP class
            Dim Schreibe As New ClsWriteFeaturesToPP(i_Cmd, CSVFeatures, CSVFeaturesPresenter.WrappedPPs, progress)
            InfoProgressbar.PGBMaximum = MarkedFeatAndOprList.Count
            ' Make a list of features or operations which is measured as feature in the alignment loop
            Dim ListOfOprThatAreMeasuredAsFeatInAliLoop As New List(Of ViewModel_FeatureAndOperation)
            ' Progress of all alignmentfeatures
            Dim AlignmentFeaturesAllowedToMeasureWriteorAdjustList As New List(Of o321AlignmentFeature)
            Try
            ' Each item first checks the cancellation token. Cancellation throws
            ' OperationCanceledException, which runs both Finally blocks and is then ignored by
            ' ReplacePOFeaturesAsync.
            For Each item As ViewModel_FeatureAndOperation In MarkedFeatAndOprList
                cancellationToken.ThrowIfCancellationRequested()
                If item.IsAln_NebenRPSFeatureInSymmetriepunkt = True Then
                    ListOfOprThatAreMeasuredAsFeatInAliLoop.Add(item)
                End If

                ' IndexOf returns the first position, so the value is 1-based. Example: the third
                ' of five items reports Value 3 with maximum 5, which the progress callback shows
                ' as "3 of 5".
                Dim n As Integer = MarkedFeatAndOprList.IndexOf(item) + 1
                InfoProgressbar = New ClsStatusBarInfo(MarkedFeatAndOprList.Count)
                InfoProgressbar.Value = n
                ' These flags mark the item as being written, and the lines at the end of the loop
                ' set its final state. Items skipped by Continue For keep IsMarkedForWriteIt True.
                item.IsAlreadyPresentInPP = False
                item.IsMarkedForWriteIt = True
                ' EInstellpunkt features will be written only, if the operation 2357 was selected
                ' Write EInstellpunkt feature only for operation 3 = CNC_FEATURES_AND_ALIGNMENT
                Select Case Me.i_Operation
                    Case ENUM_OPERATION.Replace_Popunkt_By_Feature_At_EINSTELLPUNKT
                        If item.FeatureOrOperation.IsEinstellpunkt = True AndAlso Me.i_VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.IndexOf(item) = -1 Then
                            Continue For
                        End If
                        ' Write CNC_FEATURES_AND_ALIGNMENT and NOT MEASUREMENT_ROUTINE
                    Case ENUM_OPERATION.CNC_FEATURES_AND_ALIGNMENT
                        If Me.i_VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte.IndexOf(item) = -1 Then Continue For
                    Case ENUM_OPERATION.WRITE_ALIGNMEMT
                        If Me.i_VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.IndexOf(item) = -1 Then Continue For
                End Select
                Dim sItem As String = String.Empty
                ' The PO point is located by the item ID and the cursor is placed behind it. Its
                ' comment is kept so it can be copied to the new feature after the PO point is
                ' removed.
                i_Cmd = ClsCommandsWrapper.FindCmdInstanceOfPOPunktByIDAndPositionCursorBehind(Me.i_Cmds, item.ID)
                Dim VPointCmd2 As ClsCommandWrapper = New ClsCommandWrapper(i_Cmd, Nothing)
                Dim VPointComment As String = VPointCmd2.WFeature.FeatureComment
                ' Assign wrapped PO point to CSVFeature for taking the defaults from the PO points
                If item.FeatureOrOperation.WrappedPOPunkt Is Nothing Then
                    item.FeatureOrOperation.WrappedPOPunkt = VPointCmd2
                End If
                ' sItem keeps the PO command's ID for the progress message and for
                ' UpdateTheRPSAlignmentCommand, because the writers move i_Cmd before that call.
                sItem = i_Cmd.ID
                InfoProgressbar.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ReplacingVectorPointFor} {sItem} ..."
                progress.Report(InfoProgressbar)
                Dim tmpCmd_AlignmentLoop_O As PCDLRN.Command = Nothing
                Dim tmpCmd_ResatrAlignment_HO As PCDLRN.Command = Nothing
                Dim tmpCmd_RecallAlignment_S As PCDLRN.Command = Nothing
                ' Applies only to the three company settings and to non-laser features. Two
                ' commands of type 150 and a recall of the external alignment are added behind the
                ' PO point, and all three are removed once the feature is written. PC-DMIS is
                ' hidden while they are added and shown again only when IsPCDVisible is set.
                If (Company = ENUM_COMPANIES.AUDI_HC_CSV_SORTING) OrElse (Company = ENUM_COMPANIES.DCX_SHIFTED_CSV_SORTING) OrElse (Company = ENUM_COMPANIES.DCX_BRACKET_CSV_SORTING) Then
                    If VerifyIf.IsLaserFeature(i_Cmd) = False Then                                     ' IsLaserFeature = False
        ' *****
        ' For the reason of that, that the PO command will perhaps be deleted by an operation and/or the measured PO will be moved and will render into an other alingment loop there should be a second recall alignment ablauf 
                    ' When in the middle of a BMWIpp it is coming to an AlMa
                    ' The AlMa can be moved behind the PO command, because the AlMa can be ignored by the Pre run, because criteria for a darsteller beziehen one onother is the same in both alignment loops 
                    ' This is no longer compatibel for a darsteller from an alignment loop which will be regarded by the Pre run and the darsteller from that alignmen loop which will not be regarded by the Pre run
                        tmpCmd_AlignmentLoop_O = i_Cmds.Add(CType(150, OBTYPE), True)
                        VPointCmd2.Uid.FindCommandAndPositionCursorBehindIt()
                        tmpCmd_ResatrAlignment_HO = i_Cmds.Add(CType(150, OBTYPE), True)
                        i_Cmds.Application.Visible = False
                        tmpCmd_RecallAlignment_S = Schreibe_DMISLikeToPP.Schreibe_WKS_RecallAlignmentExternal(i_Cmd)
                        If CSVFeaturesPresenter.CSVSettings.IsPCDVisible Then i_Cmds.Application.Visible = True
                    End If
                End If

                ' Find PO point and position cursor behind it
                i_Cmd = ClsCommandsWrapper.FindCmdInstanceOfPOPunktByIDAndPositionCursorBehind(i_Cmds, item.ID)
' *****

                item.FeatureOrOperation.ArmAssignment = Read_ArmAssignmentFromCommand(i_Cmd)
                ' Write OPR
                OPRCSVFeature = TryCast(item.FeatureOrOperation, ProcessINSFile.CSV_OPR)
                ' OPR path. The OPR's feature takes the PO command as its source of defaults and
                ' is in replace mode only while Schreibe_OPR runs. It counts as RPS when the 3-2-1
                ' alignment contains its name with "_PO" appended.
                If OPRCSVFeature IsNot Nothing Then
                    OPRCSVFeature.CSVFeature.AssignWrappedPOPointCommand(i_Cmd)
                    OPRCSVFeature.CSVFeature.IsInReplaceByFeatureMode = True
                    ' Set IsRPS property for the CSVFeature
                    Dim RPSAlignmentFeature As ProcessINSFile.o321AlignmentFeature = Nothing
                    If Cls321AL IsNot Nothing Then RPSAlignmentFeature = Cls321AL.FindFeatureIn321AlignmentByName(OPRCSVFeature.Name & "_PO", Cls321AL.FeaturesIn321Alignment)
                    If RPSAlignmentFeature IsNot Nothing Then
                        OPRCSVFeature.CSVFeature.IsRPS = True
                        AlignmentFeaturesAllowedToMeasureWriteorAdjustList.Add(RPSAlignmentFeature)
                    Else
                        OPRCSVFeature.CSVFeature.IsRPS = False
                    End If
                    VerifyIf.IsFeatureNebenRPSOrEinstellpunkt(OPRCSVFeature.CSVFeature, i_Cmds)
                    SchreibeOPRFeature.Schreibe_OPR(item, OPRCSVFeature, i_Cmd, True, Nothing, progress)
                    OPRCSVFeature.CSVFeature.IsInReplaceByFeatureMode = False

                    ' After the write, the alignment command is updated from the old PO ID to the
                    ' new feature. Then each feature of the OPR that is referenced by ZZ gets its
                    ' referencing commands updated.
                    Cls321AL?.UpdateTheRPSAlignmentCommand(sItem, OPRCSVFeature.CSVFeature)
                    If OPRCSVFeature.IsReferencedByZZ Then
                        For Each FeatStart As ProcessINSFile.ClsCSVFeature In OPRCSVFeature.FeatureInExecutionOrder
                            If FeatStart.IsReferencedByZZ Then
                                Update_ReferenzedZZCmdsInPartProgram(FeatStart, i_Cmds)
                            End If
                        Next
                    End If
                End If
                ' Write Feature
                CSVFeature = TryCast(item.FeatureOrOperation, ProcessINSFile.ClsCSVFeature)
                ' Feature path. The feature recalls WKS and is in replace mode while it is
                ' written. Its RPS status comes from looking up the ID of its vector point command
                ' in the 3-2-1 alignment.
                If CSVFeature IsNot Nothing Then
                    CSVFeature.RecallAlignmentID = "WKS"
                    CSVFeature.IsInReplaceByFeatureMode = True
                    ' Set IsRPS property for the CSVFeature
                    Dim RPSAlignmentFeature As ProcessINSFile.o321AlignmentFeature = Nothing
                    Dim RPSPCmdWrapper As ClsCommandWrapper = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, CSVFeature.CSVFeatureName, CSVFeature.CSVSettings.Firma)
                    If Cls321AL IsNot Nothing AndAlso RPSPCmdWrapper IsNot Nothing Then RPSAlignmentFeature = Cls321AL.FindFeatureIn321AlignmentByName(RPSPCmdWrapper.ID, Cls321AL.FeaturesIn321Alignment)
                    If RPSAlignmentFeature IsNot Nothing Then
                        CSVFeature.IsRPS = True
                        CSVFeature.RPSAlignmentFeature = RPSAlignmentFeature
                        ' Print out the z-Value also, if RPS Feature is a feature at the Einstellpunkt ***
                        If CSVFeaturesPresenter.VM_CSVSettings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = True Then CSVFeature.RPSAlignmentFeature.IsCommentInRPSAlignment = True
                        ' *****
                        AlignmentFeaturesAllowedToMeasureWriteorAdjustList.Add(RPSAlignmentFeature)
                    Else
                        CSVFeature.IsRPS = False
                    End If
                    ' Examine if feature is Einstellpunkt
                    If RPSPCmdWrapper IsNot Nothing Then
                        ' Runs only when a vector point command exists. CNC_FEATURES_AND_ALIGNMENT
                        ' marks the feature as Einstellpunkt. Other operations test NebenRPS and,
                        ' if it is set, whether the vector point lies in the WKS alignment loop.
                        Select Case CSVFeature.Operation
                            Case ENUM_OPERATION.CNC_FEATURES_AND_ALIGNMENT
                                CSVFeature.IsEinstellpunkt = True
                            Case Else
                                CSVFeature.IsNebenRPS = VerifyIf.IsFeatureNebenRPSOrEinstellpunkt(CSVFeature, i_Cmds)
                                ' Measured as feature in alignment loop
                                If CSVFeature.IsNebenRPS = True Then
                                    Dim RPSPCmdWrapper2 As ClsCommandWrapper
                                    RPSPCmdWrapper2 = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, CSVFeature.CSVFeatureName, CSVFeature.CSVSettings.Firma)
                                    CSVFeature.IsNebenRPSInWKSAlignmentLoop = VerifyIf.IsFeatureInAlignmentLoop(RPSPCmdWrapper2.Command, "WKS")
                                End If
                        End Select
                        ' Each axis flagged in AlnAxis is added once to the RPS feature's adjust
                        ' list. Example: with fx and fz set and the list holding "X", the list
                        ' becomes "X", "Z".
                        If CSVFeature.AlnAxis.fx AndAlso CSVFeature.RPSAlignmentFeature.AdjustAxisList.IndexOf("X") = -1 Then
                            CSVFeature.RPSAlignmentFeature.AdjustAxisList.Add("X")
                        End If
                        If CSVFeature.AlnAxis.fy AndAlso CSVFeature.RPSAlignmentFeature.AdjustAxisList.IndexOf("Y") = -1 Then
                            CSVFeature.RPSAlignmentFeature.AdjustAxisList.Add("Y")
                        End If
                        If CSVFeature.AlnAxis.fz AndAlso CSVFeature.RPSAlignmentFeature.AdjustAxisList.IndexOf("Z") = -1 Then
                            CSVFeature.RPSAlignmentFeature.AdjustAxisList.Add("Z")
                        End If
                    End If
                    CSVFeature.AssignWrappedPOPointCommand(i_Cmd)
                    If SchreibeCSVFeature.Schreibe_CSVFeature(item, CSVFeature, i_Cmd, True, Nothing, progress) = False Then
                        ' Ends the run; the Finally blocks below still remove the saved alignment
                        ' and restore the group and IsWriteTip, and the caller shows the message.
                        Throw New Exception($"Feature {CSVFeature.ID} could not be written")
                    End If
                    CSVFeature.IsInReplaceByFeatureMode = False
                    ' PC-DMIS is hidden while the alignment command is updated and shown again
                    ' only when IsPCDVisible is set.
                    i_Cmd.Application.Visible = False

                    Cls321AL?.UpdateTheRPSAlignmentCommand(sItem, CSVFeature)
                    If CSVFeaturesPresenter.CSVSettings.IsPCDVisible Then i_Cmds.Application.Visible = True

                    If CSVFeature.IsReferencedByZZ Then
                        Update_ReferenzedZZCmdsInPartProgram(CSVFeature, i_Cmds)
                    End If
                    ' *** Replace also all references
                    For Each newuid As ClsUID In item.CmdsWithRefIDToUpdateList
                        Dim newCmd As PCDLRN.Command = i_Cmds.FindByUniqueID(newuid.Hi, newuid.Lo)
                        If newCmd IsNot Nothing Then
                            Dim tmpRefPoint As New ClsPCDPointDataWrapper
                            newCmd.FeatureCommand.GetData(tmpRefPoint, CType(1, FDATA_TYPES), CType(2, FDATA_DATASET), CType(13, FDATA_COORDSYS), i_Cmds.CurrentAlignment.ID, CType(0, ENUM_PLANE_TYPE))
                            newCmd.SetExpression(CSVFeature.IDFullNameInPP, CType(3, ENUM_FIELD_TYPES), 0)
                            newCmd.FeatureCommand.PutData(tmpRefPoint, CType(1, FDATA_TYPES), CType(2, FDATA_DATASET), CType(13, FDATA_COORDSYS), i_Cmds.CurrentAlignment.ID, CType(0, ENUM_PLANE_TYPE))
                            tmpRefPoint.FinalReleasePointDataComObject()
                        End If
                    Next
                End If

                ' Clean-up order: the two inserted commands first, then the PO vector point found
                ' again by ID, then the recall alignment. The PO point is removed only here, after
                ' its feature has been written.
                If tmpCmd_AlignmentLoop_O IsNot Nothing Then tmpCmd_AlignmentLoop_O.Remove()
                If tmpCmd_ResatrAlignment_HO IsNot Nothing Then tmpCmd_ResatrAlignment_HO.Remove()

                cmd = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, item.ID, Company)
                If cmd IsNot Nothing Then cmd.Uid.Remove()
                If tmpCmd_RecallAlignment_S IsNot Nothing Then tmpCmd_RecallAlignment_S.Remove()

                ' The new feature command, found by the same ID, becomes the item's wrapped
                ' command and sets its part-program index. The old PO wrapper is dropped, and the
                ' PO comment is copied only when the feature has none.
                Dim FeatureCmd As ClsCommandWrapper = Common.PCDWrapper.SharedClasses.ClsGiveMe.FeatureCommandFromPP(i_Cmds, item.ID)
                If FeatureCmd IsNot Nothing Then
                    item.IndexInPP = FeatureCmd.Uid.IndexInPP
                    item.UidPCDCmd = FeatureCmd.Uid
                    item.WrappedCmd = FeatureCmd
                    ' Die Merkmalkommandos im PP wurden upgedatet und deswegen werden die alten Wrapped PO diese sind obsolet werden 
                    item.POPunktWrapped = Nothing
                    If FeatureCmd.WFeature IsNot Nothing AndAlso String.IsNullOrEmpty(FeatureCmd.WFeature.FeatureComment) Then FeatureCmd.WFeature.FeatureComment = VPointComment
                End If
                ' Final state of a written item: present in the part program, no longer a vector
                ' point, and marked neither for writing nor for alignment creation.
                item.IsSelectedToCreateAnAlignment = False
                item.IsAlreadyPresentInPP = True
                item.IsVectorPointAlreadyPresentInPP = False
                item.IsMarkedForWriteIt = False
                progress.Report(InfoProgressbar)
            Next
            Finally
            ' Removes the alignment that was saved temporarily before the loop, also when the
            ' run is cancelled or fails.
            If tmpCmd_0_0_0_2 IsNot Nothing Then tmpCmd_0_0_0_2.Remove()
            End Try
            ' ****
            Dim AllImportantAlignmentFeatures As New List(Of String)
            ' Post-processing runs only when a 3-2-1 alignment was found before the loop.
            If Cls321AL IsNot Nothing Then
                i_Cmds.Application.Visible = False
                Dim AlignmentIsPresentInPP As Boolean = False
' Go behind the Alignment_Beginn_Command and examing
                i_Cmd = i_Cmds.Item(AlignmentFeaturesPresenter.Alignment_Name)
                i_Cmd.Next()
                If String.Equals(i_Cmd.ID, AlignmentFeaturesPresenter.Label_HRPS) = True Then AlignmentIsPresentInPP = True
' *****
                For n As Integer = 1 To 30
                    i_Cmd.Prev()
                    If String.Equals(i_Cmd.ID, AlignmentFeaturesPresenter.Alignment_Name) = True Then
                        Dim AlignCmdWrapper As New ClsCommandWrapper(i_Cmd, Nothing)
                        ' When Label_HRPS follows the alignment, the alignment command is redrawn.
                        If AlignmentIsPresentInPP = True Then
                            i_Cmd.ReDraw()
                        End If
                        Dim _321Begin As New Cls321Alignment(i_Cmd, Nothing)
                        Dim WrapAlignCmd As New ClsCommandWrapper(_321Begin.Cmd321Align, Nothing)
                        Dim FeatureItem As String = String.Empty
                        ' First possible one
                        FeatureItem = _321Begin.Cmd321Align.GetText(CType(4, ENUM_FIELD_TYPES), 1)
                        If AllImportantAlignmentFeatures.IndexOf(FeatureItem) = -1 Then AllImportantAlignmentFeatures.Add(FeatureItem)
                        ' ... second and third possible one
                        FeatureItem = _321Begin.Cmd321Align.GetText(CType(4, ENUM_FIELD_TYPES), 2)
                        If AllImportantAlignmentFeatures.IndexOf(FeatureItem) = -1 Then AllImportantAlignmentFeatures.Add(FeatureItem)
                        FeatureItem = _321Begin.Cmd321Align.GetText(CType(4, ENUM_FIELD_TYPES), 3)
                        If AllImportantAlignmentFeatures.IndexOf(FeatureItem) = -1 Then AllImportantAlignmentFeatures.Add(FeatureItem)
                        FeatureItem = _321Begin.Cmd321Align.GetText(CType(5, ENUM_FIELD_TYPES), 1)
                        If AllImportantAlignmentFeatures.IndexOf(FeatureItem) = -1 Then AllImportantAlignmentFeatures.Add(FeatureItem)
                        FeatureItem = _321Begin.Cmd321Align.GetText(CType(5, ENUM_FIELD_TYPES), 2)
                        If AllImportantAlignmentFeatures.IndexOf(FeatureItem) = -1 Then AllImportantAlignmentFeatures.Add(FeatureItem)
                        FeatureItem = _321Begin.Cmd321Align.GetText(CType(6, ENUM_FIELD_TYPES), 1)
                        If AllImportantAlignmentFeatures.IndexOf(FeatureItem) = -1 Then AllImportantAlignmentFeatures.Add(FeatureItem)
                        ' Stops at the first listed name that is a known item and not a hole.
                        For Each Item As String In AllImportantAlignmentFeatures
                            Dim FeatAndOpr As ViewModel_FeatureAndOperation
                            FeatAndOpr = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(Item)
                            If FeatAndOpr IsNot Nothing AndAlso FeatAndOpr.FeatureOrOperation.IsHole = False Then Exit For
                        Next
                        ' MeasAllFeatAlways is set on the alignment's command. The edit window
                        ' hidden here is shown again in the Finally of ReplacePOFeaturesAsync.
                        Dim MeasAllFeatCmd As AlignCmnd = _321Begin.Cmd321Align.AlignmentCommand
                        If MeasAllFeatCmd IsNot Nothing Then
                            ' Set current part program command to top, because the reposition of current third point P3 command will be done without removing it
                            ' Otherwise will be created a runtime error of PC
                            i_PCD.ActivePartProgram.EditWindow.Visible = False
                            MeasAllFeatCmd.MeasAllFeatAlways = True
                        End If
                        Exit For
                    End If
                Next
                If CSVFeaturesPresenter.CSVSettings.IsPCDVisible = True Then i_Cmds.Application.Visible = True
                ' The cursor goes behind the done label, so comments and dimensions for the RPS
                ' alignment features are written there in FeaturesInRPSAlignmentSortedList order.
                i_Cmd = i_Cmds.Item(AlignmentFeaturesPresenter.Label_Done)
                Dim WrapAlignmentCmd2 As New ClsCommandWrapper(i_Cmd, Nothing)
                WrapAlignmentCmd2.Uid.FindCommandAndPositionCursorBehindIt()

                Dim AlignmentFeaturesList As List(Of String) = (From items In FeaturesInRPSAlignmentSortedList Select items.ID).ToList()
                InfoProgressbar.PGBMaximum = AlignmentFeaturesList.Count
                For Each item As String In AlignmentFeaturesList
                    Dim n As Integer = AlignmentFeaturesList.IndexOf(item) + 1
                    InfoProgressbar = New ClsStatusBarInfo(AlignmentFeaturesList.Count)
                    InfoProgressbar.Value = n
                    ' Example: the second of four features shows "2", the localized "of" text and
                    ' "4", with the feature ID in the message line.
                    InfoProgressbar.ProgressMessage = String.Format("{0} {1} {2}", n, s_localizationService.GetString("Activity_Of"), AlignmentFeaturesList.Count)
                    InfoProgressbar.Message = String.Format("{0} {1} ...", s_localizationService.GetString("Activity_SchreibeMerkmalFür"), item)
                    progress.Report(InfoProgressbar)
                    SchreibeMerkmalRPSFeatureNachLabelDone(item)
                Next
            End If
            Finally
            ' Runs after success, failure or cancellation, and after the inner Finally has removed
            ' the saved alignment.
            If CurrentGroup IsNot Nothing Then
                ' Collapse Group, and if was collapsed before
                If CurrentGroup.WasGroupCollapsed = True Then CurrentGroup.CollapseGroup()
            End If

            CSVFeatures.CSVSettings.IsWriteTip = IsWriteTip
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Writes comment and dimension for alignment features behind the done label, but only when
    ''' Label_HRPS directly follows it. The names come from the given list in reverse order plus the
    ''' symmetry-point features. They are then ordered by their position in the alignment command's
    ''' feature list, and names not in that list go last.
    ''' </summary>
    Private Sub AusgabeDerRPSElemente(AlignmentFeatureFromMR As ProcessINSFile.ClsAlignmentFeaturesFromMeasurementRoutine, sAlgnFeatures As List(Of String), ByVal progress As IProgress(Of ClsStatusBarInfo))
        Dim AskedPCFeatures As List(Of String) = (From Item In AlignmentFeatureFromMR.AlignmentCommmandsWrapper.FeatureListWrapped
                 Where Item IsNot Nothing AndAlso String.IsNullOrEmpty(Item.ID) = False
                 Select Item.ID).ToList
        ' Sort all features, but sorting result in reverse order

        Dim AllImportantAlignmentFeatures As List(Of String) = Enumerable.Reverse(sAlgnFeatures.ToArray).ToList()
        AllImportantAlignmentFeatures.AddRange(AlignmentFeatureFromMR.FeaturesReferencedInSymmetryPointsInMainAlignmentLoopList)
        ' Order By is stable, so names with equal keys keep their earlier order. Example: asked
        ' list A, B and names C, B, A give A, B, C, because C has key Integer.MaxValue.
        Dim AllImportantAlignmentFeaturesSorted As List(Of String) =
                (From it In AllImportantAlignmentFeatures
          Order By (If(AskedPCFeatures.IndexOf(it) = -1, Integer.MaxValue, AskedPCFeatures.IndexOf(it)))).ToList()
        ' Reverse because, last alignment point will be entered first in part program
        i_Cmd = i_Cmds.Item(AlignmentFeaturesPresenter.Label_Done)
        i_Cmd.Next()
        ' Only when Label_HRPS follows the done label does the method step back and set the
        ' insertion point after the done label; otherwise nothing is written.
        If String.Equals(i_Cmd.ID, AlignmentFeaturesPresenter.Label_HRPS) Then
            i_Cmd.Prev()
            ' schreibe PP.Select oder InsertionPointAfter  'EINFUEGEPUNKT hinter den cmd = i_Cmd platzieren, from the original function mit folgende Bedienungsfolge verstehen

            i_Cmds.InsertionPointAfter(i_Cmd)
'*** Insert all RPS features ***
            Dim InfoProgressbar = New ClsStatusBarInfo() With {.PGBMaximum = AllImportantAlignmentFeaturesSorted.Count}
            ' Progress counts from 1 to the number of sorted names, and each report reuses the
            ' same status object.
            Dim n As Integer = 0
            For Each AlignmentFeatureName As String In AllImportantAlignmentFeaturesSorted
                n = n + 1
                InfoProgressbar.Value = n
                progress.Report(InfoProgressbar)
                Me.SchreibeMerkmalRPSFeatureNachLabelDone(AlignmentFeatureName)
            Next
        End If
    End Sub
    ''' <summary>
    ''' ReadOnly fields can only be set here. A failure is shown in a message box and is not
    ''' rethrown.
    ''' </summary>
    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim ConstFctName As String = $"{ConstClassName} - Sub New()"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            CSVFeatures = CSVFeaturesPresenter.CSVFeatures
            SchreibeOPRFeature = New ClsSchreibeOPR
            SchreibeCSVFeature = New ClsSchreibeCSVFeature
            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ConstFctName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the item by ID and writes at i_Cmd, choosing by company setting: either its quality
    ''' criterion, or its dimension comment and dimension. Returns True when no item matches or
    ''' writing succeeds. An unsupported company or any error shows a message box and returns False.
    ''' </summary>
    Private Function SchreibeMerkmalRPSFeatureNachLabelDone(sItem As String) As Boolean
        Dim ConstFctName As String = $"{ConstClassName}_{NameOf(SchreibeMerkmalRPSFeatureNachLabelDone)}"
        SchreibeMerkmalRPSFeatureNachLabelDone = False

        Try
            Dim ArmAssignmentFeat As ViewModel_FeatureAndOperation
            ArmAssignmentFeat = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(sItem)
            If ArmAssignmentFeat IsNot Nothing Then
                Dim CSVFeature As ProcessINSFile.ClsCSVFeature = ArmAssignmentFeat.FeatureOrOperation.GetCSVFeature
                Select Case CSVFeature.CSVSettings.Firma
                    Case ENUM_COMPANIES.AUDI_HC_CSV_SORTING, ENUM_COMPANIES.DCX_SHIFTED_CSV_SORTING, ENUM_COMPANIES.DCX_BRACKET_CSV_SORTING
                        ' PO weg ***
                        ' Schreibe die Comment uND DIMENSION zu einem PCCMD aus der CSVFeatures, wobei die komments und die dimensionen komplett geschrieben werden
                        ' die eventuell nötige graphik slots mit zu schreiben
                        Dim CSVFeature2 As ProcessINSFile.ClsCSVFeature
                        ' For a feature measured inside a contour point, the alignment feature of
                        ' its OPR supplies the criterion instead of the feature itself.
                        If CSVFeature.IsMeasuredAsFeatureInsideAContourPoint Then     ' OPR 2387 is for PO located in the contour line
                            ' Modify comment and output dimension of optical system
                            ' Read OPR from CSV
                            ' Write OPR-comment, OPR-dimension
                            CSVFeature2 = CSVFeature.OPR.GetCSVFeatureForAlignment
                            Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(i_Cmd, CSVFeature2, Nothing, 2, Nothing)
                        Else
                            Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(i_Cmd, CSVFeature, Nothing, 2, Nothing)
                        End If

                    Case ENUM_COMPANIES.BRP_HC_CSV_SORTING, ENUM_COMPANIES.MERCEDES_HEAD_COVER_CSV_SORTING, ENUM_COMPANIES.JLR_HC_CSV_SORTING
                        ' This branch moves i_Cmd to each command the writer returns, so the
                        ' dimension lands behind its comment.
                        Dim WPCSVnCMD As New ClsWritePCDCommandsFromCSVFeature(CSVFeature, i_AsyncWorker)
                        i_Cmd = WPCSVnCMD.Schreibe_DimensionComment(i_Cmd)
                        i_Cmd = WPCSVnCMD.Schreibe_Dimension(i_Cmd)

                    Case Else
                        Throw New Exception("Not yet supported company: " & CSVFeature.CSVSettings.Firma.ToString)

                End Select
            End If
            SchreibeMerkmalRPSFeatureNachLabelDone = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ConstFctName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Checks the master, slave and both-arms flags in that order, and the first flag that is True
    ''' decides; Exit Try skips the rest. MASTER_ARM is the result when no flag is set or reading
    ''' throws.
    ''' </summary>
    Private Function Read_ArmAssignmentFromCommand(cmd As Command) As ProcessINSFile.ENUM_ARMASSIGNMENT
        Dim i_ArmAssignmentOPR As ProcessINSFile.ENUM_ARMASSIGNMENT = ProcessINSFile.ENUM_ARMASSIGNMENT.MASTER_ARM
        Try
'These information about arm assignments will be read for PO features, which are present in the main Alignment Loop
            If cmd.MasterArm = True Then
                i_ArmAssignmentOPR = ProcessINSFile.ENUM_ARMASSIGNMENT.MASTER_ARM                    ' Master
                Exit Try
            End If
            If cmd.SlaveArm = True Then
                i_ArmAssignmentOPR = ProcessINSFile.ENUM_ARMASSIGNMENT.SLAVE_ARM                    ' Slave
                Exit Try
            End If
            If cmd.BothArms = True Then
                i_ArmAssignmentOPR = ProcessINSFile.ENUM_ARMASSIGNMENT.BOTH                    ' Both
                Exit Try
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(Read_ArmAssignmentFromCommand), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return i_ArmAssignmentOPR
    End Function

    ''' <summary>
    ''' UI-thread entry point. It sets the shared fields, connects to PC-DMIS, imports the IPD file,
    ''' builds and sorts the item list, checks prerequisites, and runs ReplacePOWork on the thread
    ''' pool. Each Exit Try goes straight to Finally, which resets the status bar, cursor and
    ''' PC-DMIS visibility. Other errors are shown in a message box, and cancellation is ignored.
    ''' </summary>
    Public Async Function ReplacePOFeaturesAsync(
        _CSVFeaturesPresenter As ViewModel_CSVFeatures, operation As ENUM_OPERATION, Optional isNebenRPS As Boolean = False, Optional cancellationToken As CancellationToken = Nothing) As Task

        Dim ConstFctName As String = $"{ConstClassName} - {NameOf(ReplacePOFeaturesAsync)}"


        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            i_VM_FeaturesAndOperationsInExecutionOrder = Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            AlignmentFeaturesPresenter = i_VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
            Me.MainWindowPresenter = _CSVFeaturesPresenter.VM_MainWindow
            StatusBarPresenter = Me.MainWindowPresenter.VM_StatusBar
            Me.i_Operation = operation
            Me.i_sOf = Me.CSVFeaturesPresenter.Localize.Activity.Activity_Of
            Me.i_IsNebenRPS = isNebenRPS
            'Get ActivePartProgram (i_actionAfterPCDWasConnected should do this)
            If WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, Me.CSVFeaturesPresenter) = False Then Exit Try
            Dim sIPDFileName As String = Me.CSVFeaturesPresenter.VM_CSVSettings.IPDFileName
            Dim IPDFromIPDFile As IPDDefaults.ENUM_IPDFILE = IPDDefaults.ImportIPDFileAndManageAllConditions(Me.CSVFeaturesPresenter.CSVFeatures.IPDDefaults, sIPDFileName, Avalon_Window.WindowTitle)
            ' An unreadable IPD file ends the run.
            If IPDFromIPDFile = IPDDefaults.ENUM_IPDFILE.FILE_CANT_READ Then Exit Try

            ' ****
            ' Examine criteria, if necessary to exam measured as feature in the main alignment loop for PO features
            Select Case operation
                Case ENUM_OPERATION.CNC_FEATURES_AND_ALIGNMENT,
                     ENUM_OPERATION.Replace_Popunkt_By_Feature_At_EINSTELLPUNKT,
                     ENUM_OPERATION.MEASUREMENT_ROUTINE,
                     ENUM_OPERATION.AdjustAxisAtRPS,
                     ENUM_OPERATION.WRITE_ALIGNMEMT
                    ' Examine all PO vector points, which are in the main alignment loop
                    Dim tmpA As New ClsExaminePOVectorPoints()
                    ' Supported operations get their items by examining the PO points. Any other
                    ' operation shows a warning and then browses the part program for all PO
                    ' points instead.
                    MarkedFeatAndOprList = Await tmpA.ExaminePOFeaturesAsync(CSVFeaturesPresenter, operation, cancellationToken)
                Case Else
                    CustomMessageBox.Show($"Unsupported Operation: {operation.ToString}", ConstFctName, MessageBoxButton.OK, MessageBoxImage.Warning)
'*** Take all MarkedFeatAndOprList ****
                    Dim clsA As New ClsBrowsePPForPOPoints(Me.CSVFeaturesPresenter)
                    MarkedFeatAndOprList = clsA.Browse_PPForPOPoints()
            End Select
            ' Sorting by IndexInPP puts the items in part-program order, which ReplacePOWork
            ' relies on for its first item and for write order.
            If MarkedFeatAndOprList IsNot Nothing AndAlso MarkedFeatAndOprList.Count > 1 Then
                MarkedFeatAndOprList = (From it As ViewModel_FeatureAndOperation In MarkedFeatAndOprList Order By it.IndexInPP).ToList
            End If
            ' Keeps only items whose wrapped command is written in the RPS alignment, in the order
            ' of the sorted list.
            FeaturesInRPSAlignmentSortedList = (From SortFeature In MarkedFeatAndOprList
                                                 Where (SortFeature.WrappedCmd IsNot Nothing) AndAlso VerifyIf.IsCommandWrittenInRPSAlignment(SortFeature.WrappedCmd)
                                                 Select SortFeature).ToList
            ' Maximize PC and make PP visible
            i_PCD.Maximize()
            If CSVFeaturesPresenter.CSVSettings.IsPCDVisible = False Then i_PCD.Visible = False
            ' Save the treeview expansion status before operation.
            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_StoreExpandedStatus()

            ' Unsupported marked features, or a missing COP command, end the run before anything
            ' is written.
            If WritePCDCommands.Verify_ThatAllMarkedFeaturesAreSupported(_CSVFeaturesPresenter, Me.i_Cmds, Me.i_Operation) = False Then Exit Try
            ' Verify whether the COP command is present in the program before starting to write it.
            If _CSVFeaturesPresenter.VM_FeaturesThatNeedsCOPCommand.Count > 0 AndAlso _CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD.IsCOPPresentInPP = False Then
                CustomMessageBox.Show(_CSVFeaturesPresenter.Localize.Activity.Messagbox_COPCommandIsMissing_Message, _CSVFeaturesPresenter.Localize.Activity.Messagbox_COPCommandIsMissing_Caption, MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Try
            End If

            ' Make settings in CSVFeature-class the same as the settings in the CSVFeatureViewModel s._Settings
            CSVFeatures.CSVSettings = CSVFeaturesPresenter.VM_CSVSettings._Settings

            ' Progress created here captures the UI synchronization context, so reports from the
            ' worker thread run this callback on the UI thread. Reports for progress bar TWO
            ' replace the second bar and stop there; all others update the main bar and its texts.
            Dim progressIndicator As IProgress(Of ClsStatusBarInfo) = New Progress(Of ClsStatusBarInfo)(
            Sub(info)
                If info.ForProgressbar = ClsStatusBarInfo.ENUM_PROGRESSBAR.TWO Then
                    StatusBarPresenter.ProgressBarTwo = New ClsProgressBarPresenter(info)
                    Exit Sub
                End If
                '  Normal
                StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible
                StatusBarPresenter.ProgressBar.Maximum = info.PGBMaximum
                StatusBarPresenter.ProgressBar.Value = CStr(info.Value)
                StatusBarPresenter.Hauptaktivität.Text = info.Message
                StatusBarPresenter.Progress.Text = CStr(info.Value) & " " & CSVFeaturesPresenter.Localize.Activity.Message_Of & " " & CStr(info.PGBMaximum)
            End Sub)

            MainWindowPresenter.Cursor = Cursors.Wait
            ' The token passed to Task.Run only stops a task that has not started yet; once
            ' running, ReplacePOWork checks it for each item. Errors from the worker are rethrown
            ' at this Await.
            Await Task.Run(Sub() ReplacePOWork(progressIndicator, cancellationToken), cancellationToken)
            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
            ' After writing the alignment, the flag for a PO-written alignment is cleared.
            Select Case Me.i_Operation
                Case ENUM_OPERATION.WRITE_ALIGNMEMT
                    Me.i_VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.IsPOWrittenAlignmentPresent = False
            End Select
            ' The list view is refreshed because the items' flags and wrapped commands changed
            ' during the run.
            CSVFeaturesPresenter.Command_UpdateListCollectionView.Execute(Nothing)
            ' Store the treeview expansion status after operation.
            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_StoreExpandedStatus()
            ' Update the comments in Inspection files.
            If CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles IsNot Nothing Then
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.UpdateMappenComment()
            End If
        Catch OpCan As OperationCanceledException
        ' Ignore this exception.
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ConstFctName, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            'finalizing code here.
            'system is ready to take input and draw the mainwindow
            'hide progress bars
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
            If StatusBarPresenter.ProgressBarTwo IsNot Nothing Then
                StatusBarPresenter.ProgressBarTwo.Visibility = Visibility.Hidden
            End If
            StatusBarPresenter.Progress.Text = String.Empty
            MainWindowPresenter.Cursor = Cursors.Arrow
            ' PC-DMIS and its edit window are shown again, undoing the hiding done during the run.
            If i_PCD IsNot Nothing Then
                i_PCD.Visible = True
                With i_PCD.ActivePartProgram.EditWindow
                    If Not .Visible Then .Visible = True
                End With
            End If
        End Try
    End Function

End Class
