Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

Namespace ViewModel
    ''' <summary>
    ''' One object serves as both the feature list and an AvalonDock pane view model. IsVisible,
    ''' IsActive and IsSelected start False.
    ''' </summary>
    Public Class ClsFeatureAndOprPresenter_Test
        Inherits Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Implements AvalonDock.Presentation.ViewModel.IAvalonPane
        Implements System.ComponentModel.INotifyPropertyChanged

#Region "Declarations"
        ''' <summary>
        ''' Used as the pane title set in the constructor and as the prefix of the method label
        ''' shown with any construction error.
        ''' </summary>
        Private Const ConstClassName As String = "ClsFeatureAndOprPresenter_Test"

        ''' <summary>
        ''' Backing fields for the pane properties below: each property setter writes its field and
        ''' then raises PropertyChanged with that property's name.
        ''' </summary>
        Private _Title As String
        Private _IconSource As ImageSource
        Private _IsVisible As Boolean
        ''' <summary>
        ''' Stays False until the constructor sets it to True.
        ''' </summary>
        Private _CanClose As Boolean
        Private _IsActive As Boolean
        Private _IsSelected As Boolean
        ''' <summary>
        ''' Not assigned anywhere in this class, so ContentId and IconSource read Nothing until a
        ''' caller sets them.
        ''' </summary>
        Private _ContentId As String
#End Region

        Public Sub New()
            Dim Method As String
            ' Frame 0 is this constructor, whose runtime name is ".ctor". Method becomes
            ' "ClsFeatureAndOprPresenter_Test - .ctor()".
            Method = $"{ConstClassName} - {New System.Diagnostics.StackTrace().GetFrame(0).GetMethod().Name}()"

            Try
                ' Assigning through the property, not the field, also raises PropertyChanged. No
                ' handler can be attached yet, and RaiseEvent with no handlers does nothing, so
                ' this step only stores the value.
                Title = ConstClassName
                ' Title is set before CanClose, so if setting Title threw, the Catch would skip
                ' this step and CanClose would stay False.
                CanClose = True

            Catch ex As Exception
                ' The error is shown, not rethrown, so construction still completes.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Title and CanClose implement IAvalonPane members. The other five properties implement
        ''' IBaseViewModel members.
        ''' </summary>
        Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                ' The event is raised on every assignment, even when value equals the current
                ' _Title, so bound targets refresh on each set.
                OnPropertyChanged("Title")
            End Set
        End Property

        Public Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IBaseViewModel.IconSource
            Get
                Return _IconSource
            End Get
            Set(Value As ImageSource)
                _IconSource = Value
                OnPropertyChanged("IconSource")
            End Set
        End Property

        Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IBaseViewModel.ContentId
            Get
                Return _ContentId
            End Get
            Set(Value As String)
                _ContentId = Value
                OnPropertyChanged("ContentId")
            End Set
        End Property

        Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IBaseViewModel.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(Value As Boolean)
                _IsSelected = Value
                ' IsSelected, IsActive and IsVisible only store the flag and notify. Nothing in
                ' this class reads them, so they change only when a caller sets them.
                OnPropertyChanged("IsSelected")
            End Set
        End Property

        Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IBaseViewModel.IsActive
            Get
                Return _IsActive
            End Get
            Set(Value As Boolean)
                _IsActive = Value
                OnPropertyChanged("IsActive")
            End Set
        End Property

        Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(Value As Boolean)
                _CanClose = Value
                ' After the constructor this reads True unless a caller assigns False.
                OnPropertyChanged("CanClose")
            End Set
        End Property

        Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IBaseViewModel.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(Value As Boolean)
                _IsVisible = Value
                OnPropertyChanged("IsVisible")
            End Set
        End Property

        ''' <summary>
        ''' Implements INotifyPropertyChanged here, so listeners subscribing through the interface
        ''' get this event, which OnPropertyChanged raises.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Callers pass names as string literals. Renaming a property without updating its string
        ''' silently stops its binding from refreshing.
        ''' </summary>
        Protected Sub OnPropertyChanged(ByVal propertyName As String)

            ' The sender is Me, the same object that holds the feature items, so handlers get that
            ' collection instance as sender. The event args carry only the name, and handlers read
            ' the new value from the property itself.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
