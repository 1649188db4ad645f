Imports PCDLRN

Namespace Common.PCDWrapper

    ''' <summary>Command types of the host that the converter tells apart by name (values of PCDLRN.OBTYPE).</summary>
    Public Enum CMD_TYPE
        PCD_CMD_AFEATURE = OBTYPE.eFeatAutoVector
        PCD_CMD_AUTOCONCYLSPHCEN = OBTYPE.CYLINDER
        PCD_CMD_AUTOLINE = OBTYPE.LINE
        PCD_CMD_AUTOPLANE = OBTYPE.PLANE
        PCD_CMD_AUTOPLANEALIGN = OBTYPE.OBJ_MEAS_PLANE
        PCD_CMD_CIRCLE = OBTYPE.CIRCLE
        PCD_CMD_LPRBOR = OBTYPE.PCDLRN_OB_LSRMEAS
        PCD_CMD_MID_POINT = OBTYPE.OBJ_CONST_MIDPOINT
        PCD_CMD_SPHERE = OBTYPE.SPHERE
    End Enum

    ''' <summary>Kinds of edit-window commands (values of PCDLRN.OBTYPE).</summary>
    Public Enum CMD_TYPES
        GROUP_BEGIN_LABEL = OBTYPE.CMD_EDIT_BEGIN_GROUP
        GROUP_END_LABEL = OBTYPE.CMD_EDIT_END_GROUP
    End Enum

    ''' <summary>
    ''' The alignment block that starts at a command: the alignment commands from it down to the end of
    ''' the alignment (or the command alone when it does not start a block).
    ''' </summary>
    Public Class ClsAlignmentCommandsWrapper

        Public Sub New(_Uid As ClsUID)
            Uid = _Uid
            Dim walker = _Uid?.FindCommandFromUid()
            If walker Is Nothing Then Return
            If Not IsBlockStart(walker) Then
                If walker.IsAlignment Then WAlignCommands.Add(New ClsAlignmentCommandWrapper(walker, _Uid.Cmds))
                Return
            End If
            Do
                If walker.IsAlignment AndAlso Not IsBlockStart(walker) AndAlso Not IsBlockEnd(walker) Then
                    WAlignCommands.Add(New ClsAlignmentCommandWrapper(New ClsUID(walker, _Uid.Cmds).FindCommandFromUid(), _Uid.Cmds))
                End If
                If IsBlockEnd(walker) Then Exit Do
            Loop While walker.Next()
        End Sub

        Public ReadOnly Property Uid As ClsUID

        ''' <summary>The alignment commands of the block, in program order.</summary>
        Public ReadOnly Property WAlignCommands As New List(Of ClsAlignmentCommandWrapper)

        ''' <summary>The iterative alignment of the block; Nothing when it has none.</summary>
        Public ReadOnly Property WIteratAlignCommand As ClsAlignmentCommandWrapper
            Get
                Return WAlignCommands.FirstOrDefault(Function(x) x.Command.Type = OBTYPE.OBJ_ALIGN_COMMAND OrElse x.Command.Type = OBTYPE.PCD_OB_ITER_ALIGN)
            End Get
        End Property

        Private Shared Function IsBlockStart(_Cmd As Command) As Boolean
            Return _Cmd.Type = OBTYPE.OBJ_START_ALIGN OrElse _Cmd.Type = OBTYPE.CMD_ALN_BEGIN OrElse _Cmd.Type = OBTYPE.OB_ALIGNMENT
        End Function

        Private Shared Function IsBlockEnd(_Cmd As Command) As Boolean
            Return _Cmd.Type = OBTYPE.OBJ_END_ALIGN OrElse _Cmd.Type = OBTYPE.CMD_ALN_END OrElse _Cmd.Type = OBTYPE.OB_ALIGNMENT_END
        End Function

    End Class

    ''' <summary>One alignment command: its ID, its matrices and the features it uses.</summary>
    Public Class ClsAlignmentCommandWrapper

        Public Sub New(_Cmd As Command, _Cmds As Commands)
            Command = _Cmd
            Cmds = If(_Cmds, _Cmd.Parent)
        End Sub

        Public ReadOnly Property Command As Command
        Public ReadOnly Property Cmds As Commands

        Public ReadOnly Property ID As String
            Get
                Return Command.ID
            End Get
        End Property

        ''' <summary>
        ''' True when the iterative alignment still uses PO points: one of its level, rotate or origin
        ''' points (fields FT_TEXT_4 to FT_TEXT_6, index 1, 2, ...) is a PO point (ID ends with "_PO") or
        ''' a vector point that refers to one.
        ''' </summary>
        Public ReadOnly Property IsPOAlignmentPresent As Boolean
            Get
                For Each field In {ENUM_FIELD_TYPES.FT_TEXT_4, ENUM_FIELD_TYPES.FT_TEXT_5, ENUM_FIELD_TYPES.FT_TEXT_6}
                    Dim n As Integer = 1
                    Do
                        Dim name As String = Command.GetText(field, n)
                        If String.IsNullOrEmpty(name) Then Exit Do
                        If name.EndsWith("_PO", StringComparison.OrdinalIgnoreCase) Then Return True
                        Dim featCmd = Cmds.Item(name)
                        If featCmd IsNot Nothing AndAlso featCmd.GetText(ENUM_FIELD_TYPES.REF_ID, 1).EndsWith("_PO", StringComparison.OrdinalIgnoreCase) Then Return True
                        n += 1
                    Loop
                Next
                Return False
            End Get
        End Property

        Public ReadOnly Property WCadToPart As ClsDmisMatrixWrapper
            Get
                Return New ClsDmisMatrixWrapper(Command.AlignmentCommand.CadToPartMatrix)
            End Get
        End Property

        Public ReadOnly Property WMachineToPart As ClsDmisMatrixWrapper
            Get
                Return New ClsDmisMatrixWrapper(Command.AlignmentCommand.MachineToPartMatrix)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A 4x4 transformation matrix of the host (rotation in the upper 3x3, translation in the last
    ''' column), read out by transforming the origin and the three axes.
    ''' </summary>
    Public Class ClsDmisMatrixWrapper

        ''' <summary>The identity.</summary>
        Public Sub New()
            For i As Integer = 0 To 3
                Matrix(i, i) = 1.0
            Next
        End Sub

        Public Sub New(_Matrix As TransformMatrix)
            Me.New()
            If _Matrix Is Nothing Then Return
            Dim origin As New PointData()
            _Matrix.TransformDataForward(origin, ENUM_TRANSFORMATION_TYPES.TRANSFORM_POINT, ENUM_PLANE_TYPE.E_None)
            Matrix(0, 3) = origin.X : Matrix(1, 3) = origin.Y : Matrix(2, 3) = origin.Z
            For axis As Integer = 0 To 2
                Dim v As New PointData With {.X = If(axis = 0, 1.0, 0.0), .Y = If(axis = 1, 1.0, 0.0), .Z = If(axis = 2, 1.0, 0.0)}
                v.I = v.X : v.J = v.Y : v.K = v.Z
                _Matrix.TransformDataForward(v, ENUM_TRANSFORMATION_TYPES.TRANSFORM_VECTOR, ENUM_PLANE_TYPE.E_None)
                Matrix(0, axis) = v.X : Matrix(1, axis) = v.Y : Matrix(2, axis) = v.Z
            Next
        End Sub

        ''' <summary>Row, column.</summary>
        Public ReadOnly Property Matrix As Double(,) = New Double(3, 3) {}

        Public Overrides Function ToString() As String
            Dim rows As New List(Of String)
            For r As Integer = 0 To 3
                rows.Add(String.Join(" ", Enumerable.Range(0, 4).Select(Function(c) Matrix(r, c).ToString("0.000000", Globalization.CultureInfo.InvariantCulture))))
            Next
            Return String.Join(Environment.NewLine, rows)
        End Function

    End Class

End Namespace
