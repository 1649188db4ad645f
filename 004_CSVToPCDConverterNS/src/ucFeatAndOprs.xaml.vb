Option Explicit On
Option Strict On
Option Infer Off

Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Imports CSVConverterViewModel
Imports CSVToPCDConverter_VM

''' <summary>
''' Interaction logic for ucFeatAndOprs.xaml
''' </summary>
Partial Public Class UcFeatAndOprs

    ''' <summary>
    ''' Loads the XAML; DGV and the Standardpart panel stay Nothing until this runs.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Hands each change of the grid's selection to the view model, which keeps the selected rows
    ''' in the order they were selected; the row commands read that list.
    ''' </summary>
    Private Sub DGV_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DGV.SelectionChanged
        Dim presenter As ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder = TryCast(DataContext, ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder)
        If presenter IsNot Nothing Then presenter.Command_SelectionChanged.Execute(e)
    End Sub

    ''' <summary>
    ''' Lets the view model sort on a column header click, so the grouping order of the list stays
    ''' in front of the column's order.
    ''' </summary>
    Private Sub DGV_Sorting(sender As Object, e As DataGridSortingEventArgs) Handles DGV.Sorting
        Dim presenter As ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder = TryCast(DataContext, ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder)
        If presenter IsNot Nothing Then presenter.Command_Sorting.Execute(e)
    End Sub

End Class
