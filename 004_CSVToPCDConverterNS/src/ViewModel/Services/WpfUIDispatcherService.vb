Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Threading

Namespace ViewModel.Services
''' <summary>
''' Runs actions on the dispatcher of the running WPF application. Outside a running application
''' (no Application.Current, e.g. in tests) every action runs at once on the calling thread.
''' </summary>
Public NotInheritable Class WpfUIDispatcherService
    Implements IUIDispatcherService

    ''' <summary>
    ''' Returns Nothing when no WPF application is running; every method below treats that as "run
    ''' the action inline on the calling thread".
    ''' </summary>
    Private Shared Function UIDispatcher() As Dispatcher
        Dim currentApp As System.Windows.Application = System.Windows.Application.Current
        If currentApp Is Nothing Then Return Nothing
        Return currentApp.Dispatcher
    End Function

    ''' <summary>
    ''' Only Background maps to Background; any other value, including ones added later, becomes
    ''' Normal.
    ''' </summary>
    Private Shared Function ToDispatcherPriority(priority As UIDispatcherPriority) As DispatcherPriority
        Return If(priority = UIDispatcherPriority.Background, DispatcherPriority.Background, DispatcherPriority.Normal)
    End Function

    ''' <summary>
    ''' Waits until the action has run. On the UI thread itself it runs directly.
    ''' </summary>
    Public Sub Invoke(action As Action) Implements IUIDispatcherService.Invoke
        If action Is Nothing Then Throw New ArgumentNullException(NameOf(action))
        Dim d As Dispatcher = UIDispatcher()
        ' CheckAccess is True on the dispatcher's own thread, so the action runs synchronously
        ' there and its exceptions reach the caller directly.
        If d Is Nothing OrElse d.CheckAccess() Then
            action()
        Else
            d.Invoke(action)
        End If
    End Sub

    Public Sub BeginInvokeBackground(action As Action) Implements IUIDispatcherService.BeginInvokeBackground
        If action Is Nothing Then Throw New ArgumentNullException(NameOf(action))
        Dim d As Dispatcher = UIDispatcher()
        ' Without a dispatcher, the action and any exception it throws happen before this returns,
        ' unlike the queued path, which returns at once.
        If d Is Nothing Then
            action()
        Else
            d.BeginInvoke(DispatcherPriority.Background, action)
        End If
    End Sub

    ''' <summary>
    ''' Same as the full overload with Normal priority and a token that never cancels.
    ''' </summary>
    Public Function InvokeAsync(action As Action) As Task Implements IUIDispatcherService.InvokeAsync
        Return InvokeAsync(action, UIDispatcherPriority.Normal, CancellationToken.None)
    End Function

    Public Function InvokeAsync(Of T)(callback As Func(Of T)) As Task(Of T) Implements IUIDispatcherService.InvokeAsync
        If callback Is Nothing Then Throw New ArgumentNullException(NameOf(callback))
        Dim d As Dispatcher = UIDispatcher()
        ' Exceptions from the inline call are stored in a faulted task rather than thrown. Callers
        ' then see them on await, as they would from the dispatcher's task.
        If d Is Nothing Then
            Try
                Return Task.FromResult(callback())
            Catch ex As Exception
                Dim failed As New TaskCompletionSource(Of T)
                failed.SetException(ex)
                Return failed.Task
            End Try
        End If
        Return d.InvokeAsync(callback).Task
    End Function

    Public Function InvokeAsync(action As Action, priority As UIDispatcherPriority, cancellationToken As CancellationToken) As Task Implements IUIDispatcherService.InvokeAsync
        If action Is Nothing Then Throw New ArgumentNullException(NameOf(action))
        Dim d As Dispatcher = UIDispatcher()
        If d Is Nothing Then
            ' A token already cancelled yields a cancelled task and the action never runs; after
            ' this check, the token is not consulted again inline.
            If cancellationToken.IsCancellationRequested Then
                Dim canceled As New TaskCompletionSource(Of Boolean)
                canceled.SetCanceled()
                Return canceled.Task
            End If
            Try
                action()
                ' The Boolean result only serves as a completed Task; its value carries no
                ' meaning.
                Return Task.FromResult(True)
            Catch ex As Exception
                Dim failed As New TaskCompletionSource(Of Boolean)
                failed.SetException(ex)
                Return failed.Task
            End Try
        End If
        ' On the dispatcher path, the token can cancel the operation only while it is still
        ' queued.
        Return d.InvokeAsync(action, ToDispatcherPriority(priority), cancellationToken).Task
    End Function

    ''' <summary>
    ''' Lets the dispatcher of the calling thread process everything queued above background
    ''' priority (rendering, input, bindings), then returns.
    ''' </summary>
    Public Sub PumpEvents() Implements IUIDispatcherService.PumpEvents
        If System.Windows.Application.Current Is Nothing Then Return
        Dim frame As New DispatcherFrame()
        ' CurrentDispatcher is the calling thread's dispatcher, not necessarily the application's.
        ' The callback is queued at Background so it runs after all higher-priority work, then
        ' ends the nested frame.
        Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background,
                                                 New DispatcherOperationCallback(Function(f As Object)
                                                                                     DirectCast(f, DispatcherFrame).Continue = False
                                                                                     Return Nothing
                                                                                 End Function), frame)
        ' PushFrame runs a nested message loop and blocks until the callback sets Continue to
        ' False.
        Dispatcher.PushFrame(frame)
    End Sub

End Class
End Namespace
