' Provides a closable, docked debug pane built from a CSV features presenter. The constructor
' pulls the workspace, main window, status bar and the active part program's command collection
' from that presenter, then sets the title, the icon and CanClose. The close command removes the
' pane from the workspace's _files, which takes it out of the docked document list.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports CommunityToolkit.Mvvm.Input
Imports Common.Presentation.StatusBarViewModel
Imports Common.MTObservableCollection

Namespace ViewModel
    Public Class ClsShowVerifyPanePresenter
        Inherits AvalonDock.Presentation.ViewModel.PaneViewModel

#Region "Declarations"
        Private Const ConstClassName As String = "ClsShowVerifyPanePresenter"

        ''' <summary>
        ''' The constructor parameter has the same name, so the constructor must assign this field
        ''' through Me.
        ''' </summary>
        Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
        Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
        End Property

        Private ReadOnly WorkspacePresenter As ViewModel_Workspace
        Private ReadOnly MainWindowPresenter As ViewModel_MainWindow
        Private ReadOnly StatusBarPresenter As ClsStatusBarPresenter
        Private ReadOnly Cmds As PCDLRN.Commands
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Every reference stays Nothing here, so the close command would fail when it reads
        ''' WorkspacePresenter.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)
            MyBase.New()

            Dim Method As String
            Method = $"{ConstClassName} - Sub New()"

            Try
                Me._CSVFeaturesPresenter = _CSVFeaturesPresenter

                WorkspacePresenter = CSVFeaturesPresenter.VM_AvalonWorkspace
                MainWindowPresenter = CSVFeaturesPresenter.VM_MainWindow
                StatusBarPresenter = MainWindowPresenter.VM_StatusBar
                ' The commands are taken once from whichever part program is active during
                ' construction. If any link in this chain is Nothing, the exception goes to the
                ' catch below.
                Cmds = CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram.Commands

                Title = "ClsShowVerifyPanePresenter Debug"
                ' The pack URI points to an image resource in the CSVToPCDConverter assembly.
                IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/VerifyAll.jpg"))
                CanClose = True

            Catch ex As Exception
                ' Fields assigned before the failure keep their values, and the later ones stay
                ' Nothing.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
#End Region

#Region "Command_CloseDocument"
        Public ReadOnly Property Command_CloseDocument As RelayCommand
            Get
                If _Command_CloseDocument Is Nothing Then
                    _Command_CloseDocument = New RelayCommand(
                        Sub()
                            ' ObservableCollection.Remove returns False without throwing when the
                            ' pane is no longer in the list, so running the command twice has no
                            ' further effect.
                            WorkspacePresenter._files.Remove(Me)
                            Return
                        End Sub,
                        Function()
                            Return True
                        End Function)
                End If
                Return _Command_CloseDocument
            End Get
        End Property
        Protected _Command_CloseDocument As RelayCommand
#End Region

    End Class

End Namespace
