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
        If presenter Is Nothing Then Return
        For Each item As ViewModel.ViewModel_FeatureAndOperation In e.RemovedItems
            presenter.SelectedFeatAndOPR.Remove(item)
        Next
        For Each item As ViewModel.ViewModel_FeatureAndOperation In e.AddedItems
            presenter.SelectedFeatAndOPR.Add(item)
        Next
    End Sub

End Class ' UcMappen
