' Holds a copy of a list of CSV features and presents it as a dockable pane. The class is itself
' the list, and it also exposes the pane properties that a docking layout binds to: content id,
' icon, selection, activity, title, closability and visibility. The constructor fills the list and
' sets the icon and title. Every pane setter except ContentId raises PropertyChanged, and
' selecting the pane also toggles visibility on the shared features view model.
Imports System.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports System.Windows.Media
Imports AvalonDock.Presentation.ViewModel
Imports CSVConverter.Common
Imports System.Windows

Namespace ViewModel

    Public Class CSVFeatureListView

        Inherits List(Of Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature)
        Implements IAvalonPane
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Shared view model passed in by the constructor. The IsSelected setter writes through it,
        ''' so it must be assigned before the pane is selected.
        ''' </summary>
        Private VM_CSVFeatures As ViewModel_CSVFeatures

        Public Sub New(_CSVFeatureList As List(Of Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature), _VM_CSVFeatures As ViewModel_CSVFeatures)
            Try


                ' Items are added one by one, so later additions to or removals from the source
                ' list do not show up in this list.
                For Each item As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature In _CSVFeatureList
                    MyBase.Add(item)
                Next
                VM_CSVFeatures = _VM_CSVFeatures

                ' A failed icon conversion lands in the Catch below. In that case the title
                ' assignment is skipped and the default title stays.
                Dim _conv = New ImageSourceConverter()
                Me._IconSource = TryCast(_conv.ConvertFromInvariantString("pack://application:,,,/Images/Warning.png"), ImageSource)
                _Title = "DocumentContent_FeaturesAndOperation.Title"

            Catch ex As Exception
                ' Errors are shown to the user instead of being rethrown, so construction always
                ' completes. Fields that were not yet assigned keep their defaults.
                CustomMessageBox.Show(ex.Message, "Class CSVFeatureListView - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#Region "Propertys for Docking"
        ''' <summary>
        ''' Unlike the other pane properties, setting this raises no PropertyChanged.
        ''' </summary>
        Public Property ContentId As String Implements IAvalonPane.ContentId

        <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IconSource As System.Windows.Media.ImageSource
        Public Property IconSource As System.Windows.Media.ImageSource Implements IAvalonPane.IconSource
            Get
                Return _IconSource
            End Get
            Set(value As System.Windows.Media.ImageSource)
                _IconSource = value
                OnPropertyChanged("IconSource")
            End Set
        End Property

        <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelected As Boolean
        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                ' Selection is mirrored onto the other pane's visibility before the local state
                ' changes. Setting True shows that pane and setting False hides it.
                VM_CSVFeatures.VM_AvailableESFsTactileAndOptical.IsVisible = value
                _IsSelected = value
                OnPropertyChanged("IsSelected")
            End Set
        End Property

        <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsActive As Boolean
        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged("IsActive")
            End Set
        End Property

        <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Title As String = "Prüfplan"
        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged("Title")
            End Set
        End Property

        <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = False
        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged("CanClose")
            End Set
        End Property

        <Browsable(False), DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False
        Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged("IsVisible")
            End Set
        End Property

#End Region

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Each property setter calls this with its own property name as a literal string, so
        ''' renaming a property requires updating that string as well.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class
End Namespace
