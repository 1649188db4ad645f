' Handles mouse and context-menu events on this panel's grids and hands the work to the row view
' models, to PowerPoint or to the clipboard. A double-click on a position number shows the
' PowerPoint slide linked to the selected ViewModel_Funktionsmass. A double-click on the image
' runs that row's Command_F9, and the menu item copies the ID of the current DGVMesspunkte row.
' Each handler reads grid state when the event fires and turns every exception into an error
' dialog.
Imports System.Windows
Imports System.Windows.Interop
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ApplicationMain
Imports System.Windows.Input
Imports WindowDialogServices = Common.Presentation.WindowDialogServices
Imports System.Windows.Controls
Imports Microsoft.Office.Interop

Public Class UcFunktionsmasse

    ''' <summary>
    ''' The handler acts only when exactly one row is selected. The slide's Application and Parent
    ''' give the running PowerPoint instance and the presentation that holds the slide.
    ''' </summary>
    Private Sub PosNr_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Try
            If e.ClickCount = 2 Then
                If DGV.SelectedItems.Count <> 1 Then Exit Sub
                Dim vm As ViewModel.ViewModel_Funktionsmass = TryCast(DGV.SelectedItems(0), CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmass)
                Dim objSlide As PowerPoint.Slide = vm.Slide
                If objSlide IsNot Nothing Then
                    Dim objPowerPointApplication As PowerPoint.Application = objSlide.Application
                    Dim objCurrentPresentation = TryCast(objSlide.Parent, PowerPoint.Presentation)
                    ' The PowerPoint Presentations collection is 1-based, so the scan starts at 1.
                    ' It compares FullName (the file path) to find the slide's presentation. With
                    ' three open presentations and a match at the second, idx stops at 2.
                    Dim idx As Integer = 1
                    While idx <= objPowerPointApplication.Presentations.Count
                        If objCurrentPresentation IsNot Nothing AndAlso
                            String.Equals(
                            objPowerPointApplication.Presentations.Item(idx).FullName,
                            objCurrentPresentation.FullName) Then Exit While
                        idx += 1
                    End While
                    ' The presentation's first window is activated if it has one, otherwise a new
                    ' window is opened, so ActiveWindow refers to that presentation before the
                    ' slide is set.
                    If objPowerPointApplication.Presentations.Item(idx).Windows.Count > 0 Then
                        objPowerPointApplication.Presentations.Item(idx).Windows(1).Activate()
                    Else
                        objPowerPointApplication.Presentations.Item(idx).NewWindow()
                    End If

                    ' Assigning View.Slide in the active window moves the view to the linked
                    ' slide.
                    objPowerPointApplication.ActiveWindow.View.Slide = objSlide
                End If
            End If
        Catch ex As Exception
            ' COM and cast errors are shown here instead of escaping the mouse event.
            WindowDialogServices.DialogService.ShowError(ex.Message, "UcFunktionsmasse - DataGrid_MouseDown()")
        End Try

    End Sub

    ''' <summary>
    ''' Uses the grid's SelectedItem rather than SelectedItems, and runs the same command that
    ''' Command_F9 exposes elsewhere.
    ''' </summary>
    Private Sub Image_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Try
            If e.ClickCount <> 2 Then Exit Sub
            Dim vm As ViewModel.ViewModel_Funktionsmass = CType(DGV.SelectedItem, ViewModel.ViewModel_Funktionsmass)
            vm.Command_F9.Execute(Nothing)

        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "UcFunktionsmasse - Image_MouseDown")
        End Try
    End Sub

    ''' <summary>
    ''' The row comes from DGVMesspunkte's current cell, not its selection. Rows that are not
    ''' ViewModel_CSVFeature copy nothing.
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
            WindowDialogServices.DialogService.ShowError(ex.Message, "UcFunktionsmasse - MenuItem_Click")
        End Try

    End Sub
End Class
