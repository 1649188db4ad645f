Imports System.Globalization
Imports Common.PCDWrapper
Imports PCDLRN

Namespace Common.WriteToPCD

    ''' <summary>
    ''' Labels, assignments, jumps, IF blocks and groups. Each writer puts its command(s) directly behind
    ''' the given command and returns the command that later commands should follow.
    ''' </summary>
    Public Module Write_FlowControlCommands

        ''' <summary>A label (its ID is the label name); <paramref name="_Uid"/> gets its identity.</summary>
        Public Function Schreibe_LABEL_CMD(_Cmd As Command, _Label As String, Optional ByRef _Uid As ClsUID = Nothing) As Command
            Dim cmd = WriteHelper.AddBehind(_Cmd, OBTYPE.LABEL)
            cmd.ID = _Label
            _Uid = New ClsUID(cmd)
            Return cmd
        End Function

        ''' <summary>ASSIGN/<paramref name="_Left"/> = <paramref name="_Right"/>.</summary>
        Public Function Schreibe_ASSIGNMENT(_Cmd As Command, _Left As String, _Right As String) As Command
            Dim cmd = WriteHelper.AddBehind(_Cmd, OBTYPE.OBTYPE_ASSIGNMENT)
            cmd.FlowControlCommand.SetLeftSideOfAssignment(_Left)
            cmd.FlowControlCommand.SetRightSideOfAssignment(_Right)
            Return cmd
        End Function

        ''' <summary>GOTO/<paramref name="_Label"/>.</summary>
        Public Function Schreibe_GOTO_COMMANDEx(_Cmd As Command, _Label As String) As Command
            Dim cmd = WriteHelper.AddBehind(_Cmd, OBTYPE.OBTYPE_GOTO)
            cmd.FlowControlCommand.Label = _Label
            Return cmd
        End Function

        ''' <summary>
        ''' IF/<paramref name="_Expression"/> … END_IF. The insertion point is left inside the block (behind
        ''' the IF, which is returned); the identities of IF and END_IF go to the ByRef arguments.
        ''' </summary>
        Public Function Schreibe_IF_ENDIF_Block(_Cmd As Command, _Expression As String, ByRef _UidIf As ClsUID, ByRef _UidEndIf As ClsUID) As Command
            Dim cmdIf = WriteHelper.AddBehind(_Cmd, OBTYPE.OBTYPE_IF)
            cmdIf.FlowControlCommand.Expression = _Expression
            Dim cmdEndIf = WriteHelper.AddBehind(cmdIf, OBTYPE.OBTYPE_ENDIF)
            _UidIf = New ClsUID(cmdIf)
            _UidEndIf = New ClsUID(cmdEndIf)
            Return _UidIf.FindCommandAndPositionCursorBehindIt()
        End Function

        ''' <summary>
        ''' A group named <paramref name="_Label"/> (begin group with that ID, end group). The insertion
        ''' point is left inside the group (behind its begin, which is returned).
        ''' </summary>
        Public Function Schreibe_GROUP_Block(_Cmd As Command, _Label As String, ByRef _UidStart As ClsUID, ByRef _UidEnd As ClsUID) As Command
            Dim cmdStart = WriteHelper.AddBehind(_Cmd, OBTYPE.CMD_EDIT_BEGIN_GROUP)
            cmdStart.ID = _Label
            Dim cmdEnd = WriteHelper.AddBehind(cmdStart, OBTYPE.CMD_EDIT_END_GROUP)
            _UidStart = New ClsUID(cmdStart)
            _UidEnd = New ClsUID(cmdEnd)
            Return _UidStart.FindCommandAndPositionCursorBehindIt()
        End Function

    End Module

    ''' <summary>What every writer needs: inserting behind a command and reading the numbers of a CSV row.</summary>
    Friend Module WriteHelper

        ''' <summary>The host's command type of toolkit (custom) features.</summary>
        Friend Const OBTYPE_TOOLKIT As Integer = 32000

        ''' <summary>Adds a command of the type directly behind <paramref name="_Cmd"/>; later commands follow it.</summary>
        Friend Function AddBehind(_Cmd As Command, _Type As OBTYPE) As Command
            If _Cmd Is Nothing Then Throw New ArgumentNullException(NameOf(_Cmd))
            Dim cmds = _Cmd.Parent
            cmds.InsertionPointAfter(_Cmd)
            Return cmds.Add(_Type, True)
        End Function

        ''' <summary>A number of a CSV row (decimal point or the current culture's separator); 0 when empty or not a number.</summary>
        Friend Function Dbl(_Text As Object) As Double
            If _Text Is Nothing Then Return 0
            If TypeOf _Text Is Double OrElse TypeOf _Text Is Decimal OrElse TypeOf _Text Is Integer Then Return CDbl(_Text)
            Dim s As String = _Text.ToString().Trim()
            Dim d As Double
            If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            If Double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, d) Then Return d
            Return 0
        End Function

        Friend Function Txt(_Value As Double) As String
            Return _Value.ToString("0.####", CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
