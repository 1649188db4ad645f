Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports PCDLRN

Namespace Common.WriteToPCD.WriteAusrichtungNS

    ''' <summary>Alignment commands that depend on a feature: the RMEAS translation and the rotation over an angle.</summary>
    Public Module Module_RMEASAusrichtung

        ''' <summary>
        ''' The translations of an RMEAS alignment, behind its start: one translation offset per axis
        ''' (X, Y, Z) onto the RMEAS feature, by the nominal coordinate of the feature along that axis.
        ''' The commands are added to <paramref name="_AlignCmd"/> when it is given. Returns the last one.
        ''' </summary>
        Public Function Schreibe_RMEASAusrichtung(_StartAlign As Command, _RMEASFeature As ClsCSVFeature, _CSVFeature As ClsCSVFeature,
                                                  Optional _AlignCmd As List(Of Command) = Nothing) As Command
            Dim cmd = _StartAlign
            For Each ax In {(ENUM_AXIS_TYPE.AXIS_X, _CSVFeature.X), (ENUM_AXIS_TYPE.AXIS_Y, _CSVFeature.Y), (ENUM_AXIS_TYPE.AXIS_Z, _CSVFeature.Z)}
                cmd = WriteHelper.AddBehind(cmd, OBTYPE.OB_TRANS_OFFSET)
                With cmd.AlignmentCommand
                    .AXIS = ax.Item1
                    .FeatID = _RMEASFeature.ID
                    .Offset = Dbl(ax.Item2)
                End With
                Sub_AssignArm(cmd, _CSVFeature.ArmAssignment, False)
                If _AlignCmd IsNot Nothing Then _AlignCmd.Insert(_AlignCmd.Count, cmd)
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' The rotation of the feature's alignment "ROT_&lt;ID&gt;" about Z by the angle between the feature's
        ''' nominal (THEO) and target (TARG) surface vector: an alignment with a rotation offset behind
        ''' the feature's command, or, when that alignment is there, its rotation offset set anew.
        ''' Returns the rotation offset command.
        ''' </summary>
        Public Function Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_Two(_VWFeature As ClsVWFeature) As Command
            Dim angle As Double = Vektor3.WinkelZwischen(_VWFeature.SurfaceVectorTheo, _VWFeature.SurfaceVectorTarg)
            Dim cmds = _VWFeature.PCDCmd.Parent
            Dim sID As String = "ROT_" & _VWFeature.ID
            Dim start = cmds.Item(sID)
            Dim rot As Command
            If start IsNot Nothing Then
                rot = start
                While rot.Next() AndAlso rot.Type <> OBTYPE.OB_ROT_OFFSET AndAlso rot.Type <> OBTYPE.OB_ALIGNMENT_END
                End While
                If rot.Type <> OBTYPE.OB_ROT_OFFSET Then rot = WriteHelper.AddBehind(start, OBTYPE.OB_ROT_OFFSET)
            Else
                start = WriteHelper.AddBehind(_VWFeature.PCDCmd, OBTYPE.OB_ALIGNMENT)
                start.ID = sID
                rot = WriteHelper.AddBehind(start, OBTYPE.OB_ROT_OFFSET)
                WriteHelper.AddBehind(rot, OBTYPE.OB_ALIGNMENT_END)
            End If
            rot.AlignmentCommand.AXIS = ENUM_AXIS_TYPE.AXIS_Z
            rot.AlignmentCommand.Offset = angle
            Return rot
        End Function

    End Module

End Namespace
