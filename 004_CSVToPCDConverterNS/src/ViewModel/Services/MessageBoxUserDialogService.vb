' Implements IUserDialogService by sending every call to CustomMessageBox with a fixed button set
' and icon per method. Each kind of dialog comes in two overloads: one without an owner, and one
' that takes an owner as Object and uses it only when it is a WPF Window. The confirm methods turn
' the raw MessageBoxResult into a Boolean or a UserDialogConfirmResult, so callers never handle
' WPF result types. No state is kept between calls.
Imports System.Windows
Imports Common.WpfCustomControlLib

Namespace ViewModel.Services
Public Class MessageBoxUserDialogService
    Implements IUserDialogService
    ''' <summary>
    ''' Uses the Warning icon, the same one ShowWarning uses.
    ''' </summary>
    Public Sub ShowError(message As String, caption As String) Implements IUserDialogService.ShowError
        CustomMessageBox.Show(message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Sub

    Public Sub ShowError(message As String, caption As String, owner As Object) Implements IUserDialogService.ShowError
        ' TypeOf is False for Nothing and for any non-Window owner, such as a view model, so those
        ' calls fall back to an ownerless box instead of failing.
        If TypeOf owner Is Window Then
            CustomMessageBox.Show(DirectCast(owner, Window), message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            CustomMessageBox.Show(message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    Public Sub ShowInformation(message As String, caption As String) Implements IUserDialogService.ShowInformation
        CustomMessageBox.Show(message, caption, MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Public Sub ShowInformation(message As String, caption As String, owner As Object) Implements IUserDialogService.ShowInformation
        If TypeOf owner Is Window Then
            CustomMessageBox.Show(DirectCast(owner, Window), message, caption, MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            CustomMessageBox.Show(message, caption, MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub

    Public Sub ShowWarning(message As String, caption As String) Implements IUserDialogService.ShowWarning
        CustomMessageBox.Show(message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Sub

    Public Sub ShowWarning(message As String, caption As String, owner As Object) Implements IUserDialogService.ShowWarning
        If TypeOf owner Is Window Then
            CustomMessageBox.Show(DirectCast(owner, Window), message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            CustomMessageBox.Show(message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Only an explicit Yes gives True; No, or any other result the box returns when it is
    ''' dismissed, gives False.
    ''' </summary>
    Public Function Confirm(message As String, caption As String) As Boolean Implements IUserDialogService.Confirm
        Return CustomMessageBox.Show(message, caption, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes
    End Function

    Public Function Confirm(message As String, caption As String, owner As Object) As Boolean Implements IUserDialogService.Confirm
        ' Declared first so that both branches can assign it before the single comparison below.
        Dim result As MessageBoxResult

        If TypeOf owner Is Window Then
            result = CustomMessageBox.Show(DirectCast(owner, Window), message, caption, MessageBoxButton.YesNo, MessageBoxImage.Question)
        Else
            result = CustomMessageBox.Show(message, caption, MessageBoxButton.YesNo, MessageBoxImage.Question)
        End If

        Return result = MessageBoxResult.Yes
    End Function

    ''' <summary>
    ''' Shows three buttons and turns the result into the service's own three-way enum through
    ''' MapResult.
    ''' </summary>
    Public Function ConfirmYesNoCancel(message As String, caption As String) As UserDialogConfirmResult Implements IUserDialogService.ConfirmYesNoCancel
        Dim result = CustomMessageBox.Show(message, caption, MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
        Return MapResult(result)
    End Function

    Public Function ConfirmYesNoCancel(message As String, caption As String, owner As Object) As UserDialogConfirmResult Implements IUserDialogService.ConfirmYesNoCancel
        Dim result As MessageBoxResult

        If TypeOf owner Is Window Then
            result = CustomMessageBox.Show(DirectCast(owner, Window), message, caption, MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
        Else
            result = CustomMessageBox.Show(message, caption, MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
        End If

        Return MapResult(result)
    End Function

    ''' <summary>
    ''' Shared by both ConfirmYesNoCancel overloads so that they map results in exactly the same
    ''' way.
    ''' </summary>
    Private Shared Function MapResult(result As MessageBoxResult) As UserDialogConfirmResult
        Select Case result
            Case MessageBoxResult.Yes
                Return UserDialogConfirmResult.Yes
            Case MessageBoxResult.No
                Return UserDialogConfirmResult.No
            ' Any result other than Yes or No becomes Cancel, for example Cancel itself or None,
            ' so dismissing the box is treated as cancelling.
            Case Else
                Return UserDialogConfirmResult.Cancel
        End Select
    End Function
End Class
End Namespace
