Imports System.Windows

''' <summary>
''' Lists the incomplete MST commands of the imported CSV file. ClsVerifyAll fills
''' DataGrid_IncompleteMSTCommands before the window is shown.
''' </summary>
Public Class Window_IncompleteMSTCommands

    ''' <summary>
    ''' Finally closes the window even if showing the message fails.
    ''' </summary>
    Private Sub Btn_OK_Click(sender As Object, e As RoutedEventArgs) Handles Btn_OK.Click
        Try
            WindowDialogServices.DialogService.ShowError("Please fix all incomplete MST statements", "Incomplete MST Statements")
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Btn_OK_Click")
        Finally
            Me.Close()
        End Try
    End Sub

End Class
