' Shows one measured-features CSV file as a closable document in the workspace. The two-argument
' constructor takes its title and workspace from the given CSV-features view model. It wraps the
' file in a file-info view model, which a file-info control displays, and creates a filter
' presenter that is given this presenter. The close command removes this presenter from the
' workspace's file collection. An exception during construction is shown in a warning box, and any
' property not yet assigned at that point stays Nothing.
Option Explicit On
Option Strict On
Imports System.Windows
Imports Common.Helper.nRelayCommand
Imports Common.WpfCustomControlLib

Namespace ViewModel
    Public Class ClsMeasuredFeaturesPresenter
        Inherits Global.Common.MeasuredFeatures.View.ViewModel.ClsMeasuredFeaturesPresenter
        Private _FileInfoMeasuredCSVFileView As ViewModel_FileInfo
        Private _WorkspacePresenter As ViewModel_Workspace

        Public Sub New()
            ' The parameterless constructor only creates a filter presenter in design mode, so the
            ' designer has something to bind to; at run time it leaves FilterPresenter unset.
            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(New System.Windows.DependencyObject()) Then
                Me.FilterPresenter = New Common.MeasuredFeatures.View.ViewModel.ClsFilterMeasuredFeatures()
            End If
        End Sub
        Public Sub New(_ViewModel_CSVFeatures As ViewModel_CSVFeatures, _FI As System.IO.FileInfo)
            Dim strMessage As String = $"{"ClsMeasuredFeaturesPresenter"}- {"Sub New()"}"

            Try
                Me.Title = _ViewModel_CSVFeatures.Localize.Title.MeasuredFeatures
                Me.IconSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/measuring_icon.png"))
                Me.FileInfoMeasuredCSVFileView = New ViewModel_FileInfo(_FI, _ViewModel_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder, Nothing)
                Me.WorkspacePresenter = _ViewModel_CSVFeatures.VM_AvalonWorkspace

                ' The filter presenter receives this instance, so it is created inside the try
                ' block after the title and file info are in place.
                Me.FilterPresenter = New Common.MeasuredFeatures.View.ViewModel.ClsFilterMeasuredFeatures(Me)
                ' The control's DataContext is the file-info view model assigned two steps
                ' earlier, so this must stay after that assignment.
                Me.FileInfoContent = New UcFileInfo _
                    With {.DataContext = Me.FileInfoMeasuredCSVFileView}
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, strMessage, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Property FileInfoMeasuredCSVFileView As ViewModel_FileInfo
            Get
                Return _FileInfoMeasuredCSVFileView
            End Get
            Set(value As ViewModel_FileInfo)
                _FileInfoMeasuredCSVFileView = value
            End Set
        End Property
        Public Property WorkspacePresenter As ViewModel_Workspace
            Get
                Return _WorkspacePresenter
            End Get
            Set(value As ViewModel_Workspace)
                _WorkspacePresenter = value
            End Set
        End Property

        Protected _Command_CloseDocument As RelayCommand
        Public ReadOnly Property Command_CloseDocument As RelayCommand
            Get
                Dim strMessage As String = $"{"ClsMeasuredFeaturesPresenter"}- {"Command_CloseDocument"}"

                ' The command is built once and cached, so every binding gets the same instance;
                ' its can-execute function always returns True.
                If _Command_CloseDocument Is Nothing Then
                    _Command_CloseDocument = New RelayCommand(Sub()
                                                                  Try
                                                                      Trace.WriteLine($"{NameOf(Command_CloseDocument)} - {NameOf(ClsMeasuredFeaturesPresenter)}")

                                                                      ' The null-conditional skips the removal when no
                                                                      ' workspace was assigned, for example when the
                                                                      ' constructor failed before setting it.
                                                                      Me.WorkspacePresenter?._files.Remove(Me)
                                                                  Catch ex As Exception
                                                                      CustomMessageBox.Show(ex.Message, strMessage, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                  End Try
                                                              End Sub, Function() True)
                End If
                Return _Command_CloseDocument
            End Get
        End Property
    End Class
End Namespace
