' A pane view model for AvalonDock that implements IAvalonPane and raises PropertyChanged when its
' selection, activity, title, closability or visibility changes. The constructor replaces the
' default title with "Measured Features". The pane starts out neither closable nor visible until a
' caller changes those properties. ContentId and IconSource are auto-properties and raise no
' notifications.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

Imports AvalonDock.Presentation.ViewModel
Imports Common.WpfCustomControlLib

Namespace ViewModel
    Public Class ViewModel_MeasuredFeaturesTest
        Implements INotifyPropertyChanged, IAvalonPane

        Public Sub New()
            Try
                Me.Title = "Measured Features"
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"{"ViewModel_MeasuredFeatures"} - {"Sub New()"}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Overridable so derived panes can react to changes; every notifying setter below routes
        ''' through here with its own property name.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Not assigned in this class, so it stays Nothing unless a caller sets it.
        ''' </summary>
        Public Property ContentId As String Implements IAvalonPane.ContentId
        Public Property IconSource As ImageSource Implements IAvalonPane.IconSource

        ''' <summary>
        ''' Browsable(False) hides the property from property grids while leaving it bindable.
        ''' </summary>
        <Browsable(False)>
        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                ' The event is raised on every assignment, even when the value does not change.
                OnPropertyChanged(NameOf(IsSelected))
            End Set
        End Property
        Protected _IsSelected As Boolean

        <Browsable(False)>
        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged(NameOf(IsActive))
            End Set
        End Property
        Protected _IsActive As Boolean

        <Browsable(False)>
        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged(NameOf(Title))
            End Set
        End Property
        ''' <summary>
        ''' This default is only seen if the constructor's assignment throws; otherwise "Measured
        ''' Features" replaces it.
        ''' </summary>
        Protected _Title As String = "Prüfplan"

        <Browsable(False)>
        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged(NameOf(CanClose))
            End Set
        End Property
        ''' <summary>
        ''' The pane cannot be closed until CanClose is set to True.
        ''' </summary>
        Protected _CanClose As Boolean = False

        <Browsable(False)>
        Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged(NameOf(IsVisible))
            End Set
        End Property
        ''' <summary>
        ''' The pane starts hidden until IsVisible is set to True.
        ''' </summary>
        Protected _IsVisible As Boolean = False
    End Class
End Namespace
