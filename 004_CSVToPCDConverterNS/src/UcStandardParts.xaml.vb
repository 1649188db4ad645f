' Drives the standard-parts layout view from its view model and shows any error in a dialog rather
' than rethrowing it. When the menu item for creating a part for an existing ID loads, it is
' collapsed if any selected required part has a known type or the selected parts' IDs differ. A
' change in the required-parts selection goes to the view model's selection command. Then, for one
' selected part of known type, the existing part with the same ID is selected.
Imports System.Windows
Imports System.Windows.Controls
Imports WindowDialogServices

Partial Public Class UcStandardParts
    Inherits UserControl

    Private iIndex As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Visibility is reset to visible before the checks, so an empty selection leaves the item
    ''' shown. Example: two unknown parts with IDs A and A keep it visible, while A and B collapse
    ''' it.
    ''' </summary>
    Private Sub MenuItem_StandardPart_CreateNewForExistingID_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles MenuItem_StandardPart_CreateNewForExistingID.Loaded
        Try
            Dim cm As MenuItem = sender
            cm.Visibility = Visibility.Visible

            Dim vm = TryCast(Me.DataContext, ViewModel.ViewModel_StandardParts_LayoutDocument)

            'Is one of the selected items not unknown => do not show this context menu
            Dim selectedItems = vm.VM_BenötigteNormteile.SelectedItems

            Dim existingID As String = Nothing

            For Each s As ViewModel.ViewModel_StandardPart In selectedItems
                If s.Typ <> ViewModel.ENUM_NORMTEIL.UNBEKANNT Then
                    cm.Visibility = Visibility.Collapsed
                    Exit Sub
                End If

                ' The first part's ID is the reference; String.Equals compares ordinally and
                ' case-sensitively, so "a" and "A" count as different.
                If existingID Is Nothing Then
                    existingID = s.ID
                Else
                    If Not String.Equals(existingID, s.ID) Then
                        cm.Visibility = Visibility.Collapsed
                        Exit Sub
                    End If
                End If
            Next

        Catch ex As Exception
            DialogService.ShowError(ex.Message, "MenuItem_StandardPart_CreateNewForExistingID_Loaded()")
        End Try
    End Sub

    Private Sub ListView_BenötigteNormteile_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListView_BenötigteNormteile.SelectionChanged
        Try

            Dim vm = TryCast(CType(sender, ListView).DataContext, ViewModel.ViewModel_StandardParts_LayoutDocument)

            If vm Is Nothing Then
                Exit Sub
            End If

            If vm.VM_BenötigteNormteile.SelectedItems Is Nothing Then
                Exit Sub
            End If

            ' Exchange and create-new-for-existing-ID read the selected parts from SelectedItems,
            ' which the view model fills from the parts' IsSelected.
            vm.SelectionChangedCommand.Execute(e)

            ' With no selected part or several, the existing-parts list is left untouched.
            If vm.VM_BenötigteNormteile.SelectedItems.Count <> 1 Then
                Exit Sub
            End If

            Dim s = vm.VM_BenötigteNormteile.SelectedItem
            If s Is Nothing Then
                Exit Sub
            End If

            If s.Typ = ViewModel.ENUM_NORMTEIL.UNBEKANNT Then
                Exit Sub
            End If

            ' The loop does not stop at a match, so if several existing parts share the ID, the
            ' last one stays selected; with no match, the previous selection remains.
            For Each ss As ViewModel.ViewModel_StandardPart In vm.VM_VorhandeneNormteile
                With ss
                    If String.Equals(s.ID, ss.ID) Then
                        vm.VM_VorhandeneNormteile.SelectedItem = ss
                    End If
                End With
            Next

        Catch ex As Exception
            DialogService.ShowError(ex.Message, "UcStandardParts - ListView_BenötigteNormteile_SelectionChanged()")
        End Try

    End Sub

End Class
