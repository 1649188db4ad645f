' Backs a closable debug pane used for comparison against the active PCD part program. Through the
' CSV features presenter, its constructor resolves the workspace, the main window, the main
' window's status bar presenter and the command collection of the active part program, and stores
' each in a ReadOnly field. The close command later removes the pane from the workspace's file
' list.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports AvalonDock.Presentation.ViewModel
Imports Common.Presentation
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.Input
Imports PCDLRN

Namespace ViewModel
Public Class ClsCompareDebugPanePresenter
    Inherits PaneViewModel

#Region "Constructor"

    Private Const ConstClassName As String = "ClsCompareDebugPanePresenter"

    ''' <summary>
    ''' Sets none of the fields, although the close command needs WorkspacePresenter.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

        Dim ThisMethod As String = $"{ConstClassName} - Sub New()"

        Try
            Me._CSVFeaturesPresenter = _CSVFeaturesPresenter
            WorkspacePresenter = Me.CSVFeaturesPresenter.VM_AvalonWorkspace
            MainWindowPresenter = Me.CSVFeaturesPresenter.VM_MainWindow
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar
            ' Reads the command collection once. If ActivePartProgram is Nothing, this access
            ' throws, and the catch reports it with the earlier references already stored.
            Cmds = CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram.Commands

            Me.Title = "ClsCompareDebugPanePresenter Debug"

            IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/VerifyAll.jpg"))

            CanClose = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region

#Region "Properties"

    Private ReadOnly WorkspacePresenter As ViewModel_Workspace
    Private ReadOnly MainWindowPresenter As ViewModel_MainWindow
    Private ReadOnly StatusBarPresenter As StatusBarViewModel.ClsStatusBarPresenter
    Private ReadOnly Cmds As PCDLRN.Commands

    Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
    Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
        Get
            Return _CSVFeaturesPresenter
        End Get
    End Property

#End Region '"Properties"

#Region "Command_CloseDocument"

    Protected _Command_CloseDocument As RelayCommand
    Public ReadOnly Property Command_CloseDocument As RelayCommand
        Get
            If _Command_CloseDocument Is Nothing Then
                ' Created once on first access, and its CanExecute is always True.
                _Command_CloseDocument = New RelayCommand(Sub() WorkspacePresenter._files.Remove(Me), Function() True)
            End If
            Return _Command_CloseDocument
        End Get
    End Property

#End Region 'Command_CloseDocument

End Class
End Namespace
