Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' Writes the commands of one feature into the program, each behind the command it is given:
    ''' moves (Move), the tip (Taster), the structure labels (Struktur), nominal features (Feature)
    ''' and the workplane (Workplane).
    ''' </summary>
    Public Class ClsSchreibeNachPCD
        Public ReadOnly Property CSVFeature As ClsCSVFeature
        Public ReadOnly Property Move As ClsSchreibeMove
        Public ReadOnly Property Taster As ClsSchreibeTaster
        Public ReadOnly Property Struktur As ClsSchreibeStruktur
        Public ReadOnly Property Feature As ClsSchreibeFeature
        Public ReadOnly Property Workplane As ClsSchreibeWorkplane

        Public Sub New(_CSVFeature As ClsCSVFeature)
            CSVFeature = _CSVFeature
            Move = New ClsSchreibeMove
            Taster = New ClsSchreibeTaster(_CSVFeature)
            Struktur = New ClsSchreibeStruktur(_CSVFeature)
            Feature = New ClsSchreibeFeature(_CSVFeature)
            Workplane = New ClsSchreibeWorkplane(_CSVFeature)
        End Sub

        ''' <summary>Adds a command of the type directly behind the command and returns it.</summary>
        Friend Shared Function AddBehind(Cmd As Command, Type As OBTYPE) As Command
            Dim Cmds As Commands = Cmd.Parent
            Cmds.InsertionPointAfter(Cmd)
            Return Cmds.Add(Type, True)
        End Function
    End Class

    ''' <summary>Moves, and the arm that carries them out.</summary>
    Public Class ClsSchreibeMove
        ''' <summary>The arm a command is assigned to: MASTER, SLAVE, BOTH, or UNDEFINED without a command.</summary>
        Public Function ReadArmAssignmentFromCommand(Cmd As Command) As ENUM_ARMASSIGNMENT
            If Cmd Is Nothing Then Return ENUM_ARMASSIGNMENT.UNDEFINED
            If Cmd.MasterArm Then Return ENUM_ARMASSIGNMENT.MASTER
            If Cmd.SlaveArm Then Return ENUM_ARMASSIGNMENT.SLAVE
            Return ENUM_ARMASSIGNMENT.BOTH
        End Function

        ''' <summary>Writes a move to the point behind the command, assigned to the arm (both arms for BOTH, the master arm when undefined).</summary>
        Public Function Nach(Cmd As Command, Target As Point, ArmAssignment As ENUM_ARMASSIGNMENT) As ClsCommandWrapper
            Dim MoveCmd = ClsSchreibeNachPCD.AddBehind(Cmd, OBTYPE.MOVE_POINT)
            MoveCmd.MoveCommand.XYZ = Target.ToPCDPointData()
            Select Case ArmAssignment
                Case ENUM_ARMASSIGNMENT.SLAVE : MoveCmd.SetSlaveArm()
                Case ENUM_ARMASSIGNMENT.BOTH : MoveCmd.SetBothArms()
                Case Else : MoveCmd.SetMasterArm()
            End Select
            MoveCmd.ReDraw()
            Return New ClsCommandWrapper(MoveCmd, MoveCmd.Parent)
        End Function
    End Class

    ''' <summary>The tip the feature is measured with.</summary>
    Public Class ClsSchreibeTaster
        Private ReadOnly CSVFeature As ClsCSVFeature

        Public Sub New(_CSVFeature As ClsCSVFeature)
            CSVFeature = _CSVFeature
        End Sub

        ''' <summary>
        ''' Writes the tip whose shank points along the feature's vector behind the command. Its
        ''' name carries the angles of the vector: A from +Z, B around Z from +X, in whole degrees
        ''' (e.g. T1A90B180 for (-1, 0, 0)).
        ''' </summary>
        Public Function VomElementvektor(Cmd As Command) As ClsCommandWrapper
            Dim V = CSVFeature.Vector
            Dim dLength As Double = V.Lenght
            If dLength = 0 Then Return Nothing
            Dim iA As Integer = CInt(System.Math.Round(System.Math.Acos(V.K / dLength) * 180 / System.Math.PI))
            Dim iB As Integer = CInt(System.Math.Round(System.Math.Atan2(V.J, V.I) * 180 / System.Math.PI))
            Dim TipCmd = ClsSchreibeNachPCD.AddBehind(Cmd, OBTYPE.ACTIVE_TIP)
            TipCmd.ActiveTipCommand.TipID = $"T1A{iA}B{iB}"
            TipCmd.ActiveTipCommand.SetShankVector(V.I / dLength, V.J / dLength, V.K / dLength)
            TipCmd.ReDraw()
            Return New ClsCommandWrapper(TipCmd, TipCmd.Parent)
        End Function
    End Class

    ''' <summary>The labels that frame the commands of the feature.</summary>
    Public Class ClsSchreibeStruktur
        Private ReadOnly CSVFeature As ClsCSVFeature

        Public Sub New(_CSVFeature As ClsCSVFeature)
            CSVFeature = _CSVFeature
        End Sub

        ''' <summary>Writes the four labels of the feature behind the command: name_S, name_DO, name_DOEND and name_E; returns the last.</summary>
        Public Function VierStrukturLabel(Cmd As Command) As ClsCommandWrapper
            Dim Label = CSVFeature.FeatureLabel
            Dim LabelCmd As Command = Cmd
            For Each sID In {Label.Label_S, Label.Label_Do, Label.Label_DoEnd, Label.Label_E}
                LabelCmd = ClsSchreibeNachPCD.AddBehind(LabelCmd, OBTYPE.LABEL)
                LabelCmd.ID = sID
            Next
            Return New ClsCommandWrapper(LabelCmd, LabelCmd.Parent)
        End Function
    End Class

    ''' <summary>Nominal features of the feature.</summary>
    Public Class ClsSchreibeFeature
        Private ReadOnly CSVFeature As ClsCSVFeature

        Public Sub New(_CSVFeature As ClsCSVFeature)
            CSVFeature = _CSVFeature
        End Sub

        ''' <summary>Writes the nominal line of the feature (its name and _L) through the line's point along its vector behind the command.</summary>
        Public Function WriteNominalFeatureWithLineInFeatureDirection(Cmd As Command, _Line As Line) As ClsCommandWrapper
            Dim LineCmd = ClsSchreibeNachPCD.AddBehind(Cmd, OBTYPE.LINE)
            LineCmd.ID = CSVFeature.CSVFeatureName & "_L"
            LineCmd.FeatureCommand.PutPoint(FPOINT_TYPES.PCDFEAT_POINT_N, FDATA_DATASET.FD_NOMINAL, _Line.Point.X, _Line.Point.Y, _Line.Point.Z)
            LineCmd.FeatureCommand.PutVector(FVECTOR_TYPES.FVECTOR_REPORT, FDATA_DATASET.FD_NOMINAL, _Line.Vector.I, _Line.Vector.J, _Line.Vector.K)
            LineCmd.ReDraw()
            Return New ClsCommandWrapper(LineCmd, LineCmd.Parent)
        End Function

        ''' <summary>Writes the feature as nominal plane (its point and vector) behind the command and returns the plane.</summary>
        Public Function AutoPlane(Cmd As Command) As Command
            Dim PlaneCmd = ClsSchreibeNachPCD.AddBehind(Cmd, OBTYPE.PLANE)
            PlaneCmd.ID = CSVFeature.CSVFeatureName
            Dim P = CSVFeature.Center
            Dim V = CSVFeature.Vector
            PlaneCmd.FeatureCommand.PutPoint(FPOINT_TYPES.PCDFEAT_POINT_N, FDATA_DATASET.FD_NOMINAL, P.X, P.Y, P.Z)
            PlaneCmd.FeatureCommand.PutVector(FVECTOR_TYPES.FVECTOR_REPORT, FDATA_DATASET.FD_NOMINAL, V.I, V.J, V.K)
            PlaneCmd.ReDraw()
            Return PlaneCmd
        End Function
    End Class

    ''' <summary>The workplane of the feature.</summary>
    Public Class ClsSchreibeWorkplane
        Private ReadOnly CSVFeature As ClsCSVFeature

        Public Sub New(_CSVFeature As ClsCSVFeature)
            CSVFeature = _CSVFeature
        End Sub

        ''' <summary>
        ''' Writes the workplane the feature lies in behind the command: YZ for a feature whose
        ''' vector is mainly along X, otherwise XY.
        ''' </summary>
        Public Function SchreibeWorkplane(Cmd As Command) As ClsCommandWrapper
            Dim Axis = CSVFeature.Get_FeaturePCDLevelAxis()
            Dim WP As ENUM_WORKPLANE = If(Axis = ENUM_AXIS_TYPE.PLUSX OrElse Axis = ENUM_AXIS_TYPE.MINUSX, ENUM_WORKPLANE.YZ_WORKPLANE, ENUM_WORKPLANE.XY_WORKPLANE)
            Dim WPCmd = ClsSchreibeNachPCD.AddBehind(Cmd, OBTYPE.OB_WORKPLANE)
            WPCmd.SetToggleString(WP, ENUM_FIELD_TYPES.FIELD_CON_REF_ANGLE_NEW_WP, 0)
            WPCmd.ReDraw()
            Return New ClsCommandWrapper(WPCmd, WPCmd.Parent)
        End Function
    End Class

End Namespace
