' Module-level service locator that presenters use for the cursor, UI dispatching, timers and
' dialogs. Each service sits in a private field that starts with the WPF implementation and can be
' replaced through its Set method, which rejects Nothing. The convenience methods do no work
' themselves. They forward to whichever field value is current when they are called, so a
' replacement installed later, for example a test double, takes effect for all later calls. The
' module holds shared global state, so a replacement is seen by every caller in the process.
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel.Services
Public Module PresenterServices

    ''' <summary>
    ''' Defaults are created when the module is first used, so the WPF implementations exist even if
    ''' no Set method is ever called.
    ''' </summary>
    Private s_cursorService As ICursorService = New WpfCursorService()
    Private s_uiDispatcherService As IUIDispatcherService = New WpfUIDispatcherService()
    Private s_uiTimerService As IUITimerService = New WpfUITimerService()
    Private s_dialogService As IUserDialogService = New MessageBoxUserDialogService()

    Public ReadOnly Property CursorService As ICursorService
        Get
            Return s_cursorService
        End Get
    End Property

    Public ReadOnly Property UIDispatcherService As IUIDispatcherService
        Get
            Return s_uiDispatcherService
        End Get
    End Property

    Public ReadOnly Property TimerService As IUITimerService
        Get
            Return s_uiTimerService
        End Get
    End Property

    Public ReadOnly Property DialogService As IUserDialogService
        Get
            Return s_dialogService
        End Get
    End Property

    ''' <summary>
    ''' Each setter has the same null guard, so the forwarding methods below can call their field
    ''' without a null check.
    ''' </summary>
    Public Sub SetCursorService(cursorService As ICursorService)
        If cursorService Is Nothing Then Throw New ArgumentNullException(NameOf(cursorService))
        s_cursorService = cursorService
    End Sub

    Public Sub SetUIDispatcherService(uiDispatcherService As IUIDispatcherService)
        If uiDispatcherService Is Nothing Then Throw New ArgumentNullException(NameOf(uiDispatcherService))
        s_uiDispatcherService = uiDispatcherService
    End Sub

    Public Sub SetTimerService(timerService As IUITimerService)
        If timerService Is Nothing Then Throw New ArgumentNullException(NameOf(timerService))
        s_uiTimerService = timerService
    End Sub

    Public Sub SetDialogService(dialogService As IUserDialogService)
        If dialogService Is Nothing Then Throw New ArgumentNullException(NameOf(dialogService))
        s_dialogService = dialogService
    End Sub

    ''' <summary>
    ''' The timer service creates the timer, and the returned handle belongs to the caller.
    ''' </summary>
    Public Function CreateTimer(interval As TimeSpan, onTick As Action) As IUITimerHandle
        Return s_uiTimerService.CreateTimer(interval, onTick)
    End Function

    ''' <summary>
    ''' The default WpfCursorService acts only when target is a ViewModel_MainWindow and ignores
    ''' anything else.
    ''' </summary>
    Public Sub SetCursorBusy(target As Object)
        s_cursorService.SetBusy(target)
    End Sub

    Public Sub SetCursorDefault(target As Object)
        s_cursorService.SetDefault(target)
    End Sub

    Public Sub SetCursorHand(target As Object)
        s_cursorService.SetHand(target)
    End Sub

    ''' <summary>
    ''' Forwards to the dispatcher service, which decides how pending UI work is processed.
    ''' </summary>
    Public Sub PumpEvents()
        s_uiDispatcherService.PumpEvents()
    End Sub

    ''' <summary>
    ''' Shows the error through the dialog service that is current at call time.
    ''' </summary>
    Public Sub ShowError(message As String, caption As String)
        s_dialogService.ShowError(message, caption)
    End Sub

End Module
End Namespace
