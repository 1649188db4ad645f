' Wraps one ViewModel_FeatureAndOperation as a member of an alignment group. Either constructor
' registers the feature with the given ViewModel_AlignmentFeatures, marks it as selected for an
' alignment, and then builds a ViewModel_StatusAlignmentFeature bound to this wrapper. ID and
' IndexInList pass straight through to the wrapped feature, so the list position is stored on the
' feature and not here. SelectedItem passes UI selections on to the optional
' ClsALGCommandPresenter. CSVFeatureInAlignmentListView is filled from outside, because each
' ClsCSVFeatureInAlignmentView adds itself to it while it is being constructed.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports CSVConverter.Viewmodel
Imports System.ComponentModel
Imports Common.WpfCustomControlLib

Namespace ViewModel
    ''' <summary>
    ''' When AlignmentSelector was clicked, then - for each Assignment - a ClsFeatureAndOprInAlignmentView was created.
    ''' -> FeatureAndOprView was given to the FeatureAndOprInAlignmentView, and the new FeatureAndOprInAlignmentView 
    ''' was added to List(Of ClsFeatureAndOprInAlignmentView) of the given AlignmentFeaturesView. 
    ''' </summary>
    Public Class ClsFeatureAndOprInAlignmentView
        Implements INotifyPropertyChanged
        Public Property AlignmentFeaturesView As ViewModel_AlignmentFeatures
        Public Property StatusAlignmentFeatureView As ViewModel_StatusAlignmentFeature
        Public Property FeatureAndOprView As ViewModel_FeatureAndOperation
        Public Property ALGCommandView As ClsALGCommandPresenter
        ''' <summary>
        ''' Initialised inline, so the list already exists before either constructor runs and before
        ''' any ClsCSVFeatureInAlignmentView tries to add itself to it.
        ''' </summary>
        Public Property CSVFeatureInAlignmentListView As ObservableCollection(Of ClsCSVFeatureInAlignmentView) = New ObservableCollection(Of ClsCSVFeatureInAlignmentView)

        '   Aus einem CSV-Feature hat der User eine Ausrichtung ausgewählt
        Public Sub New(_FeatureAndOprView As ViewModel_FeatureAndOperation,
                       _AlignmentFeaturesView As ViewModel_AlignmentFeatures,
                       Optional _ALGCommandView As ClsALGCommandPresenter = Nothing)
            ' Used only as the caption of the warning box if construction fails.
            Dim Method As String = $"{NameOf(ClsFeatureAndOprInAlignmentView)} - Sub New()"
            Try
                Me.FeatureAndOprView = _FeatureAndOprView
                Me.AlignmentFeaturesView = _AlignmentFeaturesView
                ' May be Nothing; SelectedItem is then kept but not forwarded.
                Me.ALGCommandView = _ALGCommandView
                ' FeatureAndOprView has to be assigned before this Add, or Nothing would be added
                ' to the group.
                Me.AlignmentFeaturesView.Add(Me.FeatureAndOprView)
                ' This constructor sets the flag on the feature itself, while the splitting
                ' constructor sets it on the feature's StatusAlignmentFeatureView instead.
                Me.FeatureAndOprView.IsSelectedToCreateAnAlignment = True
                ' The status object is created last and receives Me, so every other property is
                ' already set when it gets the wrapper.
                Me.StatusAlignmentFeatureView = New ViewModel_StatusAlignmentFeature(Me)
            Catch ex As Exception
                ' The exception is shown and not rethrown, so a failed construction still returns
                ' an object; any property after the failing step stays unset, for example
                ' StatusAlignmentFeatureView may be Nothing.
                CustomMessageBox.Show($"{ex.Message}", Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
        '   ESP-Ausrichtung wird aufgesplittet
        Public Sub New(_ClsFeatureAndOprInAlignmentView As ClsFeatureAndOprInAlignmentView,
                       _AlignmentFeaturesView As ViewModel_AlignmentFeatures,
                       Optional _ALGCommandView As ClsALGCommandPresenter = Nothing)
            Dim Method As String = $"{NameOf(ClsFeatureAndOprInAlignmentView)} - Sub New()"
            Try
                ' Reuses the FeatureAndOprView reference of the source wrapper, so both wrappers
                ' and both alignment groups point at the same feature object.
                Me.FeatureAndOprView = _ClsFeatureAndOprInAlignmentView.FeatureAndOprView
                Me.AlignmentFeaturesView = _AlignmentFeaturesView
                Me.ALGCommandView = _ALGCommandView
                Me.AlignmentFeaturesView.Add(Me.FeatureAndOprView)
                Me.FeatureAndOprView.StatusAlignmentFeatureView.IsSelectedToCreateAnAlignment = True
                Me.StatusAlignmentFeatureView = New ViewModel_StatusAlignmentFeature(Me)
            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}", Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Returns an empty string when no feature is wrapped, so bindings never receive Nothing.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                If Me.FeatureAndOprView IsNot Nothing Then
                    Return Me.FeatureAndOprView.ID
                End If
                Return String.Empty
            End Get
        End Property

        Private _SelectedItem As Object
        Public Property SelectedItem As Object
            Get
                Return _SelectedItem
            End Get
            Set(value As Object)
                ' Stored before forwarding; with no ALGCommandView the new value is kept and the
                ' change is raised, but nothing is forwarded.
                _SelectedItem = value
                If Me.ALGCommandView IsNot Nothing Then
                    Me.ALGCommandView.SelectedCSVFeatureInAlignmentViewItem = value
                End If
                OnPropertyChanged(NameOf(SelectedItem))
            End Set
        End Property

        ''' <summary>
        ''' Reads -1 when no feature is wrapped; a set without a feature drops the value but still
        ''' raises the change notification.
        ''' </summary>
        Public Property IndexInList As Integer
            Get
                If Me.FeatureAndOprView IsNot Nothing Then
                    Return Me.FeatureAndOprView.IndexInList
                End If
                Return -1
            End Get
            Set(value As Integer)
                If Me.FeatureAndOprView IsNot Nothing Then
                    Me.FeatureAndOprView.IndexInList = value
                End If
                OnPropertyChanged(NameOf(IndexInList))
            End Set
        End Property

        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Raises the event synchronously on the calling thread; with no handlers attached the
        ''' RaiseEvent does nothing.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
