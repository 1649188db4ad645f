' Wraps a CadAccessViewModel as a dockable AvalonDock pane. The constructor stores the CSV
' features presenter and the CAD settings view. It then builds the CAD access view model from
' those settings and the active part program of the PCD view model, and calls InitializeViewModel
' to give the pane a localized title and an icon. The remaining members implement IAvalonPane with
' backing fields whose setters raise PropertyChanged, so docking layout bindings see changes to
' title, icon, selection and visibility.
Imports System.ComponentModel
Imports System.Windows
Imports AvalonDock.Presentation
Imports AvalonDock.Presentation.ViewModel
Imports Common.CADAccessLibrary
Imports Common.CADAccessLibrary.ViewModel
Imports Common.CommonEnumerations
Imports Common.WpfCustomControlLib
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.Localisation.i18n
Imports Microsoft.WindowsAPICodePack
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.Windows.Media

Namespace ViewModel
<BrowsableAttribute(True)>
Public Class ClsCADAccessViewPresenter
    Implements IAvalonPane,
               INotifyPropertyChanged

    Private Const ConstClassName As String = "ClsCADAccessViewPresenter"

#Region "Properties"

    ''' <summary>
    ''' Both are ReadOnly, so they can be set only in the constructor, and the parameterless
    ''' constructor leaves them Nothing.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private ReadOnly CadSettingsView As CadAccessSettingsViewModel

    Private _CADAccessView As CadAccessViewModel
    ''' <summary>
    ''' Unlike the pane properties, this setter raises no PropertyChanged.
    ''' </summary>
    Public Property CADAccessView As CadAccessViewModel
        Get
            Return _CADAccessView
        End Get
        Set(value As CadAccessViewModel)
            _CADAccessView = value
        End Set
    End Property

#End Region '"Properties"

#Region "Constructors"
    Public Sub New()

    End Sub

    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures,
                   _CadSettingsView As CadAccessSettingsViewModel)

        Dim ThisMethod As String = $"{ConstClassName} - Sub New()"

        Try
            Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Me.CadSettingsView = _CadSettingsView

            ' If the features presenter or its VM_PCD is Nothing, the member access throws here.
            ' The catch then shows the message and InitializeViewModel never runs, so the pane
            ' keeps the default title and has no icon.
            Me._CADAccessView = New CadAccessViewModel(Me.CadSettingsView, Me.CSVFeaturesPresenter.VM_PCD.ActivePartProgramm)

            Me.InitializeViewModel()
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the localized title and the icon lookup both complete without an
    ''' exception. Any failure is reported in a message box and yields False.
    ''' </summary>
    Private Function InitializeViewModel() As Boolean

        Dim ReturnValue As Boolean = False

        Dim ThisMethod As String = $"{ConstClassName} - {NameOf(InitializeViewModel)}"

        Try
            'Viewtitel setzen
            Me.Title = i18n.T(TextID.sCADAccessView)
            Dim _ImageSourceConverter = New ImageSourceConverter
            ' The converter resolves the pack URI into an image source. TryCast yields Nothing
            ' rather than throwing if the result is some other type, which leaves the pane without
            ' an icon.
            Dim _ImageSource = _ImageSourceConverter.ConvertFromInvariantString("pack://application:,,,/Images/cad-information.png")
            Me.IconSource = TryCast(_ImageSource, ImageSource)

            ReturnValue = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ReturnValue

    End Function

#End Region 'Constructor

#Region "IAvalonPane"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' This is an auto-property, so changing it raises no PropertyChanged, unlike the other pane
    ''' members.
    ''' </summary>
    Public Property ContentId As String Implements IAvalonPane.ContentId

    Public Property IconSource As System.Windows.Media.ImageSource Implements IAvalonPane.IconSource
        Get
            Return Me._IconSource
        End Get
        Set(value As System.Windows.Media.ImageSource)
            Me._IconSource = value
            Me.OnPropertyChanged("IconSource")
        End Set
    End Property
    <Browsable(False)>
    Protected _IconSource As System.Windows.Media.ImageSource
    <Browsable(False)>
    Protected _IsSelected As Boolean
    Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
        Get
            Return Me._IsSelected
        End Get
        Set(value As Boolean)
            Me._IsSelected = value
            Me.OnPropertyChanged("IsSelected")
        End Set
    End Property

    <Browsable(False)>
    Protected _IsActive As Boolean
    Public Property IsActive As Boolean Implements IAvalonPane.IsActive
        Get
            Return Me._IsActive
        End Get
        Set(value As Boolean)
            Me._IsActive = value
            Me.OnPropertyChanged("IsActive")
        End Set
    End Property
    <Browsable(False)>
    Protected _Title As String = "Messprogramme"
    Public Property Title As String Implements IAvalonPane.Title
        Get
            Return Me._Title
        End Get
        Set(value As String)
            Me._Title = value
            Me.OnPropertyChanged("Title")
        End Set
    End Property

    <Browsable(False)>
    Protected _CanClose As Boolean = True
    Public Property CanClose As Boolean Implements IAvalonPane.CanClose
        Get
            Return Me._CanClose
        End Get
        Set(value As Boolean)
            Me._CanClose = value
            Me.OnPropertyChanged("CanClose")
        End Set
    End Property
    <Browsable(False)>
    Protected _IsVisible As Boolean = False
    Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
        Get
            Return Me._IsVisible
        End Get
        Set(value As Boolean)
            Me._IsVisible = value
            Me.OnPropertyChanged("IsVisible")
        End Set
    End Property
#End Region 'IAvalonPane
End Class
End Namespace
