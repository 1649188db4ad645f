Imports System.Windows

Namespace ViewModel.Services
''' <summary>
''' Opens windows modally with the main window of the shell as owner, so they stay in front of
''' the application and are centred on it.
''' </summary>
Public NotInheritable Class WpfWindowService
    Implements IWindowService

    Private ReadOnly _ShellWindowService As IShellWindowService

    Public Sub New()
        Me.New(New WpfShellWindowService())
    End Sub

    Public Sub New(shellWindowService As IShellWindowService)
        If shellWindowService Is Nothing Then Throw New ArgumentNullException(NameOf(shellWindowService))
        _ShellWindowService = shellWindowService
    End Sub

    Public Sub ShowDialog(Of TWindow As {New, Window})(Optional configure As Action(Of TWindow) = Nothing) Implements IWindowService.ShowDialog
        ShowDialogWithResult(Function() New TWindow(), configure)
    End Sub

    Public Sub ShowDialog(Of TWindow As Window)(factory As Func(Of TWindow), Optional configure As Action(Of TWindow) = Nothing) Implements IWindowService.ShowDialog
        ShowDialogWithResult(factory, configure)
    End Sub

    ''' <summary>
    ''' Returns the DialogResult of the closed window.
    ''' </summary>
    Public Function ShowDialogWithResult(Of TWindow As Window)(factory As Func(Of TWindow), Optional configure As Action(Of TWindow) = Nothing) As Boolean? Implements IWindowService.ShowDialogWithResult
        If factory Is Nothing Then Throw New ArgumentNullException(NameOf(factory))
        Dim window As TWindow = factory()
        If window Is Nothing Then Return Nothing
        Dim owner As Window = _ShellWindowService.GetMainWindow()
        ' A window can only be owned by a shown window other than itself.
        If owner IsNot Nothing AndAlso owner IsNot window AndAlso owner.IsLoaded Then
            window.Owner = owner
            window.WindowStartupLocation = WindowStartupLocation.CenterOwner
        End If
        If configure IsNot Nothing Then configure(window)
        Return window.ShowDialog()
    End Function

End Class
End Namespace
