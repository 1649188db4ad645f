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
''' Interaction logic for ucESFMatchCAD.xaml
''' </summary>
Partial Public Class UcESFMatchCAD

    ''' <summary>
    ''' Loads the XAML; both DataGrids and both ContentControls stay Nothing until then.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Keeps the view model's SelectedFeatAndOPR equal to the rows selected in DGV; the mark and
    ''' match-selected commands read that list.
    ''' </summary>
    Private Sub DGV_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DGV.SelectionChanged
        Dim presenter As ViewModel.ViewModel_ESFMatchCAD = TryCast(DataContext, ViewModel.ViewModel_ESFMatchCAD)
        If presenter IsNot Nothing Then presenter.SelectedFeatAndOPR.FollowSelection(e)
    End Sub

End Class
