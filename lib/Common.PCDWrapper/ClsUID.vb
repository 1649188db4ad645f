Imports PCDLRN
Imports Common.BasisKlassen

Namespace Common.PCDWrapper

    ''' <summary>
    ''' The unique identity of a command of a part program (the host's pair Hi/Lo from GetUniqueID)
    ''' together with the command list it belongs to. A command object of the host is a cursor that
    ''' moves with Next/Prev, so the converter stores this identity and finds the command again
    ''' through it. Two identities are equal when Hi and Lo are equal.
    ''' </summary>
    Public Class ClsUidBase

        Public Property Hi As Integer
        Public Property Lo As Integer
        ''' <summary>The command list searched by the Find methods (the parent of the command).</summary>
        Public Property Cmds As Commands
        ''' <summary>ID of the command when the identity was taken.</summary>
        Public Property ID As String = String.Empty
        ''' <summary>An empty identity; Hi and Lo are filled by the caller (e.g. through GetUniqueID).</summary>
        Public Sub New()
        End Sub


        ''' <summary>Takes the identity of the command; without a command list the command's parent is used.</summary>
        Public Sub New(_Cmd As Command, Optional _Cmds As Commands = Nothing)
            Cmds = _Cmds
            If _Cmd Is Nothing Then Return
            Dim h As Integer, l As Integer
            _Cmd.GetUniqueID(h, l)
            Hi = h
            Lo = l
            ID = _Cmd.ID
            If Cmds Is Nothing Then Cmds = _Cmd.Parent
        End Sub

        ''' <summary>The command found again through the identity (a new command object each time).</summary>
        Public ReadOnly Property Cmd As Command
            Get
                Return FindCommandFromUid()
            End Get
        End Property

        ''' <summary>Position of the command in its program as the host counts it; Nothing when it is gone.</summary>
        Public ReadOnly Property IndexInPP As Integer?
            Get
                Dim c = FindCommandFromUid()
                If c Is Nothing Then Return Nothing
                Try
                    Return Cmds.IndexOf(c)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        Public Function FindCommandFromUid() As Command
            If Cmds Is Nothing Then Return Nothing
            Return Cmds.FindByUniqueID(Hi, Lo)
        End Function

        ''' <summary>Finds the command and puts the insertion point behind it; new commands follow it.</summary>
        Public Function FindCommandAndPositionCursorBehindIt() As Command
            Dim c = FindCommandFromUid()
            If c IsNot Nothing Then Cmds.InsertionPointAfter(c)
            Return c
        End Function

        ''' <summary>
        ''' Finds the command and puts the insertion point behind the command before it, so new commands
        ''' go in above it. Returns the command itself. For the first command of a program the insertion
        ''' point is left where it is.
        ''' </summary>
        Public Function FindCommandAndPositionCursorAboveIt() As Command
            Dim c = FindCommandFromUid()
            If c Is Nothing Then Return Nothing
            Dim before = FindCommandFromUid()
            If before.Prev() Then Cmds.InsertionPointAfter(before)
            Return c
        End Function

        ''' <summary>Makes the command the current one of the edit window and puts the insertion point behind it.</summary>
        Public Function ScrollCommandIntoViewAndPositionCursorBehindIt() As Command
            Dim c = FindCommandFromUid()
            If c Is Nothing Then Return Nothing
            Cmds.SetCurrentCommand(c)
            Cmds.InsertionPointAfter(c)
            Return c
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, ClsUidBase)
            If other Is Nothing Then Return False
            Return other.Hi = Hi AndAlso other.Lo = Lo
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Hi * 397 Xor Lo
        End Function

        ''' <summary>Equal as Equals: the same Hi and Lo; two Nothing are equal, Nothing and an identity are not.</summary>
        Public Shared Operator =(a As ClsUidBase, b As ClsUidBase) As Boolean
            If a Is Nothing Then Return b Is Nothing
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As ClsUidBase, b As ClsUidBase) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function ToString() As String
            Return $"{ID} ({Hi}/{Lo})"
        End Function

    End Class

    ''' <summary>
    ''' The identity of a command (see ClsUidBase) with what the converter does through it: marking,
    ''' removing, the group it starts, the arm it belongs to, the FIDES comment above it.
    ''' </summary>
    Public Class ClsUID
        Inherits ClsUidBase

        Public Sub New()
        End Sub

        Public Sub New(_Cmd As Command)
            MyBase.New(_Cmd)
        End Sub

        Public Sub New(_Cmd As Command, _Cmds As Commands)
            MyBase.New(_Cmd, _Cmds)
        End Sub

        ''' <summary>The command found through the identity.</summary>
        Public Shared Narrowing Operator CType(_Uid As ClsUID) As Command
            Return _Uid?.FindCommandFromUid()
        End Operator

        ''' <summary>A wrapper of the command, kept by the callers that need one.</summary>
        Public Property WrappedCmd As ClsCommandWrapper

        ''' <summary>The group that starts with this command.</summary>
        Public ReadOnly Property Group As ClsGroupWrapper
            Get
                Return New ClsGroupWrapper(Me)
            End Get
        End Property

        ''' <summary>The arm the command is assigned to, numbered as the program's CurrentArm: 1 master, 2 slave, 3 both; 0 when the command is gone.</summary>
        Public Function GetArmAssignment() As Integer
            Dim c = FindCommandFromUid()
            If c Is Nothing Then Return 0
            If c.BothArms Then Return 3
            If c.SlaveArm Then Return 2
            Return 1
        End Function

        ''' <summary>
        ''' The FIDES comment that belongs to the command: the nearest comment above it whose text
        ''' starts with "FIDES", looked for up to the previous feature. Nothing when there is none.
        ''' </summary>
        Public Function FindFidesCommentCommand() As ClsCommandWrapper
            Dim walker = FindCommandFromUid()
            If walker Is Nothing Then Return Nothing
            While walker.Prev()
                If walker.IsFeature Then Return Nothing
                If walker.IsComment Then
                    Dim w As New ClsCommandWrapper(New ClsUID(walker, Cmds).FindCommandFromUid(), Cmds)
                    If w.WComment.IsFidesComment Then Return w
                End If
            End While
            Return Nothing
        End Function

        ''' <summary>Marks the command for execution.</summary>
        Public Function MarkCommand() As Boolean
            Dim c = FindCommandFromUid()
            If c Is Nothing Then Return False
            c.Marked = True
            c.ReDraw()
            Return True
        End Function

        ''' <summary>Removes the command from its program.</summary>
        Public Function Remove() As Boolean
            Dim c = FindCommandFromUid()
            If c Is Nothing Then Return False
            Return c.Remove()
        End Function

        ''' <summary>Removes the group that starts with this command, with all its commands.</summary>
        Public Function DeleteGroup() As Boolean
            Return Group.Delete()
        End Function

        Public Function OpenGroup() As Boolean
            Return Group.Open()
        End Function

        Public Function CloseGroup() As Boolean
            Return Group.Close()
        End Function

        ''' <summary>
        ''' This identity is the label that starts the block of a BMW IPP feature (label ID = indicator +
        ''' feature ID). Removes the block: the label and the commands behind it up to the next such label
        ''' or the end of the program. False when the label is gone or names another feature.
        ''' </summary>
        Public Function DeleteBMWIppFeatureFromLabelCommand(_FeatureID As String) As Boolean
            Dim startCmd = FindCommandFromUid()
            If startCmd Is Nothing OrElse String.IsNullOrEmpty(_FeatureID) Then Return False
            If Not startCmd.ID.EndsWith(_FeatureID, StringComparison.OrdinalIgnoreCase) Then Return False
            Dim indicator As String = startCmd.ID.Substring(0, startCmd.ID.Length - _FeatureID.Length)
            If indicator.Length = 0 Then Return False
            Dim lastUid As ClsUID = Me
            Dim walker = FindCommandFromUid()
            While walker.Next()
                If walker.IsFlowControl AndAlso walker.ID.StartsWith(indicator, StringComparison.OrdinalIgnoreCase) Then Exit While
                lastUid = New ClsUID(walker, Cmds)
            End While
            Return Cmds.RemoveCommandRange(startCmd, lastUid.FindCommandFromUid())
        End Function

    End Class

    ''' <summary>A list of command identities; the commands can be removed from their program together.</summary>
    Public Class ClsUIDs
        Inherits List(Of ClsUID)

        ''' <summary>
        ''' Removes the commands of the listed identities from their programs, last one first, and
        ''' reports the progress. Returns the number of commands removed; identities whose command is
        ''' gone are skipped.
        ''' </summary>
        Public Function RemoveCommandsInCollection(Optional _Progress As IProgress(Of ClsStatusBarInfo) = Nothing) As Integer
            Dim removed As Integer = 0
            Dim info As ClsStatusBarInfo = Nothing
            If _Progress IsNot Nothing Then info = New ClsStatusBarInfo(Count)
            For i As Integer = Count - 1 To 0 Step -1
                If Me(i) IsNot Nothing AndAlso Me(i).Remove() Then removed += 1
                info?.ReportProgressAbsoluteInUpdateInterval(_Progress, Count - i, Count)
            Next
            Return removed
        End Function

    End Class

    ''' <summary>
    ''' A group of the edit window: its start command (begin group) and the matching end group command.
    ''' Groups may be nested.
    ''' </summary>
    Public Class ClsGroupWrapper

        Public ReadOnly Property StartUid As ClsUID

        Public Sub New(_StartUid As ClsUID)
            StartUid = _StartUid
        End Sub

        Public Shared Function IsBeginGroup(_Cmd As Command) As Boolean
            Return _Cmd IsNot Nothing AndAlso _Cmd.Type = CMD_TYPES.GROUP_BEGIN_LABEL
        End Function

        Public Shared Function IsEndGroup(_Cmd As Command) As Boolean
            Return _Cmd IsNot Nothing AndAlso _Cmd.Type = CMD_TYPES.GROUP_END_LABEL
        End Function

        ''' <summary>The end group command that closes this group (nested groups counted); Nothing if none.</summary>
        Public Function FindEndGroupUid() As ClsUID
            Dim walker = StartUid.FindCommandFromUid()
            If Not IsBeginGroup(walker) Then Return Nothing
            Dim depth As Integer = 1
            While walker.Next()
                If IsBeginGroup(walker) Then
                    depth += 1
                ElseIf IsEndGroup(walker) Then
                    depth -= 1
                    If depth = 0 Then Return New ClsUID(walker, StartUid.Cmds)
                End If
            End While
            Return Nothing
        End Function

        ''' <summary>Removes the group with everything in it; a start command without end is removed alone.</summary>
        Public Function Delete() As Boolean
            Dim startCmd = StartUid.FindCommandFromUid()
            If startCmd Is Nothing Then Return False
            Dim endUid = FindEndGroupUid()
            Dim endCmd = If(endUid Is Nothing, startCmd, endUid.FindCommandFromUid())
            Return StartUid.Cmds.RemoveCommandRange(startCmd, endCmd)
        End Function

        ''' <summary>Makes the group the block the next execution runs.</summary>
        Public Function SelectExecutionBlock() As Boolean
            Dim startCmd = StartUid.FindCommandFromUid()
            Dim endUid = FindEndGroupUid()
            If startCmd Is Nothing OrElse endUid Is Nothing Then Return False
            StartUid.Cmds.Parent.SetExecutionBlock(startCmd, endUid.FindCommandFromUid())
            Return True
        End Function

        ''' <summary>Shows the group's content in the edit window (the group command's hide toggle off).</summary>
        Public Function Open() As Boolean
            Return SetHidden(False)
        End Function

        ''' <summary>Folds the group in the edit window (the group command's hide toggle on).</summary>
        Public Function Close() As Boolean
            Return SetHidden(True)
        End Function

        Private Function SetHidden(_Hidden As Boolean) As Boolean
            Dim startCmd = StartUid.FindCommandFromUid()
            If Not IsBeginGroup(startCmd) Then Return False
            startCmd.SetToggleString(If(_Hidden, 0, 1), ENUM_FIELD_TYPES.FT_HIDE_NOT, 0)
            startCmd.ReDraw()
            Return True
        End Function

    End Class

End Namespace
