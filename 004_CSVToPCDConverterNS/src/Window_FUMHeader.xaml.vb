' Code-behind for a dialog whose bindings resolve against the ViewModel_Funktionsmasse passed in
' by the caller, so edits land directly in that shared object; OK closes it with a True result.
Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel
Imports WindowDialogServices

Public Class Window_FUMHeader

    Protected i_VM_Funktionsmasse As ViewModel_Funktionsmasse

    Public Sub New(ByRef VM_Funktionsmasse As ViewModel_Funktionsmasse)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            i_VM_Funktionsmasse = VM_Funktionsmasse
            Me.DataContext = i_VM_Funktionsmasse

        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Window_FUMHeader - Sub New()")
        End Try

    End Sub

    Private Sub Button_Ok_Click(sender As Object, e As RoutedEventArgs) Handles Button_Ok.Click
        Try
            ' Setting DialogResult works only when the window was opened with ShowDialog, and
            ' there it closes the window.
            DialogResult = True

        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Window_FUMHeader - Button_Ok_Click()")
        End Try
    End Sub

End Class
