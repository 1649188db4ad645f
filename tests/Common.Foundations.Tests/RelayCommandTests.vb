Imports Common.BasisKlassen.RelayCommand

Public Class RelayCommandTests

    <Fact>
    Public Sub RelayCommand_RunsWithParameter_AndAsksPredicate()
        Dim received As New List(Of Object)
        ' The predicate rejects Nothing, so CanExecute is false for it.
        Dim cmd As New RelayCommand(Sub(p) received.Add(p), Function(p) p IsNot Nothing)
        Assert.True(cmd.CanExecute("x"))
        Assert.False(cmd.CanExecute(Nothing))
        cmd.Execute("x")
        ' Execute does not ask the predicate: the parameterless call still runs the action and
        ' records Nothing.
        cmd.Execute()
        Assert.Equal(New Object() {"x", Nothing}, received.ToArray())
        ' Without a predicate every parameter can execute.
        Assert.True(New RelayCommand(Sub(p) Return).CanExecute(Nothing))
    End Sub

    <Fact>
    Public Sub TypedRelayCommand_PassesTheTypedParameter()
        Dim got As Integer = -1
        Dim cmd As New RelayCommand(Of Integer)(Sub(i) got = i, Function(i) i > 0)
        Assert.False(cmd.CanExecute(0))
        cmd.Execute(5)
        Assert.Equal(5, got)
    End Sub

    <Fact>
    Public Async Function AsyncRelayCommand_CannotRunTwice_UntilTheRunHasEnded() As Task
        ' The gate holds the action open so that CanExecute can be checked while the run is still
        ' going.
        Dim gate As New TaskCompletionSource(Of Boolean)
        Dim runs As Integer = 0
        Dim cmd As New AsyncRelayCommand(Async Function(p)
                                             runs += 1
                                             Await gate.Task
                                         End Function, Function(p) True)
        Dim running = cmd.ExecuteAsync()
        ' During the run CanExecute is false even though the predicate always returns True.
        Assert.False(cmd.CanExecute(Nothing))
        gate.SetResult(True)
        Await running
        Assert.True(cmd.CanExecute(Nothing))
        Assert.Equal(1, runs)
    End Function

    <Fact>
    Public Async Function AsyncRelayCommand_EndsTheRunAlsoWhenItFails() As Task
        ' The action fails at once; the exception reaches the caller of ExecuteAsync, and
        ' afterwards the command can run again.
        Dim cmd As New AsyncRelayCommand(Of String)(Function(s) Task.FromException(New InvalidOperationException(s)))
        Dim ex = Await Assert.ThrowsAsync(Of InvalidOperationException)(Function() cmd.ExecuteAsync("boom"))
        Assert.Equal("boom", ex.Message)
        Assert.True(cmd.CanExecute(Nothing))
    End Function

End Class
