Option Strict On
Option Explicit On
Option Infer Off

Namespace ViewModel.Services

    ''' <summary>
    ''' PeriodicTimer kapseln zur Ablauf von GC-side-effects services oder tests vermeiden.
    ''' </summary>
    Public Interface IUITimerService

        ''' <summary>
        ''' The caller owns the returned handle and must dispose it, since IUITimerHandle is
        ''' IDisposable.
        ''' </summary>
        Function CreateTimer(ByVal interval As TimeSpan, ByVal onTick As System.Action) As IUITimerHandle

    End Interface

    Public Interface IUITimerHandle
        Inherits System.IDisposable

        Property Interval() As TimeSpan

        Property IsEnabled() As Boolean

        Sub Start()

        Sub [Stop]()

    End Interface

End Namespace
