' Turns the busy, default and hand cursor requests into WPF cursors by setting the Cursor property
' of the main-window view model. It silently ignores any other target, including Nothing.
Imports System.Windows.Input

Namespace ViewModel.Services
Public NotInheritable Class WpfCursorService
    Implements ICursorService

    Public Sub SetBusy(target As Object) Implements ICursorService.SetBusy
        SetCursor(target, Cursors.Wait)
    End Sub

    Public Sub SetDefault(target As Object) Implements ICursorService.SetDefault
        SetCursor(target, Cursors.Arrow)
    End Sub

    Public Sub SetHand(target As Object) Implements ICursorService.SetHand
        SetCursor(target, Cursors.Hand)
    End Sub

    Private Shared Sub SetCursor(target As Object, cursor As Cursor)
        ' TryCast gives Nothing for other types, so the assignment below is skipped instead of
        ' throwing.
        Dim vm As ViewModel_MainWindow = TryCast(target, ViewModel_MainWindow)
        If vm IsNot Nothing Then vm.Cursor = cursor
    End Sub
End Class
End Namespace
