Imports PCDLRN

Namespace Common.PCDWrapper

    ''' <summary>What every wrapped command has: its position in the wrapped list.</summary>
    Public Class ClsCommandWrapperBase
        ''' <summary>Zero-based position in the list of wrapped commands it was read into; -1 when it stands alone.</summary>
        Public Property I As Integer = -1
    End Class

    ''' <summary>
    ''' A command of a part program as the converter reads and changes it: its identity (Uid), its
    ''' position, its kind, its fields and the typed views (feature, comment, flow control, alignment,
    ''' dimension). Everything goes to the host through PCDLRN.
    ''' </summary>
    Public Class ClsCommandWrapper
        Inherits ClsCommandWrapperBase

        Private Const ConstClassName As String = "ClsCommandWrapper"

        Private ReadOnly _Cmd As Command
        Private ReadOnly _Commands As Commands
        Private _Uid As ClsUID
        Private _WAlignment As ClsAlignmentCommandsWrapper

#Region "Constructors and conversions"

        Public Sub New(_Command As Command)
            Me.New(_Command, Nothing)
        End Sub

        ''' <summary>
        ''' Wraps the command. The second argument is the command list it belongs to (Commands), its
        ''' identity (ClsUID) or Nothing; without a list the command's parent is used.
        ''' </summary>
        Public Sub New(_Command As Command, _CommandsOrUid As Object)
            _Cmd = _Command
            If TypeOf _CommandsOrUid Is ClsUID Then
                _Uid = CType(_CommandsOrUid, ClsUID)
                _Commands = _Uid.Cmds
            Else
                _Commands = TryCast(_CommandsOrUid, Commands)
            End If
            If _Commands Is Nothing AndAlso _Cmd IsNot Nothing Then _Commands = _Cmd.Parent
        End Sub

        ''' <summary>Wraps the command at position <paramref name="_I"/> of a wrapped list, with its identity.</summary>
        Public Sub New(_Command As Command, _CommandList As Commands, _I As Integer, _CommandUid As ClsUID)
            Me.New(_Command, If(CObj(_CommandList), _CommandUid))
            I = _I
            If _CommandUid IsNot Nothing Then _Uid = _CommandUid
        End Sub

        ''' <summary>As the four-argument form, for a command of the wrapped program <paramref name="_WPP"/>.</summary>
        Public Sub New(_WPP As ClsPPWrapper, _Command As Command, _CommandList As Commands, _I As Integer, _CommandUid As ClsUID, _AlignmentID As String)
            Me.New(_Command, _CommandList, _I, _CommandUid)
            WPP = _WPP
            AlignmentIDFromWrappedCommands = _AlignmentID
        End Sub

        Public Shared Widening Operator CType(_Command As Command) As ClsCommandWrapper
            If _Command Is Nothing Then Return Nothing
            Return New ClsCommandWrapper(_Command)
        End Operator

        Public Shared Widening Operator CType(_Wrapper As ClsCommandWrapper) As Command
            If _Wrapper Is Nothing Then Return Nothing
            Return _Wrapper.Cmd
        End Operator

#End Region

#Region "Command, identity, position"

        Public ReadOnly Property Cmd As Command
            Get
                Return _Cmd
            End Get
        End Property

        Public ReadOnly Property Command As Command
            Get
                Return _Cmd
            End Get
        End Property

        ''' <summary>The command list the command belongs to.</summary>
        Public ReadOnly Property Commands As Commands
            Get
                Return _Commands
            End Get
        End Property

        Public ReadOnly Property Parent As Commands
            Get
                If _Cmd IsNot Nothing AndAlso _Cmd.Parent IsNot Nothing Then Return _Cmd.Parent
                Return _Commands
            End Get
        End Property

        Public ReadOnly Property Application As PCDLRN.Application
            Get
                Return Parent?.Application
            End Get
        End Property

        ''' <summary>The identity of the command, taken when first asked for.</summary>
        Public ReadOnly Property Uid As ClsUID
            Get
                If _Uid Is Nothing AndAlso _Cmd IsNot Nothing Then _Uid = New ClsUID(_Cmd, _Commands)
                Return _Uid
            End Get
        End Property

        Public Property ID As String
            Get
                Return If(_Cmd Is Nothing, String.Empty, _Cmd.ID)
            End Get
            Set(value As String)
                _Cmd.ID = value
                If _Uid IsNot Nothing Then _Uid.ID = _Cmd.ID
            End Set
        End Property

        Public ReadOnly Property Type As OBTYPE
            Get
                Return _Cmd.Type
            End Get
        End Property

        ''' <summary>Position of the command in its program as the host counts it; Nothing when it is gone.</summary>
        Public ReadOnly Property IndexInPP As Integer?
            Get
                Return Uid?.IndexInPP
            End Get
        End Property

        ''' <summary>The wrapped program the command was read from.</summary>
        Public Property WPP As ClsPPWrapper

        ''' <summary>ID of the alignment in force at the command when the program was wrapped.</summary>
        Public Property AlignmentIDFromWrappedCommands As String = String.Empty

        ''' <summary>ID of the group the command stood in when the program was wrapped (empty outside groups).</summary>
        Public Property BelongingGroup As String = String.Empty

#End Region

#Region "Kind of command"

        Public ReadOnly Property IsFeature As Boolean
            Get
                Return _Cmd.IsFeature
            End Get
        End Property

        Public ReadOnly Property IsDCCFeature As Boolean
            Get
                Return _Cmd.IsDCCFeature
            End Get
        End Property

        Public ReadOnly Property IsConstructedFeature As Boolean
            Get
                Return _Cmd.IsConstructedFeature
            End Get
        End Property

        ''' <summary>A measured (not DCC) feature: its hits follow it in the program.</summary>
        Public ReadOnly Property IsMeasuredFeature As Boolean
            Get
                Return _Cmd.IsFeature AndAlso TypeNameContains("MEAS") AndAlso Not IsHit
            End Get
        End Property

        ''' <summary>A hit of a measured feature.</summary>
        Public ReadOnly Property IsHit As Boolean
            Get
                Return TypeNameContains("HIT")
            End Get
        End Property

        ''' <summary>A special feature of the converter, written as a toolkit command.</summary>
        Public ReadOnly Property IsESF As Boolean
            Get
                Return _Cmd.IsToolkitCommand
            End Get
        End Property

        Public ReadOnly Property IsDimension As Boolean
            Get
                Return _Cmd.IsDimension
            End Get
        End Property

        Public ReadOnly Property IsAlignment As Boolean
            Get
                Return _Cmd.IsAlignment
            End Get
        End Property

        Public ReadOnly Property IsComment As Boolean
            Get
                Return _Cmd.IsComment
            End Get
        End Property

        Public ReadOnly Property IsFlowControl As Boolean
            Get
                Return _Cmd.IsFlowControl
            End Get
        End Property

        Public ReadOnly Property IsMove As Boolean
            Get
                Return _Cmd.IsMove
            End Get
        End Property

        Public ReadOnly Property IsActiveTip As Boolean
            Get
                Return _Cmd.IsActiveTip
            End Get
        End Property

        Public ReadOnly Property IsTraceField As Boolean
            Get
                Return TypeNameContains("TRACE")
            End Get
        End Property

        Private Function TypeNameContains(_Part As String) As Boolean
            Dim n As String = [Enum].GetName(GetType(OBTYPE), _Cmd.Type)
            Return n IsNot Nothing AndAlso n.IndexOf(_Part, StringComparison.OrdinalIgnoreCase) >= 0
        End Function

#End Region

#Region "Views over the command"

        Public ReadOnly Property AlignmentCommand As AlignCmnd
            Get
                Return _Cmd.AlignmentCommand
            End Get
        End Property

        Public ReadOnly Property CommentCommand As Comment
            Get
                Return _Cmd.CommentCommand
            End Get
        End Property

        ''' <summary>The trace field view; Nothing when the command is no trace field.</summary>
        Public ReadOnly Property TraceFieldCommand As ClsTraceFieldCommandWrapper
            Get
                If Not IsTraceField Then Return Nothing
                Return New ClsTraceFieldCommandWrapper(Me)
            End Get
        End Property

        Public ReadOnly Property WComment As ClsCommentCommandWrapper
            Get
                If Not IsComment Then Return Nothing
                Return New ClsCommentCommandWrapper(Me)
            End Get
        End Property

        Public ReadOnly Property WFeature As ClsFeatureCommandWrapper
            Get
                If Not IsFeature Then Return Nothing
                Return New ClsFeatureCommandWrapper(Me)
            End Get
        End Property

        Public ReadOnly Property WDimension As ClsDimensionCommandWrapper
            Get
                If Not IsDimension Then Return Nothing
                Return New ClsDimensionCommandWrapper(Me)
            End Get
        End Property

        Public ReadOnly Property WFlowControl As ClsFlowControlCommandWrapper
            Get
                If Not IsFlowControl Then Return Nothing
                Return New ClsFlowControlCommandWrapper(Me)
            End Get
        End Property

        ''' <summary>The active-tip view; Nothing when the command selects no tip.</summary>
        Public ReadOnly Property WActiveTip As ClsActiveTipWrapper
            Get
                If Not IsActiveTip Then Return Nothing
                Return New ClsActiveTipWrapper(_Cmd.ActiveTipCommand)
            End Get
        End Property

        ''' <summary>The alignment block that starts with this command; read when first asked for.</summary>
        Public Property WAlignment As ClsAlignmentCommandsWrapper
            Get
                If _WAlignment Is Nothing AndAlso Uid IsNot Nothing Then _WAlignment = New ClsAlignmentCommandsWrapper(Uid)
                Return _WAlignment
            End Get
            Set(value As ClsAlignmentCommandsWrapper)
                _WAlignment = value
            End Set
        End Property

#End Region

#Region "Fields"

        Public Function GetText(_FieldType As ENUM_FIELD_TYPES, Optional _TypeIndex As Integer = 0) As String
            Return _Cmd.GetText(_FieldType, _TypeIndex)
        End Function

        ''' <summary>Same as GetText.</summary>
        Public Function Text(_FieldType As ENUM_FIELD_TYPES, Optional _TypeIndex As Integer = 0) As String
            Return GetText(_FieldType, _TypeIndex)
        End Function

        Public Function GetExpression(_FieldType As ENUM_FIELD_TYPES, Optional _TypeIndex As Integer = 0) As String
            Return _Cmd.GetExpression(_FieldType, _TypeIndex)
        End Function

        Public Function GetToggleValue(_FieldType As ENUM_FIELD_TYPES, Optional _TypeIndex As Integer = 0) As Integer
            Return _Cmd.GetToggleValue(_FieldType, _TypeIndex)
        End Function

        Public Function SetToggleString(_Value As Integer, _FieldType As ENUM_FIELD_TYPES, Optional _TypeIndex As Integer = 0) As Boolean
            Return _Cmd.SetToggleString(_Value, _FieldType, _TypeIndex)
        End Function

        Public Function PutText(_Text As String, _FieldType As ENUM_FIELD_TYPES, Optional _TypeIndex As Integer = 0) As Boolean
            Return _Cmd.PutText(_Text, _FieldType, _TypeIndex)
        End Function

        Public Function GetToolkitData(_Key As String) As Object
            Return _Cmd.GetToolkitData(_Key)
        End Function

        Public Function PutToolkitData(_Data As Object, _Key As String) As Boolean
            Return _Cmd.PutToolkitData(_Data, _Key)
        End Function

        Public Function SolveExpression(_Expression As String) As Variable
            Return _Cmd.SolveExpression(_Expression)
        End Function

        Public Property Marked As Boolean
            Get
                Return _Cmd.Marked
            End Get
            Set(value As Boolean)
                _Cmd.Marked = value
            End Set
        End Property

        Public ReadOnly Property MasterArm As Boolean
            Get
                Return _Cmd.MasterArm
            End Get
        End Property

        Public ReadOnly Property SlaveArm As Boolean
            Get
                Return _Cmd.SlaveArm
            End Get
        End Property

        Public Sub ReDraw()
            _Cmd.ReDraw()
        End Sub

        Public Function Remove() As Boolean
            Return _Cmd.Remove()
        End Function

        ''' <summary>
        ''' On a two-arm machine only commands of the current arm can be changed: switches the program's
        ''' current arm (1 = master, 2 = slave) to the arm the command belongs to.
        ''' </summary>
        Public Sub ToggleArmEnvironmentToGrantReadWriteAccess(Optional _PartProgram As PartProgram = Nothing)
            Dim pp As PartProgram = If(_PartProgram, Parent?.Parent)
            If pp Is Nothing Then Return
            Select Case pp.CurrentArm
                Case 1
                    If Not _Cmd.MasterArm Then pp.CurrentArm = 2
                Case 2
                    If Not _Cmd.SlaveArm Then pp.CurrentArm = 1
            End Select
        End Sub

#End Region

        ''' <summary>Two wrappers are equal when they stand for the same command (equal identities).</summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, ClsCommandWrapper)
            If other Is Nothing Then Return False
            If other Is Me Then Return True
            Return Uid IsNot Nothing AndAlso Uid.Equals(other.Uid)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(Uid Is Nothing, 0, Uid.GetHashCode())
        End Function

        Public Overrides Function ToString() As String
            Return $"{I} {ID} ({Type})"
        End Function

    End Class

    ''' <summary>A trace field command: its name.</summary>
    Public Class ClsTraceFieldCommandWrapper
        Private ReadOnly _W As ClsCommandWrapper

        Public Sub New(_Wrapper As ClsCommandWrapper)
            _W = _Wrapper
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _W.GetText(ENUM_FIELD_TYPES.FT_NAME, 0)
            End Get
        End Property
    End Class

    ''' <summary>A comment command; its text is the lines joined with LF.</summary>
    Public Class ClsCommentCommandWrapper
        Private ReadOnly _W As ClsCommandWrapper

        Public Sub New(_Wrapper As ClsCommandWrapper)
            _W = _Wrapper
        End Sub

        Private ReadOnly Property Cmt As Comment
            Get
                Return _W.CommentCommand
            End Get
        End Property

        Public Property CommentType As ENUM_PCD_COMMENT_TYPES
            Get
                Return Cmt.CommentType
            End Get
            Set(value As ENUM_PCD_COMMENT_TYPES)
                Cmt.CommentType = value
            End Set
        End Property

        ''' <summary>The comment's lines joined with LF; trailing empty lines are left out. Setting it writes one line per LF.</summary>
        Public Property Comment As String
            Get
                Dim all As String = CType(Cmt, IComment).Comment
                If String.IsNullOrEmpty(all) Then Return String.Empty
                Dim n As Integer = all.Split({vbCrLf, vbLf}, StringSplitOptions.None).Length
                Dim lines As New List(Of String)
                For i As Integer = 1 To n
                    lines.Add(Cmt.GetLine(i))
                Next
                Return String.Join(vbLf, lines).TrimEnd(ChrW(10))
            End Get
            Set(value As String)
                Dim old As Integer = Comment.Split(ChrW(10)).Length
                Dim lines As String() = If(value, String.Empty).Split(ChrW(10))
                For i As Integer = 1 To System.Math.Max(old, lines.Length)
                    Cmt.SetLine(i, If(i <= lines.Length, lines(i - 1).TrimEnd(ChrW(13)), String.Empty))
                Next
                _W.ReDraw()
            End Set
        End Property

        ''' <summary>A comment of the FIDES system: its text starts with "FIDES" (any case).</summary>
        Public ReadOnly Property IsFidesComment As Boolean
            Get
                Return Comment.StartsWith("FIDES", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property
    End Class

    ''' <summary>A dimension command.</summary>
    Public Class ClsDimensionCommandWrapper
        Private ReadOnly _W As ClsCommandWrapper

        Public Sub New(_Wrapper As ClsCommandWrapper)
            _W = _Wrapper
        End Sub

        Public ReadOnly Property DimensionCommand As DimensionCmd
            Get
                Return _W.Cmd.DimensionCommand
            End Get
        End Property

        ''' <summary>ID of the first feature the dimension refers to.</summary>
        Public Property Feat1 As String
            Get
                Return DimensionCommand.Feat1
            End Get
            Set(value As String)
                DimensionCommand.Feat1 = value
            End Set
        End Property
    End Class

    ''' <summary>A flow control command (label, assignment, IF, GOTO).</summary>
    Public Class ClsFlowControlCommandWrapper
        Private ReadOnly _W As ClsCommandWrapper

        Public Sub New(_Wrapper As ClsCommandWrapper)
            _W = _Wrapper
        End Sub

        Public ReadOnly Property FlowControlCommand As FlowControlCmd
            Get
                Return _W.Cmd.FlowControlCommand
            End Get
        End Property

        Public Property Label As String
            Get
                Return FlowControlCommand.Label
            End Get
            Set(value As String)
                FlowControlCommand.Label = value
            End Set
        End Property

        ''' <summary>The two sides of the assignment the command holds.</summary>
        Public ReadOnly Property AssignmentCommand As ClsAssignmentWrapper
            Get
                Return New ClsAssignmentWrapper(FlowControlCommand)
            End Get
        End Property

        Public Function SetRightSideOfAssignment(_Text As String) As Boolean
            Return FlowControlCommand.SetRightSideOfAssignment(_Text)
        End Function

        Public Function GetRightSideOfExpression() As String
            Return FlowControlCommand.GetRightSideOfExpression()
        End Function
    End Class

    ''' <summary>An assignment LEFT = RIGHT.</summary>
    Public Class ClsAssignmentWrapper
        Private ReadOnly _FC As FlowControlCmd

        Public Sub New(_FlowControl As FlowControlCmd)
            _FC = _FlowControl
        End Sub

        Public Property LeftSideOfExpression As String
            Get
                Return _FC.GetLeftSideOfExpression()
            End Get
            Set(value As String)
                _FC.SetLeftSideOfAssignment(value)
            End Set
        End Property

        Public Property RightSideOfExpression As String
            Get
                Return _FC.GetRightSideOfExpression()
            End Get
            Set(value As String)
                _FC.SetRightSideOfAssignment(value)
            End Set
        End Property
    End Class

End Namespace
