Imports System.Windows.Controls

Partial Public Class uc_ListViewVorhandeneNormteile
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent loads the markup; put further setup after it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Hands the selected parts to the view model's SelectedItems, which Edit and Delete read. In
    ''' single selection mode the view model keeps no such list.
    ''' </summary>
    Private Sub ListView_VorhandeneNormteile_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListView_VorhandeneNormteile.SelectionChanged
        Dim standardParts As ViewModel.ViewModel_StandardParts = TryCast(DataContext, ViewModel.ViewModel_StandardParts)
        If standardParts Is Nothing OrElse standardParts.SelectedItems Is Nothing Then Return

        standardParts.SelectedItems.Clear()
        For Each standardPart As ViewModel.ViewModel_StandardPart In ListView_VorhandeneNormteile.SelectedItems
            standardParts.SelectedItems.Add(standardPart)
        Next
    End Sub

End Class
