' Represents the PC-DMIS application as a dockable pane in the workspace. The constructor takes
' the workspace and the application wrapper from the CSV features presenter, then sets the pane's
' title and icon. The pane properties required by IAvalonPane are implemented here. Every one of
' them except ContentId raises PropertyChanged with its own name when set, so a docking layout
' bound to them stays in step. Closing the pane removes this presenter from the workspace's file
' collection.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports AvalonDock.Presentation.ViewModel
Imports Common.BasisKlassen.RelayCommand
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib

Namespace ViewModel
<Browsable(True)> _
Public Class PCDApplicationPresenter
    Implements IAvalonPane
    Implements INotifyPropertyChanged


    Private Const ConstClassName As String = "PCDApplicationPresenter"
    Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private _PCDApplicationWrapper As WrapperPCDApplication
    ''' <summary>
    ''' A public ReadOnly field, so it can be assigned only in a constructor; the parameterless
    ''' constructor leaves it Nothing.
    ''' </summary>
    Public ReadOnly WorkspacePresenter As ViewModel_Workspace

    Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
        Get
            Return _CSVFeaturesPresenter
        End Get
    End Property

    Public ReadOnly Property PCDApplicationWrapper As WrapperPCDApplication
        Get
            Return _PCDApplicationWrapper
        End Get
    End Property

    ''' <summary>
    ''' Leaves every reference Nothing and keeps the field defaults, so Title stays Messprogramme
    ''' and the close command does nothing.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' The features presenter is stored first because the workspace and the application wrapper are
    ''' both read through it. A failure at any step skips the rest and is only shown as a warning,
    ''' which can leave WorkspacePresenter or PCDApplicationWrapper Nothing.
    ''' </summary>
    Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim cnstr As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
        Try
            Me._CSVFeaturesPresenter = _CSVFeaturesPresenter
            Me.WorkspacePresenter = Me.CSVFeaturesPresenter.VM_AvalonWorkspace
            Me._PCDApplicationWrapper = Me.CSVFeaturesPresenter.VM_PCD.PCDApplicationWrapper
            Me.InitializeViewModel()
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, cnstr, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the default title and loads the pane icon; returns True only if both steps succeed.
    ''' </summary>
    Private Function InitializeViewModel() As Boolean
        Dim success As Boolean = False
        Dim cnstr As String = String.Format("{0} - {1}", "ViewModel_Messprogramm", "InitializeViewModel")
        Try
            Me.Title = "PC-DMIS Application"
            Dim imgConv As New ImageSourceConverter
            Dim imgObj = imgConv.ConvertFromInvariantString("pack://application:,,,/Images/PCDApplication.png")
            ' If the converted object is not an ImageSource, TryCast gives Nothing and the pane
            ' has no icon.
            Me.IconSource = TryCast(imgObj, System.Windows.Media.ImageSource)
            success = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, cnstr, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return success
    End Function

    Protected _Command_CloseDocument As RelayCommand
    ''' <summary>
    ''' Built on first access and cached; the lambda captures cnstr, so the warning caption is still
    ''' available when the command later runs.
    ''' </summary>
    Public ReadOnly Property Command_CloseDocument As RelayCommand
        Get

            Dim cnstr As String = String.Format("{0}- {1}", "ViewModel_ESF", "Command_CloseDocument")

            If _Command_CloseDocument Is Nothing Then
                _Command_CloseDocument = New RelayCommand(Sub()
                                                              Try
                                                                  ' The Nothing check turns closing into a no-op for a
                                                                  ' presenter built without a workspace, such as one
                                                                  ' from the parameterless constructor.
                                                                  If Me.WorkspacePresenter IsNot Nothing Then
                                                                      ' Removing this instance from the workspace's _files
                                                                      ' collection is how the pane is closed.
                                                                      Me.WorkspacePresenter._files.Remove(Me)
                                                                  End If
                                                              Catch ex As Exception
                                                                  CustomMessageBox.Show(ex.Message, cnstr, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                              End Try
                                                          End Sub, Function() True)

            End If
            Return _Command_CloseDocument
        End Get
    End Property

#Region "interface IAvalonPane"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ' This method is called by the Set accessor of each property.  
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Auto-property that, unlike the other pane properties, raises no change notification.
    ''' </summary>
    Public Property ContentId As String Implements IAvalonPane.ContentId

    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IconSource As System.Windows.Media.ImageSource

    ''' <returns>
    ''' for example the link to the icon
    ''' </returns>
    Public Property IconSource As System.Windows.Media.ImageSource Implements IAvalonPane.IconSource
        Get
            Return _IconSource
        End Get
        Set(value As System.Windows.Media.ImageSource)
            _IconSource = value
            OnPropertyChanged(NameOf(IconSource))
        End Set

    End Property

    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSelected As Boolean

    Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged(NameOf(IsSelected))
        End Set
    End Property

    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsActive As Boolean

    Public Property IsActive As Boolean Implements IAvalonPane.IsActive
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)
            _IsActive = value
            OnPropertyChanged(NameOf(IsActive))
        End Set
    End Property

    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Title As String = "Messprogramme"

    Public Property Title As String Implements IAvalonPane.Title
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
            OnPropertyChanged(NameOf(Title))
        End Set
    End Property

    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CanClose As Boolean = True

    Public Property CanClose As Boolean Implements IAvalonPane.CanClose
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            _CanClose = value
            OnPropertyChanged(NameOf(CanClose))
        End Set
    End Property

    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsVisible As Boolean = False

    Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            _IsVisible = value
            OnPropertyChanged(NameOf(IsVisible))
        End Set
    End Property

#End Region

End Class
End Namespace
