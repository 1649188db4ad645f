' A dialog window listing PCD commands that also implements the AvalonDock pane interface. The
' parameterless constructor hooks Loaded. OnLoaded builds a CSV features view model and runs
' ClsEinlesenMessprogramm's asynchronous read. It then binds the window to the PCD commands view
' model that results. The other constructor takes a ready view model and does no reading. OK and
' Cancel set DialogResult and close the window.
Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.ProcessINSFile

Public Class Window_PCDCommands
    Implements AvalonDock.Presentation.ViewModel.IAvalonPane

    ''' <summary>
    ''' Files exposes this collection read-only; changes made here show through that wrapper.
    ''' </summary>
    Public _files As New Common.MTObservableCollection.MTObservableCollection(Of Object)
    Dim _readonyFiles As ObjectModel.ReadOnlyObservableCollection(Of Object) = Nothing
    Public ReadOnly Property Files As ObjectModel.ReadOnlyObservableCollection(Of Object) ' ReadOnly interface
        Get
            ' The wrapper is created on first access and reused afterwards; it is a live view over
            ' _files, not a copy.
            If (_readonyFiles Is Nothing) Then
                _readonyFiles = New ObjectModel.ReadOnlyObservableCollection(Of Object)(_files)
            End If
            Return _readonyFiles
        End Get
    End Property

    'Must implement interface
    Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
    Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId
    Public Property IconSource As Windows.Media.ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource
    Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
    Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
    Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
    Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements AvalonDock.Presentation.ViewModel.IAvalonPane.PropertyChanged

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        AddHandler Loaded, AddressOf OnLoaded
    End Sub

    ''' <summary>
    ''' Unlike the parameterless constructor, this one does not attach OnLoaded, so the view model
    ''' passed in is used as it is.
    ''' </summary>
    Public Sub New(ByRef VM_PCDCommands As ViewModel_PCDCommands)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        DataContext = VM_PCDCommands
    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As RoutedEventArgs) Handles Button_Cancel.Click
        Try
            ' Setting DialogResult works only on a window opened with ShowDialog; otherwise WPF
            ' throws, and the exception is shown through the dialog service.
            DialogResult = False
            Close()


        Catch ex As System.Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Window_PCDCommands - Button_Cancel_Click()")
        End Try
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As RoutedEventArgs) Handles Button_OK.Click
        Try
            DialogResult = True
            Close()


        Catch ex As System.Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Window_PCDCommands - Button_OK_Click()")
        End Try
    End Sub

    ''' <summary>
    ''' An Async Sub event handler: exceptions raised after the Await still land in this Try block,
    ''' because it encloses the awaited call.
    ''' </summary>
    Private Async Sub OnLoaded(sender As Object, e As RoutedEventArgs)

       Dim MethodeName = String.Format("{0} - {1}", "Window_PCDCommands", "OnLoaded")

        Try
            Dim ClsCSVFeatures As New ProcessINSFile.ClsCSVFeatures
            Dim _VM_CSVFeatures As New ViewModel.ViewModel_CSVFeatures(ClsCSVFeatures, Nothing, Nothing)

            Dim ClsEinlesenMessprogramm As New ClsEinlesenMessprogramm(_VM_CSVFeatures)
            Await ClsEinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(_VM_CSVFeatures, False, Nothing)

            Dim _VM_PCDCommands As ViewModel_PCDCommands = _VM_CSVFeatures.VM_PCDCommands
            ' The collection view is created before the DataContext is set, so it already exists
            ' when the window's bindings attach to the view model.
            _VM_PCDCommands.Create_CollectionView()

            Me.DataContext = _VM_PCDCommands


        Catch ex As System.Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, MethodeName)
        End Try

    End Sub

End Class
