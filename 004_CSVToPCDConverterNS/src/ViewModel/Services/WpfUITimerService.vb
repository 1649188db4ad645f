Imports System.Windows.Threading

Namespace ViewModel.Services
''' <summary>
''' Creates DispatcherTimers on the calling (UI) thread. A new timer is stopped; the caller starts
''' it with Start or IsEnabled = True.
''' </summary>
Public NotInheritable Class WpfUITimerService
    Implements IUITimerService

    ''' <summary>
    ''' A null onTick is rejected here, but interval is passed straight to DispatcherTimer, which
    ''' itself rejects negative or too-large spans.
    ''' </summary>
    Public Function CreateTimer(interval As TimeSpan, onTick As Action) As IUITimerHandle Implements IUITimerService.CreateTimer
        If onTick Is Nothing Then Throw New ArgumentNullException(NameOf(onTick))
        Return New DispatcherTimerHandle(interval, onTick)
    End Function

    Private NotInheritable Class DispatcherTimerHandle
        Implements IUITimerHandle

        Private ReadOnly _Timer As DispatcherTimer
        Private ReadOnly _OnTick As Action
        ''' <summary>
        ''' Dispose sets this once and nothing clears it. The IsEnabled setter reads it to keep a
        ''' disposed timer off.
        ''' </summary>
        Private _IsDisposed As Boolean

        Public Sub New(interval As TimeSpan, onTick As Action)
            _OnTick = onTick
            _Timer = New DispatcherTimer() With {.Interval = interval}
            AddHandler _Timer.Tick, AddressOf Timer_Tick
        End Sub

        ''' <summary>
        ''' This runs on the dispatcher thread that created the timer, so onTick can touch UI
        ''' objects owned by that thread.
        ''' </summary>
        Private Sub Timer_Tick(sender As Object, e As EventArgs)
            _OnTick()
        End Sub

        Public Property Interval As TimeSpan Implements IUITimerHandle.Interval
            Get
                Return _Timer.Interval
            End Get
            Set(value As TimeSpan)
                _Timer.Interval = value
            End Set
        End Property

        ''' <summary>
        ''' A disposed timer stays off.
        ''' </summary>
        Public Property IsEnabled As Boolean Implements IUITimerHandle.IsEnabled
            Get
                Return _Timer.IsEnabled
            End Get
            Set(value As Boolean)
                ' After Dispose, writing True stores False, so neither Start nor IsEnabled = True
                ' can restart the timer.
                _Timer.IsEnabled = value AndAlso Not _IsDisposed
            End Set
        End Property

        Public Sub Start() Implements IUITimerHandle.Start
            ' Going through IsEnabled keeps the disposed check in one place.
            IsEnabled = True
        End Sub

        Public Sub [Stop]() Implements IUITimerHandle.Stop
            _Timer.Stop()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' A repeated Dispose returns here, so stopping and handler removal run only once.
            If _IsDisposed Then Return
            _IsDisposed = True
            ' Stopping first means no further Tick is raised. Removing the handler then detaches
            ' this handle from the timer.
            _Timer.Stop()
            RemoveHandler _Timer.Tick, AddressOf Timer_Tick
        End Sub
    End Class

End Class
End Namespace
