' Builds a dockable document pane for one FUM file. The constructor turns each keyword row into a
' ClsFumData and exposes those rows through LCV. It then wraps each ClsFumData in a
' ViewModel_FumElementView, which appends itself to a second collection exposed as LCVFumElements.
' The constructor also registers the pane on the shared ViewModel_CSVFeatures as VM_FumDatei and
' keeps that object's workspace, so Command_CloseDocument can later remove the pane from the
' workspace's _files. The IAvalonPane region supplies the title, icon, selection and visibility
' state that the docking layout binds to.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports AvalonDock.Layout
Imports AvalonDock.Layout.Serialization
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.ViewModel
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.MeasuredFeatures.View
Imports Common.MeasuredFeatures.ViewModel
Imports Common.MTObservableCollection
Imports Common.PCDConnect.ViewModel
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib

Namespace ViewModel
Public Class ViewModel_FumDatei
    Implements INotifyPropertyChanged
    Implements AvalonDock.Presentation.ViewModel.IAvalonPane

    Public _HeaderInfo As Class_FUMHeader_Defaults = New Class_FUMHeader_Defaults()
    Protected CSVFeaturesView As ViewModel_CSVFeatures
    Private WorkspaceView As ViewModel_Workspace
    ''' <summary>
    ''' Rows of string fields, one inner list per row; the constructor hands each inner list to a
    ''' ClsFumData.
    ''' </summary>
    Private _KeyWordsEntryList As List(Of List(Of String))

    ''' <summary>
    ''' View over the raw ClsFumData rows, while _LCVFumElements views the element view models built
    ''' from the same rows.
    ''' </summary>
    Private _LCV As ListCollectionView

    Public Property KeyWordsEntryList() As List(Of List(Of String))
        Get
            Return _KeyWordsEntryList
        End Get
        Set(ByVal value As List(Of List(Of String)))
            _KeyWordsEntryList = value
        End Set
    End Property

    Public Property LCV() As ListCollectionView
        Get
            Return _LCV
        End Get
        Set(ByVal value As ListCollectionView)
            _LCV = value
        End Set
    End Property

    Private _LCVFumElements As ListCollectionView

    Public Property LCVFumElements() As ListCollectionView
        Get
            Return _LCVFumElements
        End Get
        Set(ByVal value As ListCollectionView)
            _LCVFumElements = value
        End Set
    End Property

    Private _Localize As LocalizeCSV

    Public Property Localize() As LocalizeCSV
        Get
            Return _Localize
        End Get
        Set(ByVal value As LocalizeCSV)
            _Localize = value
        End Set
    End Property

    Protected _SelectedItem As ViewModel_FumElementView

    Public Property SelectedItem() As ViewModel_FumElementView
        Get
            Return _SelectedItem
        End Get
        Set(ByVal value As ViewModel_FumElementView)
            _SelectedItem = value
            OnPropertyChanged("SelectedItem")
        End Set
    End Property

    Protected WithEvents _VM_FileInfo As ViewModel_FileInfo

    Public Property VM_FileInfo() As ViewModel_FileInfo
        Get
            Return _VM_FileInfo
        End Get
        Set(ByVal value As ViewModel_FileInfo)
            _VM_FileInfo = value
            OnPropertyChanged("VM_FileInfo")
        End Set
    End Property

    Private SelectedIndexCollection As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)
    Protected _Command_SelectionChanged As RelayCommand

    Public ReadOnly Property Command_SelectionChanged() As RelayCommand
        Get
            ' Created on first read and then cached, so bindings always get the same command
            ' instance; its CanExecute always returns true.
            If _Command_SelectionChanged Is Nothing Then
                _Command_SelectionChanged = New RelayCommand(
                Sub(obj)
                    Dim sMethodeName As String = $"{NameOf(ViewModel_FeaturesAndOperationsInExecutionOrder)} - {NameOf(Command_SelectionChanged)}"
                    Try
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, sMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
                    End Try

                End Sub, Function() True)
            End If
            Return _Command_SelectionChanged
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Any exception in the steps below is shown in a message box and swallowed, so the instance
    ''' can come out only partly built, for example without LCVFumElements or IconSource when an
    ''' earlier step threw.
    ''' </summary>
    Public Sub New(ByVal _FileNameFUM As String, ByRef VM_CSVFeatures As ViewModel_CSVFeatures, _KeyWordsEntryList As List(Of List(Of String)))
        MyBase.New()

        Dim sMethodeName As String = $"{NameOf(ViewModel_FumDatei)} - Sub New()"

        Try
            CSVFeaturesView = VM_CSVFeatures
            ' Kept so the close command can reach the workspace's open files; with the
            ' parameterless constructor it stays Nothing.
            WorkspaceView = VM_CSVFeatures.VM_AvalonWorkspace
            Me.KeyWordsEntryList = _KeyWordsEntryList
            Me.Localize = CSVFeaturesView.Localize

            ' Registers this pane on the shared features view model before any row is processed,
            ' so the registration stands even if a later step throws.
            CSVFeaturesView.VM_FumDatei = Me

            ' Rows keep their order from KeyWordsEntryList, so the N-th item in LCV comes from the
            ' N-th row.
            Dim LPFumObservColl As New MTObservableCollection(Of ClsFumData)
            For Each lsFumZeilenData As List(Of String) In Me.KeyWordsEntryList
                Dim clsFumData As New ClsFumData(lsFumZeilenData)
                LPFumObservColl.Add(clsFumData)
            Next
            LCV = New ListCollectionView(LPFumObservColl)

            ' FileInfo only wraps the path and does not require the file to exist; an empty or
            ' malformed path throws here and ends construction through the catch.
            Dim theFileName As FileInfo = New FileInfo(_FileNameFUM)

            VM_FileInfo = New ViewModel_FileInfo(theFileName, VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder, Nothing)

            Dim VM_FeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder

            Dim LPFumElementsViewObservColl As New MTObservableCollection(Of ViewModel_FumElementView)

            Dim VM_FeaturesAndOpExecutionOrder_ As New ViewModel_FeaturesAndOperationsInExecutionOrder(CSVFeaturesView)
            Dim i As Integer = 0
            ' Each ViewModel_FumElementView adds itself to LPFumElementsViewObservColl in its own
            ' constructor, so the result of New is not needed. A row with an unsupported type
            ' shows a message and is left out. For example, five rows with one unknown type give
            ' five items in LCV and four in LCVFumElements.
            For Each Data As ClsFumData In LPFumObservColl
                i += 1
                Dim ViewModel_FumElement_ As New ViewModel_FumElementView(Data, CSVFeaturesView, LPFumElementsViewObservColl)
            Next
            LCVFumElements = New ListCollectionView(LPFumElementsViewObservColl)

            ' True is already the default; it is set again here so that CanClose is raised through
            ' PropertyChanged once construction has got this far.
            CanClose = True
            IconSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/FUM.png"))
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#Region "INotifyPropertyChanged Members"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

    Protected _Command_CloseDocument As RelayCommand

    Public ReadOnly Property Command_CloseDocument() As RelayCommand
        Get
            ' Created lazily and cached like Command_SelectionChanged; CanExecute always returns
            ' true, so the command itself never disables closing.
            If _Command_CloseDocument Is Nothing Then
                _Command_CloseDocument = New RelayCommand(
                    Sub(obj)
                        Try
                            ' Removing the pane from the workspace's _files collection is what
                            ' closes it; if WorkspaceView was never set, the resulting exception
                            ' is caught and shown.
                            WorkspaceView._files.Remove(Me)
                        Catch ex As Exception
                            CustomMessageBox.Show(ex.Message, "ViewModel_Commands - Command_CloseDocument()", MessageBoxButton.OK, MessageBoxImage.Warning)
                        End Try
                    End Sub, Function() True)
            End If
            Return _Command_CloseDocument
        End Get
    End Property

#Region "IAvalonPane Interface"
    ''' <summary>
    ''' ContentId and IconSource are auto-properties that raise no PropertyChanged, so IconSource
    ''' has to be set before the view binds to it, as the constructor does.
    ''' </summary>
    Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId

    Public Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource

    ''' <summary>
    ''' This setter and the ones below raise PropertyChanged on every assignment, even when the
    ''' value has not changed.
    ''' </summary>
    Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
        Set(ByVal value As Boolean)
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
        Get
            Return _IsSelected
        End Get
    End Property
    Private _IsSelected As Boolean

    Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
        Set(ByVal value As Boolean)
            _IsActive = value
            OnPropertyChanged("IsActive")
        End Set
        Get
            Return _IsActive
        End Get
    End Property
    Private _IsActive As Boolean

    Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
        Set(ByVal value As String)
            _Title = value
            OnPropertyChanged("Title")
        End Set
        Get
            Return _Title
        End Get
    End Property
    ''' <summary>
    ''' Default title shown for every FUM pane; nothing in this class changes it per file.
    ''' </summary>
    Protected _Title As String = "Funktionsmasse FUM"

    Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
        Set(ByVal value As Boolean)
            _CanClose = value
            OnPropertyChanged("CanClose")
        End Set
        Get
            Return _CanClose
        End Get
    End Property
    Protected _CanClose As Boolean = True

    Public Property IsVisible() As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
        Set(ByVal value As Boolean)
            _IsVisible = value
            OnPropertyChanged("IsVisible")
        End Set
        Get
            Return _IsVisible
        End Get
    End Property
    ''' <summary>
    ''' Starts hidden and stays false until something assigns IsVisible.
    ''' </summary>
    Protected _IsVisible As Boolean = False
#End Region

End Class
End Namespace
