' Writes alignment logic into a PCDLRN part program: label-and-jump skeletons that frame an
' alignment block, a single marker comment, and an iterative alignment command whose result is
' saved to an external file. Each writer starts from a given command and moves the insertion point
' behind it. It then chains every new command off the one returned by the previous write, so the
' call order is the program order. Stored command UIDs let a writer jump back behind an earlier
' label and keep inserting there. The per-axis feature groups decide which axes the iterative
' alignment uses, and errors go to a shared dialog service instead of propagating.
Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Partielle Klasse zum Schreiben der Alignment Kommandos
''' </summary>
Partial Public Class ClsWritePOAlignment


#Region "Fields"

    Private _cancellationTokenSource As System.Threading.CancellationTokenSource

    Private i_AsyncWorkerPOAlignment As System.ComponentModel.BackgroundWorker

    Private i_VM_Workspace As ViewModel.ViewModel_Workspace
    Private i_VM_MainWindow As ViewModel.ViewModel_MainWindow
    ''' <summary>
    ''' Its AlignmentType decides whether the loop counter assignments are written. Its
    ''' IsPresentPartially is set to True after each structure is written.
    ''' </summary>
    Private i_VM_AlignmentFeatures As ViewModel.ViewModel_AlignmentFeatures
    Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter

    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    ''' <summary>
    ''' The command collection that Write_RPSAlignmentCommand searches by ID when it turns alignment
    ''' features into vector point commands.
    ''' </summary>
    Private i_Cmds As PCDLRN.Commands
    Private i_Cmd As PCDLRN.Command
    Private i_EinstellpunkteSchreiben As CSVConverter.Common.ENUM_EINSTELLPUNKTE_SCHREIBEN

    ''' <summary>
    ''' Per-axis alignment feature groups. Write_RPSAlignmentCommand reads only their Count and
    ''' their feature IDs: a group with three features is used for the level, two for the rotation
    ''' and one for the origin.
    ''' </summary>
    Private X_AlnFeatures As Common.ProcessINSFile.ProcessINSFile.ICSVFeatures
    Private Y_AlnFeatures As Common.ProcessINSFile.ProcessINSFile.ICSVFeatures
    Private Z_AlnFeatures As Common.ProcessINSFile.ProcessINSFile.ICSVFeatures
    Private NebenRPS_AlnFeatures As Common.ProcessINSFile.ProcessINSFile.ICSVFeatures
    Private NebenNebenRPS_AlnFeatures As Common.ProcessINSFile.ProcessINSFile.ICSVFeatures
    Private BestFit_AlnFeatures As Common.ProcessINSFile.ProcessINSFile.ICSVFeatures

    Private RPSFeaturesInX As List(Of ViewModel.ViewModel_FeatureAndOperation)
    Private RPSFeaturesInY As List(Of ViewModel.ViewModel_FeatureAndOperation)
    Private RPSFeaturesInZ As List(Of ViewModel.ViewModel_FeatureAndOperation)

    Private iFeatureCount As Integer


    ''' <summary>
    ''' Service für Meldungsanzeigen (siehe CA 1303 - UI-Strings lokalisieren)
    ''' </summary>
    Private Shared s_dialogService As ViewModel.Services.IUserDialogService = New ViewModel.Services.MessageBoxUserDialogService()

    ''' <summary>
    ''' Service für Lokalisierte Strings
    ''' </summary>
    Private Shared s_localizationService As ViewModel.Services.ILocalizationService = New ViewModel.Services.ResxLocalizationService()

    ''' <summary>
    ''' Service für UIDispatcher
    ''' </summary>
    Private Shared s_uiDispatcherService As ViewModel.Services.IUIDispatcherService = New ViewModel.Services.WpfUIDispatcherService()

    ''' <summary>
    ''' Service für Cursorform um Sanduhr anzuzeigen (CA1303)
    ''' </summary>
    Private Shared s_cursorService As ViewModel.Services.ICursorService = New ViewModel.Services.WpfCursorService()

#End Region

#Region "Readonly Fields"

    ''' <summary>
    ''' Supplies the company setting that is passed to every vector point lookup in
    ''' Write_RPSAlignmentCommand.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures

    Public ReadOnly WritePOVectorPoints As ClsWritePOVectorPoints

    ''' <summary>
    ''' Source of the CSV settings that are read while the error comment is written.
    ''' </summary>
    Private ReadOnly CSVFeatures As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures

    Private ReadOnly WritePCDCommands As ClsWritePCDCommands

#End Region

End Class

Partial Public Class ClsWritePOAlignment

#Region "Methods"

#Region "Schreiben der Alignmentstruktur"

    ''' <summary>
    ''' Schreibt die Größengruppen-Struktur. Mit RPS_ALG_CHK als Einstieg. 
    ''' RPS_CHK_ERROR als Ausstieg. 
    ''' </summary>
    Private Function SchreibePRSAlignmentStruktur(ByRef cmd As PCDLRN.Command) As List(Of Common.PCDWrapper.ClsUID)

        Dim ConstProcName As String
        ConstProcName = ConstClassName + " - " + NameOf(SchreibePRSAlignmentStruktur)

        ' Collects the UID of each command as it is written. If a later step throws, the caller
        ' still gets the UIDs of what was written so far.
        Dim UIDList As New List(Of Common.PCDWrapper.ClsUID)()
        Dim uid_Alignment As Common.PCDWrapper.ClsUID
        Dim uid_End As Common.PCDWrapper.ClsUID

        Try
            ' A Nothing command becomes an exception, so the catch shows it and the method returns
            ' an empty list.
            If cmd Is Nothing Then
                Throw New System.Exception("cmd Is Nothing")
            End If

            ' All following commands go into the parent collection of cmd, starting right behind
            ' it.
            Dim CmdsPP As PCDLRN.Commands = cmd.Parent
            CmdsPP.InsertionPointAfter(cmd)

            ' For iterative alignments the loop counter is set to 0 in front of the start label,
            ' so it is 0 whenever the structure is entered from above.
            If i_VM_AlignmentFeatures.AlignmentType = CSVConverter.Common.Enumerations.ENUM_ALIGNMENTTYPES.Iterativ Then
                cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, AlignmentLabel.Label_LoopCount, "0")
                UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))
            End If

            ' The start and end labels are written first, back to back, and both UIDs are kept.
            ' Everything else is then inserted between them by jumping back behind the start
            ' label.
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_Alignment_S, AlignmentLabel.UidLabel_S)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            uid_Alignment = New Common.PCDWrapper.ClsUID(cmd)

            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_Alignment_E, AlignmentLabel.UidLabel_E)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            uid_End = New Common.PCDWrapper.ClsUID(cmd)

            ' Moves the insertion point back behind the start label. Without this the inner
            ' commands would land after the end label.
            cmd = uid_Alignment.FindCommandAndPositionCursorBehindIt()

            ' CHK_HRPS_CHG is cleared at the top of every pass. The IF block below compares it
            ' with 1 to decide whether to restart the pass.
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "CHK_HRPS_CHG", "0")
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            ' Start, Done, HRPS and HRPS_CHK are written in this order as empty labels. Their UIDs
            ' stay reachable through AlignmentLabel, so they can serve as jump or insertion
            ' targets.
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_Start, AlignmentLabel.UidLabel_ALG_Start)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_Done, AlignmentLabel.UidLabel_ALG_Done)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_HRPS, AlignmentLabel.UidLabel_ALG_Hrps)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_HRPS_CHK, AlignmentLabel.UidLabel_ALG_HrpsChk)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            Dim uid_ALG_S As Common.PCDWrapper.ClsUID = Nothing
            Dim uid_AllDone As Common.PCDWrapper.ClsUID = Nothing
            ' The block writer receives two UIDs. uid_AllDone is used below to continue behind the
            ' block, so that call has to fill it; otherwise the lookup throws into the catch.
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_IF_ENDIF_Block(cmd, "CHK_HRPS_CHG" & " == 1", uid_ALG_S, uid_AllDone)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            ' Written behind the command the block writer returns. When the flag is 1, it is reset
            ' and control jumps back to the start label for another pass.
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "CHK_HRPS_CHG", "0")
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_GOTO_COMMANDEx(cmd, AlignmentLabel.Label_Alignment_S)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            ' Writing resumes behind the block so that AllDone follows it.
            cmd = uid_AllDone.FindCommandAndPositionCursorBehindIt()

            ' A pass that does not restart reaches AllDone and jumps straight to the end label,
            ' which skips the error section written next.
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_AllDone, AlignmentLabel.UidLabel_ALG_AllDone)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_GOTO_COMMANDEx(cmd, AlignmentLabel.Label_Alignment_E)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            ' Error section: it follows an unconditional GOTO, so it is reached only by a jump to
            ' this label. For iterative alignments it resets the loop counter again, then shows a
            ' comment.
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_Error, AlignmentLabel.UidLabel_ALG_Error)
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            ' 14.01.2021 für Alignment iterativ
            If i_VM_AlignmentFeatures.AlignmentType = CSVConverter.Common.Enumerations.ENUM_ALIGNMENTTYPES.Iterativ Then
                cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, AlignmentLabel.Label_LoopCount, "0")
                UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))
            End If

            ' Einfügepunkt nach dem letztem eingefügtem Befehl
            CmdsPP.InsertionPointAfter(cmd)

            ' Kommentar schreiben
            cmd = CmdsPP.Add(PCDLRN.OBTYPE.PCD_OB_COM, True)
            ' The comment is a plain text comment whose single line comes from the localization
            ' service.
            Dim CmndCmt As PCDLRN.Comment = cmd.CommentCommand
            CmndCmt.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_CMNT_TYPE_Text

            Dim langStr As String = CSVFeatures.CSVSettings.SelectedLanguage
            Dim txtLine As String = s_localizationService.GetString(NameOf(My.Resources.Comment_FehlerInRPSAusrichtung))
            CmndCmt.SetLine(1, txtLine)

            cmd.Marked = True
            cmd.ReDraw()

            CmdsPP.InsertionPointAfter(cmd)

            ' Block-End-Befehl
            cmd = CmdsPP.Add(PCDLRN.OBTYPE.PCD_OB_BLOCKEND, True)
            ' The block end closes the error section, and its UID is the last one in the list.
            UIDList.Add(New Common.PCDWrapper.ClsUID(cmd))

            ' Leaves the insertion point behind the end label, so the caller continues after the
            ' whole structure.
            cmd = uid_End.FindCommandAndPositionCursorBehindIt()

            CmdsPP.InsertionPointAfter(cmd)

            'Flag zurücksetzen
            Me.i_VM_AlignmentFeatures.IsPresentPartially = True

        Catch ex As Exception


            s_dialogService.ShowError(ex.Message, ConstProcName)
        End Try

        ' List order follows the writes: optional counter, S, E, the inner commands, optional
        ' counter, block end. The error comment is the one written command without an entry.
        Return UIDList
    End Function

    Private Function Schreibe321AlignmentStruktur(ByRef cmd As PCDLRN.Command) As Boolean

        Dim ConstProcName As String
        ConstProcName = "ClsWritePOAlignmentFromCSVFile" & " - " & NameOf(Schreibe321AlignmentStruktur)

        ' Stays False unless every step runs. Any exception shows an error and returns False.
        Dim blnRetVal As Boolean = False

        Try
            If cmd Is Nothing Then
                Throw New System.Exception("cmd Is Nothing")
            End If

            Dim cmdsPP As PCDLRN.Commands = cmd.Parent
            cmdsPP.InsertionPointAfter(cmd)

            ' Same skeleton as SchreibePRSAlignmentStruktur, but no UIDs are collected for the
            ' caller.
            If i_VM_AlignmentFeatures.AlignmentType = CSVConverter.Common.Enumerations.ENUM_ALIGNMENTTYPES.Iterativ Then
                cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, AlignmentLabel.Label_LoopCount, "0")
            End If

            ' No local UIDs are kept here. The label writer gets AlignmentLabel.UidLabel_S and
            ' UidLabel_E, and the jumps below go through those, so after these calls they have to
            ' refer to the new labels.
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_Alignment_S, AlignmentLabel.UidLabel_S)
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_Alignment_E, AlignmentLabel.UidLabel_E)

            ' Jumps back behind the start label, so the inner commands land between start and end.
            cmd = AlignmentLabel.UidLabel_S.FindCommandAndPositionCursorBehindIt()

            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "CHK_HRPS_CHG", "0")
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_Start, AlignmentLabel.UidLabel_ALG_Start)
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_Done, AlignmentLabel.UidLabel_ALG_Done)
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_HRPS, AlignmentLabel.UidLabel_ALG_Hrps)
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_HRPS_CHK, AlignmentLabel.UidLabel_ALG_HrpsChk)

            Dim uid_ALG_S As Common.PCDWrapper.ClsUid = Nothing
            Dim uid_AllDone As Common.PCDWrapper.ClsUid = Nothing
            ' When CHK_HRPS_CHG is 1, the flag is reset and control goes back to the start label.
            ' Writing then resumes behind uid_AllDone.
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_IF_ENDIF_Block(cmd, "CHK_HRPS_CHG" & " == 1", uid_ALG_S, uid_AllDone)
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "CHK_HRPS_CHG", "0")
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_GOTO_COMMANDEx(cmd, AlignmentLabel.Label_Alignment_S)

            cmd = uid_AllDone.FindCommandAndPositionCursorBehindIt()

            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_AllDone, AlignmentLabel.UidLabel_ALG_AllDone)
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_GOTO_COMMANDEx(cmd, AlignmentLabel.Label_Alignment_E)
            ' The error label follows the GOTO to the end label, so only a jump reaches it.
            cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, AlignmentLabel.Label_Error, AlignmentLabel.UidLabel_ALG_Error)

            ' 14.01.2021 für Alignment iterativ
            If i_VM_AlignmentFeatures.AlignmentType = CSVConverter.Common.Enumerations.ENUM_ALIGNMENTTYPES.Iterativ Then
                cmd = Common.WriteToPCD.Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, AlignmentLabel.Label_LoopCount, "0")
            End If

            ' Einfügepunkt nach dem letztem eingefügtem Befehl
            cmdsPP.InsertionPointAfter(cmd)

            ' Kommentar schreiben
            cmd = cmdsPP.Add(PCDLRN.OBTYPE.PCD_OB_COM, True)
            Dim CmndCmt As PCDLRN.Comment = cmd.CommentCommand
            CmndCmt.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_CMNT_TYPE_Text

            Dim langStr As String = CSVFeatures.CSVSettings.SelectedLanguage
            ' The error comment uses the same localized resource text as in
            ' SchreibePRSAlignmentStruktur.
            Dim txtLine As String = s_localizationService.GetString(NameOf(My.Resources.Comment_FehlerInRPSAusrichtung))
            CmndCmt.SetLine(1, txtLine)

            cmd.Marked = True
            cmd.ReDraw()

            cmdsPP.InsertionPointAfter(cmd)

            ' Block-End-Befehl
            cmd = cmdsPP.Add(PCDLRN.OBTYPE.PCD_OB_BLOCKEND, True)

            ' After the block end, writing continues behind the end label, so the caller's next
            ' commands follow the whole structure.
            cmd = AlignmentLabel.UidLabel_E.FindCommandAndPositionCursorBehindIt()

            cmdsPP.InsertionPointAfter(cmd)

            'Flag zurücksetzen
            Me.i_VM_AlignmentFeatures.IsPresentPartially = True

            ' Reached only when every write succeeded.
            blnRetVal = True

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, ConstProcName)
        End Try

        Return blnRetVal
    End Function

#End Region

#Region "Schreiben der Alignmentstruktur mit MV2"

    ''' <summary>
    ''' Schreibt die Größengruppen-Struktur. Mit RPS_ALG_CHK als Einstieg. 
    ''' RPS_CHK_ERROR als Ausstieg. 
    ''' </summary>
    Private Function SchreibePRSAlignmentInfoGroup(ByRef cmd As PCDLRN.Command) As List(Of Common.PCDWrapper.ClsUID)

        Dim ConstProcName As String
        ConstProcName = ConstClassName + " - " + NameOf(SchreibePRSAlignmentInfoGroup)

        Dim uid As Common.PCDWrapper.ClsUID
        ' Holds the UID of the one comment that is written. It stays empty when cmd is Nothing or
        ' the write fails.
        Dim LstUID As New List(Of Common.PCDWrapper.ClsUID)

        Try
            If cmd Is Nothing Then
                Throw New System.Exception("cmd Is Nothing")
            End If

            Dim pCmds As PCDLRN.Commands = cmd.Parent
            pCmds.InsertionPointAfter(cmd)

            pCmds.InsertionPointAfter(cmd)

            ' Inserts a text comment with the fixed line MoveLinesPresenter right behind cmd and
            ' marks it.
            cmd = pCmds.Add(PCDLRN.OBTYPE.PCD_OB_COM, True)
            Dim CmndCmt As PCDLRN.Comment = cmd.CommentCommand
            CmndCmt.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_CMNT_TYPE_Text
            CmndCmt.SetLine(1, "MoveLinesPresenter")
            cmd.Marked = True
            cmd.ReDraw()
            uid = New Common.PCDWrapper.ClsUID(cmd)
            LstUID.Add(uid)

            ' Einfügepunkt nach dem letztem eingefügtem Befehl
            pCmds.InsertionPointAfter(cmd)

            'Flag zurücksetzen
            Me.i_VM_AlignmentFeatures.IsPresentPartially = True

        Catch ex As Exception


            s_dialogService.ShowError(ex.Message, ConstProcName)
        End Try

        ' On success the list has exactly one UID, that of the marker comment.
        Return LstUID

    End Function

#End Region

#Region "Write Alignment Command"


    ''' <summary>
    ''' Schreibt das RPSPPsystem Alignment Commando
    ''' </summary>
    Private Function Write_RPSAlignmentCommand(ByRef cmd As PCDLRN.Command) As Boolean

        ' Any exception, including the one raised at cmd.Parent when cmd is Nothing, shows an
        ' error and leaves the result False.
        Dim blnRetVal As Boolean = False

        Try

            Dim pcmds As PCDLRN.Commands = cmd.Parent
            pcmds.InsertionPointAfter(cmd)

            ' The company setting is read once and passed to each vector point lookup below.
            Dim EMvFirma As Common.CommonEnumerations.ENUM_COMPANIES = CSVFeaturesPresenter.VM_CSVSettings.CSVSettings.Firma

            pcmds.InsertionPointAfter(cmd)

            ' An alignment command and a reference feature command are added one after the other.
            ' Both UIDs are kept so that the cursor can return between them.
            cmd = pcmds.Add(PCDLRN.OBTYPE.PCD_OB_ALIGN, True)
            Dim aCmd As PCDLRN.AlignCmnd = cmd.AlignmentCommand
            cmd.Marked = True
            Dim uidAlignment As Common.PCDWrapper.ClsUID = New Common.PCDWrapper.ClsUID(cmd)

            cmd = pcmds.Add(PCDLRN.OBTYPE.PCD_OB_REF_FEAT, True)
            cmd.Marked = True
            Dim uidPunkt As Common.PCDWrapper.ClsUID = New Common.PCDWrapper.ClsUID(cmd)

            ' Moves back behind the alignment command, so the iterative alignment lands between it
            ' and the reference feature.
            cmd = uidAlignment.FindCommandAndPositionCursorBehindIt()

            ' The first combo field gets a setting value read through a GETSETTING expression. The
            ' second gets the prefix WKS_.
            Dim viewLangString As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(" + Chr(34) + "LangStr(57002)" + Chr(34) + ")")
            cmd.PutText(viewLangString.StringValue, PCDLRN.ENUM_FIELD_TYPES.PCD_FT_COMBO_BOX, 1)
            cmd.PutText("WKS_", PCDLRN.ENUM_FIELD_TYPES.PCD_FT_COMBO_BOX, 2)

            ' The alignment gets the ID WKS, which the saved alignment at the end refers to.
            aCmd.ID = "WKS"

            pcmds.InsertionPointAfter(cmd)

            ' The iterative alignment refers to its start and error labels by the names WKS_START
            ' and WKS_ERROR.
            cmd = pcmds.Add(PCDLRN.OBTYPE.PCD_OB_ITER_ALIGN, True)
            cmd.PutText("WKS_START", PCDLRN.ENUM_FIELD_TYPES.PCD_FT_START_LABEL, 0)
            cmd.PutText("WKS_ERROR", PCDLRN.ENUM_FIELD_TYPES.PCD_FT_ERROR_LABEL, 0)

            'Axiszuweisung bestimmen
            Dim AxisLevel As New Common.ProcessINSFile.ProcessINSFile.ICSVFeatures
            ' Each role starts as an empty group with axis Z. If no axis group has the matching
            ' count, no features are added for that role and its axis stays Z.
            Dim AxisAngle As New Common.ProcessINSFile.ProcessINSFile.ICSVFeatures
            Dim AxisOrigin As New Common.ProcessINSFile.ProcessINSFile.ICSVFeatures

            Dim IterativAxisLevel As PCDLRN.PAXISTYPE = PCDLRN.PAXISTYPE.PCD_AXIS_Z
            Dim IterativAxisAngle As PCDLRN.PAXISTYPE = PCDLRN.PAXISTYPE.PCD_AXIS_Z
            Dim IterativAxisOrigin As PCDLRN.PAXISTYPE = PCDLRN.PAXISTYPE.PCD_AXIS_Z

            ' Feature count decides the role: three features mean level, two mean rotation, one
            ' means origin, and X is checked before Y before Z. Example: X with 1, Y with 2 and Z
            ' with 3 features give level Z, rotation Y and origin X.
            If Me.X_AlnFeatures.Count = 3 Then
                AxisLevel = X_AlnFeatures
                IterativAxisLevel = PCDLRN.PAXISTYPE.PCD_AXIS_X
            ElseIf Me.Y_AlnFeatures.Count = 3 Then
                AxisLevel = Y_AlnFeatures
                IterativAxisLevel = PCDLRN.PAXISTYPE.PCD_AXIS_Y
            ElseIf Me.Z_AlnFeatures.Count = 3 Then
                AxisLevel = Z_AlnFeatures
                IterativAxisLevel = PCDLRN.PAXISTYPE.PCD_AXIS_Z
            End If

            If Me.X_AlnFeatures.Count = 2 Then
                AxisAngle = X_AlnFeatures
                IterativAxisAngle = PCDLRN.PAXISTYPE.PCD_AXIS_X
            ElseIf Me.Y_AlnFeatures.Count = 2 Then
                AxisAngle = Y_AlnFeatures
                IterativAxisAngle = PCDLRN.PAXISTYPE.PCD_AXIS_Y
            ElseIf Me.Z_AlnFeatures.Count = 2 Then
                AxisAngle = Z_AlnFeatures
                IterativAxisAngle = PCDLRN.PAXISTYPE.PCD_AXIS_Z
            End If

            If Me.X_AlnFeatures.Count = 1 Then
                AxisOrigin = X_AlnFeatures
                IterativAxisOrigin = PCDLRN.PAXISTYPE.PCD_AXIS_X
            ElseIf Me.Y_AlnFeatures.Count = 1 Then
                AxisOrigin = Y_AlnFeatures
                IterativAxisOrigin = PCDLRN.PAXISTYPE.PCD_AXIS_Y
            ElseIf Me.Z_AlnFeatures.Count = 1 Then
                AxisOrigin = Z_AlnFeatures
                IterativAxisOrigin = PCDLRN.PAXISTYPE.PCD_AXIS_Z
            End If

            ' aCmd is read again from the iterative alignment command. The features and settings
            ' below therefore go to that command, not to the first alignment command.
            aCmd = cmd.AlignmentCommand

            Dim vCmd As Common.PCDWrapper.ClsCommandWrapper = Nothing
            'Die AxisCmd werden in das Alignment-Commando geschrieben
            For Each axisFeature As Common.ProcessINSFile.ProcessINSFile.ICSVFeature In AxisLevel
                ' Each feature is resolved by its ID in i_Cmds. An ID without a matching vector
                ' point command is skipped without notice.
                vCmd = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, axisFeature.ID, EMvFirma)
                If vCmd IsNot Nothing Then
                    aCmd.AddLevelFeat(vCmd.ID)
                End If
            Next

            For Each axisFeature As Common.ProcessINSFile.ProcessINSFile.ICSVFeature In AxisAngle
                vCmd = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, axisFeature.ID, EMvFirma)
                If vCmd IsNot Nothing Then
                    aCmd.AddRotateFeat(vCmd.ID)
                End If
            Next

            For Each axisFeature As Common.ProcessINSFile.ProcessINSFile.ICSVFeature In AxisOrigin
                vCmd = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, axisFeature.ID, EMvFirma)
                If vCmd IsNot Nothing Then
                    aCmd.AddOriginFeat(vCmd.ID)
                End If
            Next

            'Iterativ
            aCmd.IterativeLevelAxis = IterativAxisLevel
            ' The axes chosen above are applied even when the role group was empty, in which case
            ' Z is used.
            aCmd.IterativeRotateAxis = IterativAxisAngle
            aCmd.IterativeOriginAxis = IterativAxisOrigin

            aCmd.PointTolerance = 0.2

            aCmd.MeasAllFeatAlways = False


            ' Fixed field values are written as text: 5 in the small integer field and 0.00 as the
            ' fixture tolerance. The command is then redrawn to show them.
            cmd.PutText("5", PCDLRN.ENUM_FIELD_TYPES.PCD_FT_SMALL_INTEGER, 0)

            cmd.PutText("0.00", PCDLRN.ENUM_FIELD_TYPES.PCD_FT_FIXTURE_TOL, 0)
            cmd.ReDraw()

            ' Insertion resumes behind the reference feature, so the save command comes after it.
            cmd = uidPunkt.FindCommandAndPositionCursorBehindIt()

            cmd = pcmds.Add(PCDLRN.OBTYPE.PCD_OB_SAVE_ALIGN, True)
            aCmd = cmd.AlignmentCommand
            cmd.Marked = True

            cmd.ReDraw()

            ' The saved alignment refers to the WKS alignment by ID and stores it in the file
            ' WKS.ALN.
            aCmd.ExternalFileID = "WKS.ALN"
            aCmd.ExternalID = "WKS"

            blnRetVal = True

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, "Module_WritePOAlignment - Write_RPSAlignmentCommand()")
        End Try

        ' True only when all commands were written without an exception.
        Return blnRetVal

    End Function


#End Region

#End Region

End Class
