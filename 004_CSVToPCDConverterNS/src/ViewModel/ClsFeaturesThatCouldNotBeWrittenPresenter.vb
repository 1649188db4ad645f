' Backs a dialog pane that lists feature view models and is titled "Features that could not be
' written". The constructor copies the workspace, the list and the workspace's localization, then
' adds the instance to its own _files, which Files exposes read-only for docking bindings. The Ok
' command sends a close message through the weak-reference messenger and only then sets
' ExitFromDialog to OK, so callers can tell confirmation from any other close. ClsFilterContext is
' a separate holder for search text, a bit mask and a changed-only flag.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Common.BasisKlassen.RelayCommand
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.Messages

Namespace ViewModel
    Public Class ClsFeaturesThatCouldNotBeWritten
        Inherits AvalonDock.Presentation.ViewModel.PaneViewModel

#Region "Declarations"
        ''' <summary>
        ''' Used only to prefix the Method label shown in error message boxes.
        ''' </summary>
        Private ReadOnly ConstClassName = "ClsFeaturesThatCouldNotBeWritten"

        Public ReadOnly Property WorkspacePresenter As ViewModel_Workspace
        Public ReadOnly Property ListWithFeaturePresenterThatCouldNotBeWritten As List(Of ViewModel_FeatureAndOperation)
        Public ReadOnly Property Localize As LocalizeCSV


#Region "Properties for Binding"
#End Region

#End Region

        ''' <summary>
        ''' Only ExitFromDialog is set here, so WorkspacePresenter, the list and Localize stay
        ''' Nothing and Files stays empty.
        ''' </summary>
        Public Sub New()
            ExitFromDialog = EXIT_FROM_DIALOG.NOT_SET
        End Sub

        Public Sub New(_WorkspacePresenter As ViewModel_Workspace, _ListWithFeaturePresenterThatCouldNotBeWritten As List(Of ViewModel_FeatureAndOperation))
            MyBase.New()
            ExitFromDialog = EXIT_FROM_DIALOG.NOT_SET

            Dim Method As String
            Method = $"{ConstClassName} - Sub New()"

            ' Any failure, such as a Nothing workspace throwing at the Localize read, is shown in
            ' a message box instead of being rethrown, so the object can end up partly
            ' initialized.
            Try
                Me._WorkspacePresenter = _WorkspacePresenter
                Me._ListWithFeaturePresenterThatCouldNotBeWritten = _ListWithFeaturePresenterThatCouldNotBeWritten
                _Localize = WorkspacePresenter.Localize

                With Localize.Header
                    Dim dummy = .DataGridTemplateColumn_DescriptionHeader
                End With
                Title = "Features that could not be written"
                ' With this line Files exposes this pane as its only entry.
                _files.Add(Me)
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#Region "Binding for AvalonWorkspaceView"
        ''' <summary>
        ''' Files wraps this same collection, so items added or removed here reach the bindings.
        ''' </summary>
        Public _files As New ObservableCollection(Of Object)
        Public ReadOnly Property Files As ReadOnlyObservableCollection(Of Object)
            Get
                ' The wrapper is created once on first read and then reused, and it tracks later
                ' changes to _files.
                If _readonyFiles Is Nothing Then
                    _readonyFiles = New ReadOnlyObservableCollection(Of Object)(_files)
                End If
                Return _readonyFiles
            End Get
        End Property
        Private _readonyFiles As ReadOnlyObservableCollection(Of Object) = Nothing

#End Region

#Region "Button Ok"
        Public Enum EXIT_FROM_DIALOG
            NOT_SET
            OK
        End Enum
        ''' <summary>
        ''' Both constructors set NOT_SET, and only a completed Ok command sets OK.
        ''' </summary>
        Public Property ExitFromDialog As EXIT_FROM_DIALOG

        Public ReadOnly Property Command_Button_Ok As RelayCommand
            Get
                If _Command_Button_Ok Is Nothing Then
                    ' The command can always execute.
                    _Command_Button_Ok = New RelayCommand(AddressOf Execute_Command_Button_Ok, Function() True)
                End If
                Return _Command_Button_Ok
            End Get
        End Property
        Private _Command_Button_Ok As RelayCommand

        Private Sub Execute_Command_Button_Ok()
            Dim Method As String = $"{ConstClassName} - {NameOf(Command_Button_Ok)}"

            Try
                Dim msg As New CloseDialogFeaturesCouldNotBeWrittenMessage()
                ' Send runs the registered handlers synchronously, so if a handler throws, the
                ' catch below shows the error and ExitFromDialog stays NOT_SET.
                CommunityToolkit.Mvvm.Messaging.WeakReferenceMessenger.Default.Send(Of CloseDialogFeaturesCouldNotBeWrittenMessage)(msg)

                ExitFromDialog = EXIT_FROM_DIALOG.OK
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
#End Region

    End Class


    ''' <summary>
    ''' Holds the user's filter criteria.
    ''' </summary>
    Class ClsFilterContext
        Public Property SearchText As String
        Public Property BitMask As Integer
        Public Property ShowOnlyChanged As Boolean

        ''' <summary>
        ''' These defaults mean an empty search, a zero mask and no restriction to changed items.
        ''' </summary>
        Public Sub New()
            SearchText = String.Empty
            BitMask = 0
            ShowOnlyChanged = False
        End Sub

    End Class

End Namespace
