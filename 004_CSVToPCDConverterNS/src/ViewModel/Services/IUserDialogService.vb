' Declares error, information and warning messages and two kinds of confirmation, each as a pair
' of overloads with and without an owner of type Object. Confirm yields a Boolean, while
' ConfirmYesNoCancel yields UserDialogConfirmResult, which keeps cancelling apart from declining.
Option Strict On
Option Explicit On
Option Infer Off

Namespace ViewModel.Services

    ''' <summary>
    ''' MessageBox zentralisieren und Owner auto setzen wie auch dateidialog.
    ''' </summary>
    Public Interface IUserDialogService

        Sub ShowError(ByVal message As String, ByVal caption As String)

        Sub ShowError(ByVal message As String, ByVal caption As String, ByVal owner As Object)

        Sub ShowInformation(ByVal message As String, ByVal caption As String)

        Sub ShowInformation(ByVal message As String, ByVal caption As String, ByVal owner As Object)

        Sub ShowWarning(ByVal message As String, ByVal caption As String)

        Sub ShowWarning(ByVal message As String, ByVal caption As String, ByVal owner As Object)

        Function Confirm(ByVal message As String, ByVal caption As String) As Boolean

        Function Confirm(ByVal message As String, ByVal caption As String, ByVal owner As Object) As Boolean

        Function ConfirmYesNoCancel(ByVal message As String, ByVal caption As String) As UserDialogConfirmResult

        Function ConfirmYesNoCancel(ByVal message As String, ByVal caption As String, ByVal owner As Object) As UserDialogConfirmResult

    End Interface

    ''' <summary>
    ''' Yes is 0, so a variable declared without a value holds Yes; assign the result before testing
    ''' it.
    ''' </summary>
    Public Enum UserDialogConfirmResult

        Yes

        No

        Cancel

    End Enum

End Namespace
