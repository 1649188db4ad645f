' Declares ways to run work on the UI thread: Invoke and background posting return nothing, the
' InvokeAsync overloads return a Task the caller can await, optionally with a result, a priority
' and cancellation.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Threading
Imports System.Threading.Tasks

Namespace ViewModel.Services

    ''' <summary>
    ''' CFC-ViewModel von UI-Thread & message loop entkoppeln.
    ''' </summary>
    Public Interface IUIDispatcherService

        Sub Invoke(ByVal action As System.Action)

        Sub BeginInvokeBackground(ByVal action As System.Action)

        Function InvokeAsync(ByVal action As System.Action) As Task

        Function InvokeAsync(Of T)(ByVal callback As Func(Of T)) As Task(Of T)

        Function InvokeAsync(ByVal action As System.Action, ByVal priority As UIDispatcherPriority,
                             ByVal cancellationToken As CancellationToken) As Task

        Sub PumpEvents()

    End Interface

    ''' <summary>
    ''' Normal is 0, so an unassigned priority means Normal; Background is 1.
    ''' </summary>
    Public Enum UIDispatcherPriority

        Normal

        Background

    End Enum

End Namespace
