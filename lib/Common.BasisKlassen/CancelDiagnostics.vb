Imports System.Diagnostics
Imports System.Threading

Namespace Common.BasisKlassen.DiagnosticHelpers.CancelDiag

    ''' <summary>
    ''' The time line of a cancellation, written to the trace: each mark gives the milliseconds since
    ''' the first mark of the run and the thread it came from; Stop writes the end and ends the run,
    ''' so the next mark starts a new one.
    ''' </summary>
    Public NotInheritable Class ClsCancelDiagnostics

        Private Shared ReadOnly SyncRoot As New Object
        Private Shared ReadOnly Watch As New Stopwatch

        Private Sub New()
        End Sub

        Public Shared Sub Mark(_Message As String)
            SyncLock SyncRoot
                If Not Watch.IsRunning Then Watch.Restart()
                Trace.WriteLine($"[Cancel +{Watch.ElapsedMilliseconds} ms, thread {Thread.CurrentThread.ManagedThreadId}] {_Message}")
            End SyncLock
        End Sub

        Public Shared Sub [Stop](_Message As String)
            SyncLock SyncRoot
                If Watch.IsRunning Then
                    Trace.WriteLine($"[Cancel +{Watch.ElapsedMilliseconds} ms, thread {Thread.CurrentThread.ManagedThreadId}] {_Message} (end of run)")
                    Watch.Reset()
                End If
            End SyncLock
        End Sub

    End Class

End Namespace
