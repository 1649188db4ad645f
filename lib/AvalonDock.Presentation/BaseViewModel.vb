Imports System.ComponentModel
Imports System.Windows.Media
Imports AvalonDock.Presentation.ViewModel

Namespace AvalonDock.Presentation.AvalonBase

    ''' <summary>
    ''' Base of all docked view models: holds the state AvalonDock binds and raises PropertyChanged
    ''' for each change.
    ''' </summary>
    Public Class BaseViewModel
        Implements IBaseViewModel

        ''' <summary>
        ''' Raised only by OnPropertyChanged, which each setter calls after it has changed its
        ''' field, so assigning the current value again raises nothing.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' A derived class may override this to react to every change; an override that does not
        ''' call the base version stops the event.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Private _ContentId As String
        Public Property ContentId As String Implements IBaseViewModel.ContentId
            Get
                Return _ContentId
            End Get
            Set(value As String)
                ' VB's string <> treats Nothing and "" as equal, so setting "" while the field is
                ' Nothing keeps Nothing and raises no event.
                If _ContentId <> value Then
                    _ContentId = value
                    OnPropertyChanged(NameOf(ContentId))
                End If
            End Set
        End Property

        Private _IconSource As ImageSource
        Public Property IconSource As ImageSource Implements IBaseViewModel.IconSource
            Get
                Return _IconSource
            End Get
            Set(value As ImageSource)
                ' IsNot compares references, so a different ImageSource instance showing the same
                ' image still counts as a change and raises the event.
                If _IconSource IsNot value Then
                    _IconSource = value
                    OnPropertyChanged(NameOf(IconSource))
                End If
            End Set
        End Property

        Private _IsSelected As Boolean
        Public Property IsSelected As Boolean Implements IBaseViewModel.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                If _IsSelected <> value Then
                    _IsSelected = value
                    OnPropertyChanged(NameOf(IsSelected))
                End If
            End Set
        End Property

        Private _IsActive As Boolean
        Public Property IsActive As Boolean Implements IBaseViewModel.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                If _IsActive <> value Then
                    _IsActive = value
                    OnPropertyChanged(NameOf(IsActive))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts as True, so a new view model is visible before any setter runs, and the first
        ''' assignment of True raises no event.
        ''' </summary>
        Private _IsVisible As Boolean = True
        Public Property IsVisible As Boolean Implements IBaseViewModel.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                If _IsVisible <> value Then
                    _IsVisible = value
                    OnPropertyChanged(NameOf(IsVisible))
                End If
            End Set
        End Property

    End Class

End Namespace
