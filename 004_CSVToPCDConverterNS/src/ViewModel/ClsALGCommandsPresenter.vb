' Presents a list of alignment commands read from a CSV file as a dockable pane. Each command is
' wrapped in a ClsALGCommandPresenter that knows its index and this parent. The constructor builds
' these items, preselects the first one and puts a ListCollectionView over them.
' Command_SelectionChanged mirrors the grid selection into SelectedIndexCollection and
' IsSingleSelected. Command_UseSelectionForAlignment takes the commands whose own IsSelected flag
' is set, merges their features into a new alignment and opens the alignment features pane in the
' workspace. Most members reach shared state through CSVFeaturesPresenter, so it must be set
' before they are used.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports Common
Imports Common.BasisKlassen.RelayCommand
Imports Common.Helper.DataManager
Imports Common.Localization
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.PCDWrapper.SharedClasses
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CSVConverter.Common.DataInterfaces
Imports CSVConverter.DataAccess
Imports CSVConverter.Viewmodel
Imports CSVConverterView.ViewModel

Namespace ViewModel

  Public Class ClsALGCommandsPresenter
    Inherits ObservableObject
    Implements AvalonDock.Presentation.ViewModel.IAvalonPane

    Private ReadOnly AsyncWorker As BackgroundWorker

    ''' <summary>
    ''' Class name that is combined with a method name to form the caption of the warning message
    ''' boxes shown by the catch blocks.
    ''' </summary>
    Const ConstClassName As String = "ClsALGCommandsPresenter"
    Private _ObservableCollection_ALGCommandPresenter As ObservableCollection(Of ClsALGCommandPresenter)
    ''' <summary>
    ''' Filled once by the parameterized constructor and wrapped by LCVAlgCommandsPresenter, which
    ''' the alignment command reads.
    ''' </summary>
    Public ReadOnly Property ObservableCollection_ALGCommandPresenter As ObservableCollection(Of ClsALGCommandPresenter)
      Get
        Return _ObservableCollection_ALGCommandPresenter
      End Get
    End Property

    ''' <summary>
    ''' Leaves every field at its default, so the item collection, its view and CSVFeaturesPresenter
    ''' stay Nothing, and Localize or FeaturesAndOprView throw a NullReferenceException when read.
    ''' </summary>
    Sub New()
    End Sub

    Sub New(ByRef _ALGCommands As List(Of ProcessINSFile.CSV_ALG), ByRef _CSVFeaturesView As ViewModel_CSVFeatures)
      Const ConstNewName__1 As String = "Sub New()"
      Dim MethodBase As String = $"{ConstClassName} - {ConstNewName__1}"
      Try
        ' Assigned first because Localize, read on the next line, dereferences
        ' CSVFeaturesPresenter.
        CSVFeaturesPresenter = _CSVFeaturesView
        Title = Localize.Title.Ausrichtungen
        Dim img = New ImageSourceConverter
        Dim imageObject As Object = img.ConvertFromInvariantString("pack://application:,,,/Images/CoordinateSystem.png")

        ' TryCast turns a converter result that is not an ImageSource into Nothing instead of
        ' raising an exception.
        IconSource = TryCast(imageObject, ImageSource)

        _ObservableCollection_ALGCommandPresenter = New ObservableCollection(Of ClsALGCommandPresenter)
        For Each _ALGCommand In _ALGCommands
          ' IndexOf returns the first matching position, so a command that occurs twice in the
          ' list gets the index of its first occurrence both times; three distinct commands get 0,
          ' 1 and 2.
          Dim index As Integer = _ALGCommands.IndexOf(_ALGCommand)
          Dim _ALGCommandView As New ClsALGCommandPresenter(_ALGCommand, _CSVFeaturesView, index, Me)
          ObservableCollection_ALGCommandPresenter.Add(_ALGCommandView)
          ' The first command becomes the initial selection and is entered in
          ' SelectedIndexCollection, which makes IsSingleSelected True; an empty command list
          ' leaves SelectedItem Nothing and IsSingleSelected False.
          If _ALGCommands.IndexOf(_ALGCommand) = 0 Then
            'Bearbeitung erzeugter Ausrichtungen und Bezugssysteme
            SelectedItem = _ALGCommandView
            SelectedIndexCollection.Add(SelectedItem)
            If SelectedIndexCollection.Count = 1 Then
              IsSingleSelected = True
            End If
          End If
        Next

        ' The view is built only after the collection is filled. If the constructor fails before
        ' this line, the catch below still creates the collection and the view.
        LCVAlgCommandsPresenter = New ListCollectionView(ObservableCollection_ALGCommandPresenter)

      Catch ex As Exception
        ' After a failure the collection and its view are still created instead of the exception
        ' propagating.
        If _ObservableCollection_ALGCommandPresenter Is Nothing Then _ObservableCollection_ALGCommandPresenter = New ObservableCollection(Of ClsALGCommandPresenter)
        If LCVAlgCommandsPresenter Is Nothing Then LCVAlgCommandsPresenter = New ListCollectionView(ObservableCollection_ALGCommandPresenter)
        CustomMessageBox.Show(ex.Message, MethodBase, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub


#Region "Properties"

    <Browsable(False)>
    Public Property CSVFeaturesPresenter As ViewModel_CSVFeatures

    <Browsable(False)>
    Public ReadOnly Property WorkspacePresenter As ViewModel_Workspace
      Get
        ' Null-conditional, so it yields Nothing when CSVFeaturesPresenter is unset, and the close
        ' command then does nothing.
        Return CSVFeaturesPresenter?.VM_AvalonWorkspace
      End Get
    End Property

    Private _LCVAlgCommandsPresenter As ListCollectionView

    Public Property LCVAlgCommandsPresenter As ListCollectionView
      Get
        Return _LCVAlgCommandsPresenter
      End Get
      Set(ByVal value As ListCollectionView)
        _LCVAlgCommandsPresenter = value
      End Set
    End Property

    Private _SelectedItem As ClsALGCommandPresenter

    ''' <summary>
    ''' The setter runs the item's alignment validation before raising the change notification, so
    ''' bound views see the item after validation; assigning Nothing skips validation but still
    ''' notifies.
    ''' </summary>
    Public Property SelectedItem As ClsALGCommandPresenter
      Get
        Return _SelectedItem
      End Get
      Set(ByVal value As ClsALGCommandPresenter)
        _SelectedItem = value
        'Bearbeitung erzeugter Ausrichtungen und Bezugssysteme
        _SelectedItem?.VerifyIfAlignmentIsValid()
        OnPropertyChanged("SelectedItem")
      End Set
    End Property

    Private _IsSingleSelected As Boolean

    ''' <summary>
    ''' The constructor and Command_SelectionChanged keep this True exactly when
    ''' SelectedIndexCollection holds one item.
    ''' </summary>
    Public Property IsSingleSelected As Boolean
      Get
        Return _IsSingleSelected
      End Get
      Set(ByVal value As Boolean)
        _IsSingleSelected = value
        OnPropertyChanged("IsSingleSelected")
      End Set
    End Property

    Private _SelectedALGCommands As Object

    Public Property SelectedALGCommands As Object
      Get
        Return _SelectedALGCommands
      End Get
      Set(ByVal value As Object)
        _SelectedALGCommands = value
        OnPropertyChanged("SelectedALGCommands")
      End Set
    End Property


    ''' <summary>
    ''' Unlike WorkspacePresenter, this and Localize dereference CSVFeaturesPresenter directly and
    ''' throw if it is Nothing.
    ''' </summary>
    Public ReadOnly Property FeaturesAndOprView As ViewModel_FeaturesAndOperationsInExecutionOrder
      Get
        Return CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
      End Get
    End Property

    Public ReadOnly Property Localize As LocalizeCSV
      Get
        Return CSVFeaturesPresenter.Localize
      End Get
    End Property

#End Region

#Region "Commands"

    Protected _Command_CloseDocument As RelayCommand

    ''' <summary>
    ''' Created on first read and cached. The command removes this pane from the workspace's open
    ''' files, does nothing when there is no workspace, and can always execute.
    ''' </summary>
    Public ReadOnly Property Command_CloseDocument As RelayCommand
      Get
        Dim MethodBase As String = $"{ConstClassName}- {NameOf(Command_CloseDocument)}"

        If _Command_CloseDocument Is Nothing Then
          _Command_CloseDocument = New RelayCommand(
            Sub()
              Try
                WorkspacePresenter?._files.Remove(Me)

              Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodBase, MessageBoxButton.OK, MessageBoxImage.Warning)
              End Try
            End Sub, Function() True)
        End If
        Return _Command_CloseDocument
      End Get
    End Property

#End Region

#Region "Avalon Document Implementation"

    Protected _IconSource As ImageSource

    Protected _Command_UseSelectionForAlignment As Common.BasisKlassen.RelayCommand.RelayCommand

    ''' <summary>
    ''' Lazily created and cached like Command_CloseDocument; MethodBase is captured by the lambda
    ''' for the warning caption.
    ''' </summary>
    Public ReadOnly Property Command_UseSelectionForAlignment As Common.BasisKlassen.RelayCommand.RelayCommand
      Get
        Dim MethodBase As String = $"{ConstClassName}- {NameOf(Command_UseSelectionForAlignment)}"

        If _Command_UseSelectionForAlignment Is Nothing Then
          _Command_UseSelectionForAlignment = New RelayCommand(
            Sub()

              Try
                Dim _vmCSVFeatures As ViewModel_CSVFeatures = CSVFeaturesPresenter
                Dim _vmFeatureAndOperationView As ViewModel_FeaturesAndOperationsInExecutionOrder = _vmCSVFeatures.VM_FeaturesAndOperationsInExecutionOrder

                Dim _vmAlignmentFeatures As ViewModel_AlignmentFeatures = _vmFeatureAndOperationView.VM_AlignmentFeatures
                Dim _selectedFeatureRefList As New List(Of ClsCSVFeatureInAlignmentView)

                'Ermittlung der vorhandenen Komando Items aus denen die Merkmale übernommen werden sollen
                Dim ImportALGCommandList As List(Of ClsALGCommandPresenter) = LCVAlgCommandsPresenter.Cast(Of ClsALGCommandPresenter)().Where(Function(x) x.IsSelected).ToList

                For Each item As ClsALGCommandPresenter In ImportALGCommandList
                  If item IsNot Nothing AndAlso item.IsSelected Then
                    ' Features are taken in the order of each item's collection view, one command
                    ' after another. A feature listed by two commands is added twice.
                    Dim lst = item.CSVFeatureInALGAlignmentListCollectionView.Cast(Of ClsCSVFeatureInAlignmentView)().ToList
                    _selectedFeatureRefList.AddRange(lst)
                  End If

                Next

                ' SingleOrDefault throws InvalidOperationException when two or more selected
                ' commands are RPS alignments; the catch turns that into a warning and nothing
                ' after this point runs. With no RPS command, ALGCommandView keeps its previous
                ' value.
                Dim _rpsCommand = (From x In ImportALGCommandList Where x.AlignmentType = ENUM_ALIGNMENT_FROMCSVFILE_TYPE.RPS).SingleOrDefault
                If _rpsCommand IsNot Nothing Then
                  _vmAlignmentFeatures.ALGCommandView = _rpsCommand
                End If


                ' Built from the merged feature list. The pane's command presenter and its list
                ' view are then replaced with fresh instances, the view wrapping the alignment
                ' features object itself.
                _vmAlignmentFeatures.CreateAlignmentFromSelection(_selectedFeatureRefList)

                _vmAlignmentFeatures.ALGCommandFromAlignmentPaneView = New ClsALGCommandPresenter(CSVFeaturesPresenter)

                _vmAlignmentFeatures.AlignmentFeaturesListCollectionView = New ListCollectionView(_vmAlignmentFeatures)

                ' Looks for an alignment pane already among the workspace files; when one is open
                ' nothing below runs, and two open panes make SingleOrDefault throw into the
                ' warning. WorkspacePresenter is read here without a null check, so a missing
                ' workspace also ends in the warning.
                Dim avalonVMAlignmentFeatures As ViewModel_AlignmentFeatures = CType(WorkspacePresenter._files.Where(Function(x) TypeOf (x) Is ViewModel_AlignmentFeatures).SingleOrDefault, ViewModel_AlignmentFeatures)
                If avalonVMAlignmentFeatures Is Nothing Then
                  avalonVMAlignmentFeatures = _vmFeatureAndOperationView.VM_AlignmentFeatures
                  ' An empty or Nothing ID leaves the existing AlignmentLabel untouched.
                  If Not String.IsNullOrEmpty(avalonVMAlignmentFeatures.ID) Then avalonVMAlignmentFeatures.AlignmentLabel = New ClsAlignmentLabel("", avalonVMAlignmentFeatures.ID, "TELRILIN")
                  With avalonVMAlignmentFeatures.AlignmentFeaturesListCollectionView
                    .SortDescriptions.Clear()
                    ' Orders the pane's rows by IndexInList ascending, replacing any earlier sort.
                    .SortDescriptions.Add(New System.ComponentModel.SortDescription("IndexInList", System.ComponentModel.ListSortDirection.Ascending))
                  End With

                  ' A pane without features gets no selection and is not added to the workspace,
                  ' so the lookup below returns -1 and the pane is not shown.
                  If avalonVMAlignmentFeatures.HasItems Then
                    avalonVMAlignmentFeatures.SelectedItem = avalonVMAlignmentFeatures.Item(0)
                    WorkspacePresenter._files.Add(avalonVMAlignmentFeatures)
                  End If

                  Dim index = WorkspacePresenter._files.IndexOf(avalonVMAlignmentFeatures)
                  ' Only a pane that was just added is found here, and it is made visible and the
                  ' selected document.
                  If index <> -1 Then
                    avalonVMAlignmentFeatures.IsVisible = True
                    avalonVMAlignmentFeatures.IsSelected = True


                  End If


                End If


              Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodBase, MessageBoxButton.OK, MessageBoxImage.Warning)
              End Try
            End Sub, Function() True)
        End If


        Return _Command_UseSelectionForAlignment
      End Get
    End Property

    Private _SelectedIndexCollection As New ObservableCollection(Of ClsALGCommandPresenter)

    Public Property SelectedIndexCollection As ObservableCollection(Of ClsALGCommandPresenter)
      Get
        Return _SelectedIndexCollection
      End Get
      Set(ByVal value As ObservableCollection(Of ClsALGCommandPresenter))
        _SelectedIndexCollection = value
        OnPropertyChanged("SelectedIndexCollection")
      End Set
    End Property

    Protected _Command_SelectionChanged As RelayCommand

    Public ReadOnly Property Command_SelectionChanged As RelayCommand
      Get
        If _Command_SelectionChanged Is Nothing Then
          _Command_SelectionChanged = New RelayCommand(
              Sub(obj)
                Const ConstNewName__1 As String = "Command_SelectionChanged"
                Dim MethodBase As String = $"{ConstClassName} - {ConstNewName__1}"
                Try
                  ' The argument is expected to be the DataGrid's SelectionChangedEventArgs; any
                  ' other argument or source fails the cast or the dereference and ends in the
                  ' warning box.
                  Dim args As SelectionChangedEventArgs = TryCast(obj, SelectionChangedEventArgs)

                  Dim _selectedItems As IList = TryCast(args.Source, DataGrid).SelectedItems
                  For Each item As ClsALGCommandPresenter In args.AddedItems
                    ' The Contains guard keeps the collection free of duplicates, so the first
                    ' command, which the constructor already added, is not added again when the
                    ' grid reports it as selected.
                    If Not SelectedIndexCollection.Contains(item) Then SelectedIndexCollection.Add(item)

                  Next

                  ' Removing an item that is not in the collection leaves the collection
                  ' unchanged.
                  For Each item As ClsALGCommandPresenter In args.RemovedItems
                    SelectedIndexCollection.Remove(item)

                  Next


                  ' Reset, then recomputed: one tracked item gives True, while zero or several
                  ' give False.
                  IsSingleSelected = False
                  If SelectedIndexCollection.Count = 1 Then
                    IsSingleSelected = True

                  End If


                Catch ex As Exception
                  CustomMessageBox.Show(ex.Message, MethodBase, MessageBoxButton.OK, MessageBoxImage.Warning)
                End Try
              End Sub, Function() True)
        End If


        Return _Command_SelectionChanged
      End Get
    End Property


    ''' <summary>
    ''' Plain auto-property, so unlike the other pane properties its changes raise no notification.
    ''' </summary>
    Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId

    Public Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource
      Get
        Return _IconSource
      End Get
      Set(ByVal value As ImageSource)
        _IconSource = value
        OnPropertyChanged("IconSource")
      End Set
    End Property


    Protected _IsSelected As Boolean

    Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
      Get
        Return _IsSelected
      End Get
      Set(ByVal value As Boolean)
        _IsSelected = value
        OnPropertyChanged("IsSelected")
      End Set
    End Property

    Protected _IsActive As Boolean

    Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
      Get
        Return _IsActive
      End Get
      Set(ByVal value As Boolean)
        _IsActive = value
        OnPropertyChanged("IsActive")
      End Set
    End Property

    Protected _Title As String

    Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
      Get
        Return _Title
      End Get
      Set(ByVal value As String)
        _Title = value
        OnPropertyChanged("Title")
      End Set
    End Property

    ''' <summary>
    ''' Defaults to False, so the pane is not closable until the value is changed.
    ''' </summary>
    Protected _CanClose As Boolean = False

    Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
      Get
        Return _CanClose
      End Get
      Set(ByVal value As Boolean)
        _CanClose = value
        OnPropertyChanged("CanClose")
      End Set
    End Property

    ''' <summary>
    ''' Defaults to False, so the pane starts hidden until something sets it.
    ''' </summary>
    Protected _IsVisible As Boolean = False

    Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
      Get
        Return _IsVisible
      End Get
      Set(ByVal value As Boolean)
        _IsVisible = value
        OnPropertyChanged("IsVisible")
      End Set
    End Property

#End Region
  End Class

End Namespace
