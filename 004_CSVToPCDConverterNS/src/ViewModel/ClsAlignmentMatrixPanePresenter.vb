' Backs a closable AvalonDock debug pane that shows the coordinate-system matrices for one
' alignment. One constructor takes a single DMIS matrix wrapper. The other takes an alignment
' command wrapper and copies out its CAD-to-part and machine-to-part matrices, so each instance
' fills only one of those groups and leaves the other properties Nothing. Both constructors build
' the title from the ID and look up the workspace through the CSV features presenter, and the
' close command later uses that workspace to remove the pane.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports AvalonDock.Presentation.ViewModel
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.Input
Namespace ViewModel
Public Class ClsAlignmentMatrixPanePresenter
    Inherits PaneViewModel

#Region "Constructor"

    Private Const ConstClassName As String = "ClsAlignmentMatrixPanePresenter"

    ''' <summary>
    ''' Designer-only path: outside design mode this constructor sets nothing, so ID, the matrices
    ''' and the workspace reference stay Nothing. In design mode it fills every matrix with a new
    ''' wrapper so bindings have objects to show.
    ''' </summary>
    Public Sub New()

        If DesignerProperties.GetIsInDesignMode(New DependencyObject()) Then
            _ID = "DESIGN_CNC_A1"
            _wDMISMatrix = New ClsDmisMatrixWrapper()
            _wCadToPartMatrix = New ClsDmisMatrixWrapper()
            _wMachineToPartMatrix = New ClsDmisMatrixWrapper()

            Me.Title = $"{Me.ID} Debug"

            Return
        End If
    End Sub

    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures,
                   _wDMISMatrix As ClsDmisMatrixWrapper, _ID As String)

        Dim ThisMethod As String = $"{ConstClassName} - Sub New()"

        ' An exception is shown in a message box instead of propagating, for example a Nothing
        ' presenter when VM_AvalonWorkspace is read. The caller still gets an instance with
        ' whatever fields were set before the failure.
        Try
            Me._CSVFeaturesPresenter = _CSVFeaturesPresenter
            WorkspacePresenter = Me.CSVFeaturesPresenter.VM_AvalonWorkspace
            Me._ID = _ID
            Me._wDMISMatrix = _wDMISMatrix

            Me.Title = $"{Me.ID} Debug"

            IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/CoordinateSystem.png"))

            CanClose = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures,
                   _wAlignmentComamnd As ClsAlignmentCommandWrapper, _ID As String)

        Dim ThisMethod As String = $"{ConstClassName} - Sub New()"

        Try
            Me._CSVFeaturesPresenter = _CSVFeaturesPresenter
            WorkspacePresenter = Me.CSVFeaturesPresenter.VM_AvalonWorkspace
            Me._ID = _ID
            ' Only the command's two matrices are kept, so wDMISMatrix stays Nothing for panes
            ' built this way.
            Me._wCadToPartMatrix = _wAlignmentComamnd.WCadToPart
            Me._wMachineToPartMatrix = _wAlignmentComamnd.WMachineToPart

            Me.Title = $"{Me.ID} Debug"

            IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/CoordinateSystem.png"))

            CanClose = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Assigned only by the two data constructors, and the close command depends on it.
    ''' </summary>
    Private ReadOnly WorkspacePresenter As ViewModel_Workspace

    Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
    Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
        Get
            Return _CSVFeaturesPresenter
        End Get
    End Property

    Private _ID As String
    Public ReadOnly Property ID As String
        Get
            Return _ID
        End Get
    End Property

    Private _wDMISMatrix As ClsDmisMatrixWrapper
    Public ReadOnly Property wDMISMatrix As ClsDmisMatrixWrapper
        Get
            Return _wDMISMatrix
        End Get
    End Property

    Private _wMachineToPartMatrix As ClsDmisMatrixWrapper
    Public ReadOnly Property wMachineToPartMatrix As ClsDmisMatrixWrapper
        Get
            Return _wMachineToPartMatrix
        End Get
    End Property

    Private _wCadToPartMatrix As ClsDmisMatrixWrapper
    Public ReadOnly Property wCadToPartMatrix As ClsDmisMatrixWrapper
        Get
            Return _wCadToPartMatrix
        End Get
    End Property

#End Region '"Properties"

#Region "Command_CloseDocument"

    Protected _Command_CloseDocument As RelayCommand
    Public ReadOnly Property Command_CloseDocument As RelayCommand
        Get
            If _Command_CloseDocument Is Nothing Then
                ' Created on first access and then cached. Executing it removes this pane from the
                ' workspace's file collection, and its CanExecute always returns True.
                _Command_CloseDocument = New RelayCommand(Sub() WorkspacePresenter._files.Remove(Me), Function() True)
            End If
            Return _Command_CloseDocument
        End Get
    End Property

#End Region 'Command_CloseDocument

End Class
End Namespace
