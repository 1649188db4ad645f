Imports System.Windows.Resources
Imports CSVConverter.Viewmodel

''' <summary>
''' Interaction logic for UcMappen.xaml
''' </summary>
Partial Public Class UcMappen

    ''' <summary>
    ''' Keeps the view model's SelectedFeatAndOPR equal to the rows selected in DGV; the mark
    ''' selected commands read that list.
    ''' </summary>
    Private Sub DGV_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles DGV.SelectionChanged
        Dim presenter As ViewModel.ViewModel_MappenClass = TryCast(DataContext, ViewModel.ViewModel_MappenClass)
        If presenter IsNot Nothing Then presenter.SelectedFeatAndOPR.FollowSelection(e)
    End Sub

End Class ' UcMappen
