' Positions the insertion point in a PCDLRN part program before new commands are added, and pushes
' a newly inserted feature's part-program name into the commands that reference it. The
' label-based path steps back one command from a named label so new commands land just ahead of
' it, and falls back to the end of the program when the label is absent. The view-model overload
' picks which settings drive that choice and then reports the current command. Each method shows
' errors in a warning box instead of throwing.
Imports System.Windows
Imports Common.WpfCustomControlLib

Friend Module Module_PublicMethods
    Public Function Move_InsertionPointToPPLabel(sInsertAt As String, ByRef Cmds As PCDLRN.Commands) As Boolean
        ' The result is never set to True here; the only visible effect is the moved insertion
        ' point.
        Move_InsertionPointToPPLabel = False
        Try
            Dim sCmd As PCDLRN.Command = Cmds.Item(sInsertAt)
            If Not sCmd Is Nothing Then
                ' Prev steps this object back one command, so InsertionPointAfter anchors on the
                ' command before the label and new commands are inserted just ahead of it.
                sCmd.Prev()
                Cmds.InsertionPointAfter(sCmd)
            Else
                ' Label not found: new commands are appended at the end of the program instead.
                sCmd = Cmds.LastCommand
                Cmds.InsertionPointAfter(sCmd)
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_PublicMethods - Move_InsertionPointToPPLabel()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    Public Function Move_InsertionPointBasedOnSettings(CSVSettings As Common.ProcessINSFile.ProcessINSFile.oCSVSettings, ByRef Cmds As PCDLRN.Commands) As PCDLRN.Command
        ' Seeded with the pre-move current command, which is what the caller gets back if anything
        ' below throws.
        Move_InsertionPointBasedOnSettings = Cmds.CurrentCommand
        Try
            Dim sInsertAt As String = CSVSettings.InsertAtLabel
            Dim sCmd As PCDLRN.Command = Nothing
            ' A mode not listed here leaves the insertion point untouched, and the current command
            ' is returned.
            Select Case CSVSettings.InsertAtMode
                Case Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE.CurrentPoint
                    sCmd = Cmds.CurrentCommand
                    Cmds.InsertionPointAfter(sCmd)
                Case Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE.EndOfActualTimeProgram
                    sCmd = Cmds.LastCommand
                    Cmds.InsertionPointAfter(sCmd)
                Case Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE.AfterPPLabel
                    ' Despite the mode name, this behaves like Move_InsertionPointToPPLabel: new
                    ' commands go before the label, or at the end if the label is missing.
                    sCmd = Cmds.Item(sInsertAt)
                    If Not sCmd Is Nothing Then
                        sCmd.Prev()
                        Cmds.InsertionPointAfter(sCmd)
                    Else
                        sCmd = Cmds.LastCommand
                        Cmds.InsertionPointAfter(sCmd)
                    End If
            End Select
            ' Re-read so the result reflects the moved insertion point rather than the seed value.
            Move_InsertionPointBasedOnSettings = Cmds.CurrentCommand

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_PublicMethods - Move_InsertionPointBasedOnSettings()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Picks the settings source by company. ELNOTEC and BMWGroup use the mode-based settings;
    ''' all others use the label from VM_CSVSettingsTELRILIN.
    ''' </summary>
    Public Function Move_InsertionPointBasedOnSettings(_ViewModel_CSVFeatures As ViewModel.ViewModel_CSVFeatures, ByRef Cmds As PCDLRN.Commands) As PCDLRN.Command
        Move_InsertionPointBasedOnSettings = Cmds.CurrentCommand
        Try
            With _ViewModel_CSVFeatures
                Select Case .CSVFeatures.CSVSettings.Firma
                    Case Common.CommonEnumerations.ENUM_COMPANIES.ELNOTEC, Common.CommonEnumerations.ENUM_COMPANIES.BMWGroup
                        ' The command returned here is discarded; the result is re-read from Cmds
                        ' below, which covers both branches alike.
                        Move_InsertionPointBasedOnSettings(.VM_CSVSettingsLanromex.CSVSettings, Cmds)
                    Case Else
                        Move_InsertionPointToPPLabel(.VM_CSVSettingsTELRILIN.InsertAtLabel, Cmds)
                End Select
                Move_InsertionPointBasedOnSettings = Cmds.CurrentCommand
            End With
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_PublicMethods - Move_InsertionPointBasedOnSettings()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    Public Function Update_ReferenzedZZCmdsInPartProgram(LocCSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature, i_Cmds As PCDLRN.Commands) As Boolean
        Update_ReferenzedZZCmdsInPartProgram = False
        Try
            ' update new inserted commands if it uses a ReferencedCSVFeature (ZZName) -> Refresh in PartProgram
            For Each ReferencedCSVFeature In LocCSVFeature.ReferencedZZCSVFeatures 'references should already be updated for new inserted Command
                ' Each reference is resolved by its ID in the parent's full list in execution
                ' order; references missing from that list, or whose command is absent from the
                ' program, are skipped without notice.
                Dim ZZCSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = LocCSVFeature.Parent.FindCSVFeatureOrOPRByName(ReferencedCSVFeature.ID, LocCSVFeature.Parent.AllCSVFeaturesAndOperationsInExecutionOrder)
                If Not ZZCSVFeature Is Nothing Then
                    Dim Cmd_PP As PCDLRN.Command = i_Cmds.Item(ZZCSVFeature.IDFullNameInPP)
                    If Not Cmd_PP Is Nothing Then
                        ' The new feature's part-program name is written into the referencing
                        ' command, which is then evaluated and redrawn so the program shows the
                        ' change.
                        Cmd_PP.SetExpression(LocCSVFeature.IDFullNameInPP, CType(3, PCDLRN.ENUM_FIELD_TYPES), 0)
                        Cmd_PP.FeatureCommand.Evaluate(CType(2, PCDLRN.EVALUATION_TYPES))
                        Cmd_PP.ReDraw()
                    End If
                End If
            Next
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_PublicMethods - Update_ReferenzedZZCmdsInPartProgram()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

End Module
