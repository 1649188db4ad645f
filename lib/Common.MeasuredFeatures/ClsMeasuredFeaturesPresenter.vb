Imports System.Collections
Imports System.Collections.ObjectModel
Imports AvalonDock.Presentation.ViewModel

Namespace Common.MeasuredFeatures.View.ViewModel

    ''' <summary>
    ''' The document pane with the measured features of an imported file: the feature view models, one
    ''' data row per feature for the grid (MeasuredFeatureDataInstanceList), the filter above the grid
    ''' and the content that shows the file's information.
    ''' </summary>
    Public Class ClsMeasuredFeaturesPresenter
        Inherits PaneViewModel

        Public ReadOnly Property MeasuredFeatures As New ObservableCollection(Of Object)

        Public Sub Add(_MeasuredFeature As Object)
            MeasuredFeatures.Add(_MeasuredFeature)
            OnPropertyChanged(NameOf(Count))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return MeasuredFeatures.Count
            End Get
        End Property

        Private _MeasuredFeatureDataInstanceList As IList
        ''' <summary>The grid rows, one object per measured feature; Nothing until the first row is added.</summary>
        Public Property MeasuredFeatureDataInstanceList As IList
            Get
                Return _MeasuredFeatureDataInstanceList
            End Get
            Set(value As IList)
                _MeasuredFeatureDataInstanceList = value
                OnPropertyChanged(NameOf(MeasuredFeatureDataInstanceList))
            End Set
        End Property

        Private _FilterPresenter As ClsFilterMeasuredFeatures
        Public Property FilterPresenter As ClsFilterMeasuredFeatures
            Get
                Return _FilterPresenter
            End Get
            Set(value As ClsFilterMeasuredFeatures)
                _FilterPresenter = value
                OnPropertyChanged(NameOf(FilterPresenter))
            End Set
        End Property

        Private _FileInfoContent As Object
        ''' <summary>The view that shows the file's information above the grid.</summary>
        Public Property FileInfoContent As Object
            Get
                Return _FileInfoContent
            End Get
            Set(value As Object)
                _FileInfoContent = value
                OnPropertyChanged(NameOf(FileInfoContent))
            End Set
        End Property

    End Class

    ''' <summary>The filter of the measured-features pane, bound to the presenter whose rows it filters.</summary>
    Public Class ClsFilterMeasuredFeatures

        ''' <summary>For the designer: without a presenter.</summary>
        Public Sub New()
        End Sub

        Public Sub New(_Presenter As ClsMeasuredFeaturesPresenter)
            Presenter = _Presenter
        End Sub

        Public ReadOnly Property Presenter As ClsMeasuredFeaturesPresenter

    End Class

End Namespace
