' Forwards double-clicks and a context-menu copy from the MTA panel's grids. Every exception goes
' to an error dialog titled with the handler's name, so no failure leaves a WPF event.
Imports System.Windows
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib
Imports System.Windows.Input
Imports WindowDialogServices = Common.Presentation.WindowDialogServices

''' <summary>
''' MTA variant of the panel, bound to ListCollectionView_FunktionsmasseMTA. The image and copy handlers match the
''' other panel.
''' </summary>
Public Class UcFunktionsmasseMTA


    ''' <summary>
    ''' A double-click here only shows an information dialog naming this handler. Unlike the other
    ''' panel, it does not navigate to a slide.
    ''' </summary>
    Private Sub PosNr_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Try
            If e.ClickCount = 2 Then
                WindowDialogServices.DialogService.ShowInformation("PosNr_MouseDown", "PosNr_MouseDown")
            End If
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "UcFunktionsmasseMTA - DataGrid_MouseDown()")
        End Try

    End Sub

    Private Sub Image_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Try
            If e.ClickCount <> 2 Then Exit Sub
            ' The selected row must be a ViewModel_FunktionsmassMTA for the cast and the command
            ' call to succeed.
            Dim vm As ViewModel.ViewModel_FunktionsmassMTA = CType(DGV.SelectedItem, ViewModel.ViewModel_FunktionsmassMTA)
            vm.Command_F9.Execute(Nothing)

        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "UcFunktionsmasseMTA - Image_MouseDown")
        End Try
    End Sub

    ''' <summary>
    ''' The ID is taken from the item under DGVMesspunkte's current cell, and non-feature rows are
    ''' ignored.
    ''' </summary>
    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim index As Integer = DGVMesspunkte.SelectedIndex
            Dim objDataGridCellInfo As DataGridCellInfo = DGVMesspunkte.CurrentCell
            Dim vm As ViewModel.ViewModel_CSVFeature = TryCast(objDataGridCellInfo.Item, ViewModel.ViewModel_CSVFeature)
            If vm IsNot Nothing Then
                Clipboard.SetText(vm.ID)
            End If
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "UcFunktionsmasseMTA - MenuItem_Click")
        End Try

    End Sub
End Class
