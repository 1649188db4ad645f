' Presents the measurement routines attached to one Messprogramm as a dockable pane. The class is
' itself an observable list with one ClsWrappedPartProgramPresenter per wrapped part program, so a
' view can bind to it directly. The constructor fills the list from WrappedPPs and borrows the
' datagrid settings view from the CSV features presenter reached through the Messprogramm. The
' IAvalonPane members are plain fields that raise change notifications through a separately
' declared PropertyChanged event.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports AvalonDock.Presentation.ViewModel
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports CSVConverter.Viewmodel

Namespace ViewModel
Public Class ClsAttachPartProgramPresenter
#Region "Constructor"
    Inherits ObservableCollection(Of ClsWrappedPartProgramPresenter)
    Implements IAvalonPane,
               INotifyPropertyChanged

#Region "Properties"

    Private _Messprogramm As ClsMessprogramm
    Public ReadOnly Property Messprogramm As ClsMessprogramm
        Get
            Return _Messprogramm
        End Get
    End Property

    Private _DatagridSettingsView As DatagridSettingsView
    Public ReadOnly Property DatagridSettingsView As DatagridSettingsView
        Get
            Return _DatagridSettingsView
        End Get
    End Property

#End Region 'Properties

#End Region '"Constructor"

    Private Const ConstClassName As String = "ClsAttachPartProgramPresenter"

    ''' <summary>
    ''' Leaves the list empty and keeps Messprogramm, DatagridSettingsView and the pane properties
    ''' at their defaults.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(_Messprogramm As ClsMessprogramm)

        Dim ThisMethod As String = $"{ConstClassName} - Sub New()"

        ' The steps run in order inside one Try. If the Messprogramm is Nothing or enumeration
        ' fails, the message box reports it and the pane keeps the title, the icon and any items
        ' added so far, while DatagridSettingsView stays Nothing.
        Try

            Me._Messprogramm = _Messprogramm

            Dim _BitmapImage As New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/PCD_MeasurementRoutineAttached.png"))

            Me.IconSource = _BitmapImage
            Me.Title = "Attached measurement routines"
            Me.CanClose = True

            ' The list is a snapshot taken here, and nothing in this class adds or removes items
            ' afterwards.
            For Each _ClsPPWrapper In Me._Messprogramm.WrappedPPs
                Me.Add(New ClsWrappedPartProgramPresenter(_ClsPPWrapper))
            Next

            _DatagridSettingsView = Messprogramm.CSVFeaturesPresenter.DatagridSettingsView

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#Region "IAvalonPane"

    Private _Title As String
    ''' <summary>
    ''' Each pane property setter stores the value and raises a notification, even when the value
    ''' has not changed.
    ''' </summary>
    Public Property Title As String Implements IAvalonPane.Title
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
            OnPropertyChanged("Title")
        End Set
    End Property

    Private _IconSource As ImageSource
    Public Property IconSource As ImageSource Implements IAvalonPane.IconSource
        Get
            Return _IconSource
        End Get
        Set(value As ImageSource)
            _IconSource = value
            OnPropertyChanged("IconSource")
        End Set
    End Property

    Private _ContentId As String
    Public Property ContentId As String Implements IAvalonPane.ContentId
        Get
            Return _ContentId
        End Get
        Set(value As String)
            _ContentId = value
            OnPropertyChanged("ContentId")
        End Set
    End Property

    Private _IsSelected As Boolean
    Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property

    Private _IsActive As Boolean
    Public Property IsActive As Boolean Implements IAvalonPane.IsActive
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)
            _IsActive = value
            OnPropertyChanged("IsActive")
        End Set
    End Property

    Private _CanClose As Boolean
    Public Property CanClose As Boolean Implements IAvalonPane.CanClose
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            _CanClose = value
            OnPropertyChanged("CanClose")
        End Set
    End Property

    Private _IsVisible As Boolean
    Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            _IsVisible = value
            OnPropertyChanged("IsVisible")
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides the base collection's event, and the Implements clause maps
    ''' INotifyPropertyChanged to this one. Listeners attached through the interface therefore
    ''' receive the pane property notifications raised by OnPropertyChanged.
    ''' </summary>
    Public Shadows Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Takes a property name string, unlike the base collection's overload, which takes event args.
    ''' </summary>
    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region 'IAvalonPane

End Class
End Namespace
