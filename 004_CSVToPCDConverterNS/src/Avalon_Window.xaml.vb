Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>
''' The main window: the docking manager with the panes of the workspace, the main toolbar and the
''' status bar. Its DataContext is the ViewModel_Workspace; the window's events go to its commands.
''' </summary>
Partial Public Class Avalon_Window
    Inherits Window

    ''' <summary>
    ''' The title of the main window, as caption of messages shown by code that has no window at
    ''' hand. Set when the window is loaded.
    ''' </summary>
    Public Shared Property WindowTitle As String = String.Empty

    Private ReadOnly Property WorkspaceView As ViewModel_Workspace
        Get
            Return TryCast(Me.DataContext, ViewModel_Workspace)
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Restores the stored layout (its handler also shows the panes of the selected company), then
    ''' runs the workspace's start: connection to the host, timers, automatic loading.
    ''' </summary>
    Private Sub Avalon_Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        WindowTitle = Me.Title
        Me.WorkspaceView.VM_CSVFeatures.VM_MainWindow.Window = Me
        Me.WorkspaceView.Command_LoadLayout.Execute(Me.UcXCTDockingManager._DockingManagerName)
        Me.WorkspaceView.Command_LoadedEvent.Execute(e)
    End Sub

    ''' <summary>The workspace asks and may cancel the close (e.Cancel).</summary>
    Private Sub Avalon_Window_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Me.WorkspaceView.Command_ClosingEvent.Execute(e)
    End Sub

    Private Sub Avalon_Window_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Me.WorkspaceView.Command_KeyDown.Execute(e)
    End Sub

    ''' <summary>
    ''' The command cancels the running operation whatever key it gets, so only ESC is handed on.
    ''' </summary>
    Private Sub Avalon_Window_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Escape Then
            Me.WorkspaceView.Command_PreviewKeyDown.Execute(e)
        End If
    End Sub

End Class
