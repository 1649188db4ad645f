' Adds or removes a skip flag in the open PCDLRN part program for each given feature or operation,
' as one command labelled with the item's ID plus "_NOCM". Both public methods first call
' ClsWritePCDCommands.InitializePCD with the application, part program and command list fields.
' They then look the flag up by its label, so inserting is skipped where the flag already exists
' and removing acts only where it exists. Each method sets IsSkippedForChangeManagement on the
' view model item to match the part program.
Imports Common.BasisKlassen
Imports CSVToPCDConverter_NS.ViewModel

Friend Class ClsChangeManagerPPFlag

    ''' <summary>
    ''' These connection objects are shared by both public methods and passed to InitializePCD at
    ''' the start of each call; i_Cmd is reused as a scratch reference inside the loops.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private i_Cmd As PCDLRN.Command
    Private Const ConstClassName As String = "ClsChangeManagerPPFlag"
    Private ReadOnly CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures

    Public Sub New(_CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)
        Dim CurrentMethod As String
        CurrentMethod = String.Format("{0} - {1}", ConstClassName, "Sub New()")

        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter

        Catch ex As Exception
            Services.PresenterServices.DialogService.ShowError(ex.Message, CurrentMethod)
        End Try
    End Sub

    Public Sub InsertFlagToPP(ListOfVMFeatureAndOPR As List(Of ViewModel.ViewModel_FeatureAndOperation))
        Try
            Dim ClsWritePCDCommands As New ClsWritePCDCommands(CSVFeaturesPresenter)

            ' A False result ends the method before any command lookup, so the part program is
            ' left unchanged.
            Dim InitializationSuccess As Boolean = ClsWritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter)
            If Not InitializationSuccess Then
                Exit Sub
            End If

            i_PCD.Maximize()

            For Each VMFeatureAndOPR In ListOfVMFeatureAndOPR
                ' An existing "_NOCM" label means the flag was already inserted, so a repeated
                ' call only updates the view model item and adds no second skip command.
                i_Cmd = i_Cmds.Item(VMFeatureAndOPR.ID & "_NOCM")
                If i_Cmd IsNot Nothing Then
                    VMFeatureAndOPR.IsSkippedForChangeManagement = True

                Else
                    i_Cmd = i_Cmds.Item(VMFeatureAndOPR.ID)
                    If i_Cmd Is Nothing Then
                        ' A missing feature command ends the whole method, so items later in the
                        ' list are not processed.
                        Exit Sub
                    End If

                    ' Stepping back one command before setting the insertion point places the new
                    ' skip command ahead of the feature's command rather than after it.
                    i_Cmd.Prev()
                    i_Cmds.InsertionPointAfter(i_Cmd)

                    Dim NewCmd As PCDLRN.Command = i_Cmds.Add(PCDLRN.OBTYPE.obICFLOWCONTROL_SKIP, True)
                    ' The arm setting is copied from the command that i_Cmd refers to at this
                    ' point, so the skip applies to the same arm or arms.
                    If i_Cmd.MasterArm = True Then
                        NewCmd.SetMasterArm()
                    ElseIf i_Cmd.SlaveArm = True Then
                        NewCmd.SetSlaveArm()
                    ElseIf i_Cmd.BothArms = True Then
                        NewCmd.SetBothArms()
                    End If

                    ' This label is the key that later lookups use, both in this method and in
                    ' RemoveFlagFromPP.
                    NewCmd.FlowControlCommand.Label = VMFeatureAndOPR.ID & "_NOCM"
                    i_Cmd.Marked = True

                    VMFeatureAndOPR.IsSkippedForChangeManagement = True
                    VMFeatureAndOPR.ResetChangeStatus()
                End If

            Next

        Catch ex As Exception
            Services.PresenterServices.DialogService.ShowError(ex.Message, "Module_ChangeManagerPPFlag - InsertFlagToPP()")
        End Try
    End Sub

    Public Sub RemoveFlagFromPP(ListOfVMFeatureAndOPR As List(Of ViewModel.ViewModel_FeatureAndOperation))
        Try
            Dim ClsWritePCDCommands As New ClsWritePCDCommands(CSVFeaturesPresenter)

            Dim InitializationSuccess As Boolean = ClsWritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter)
            If Not InitializationSuccess Then
                Exit Sub
            End If

            i_PCD.Maximize()

            For Each VMFeatureAndOPR In ListOfVMFeatureAndOPR
                'Check, if NOCM is already available: Remove then
                i_Cmd = i_Cmds.Item(VMFeatureAndOPR.ID & "_NOCM")
                If i_Cmd IsNot Nothing Then
                    ' Only the labelled skip command is deleted; the feature's own command stays
                    ' in the part program.
                    i_Cmd.Remove()
                    VMFeatureAndOPR.IsSkippedForChangeManagement = False
                End If
            Next

        Catch ex As Exception
            Services.PresenterServices.DialogService.ShowError(ex.Message, "Module_ChangeManagerPPFlag - RemoveFlagFromPP()")
        End Try
    End Sub

End Class
