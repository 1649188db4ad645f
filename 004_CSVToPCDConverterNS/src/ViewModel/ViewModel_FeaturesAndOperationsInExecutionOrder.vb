' A WPF view model that is itself a thread-aware observable collection of
' ViewModel_FeatureAndOperation items, and also serves as an AvalonDock pane that can be disposed.
' Around that item list it holds ListCollectionView fields, dictionaries, filter and mark flags,
' and presenter references that the views bind to. User actions arrive as RelayCommand properties.
' Each command is built the first time its property is read and then cached. It forwards to a
' handler method of this class and takes its enabled state from a predicate that is either a
' constant True or a CanExecute method. The dialog, file-dialog and localization services are
' shared by every instance.
Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Threading
Imports CommunityToolkit.Mvvm.Input
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports System.Text.RegularExpressions
Imports Common.Presentation.StatusBarViewModel
Imports Common.MTObservableCollection

Namespace ViewModel
    <Browsable(True)>
    Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder
        Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Implements IDisposable, AvalonDock.Presentation.ViewModel.IAvalonPane, INotifyPropertyChanged

        ''' <summary>
        ''' Shared by every instance and created once when the type is initialized, so all panes
        ''' show their messages through this one MessageBoxUserDialogService object. Being Private
        ''' Shared, it can only be replaced from inside this class.
        ''' </summary>
        Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService

        ''' <summary>
        ''' As with the dialog service, one CommonFileDialogService instance is created at type
        ''' initialization and is used by all instances of this view model.
        ''' </summary>
        Private Shared s_fileDialogService As IFileDialogService = New CommonFileDialogService

        ''' <summary>
        ''' A class-wide localization service created once for all instances. It is a separate field
        ''' from the per-instance _localizationService declared further down, which can hold its own
        ''' ILocalizationService.
        ''' </summary>
        Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()

#Region "Fields"

        ''' <summary>
        ''' Backing field for Command_ExpandAll. It stays Nothing until the property is read for the
        ''' first time.
        ''' </summary>
        Protected _Command_ExpandAll As Common.BasisKlassen.RelayCommand.RelayCommand

        ''' <summary>
        ''' Holds whatever list reference the UnsupportedFeatureTypesForFlipOperationList setter
        ''' receives, with no copy made. The caller and this property therefore share one List(Of
        ''' String), and a change made through either is seen by both.
        ''' </summary>
        Private _UnsupportedFeatureTypesForFlipOperationList As List(Of String)
        Private _VM_UnsupportedFeaturesForFlipOperation As List(Of ViewModel_FeatureAndOperation)
        Private _UnsupportedFeaturesMode As ENUM_UNSUPPORTED_FEATURES

        Private _Thread As System.Threading.Thread

        Private _IPEUidMappen As Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem

        Private _CalculationNominalElementViewList As List(Of ClsIPECalculationNominalElementPresenter)

        ''' <summary>
        ''' A ConcurrentDictionary keyed by string, so presenters can be added and looked up from
        ''' several threads without any extra locking around the calls.
        ''' </summary>
        Private _IppDMSFeatureViewDictionary As ConcurrentDictionary(Of String, ClsIppDMSFeaturePresenter)

        Private _FeaturesAndOperationsInExecutionOrder As Common.ProcessINSFile.ProcessINSFile.ICSVFeatures

        ''' <summary>
        ''' Backing fields for the flip and unflip commands. Unlike most commands here, their
        ''' enabled state comes from CanExecute methods rather than a constant True.
        ''' </summary>
        Protected _Command_FlipSelected As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_UnFlipSelected As Common.BasisKlassen.RelayCommand.RelayCommand

        Protected _Command_MarkAllMarkedTKFeatures As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_SelectMarked As Common.BasisKlassen.RelayCommand.RelayCommand

        Protected _Command_MarkUpdateCandidates As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_ShowUpdateCandidatesOnly As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_MarkConversionCandidates As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_MarkDeletionCandidates As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_MarkAdditionCandidates As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_MarkEqualsCandidates As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_MarkPOVectorPoints As Common.BasisKlassen.RelayCommand.RelayCommand

        ''' <summary>
        ''' Typed as Object, unlike the RelayCommand fields around it. The
        ''' Command_SelectedGroupStyle property only returns it and never creates it, so the
        ''' property yields Nothing until a value is assigned to this field.
        ''' </summary>
        Protected _Command_SelectedGroupStyle As Object

        Protected _Command_MarkGroup As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_UnmarkGroup As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_UseGroupForAlignment As Common.BasisKlassen.RelayCommand.RelayCommand

        Protected _Command_Test As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_AusCM As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_EinCM As Common.BasisKlassen.RelayCommand.RelayCommand

        Protected _Command_UdateXYZ_EinCM As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_UdateXYZ_AusCM As Common.BasisKlassen.RelayCommand.RelayCommand

        Protected _Command_SelectByLikeOperator As Common.BasisKlassen.RelayCommand.RelayCommand

        Protected _Command_CloseDocument As RelayCommand

        Protected _Command_RefreshListCollectionView As Common.BasisKlassen.RelayCommand.RelayCommand

        Protected _Command_SaveGroupExpandedStatus As Common.BasisKlassen.RelayCommand.RelayCommand
        Protected _Command_LeftMouseDoubleClick As Common.BasisKlassen.RelayCommand.RelayCommand

        ''' <summary>
        ''' Starts as an empty ObservableCollection instead of Nothing, so it can be added to or
        ''' enumerated before anything else assigns it.
        ''' </summary>
        Private _SelectedIndexCollection As New ObservableCollection(Of ViewModel_FeatureAndOperation)

        Protected _Command_SelectionChanged As Common.BasisKlassen.RelayCommand.RelayCommand
        ''' <summary>
        ''' The generic RelayCommand is typed to DataGridSortingEventArgs, so its handler gets the
        ''' DataGrid sorting arguments already typed instead of as an Object parameter that must be
        ''' cast.
        ''' </summary>
        Protected _Command_Sorting As Common.BasisKlassen.RelayCommand.RelayCommand(Of DataGridSortingEventArgs)


        Protected _Command_DatagridLoaded As Common.BasisKlassen.RelayCommand.RelayCommand

        ''' <summary>
        ''' Each ListCollectionView is a WPF view over a source list. It can filter, sort and group
        ''' what a control displays without reordering or removing items in the source.
        ''' </summary>
        Protected _CollectionView_FeatureAndOperation As ListCollectionView
        Protected _CollectionView_MarkedFeatureAndOperation As ListCollectionView
        Protected _CollectionView_POPointFeatures As ListCollectionView

        Protected _CollectionView_POPointFeaturesMarked As ListCollectionView
        Protected _ListCollectionView_HasFeatureOrVectorPointCommandsInPP As ListCollectionView

        Private _ListCollectionView_IsAlreadyPresent As ListCollectionView

        Private _ListCollectionView_CanBeWrittenToMR As ListCollectionView

        Private _ListCollectionView_MarkedUpdateCandidates As ListCollectionView

        Private _ListCollectionView_UpdateCandidates As ListCollectionView
        Private _ListCollectionView_RecognizedUpdateCandidates As ListCollectionView
        Private _ListCollectionView_SelectedItems As ListCollectionView

        Protected _SelectedItemSearchBox As ViewModel_CSVFeature
        Protected _SelectedItemSearchBoxComments As ViewModel_CSVFeature

        Private _F9Visibility As Visibility

        Private TaskDialogResult As TaskDialogInterop.TaskDialogResult

        Protected _VM_SortedLists As ClsSortedFeaturesAndOperationsView
        Private _VM_CSVFeatures As ViewModel_CSVFeatures

        Private _DictionaryExpandedGroups As Dictionary(Of String, Boolean)

        ''' <summary>
        ''' A plain Dictionary keyed by string. Unlike the ConcurrentDictionary fields in this
        ''' class, it gives no guarantee when written from more than one thread at once.
        ''' </summary>
        Private _DictionaryWhereKeyIsIppDMSSystemID As Dictionary(Of String, ViewModel_FeatureAndOperation)


        Private _VM_AlignmentFeatures As ViewModel_AlignmentFeatures

        Protected _VM_Einstellpunkte As ViewModel_Einstellpunkte

        Protected _VM_FileInfo_ExportBFC As ViewModel_FileInfo


        Protected _IsValid321Alignment As Boolean
        Protected _IsValidAlignment As Boolean

        Protected _IsPPEingelesen As Boolean

        Private SelectedItemsIndexed As List(Of Integer)

        Private _MarkMode As ENUM_MARKMODE

        Protected _SelectedIndex As Integer

        Protected _SelectedItem As ViewModel_FeatureAndOperation
        Protected _SelectedItemInMapView As ViewModel_FeatureAndOperation
        Protected _SelectedCollectionViewGroup As CollectionViewGroup

        Protected _IsLevel4FilterSelected As Boolean
        Protected _IsChangeFeaturesFilterSelected As Boolean

        ''' <summary>
        ''' Created together with the instance, so it starts as an empty collection and not Nothing.
        ''' </summary>
        Protected _SelectedFeatAndOPR As New ClsObserverableCollectionOfFeatureAndOpr

        Protected _SelectedItems As ObservableCollection(Of ViewModel_FeatureAndOperation)

        ''' <summary>
        ''' Uses the same MTObservableCollection type as this class's own base, holding
        ''' ViewModel_FeatureAndOperation items separately from the main list.
        ''' </summary>
        <Browsable(False)>
        Protected _MarkedItems As MTObservableCollection(Of ViewModel_FeatureAndOperation)

        <Browsable(False)>
        Protected _HasMarkedItems As Boolean


        <Browsable(False)>
        Protected _ChangeItems As MTObservableCollection(Of ViewModel_FeatureAndOperation)

        <Browsable(False)>
        Protected _MeasuredFeatureDictionary As MTObservableCollection(Of ViewModel_FeatureAndOperation)


        <Browsable(False)>
        Protected _HasChangeItems As Boolean


        <Browsable(False)>
        Protected _IsChangeFeaturesSelectedAll As Boolean
        <Browsable(False)>
        Protected _IsChangeFeaturesSelectedWithXYZOnly As Boolean
        <Browsable(False)>
        Protected _IsFilterSelectedChangeDetectedOnReportVector As Boolean
        <Browsable(False)>
        Protected _IsChangeFeaturesSelectedWithoutXYZOnly As Boolean
        <Browsable(False)>
        Protected _IsFilterSelectedFidesLineMissing As Boolean
        <Browsable(False)>
        Protected _IsFilterSelectedToleranceChangeDetected As Boolean

        Protected _IsFilterSelectedKFieldChangeDetected As Boolean


        <Browsable(False)>
        Protected _IsPOPunktPresent As Boolean


        <Browsable(False)>
        Protected _PO_VectorPointList As ViewModel_PO_Punkte


        <Browsable(False)>
        Protected _IsPOWrittenEinstellpunktPresent As Boolean

        <Browsable(False)>
        Protected _PO_WrittenEinstellpunkteList As ViewModel_WrittenPOEinstellPunkte

        <Browsable(False)>
        Protected _MarkedUpdateCandidates As MTObservableCollection(Of ViewModel_FeatureAndOperation)

        <Browsable(False)>
        Protected _CurrentItem As ViewModel_FeatureAndOperation

        <Browsable(False)>
        Protected _HasItems As Boolean


        <Browsable(False)>
        Protected _IsFilterSelected As Boolean

        <Browsable(False)>
        Protected _SelectedGroupFilterTELRILIN As ENUM_FILTER_TELRILIN

        <Browsable(False)>
        Protected _SelectedGroupFilterLanromex As ENUM_FILTER_LANROMEX
        <Browsable(False)>
        Protected _SelectedGroupFilterEvlelix As ENUM_FILTER_EVLELIX
        <Browsable(False)>
        Protected _SelectedGroupFilterNorralor As ENUM_FILTER_NORRALOR
        <Browsable(False)>
        Protected _SelectedGroupFilterGeneric As ENUM_FILTER_GENERIC
        <Browsable(False)>
        Protected _SelectedGroupFilterGM As ENUM_FILTER_GM
        <Browsable(False)>
        Protected _SelectedGroupFilterBMW As ENUM_FILTER_BMW

        <Browsable(False)>
        Protected _SelectedLevelFilterLanromex As ENUM_LEVEL_FILTER_LANROMEX

        <Browsable(False)>
        Protected _VM_NotSupportedFor_CM As List(Of ViewModel_FeatureAndOperation)

        <Browsable(False)>
        Protected _ListOfFeaturesAndOperationFoundInPP As List(Of Common.ProcessINSFile.ProcessINSFile.IVWFeature)


        <Browsable(False)>
        Protected _Expanded As Boolean

        Protected _IsBothSidesSelected As Boolean

        Protected _IsLeftSideOnlySelected As Boolean
        Protected _IsRightSideOnlySelected As Boolean


        Private _localizationService As ILocalizationService

        Private _localizationSubscribed As Boolean

        Private _disposed As Boolean

        Private i_LastSelectedSearchID As String

        Private DateTimeAtStart As Date

#End Region

        ''' <summary>
        ''' A BackgroundWorker runs its DoWork handler on a thread-pool thread. It raises
        ''' ProgressChanged and RunWorkerCompleted on the synchronization context that was current
        ''' when RunWorkerAsync was called.
        ''' </summary>
        Private AsyncWorker As ComponentModel.BackgroundWorker
        Private IsMultiThreadingEnabled As Boolean

        Private NumThreads As Integer

        Private iCount As Integer

        Private UpdateIntervalValue As Integer


        ''' <summary>
        ''' ReadOnly, so the Regex can only be assigned during construction. After that, one pattern
        ''' object is reused for every match.
        ''' </summary>
        Private ReadOnly regexVWFunktionsmassCSV As Regex

        Private MainWindowPresenter As ViewModel_MainWindow


        Private StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter

        Private StatusBarInfo As Common.BasisKlassen.ClsStatusBarInfo


        Private iCntICSVFeature As Integer

        Private ReadOnly ChangeManagerCompare As ClsChangeManagerCompare

        ''' <summary>
        ''' Maps an Object key to a list of SortDescription entries. ReadOnly fixes only the
        ''' dictionary reference after construction; its entries can still be added, changed or
        ''' removed.
        ''' </summary>
        Private ReadOnly m_SortDescriptions As Dictionary(Of Object, List(Of SortDescription))

        Private enumOperation As Common.CommonEnumerations.ENUM_OPERATION
        Private updateStatusbar As Boolean

        Private ReadOnly StatusFeatures As Common.ProcessINSFile.ProcessINSFile.StatusFeatures

        Public CSVFeaturePresenterDictionary As Dictionary(Of String, ViewModel_CSVFeature)

        ''' <summary>
        ''' ReadOnly reference that is set once during construction and is not replaced afterwards.
        ''' </summary>
        Private ReadOnly _filterCtx As ClsFilterContext

        ''' <summary>
        ''' A DispatcherTimer raises Tick on its Dispatcher's thread. Code in its Tick handler can
        ''' therefore touch bound collection views without marshalling the call.
        ''' </summary>
        Private ReadOnly _refreshTimer As DispatcherTimer
        Private _refreshScheduled As Boolean
        ''' <summary>
        ''' Public and concurrent, keyed by Integer. Code outside this class can add or read
        ''' ViewModel_FeatureAndOperation entries, including from worker threads, without extra
        ''' locking.
        ''' </summary>
        Public FeatureAndOprDictionary As ConcurrentDictionary(Of Integer, ViewModel_FeatureAndOperation)

        Private _ContentId As String

        ''' <summary>
        ''' Declared Shadows so that this event, mapped to INotifyPropertyChanged.PropertyChanged,
        ''' is the one WPF bindings subscribe to through the interface. A same-named member
        ''' inherited from the base collection is hidden by it.
        ''' </summary>
        Public Shadows Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Lazily created on first read and cached, so bindings that read the property again get
        ''' the same command object. The predicate always returns True, so the command is never
        ''' disabled.
        ''' </summary>
        Public ReadOnly Property Command_ExpandAll As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_ExpandAll Is Nothing Then
                    _Command_ExpandAll = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnExecute_Command_ExpandAll(), Function(param) True)
                End If
                Return _Command_ExpandAll
            End Get
        End Property

        ''' <summary>
        ''' The getter and setter only pass the reference through, raising no PropertyChanged and
        ''' doing no validation. Assigning Nothing is stored as Nothing.
        ''' </summary>
        Public Property UnsupportedFeatureTypesForFlipOperationList As List(Of String)
            Get
                Return _UnsupportedFeatureTypesForFlipOperationList
            End Get
            Set(value As List(Of String))
                _UnsupportedFeatureTypesForFlipOperationList = value
            End Set
        End Property

        Public Property VM_UnsupportedFeaturesForFlipOperation As List(Of ViewModel_FeatureAndOperation)
            Get
                Return _VM_UnsupportedFeaturesForFlipOperation
            End Get
            Set(value As List(Of ViewModel_FeatureAndOperation))
                _VM_UnsupportedFeaturesForFlipOperation = value
            End Set
        End Property

        ''' <summary>
        ''' Setting this mode raises no PropertyChanged. Views bound to it will not refresh on a
        ''' change unless something else notifies them.
        ''' </summary>
        Public Property UnsupportedFeaturesMode As ENUM_UNSUPPORTED_FEATURES
            Get
                Return _UnsupportedFeaturesMode
            End Get
            Set(value As ENUM_UNSUPPORTED_FEATURES)
                _UnsupportedFeaturesMode = value
            End Set
        End Property

        ''' <summary>
        ''' The enabled state is asked from CanExecuteCommand_Command_FlipSelected each time WPF
        ''' re-queries. A bound button greys out whenever that method returns False.
        ''' </summary>
        Public ReadOnly Property Command_FlipSelected As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_FlipSelected Is Nothing Then
                    _Command_FlipSelected = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnExecute_Command_FlipSelected(), Function(param) CanExecuteCommand_Command_FlipSelected())
                End If
                Return _Command_FlipSelected
            End Get
        End Property

        ''' <summary>
        ''' Mirrors Command_FlipSelected, with its own execute handler and CanExecute method for the
        ''' reverse operation.
        ''' </summary>
        Public ReadOnly Property Command_UnFlipSelected As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_UnFlipSelected Is Nothing Then
                    _Command_UnFlipSelected = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnExecute_Command_UnFlipSelected(), Function(param) CanExecuteCommand_Command_UnFlipSelected())
                End If
                Return _Command_UnFlipSelected
            End Get
        End Property

        Public ReadOnly Property Command_MarkAllMarkedTKFeatures As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MarkAllMarkedTKFeatures Is Nothing Then
                    _Command_MarkAllMarkedTKFeatures = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnClickExecute_Command_MarkAllMarkedTKFeatures(), Function(param) True)
                End If
                Return _Command_MarkAllMarkedTKFeatures
            End Get
        End Property

        ''' <summary>
        ''' The property name and the handler name differ: this command runs
        ''' OnExecute_Command_SelectAllMarkedItems and is always enabled.
        ''' </summary>
        Public ReadOnly Property Command_SelectMarked As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_SelectMarked Is Nothing Then
                    _Command_SelectMarked = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnExecute_Command_SelectAllMarkedItems(), Function(param) True)
                End If
                Return _Command_SelectMarked
            End Get
        End Property

        ''' <summary>
        ''' Runs OnExecute_Command_MarkAllChangeFeatures, not a method named after update
        ''' candidates. Search for that handler when changing what this command does.
        ''' </summary>
        Public ReadOnly Property Command_MarkUpdateCandidates As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MarkUpdateCandidates Is Nothing Then
                    _Command_MarkUpdateCandidates = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnExecute_Command_MarkAllChangeFeatures(), Function(param) True)
                End If
                Return _Command_MarkUpdateCandidates
            End Get
        End Property

        ''' <summary>
        ''' Unlike the neighbouring mark commands, its enabled state comes from
        ''' CanExecuteCommand_UpdateCandidates rather than a constant True.
        ''' </summary>
        Public ReadOnly Property Command_ShowUpdateCandidatesOnly As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_ShowUpdateCandidatesOnly Is Nothing Then
                    _Command_ShowUpdateCandidatesOnly = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param)
                                                                                                         End Sub, Function(param) CanExecuteCommand_UpdateCandidates())
                End If
                Return _Command_ShowUpdateCandidatesOnly
            End Get
        End Property

        ''' <summary>
        ''' Bound under the name MarkConversionCandidates but runs
        ''' OnClickExecute_Command_MarkAllMarkedTKNCCodesFeatures, and is always enabled.
        ''' </summary>
        Public ReadOnly Property Command_MarkConversionCandidates As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MarkConversionCandidates Is Nothing Then
                    _Command_MarkConversionCandidates = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnClickExecute_Command_MarkAllMarkedTKNCCodesFeatures(), Function(param) True)
                End If
                Return _Command_MarkConversionCandidates
            End Get
        End Property

        ''' <summary>
        ''' Bound under the name MarkDeletionCandidates but runs OnExecute_Command_SheetMark, and is
        ''' always enabled.
        ''' </summary>
        Public ReadOnly Property Command_MarkDeletionCandidates As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MarkDeletionCandidates Is Nothing Then
                    _Command_MarkDeletionCandidates = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnExecute_Command_SheetMark(), Function(param) True)
                End If
                Return _Command_MarkDeletionCandidates
            End Get
        End Property

        ''' <summary>
        ''' Bound under the name MarkAdditionCandidates but runs
        ''' OnExecute_Command_MarkAllAddedFeatureNameMarker, and is always enabled.
        ''' </summary>
        Public ReadOnly Property Command_MarkAdditionCandidates As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MarkAdditionCandidates Is Nothing Then
                    _Command_MarkAdditionCandidates = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnExecute_Command_MarkAllAddedFeatureNameMarker(), Function(param) True)
                End If
                Return _Command_MarkAdditionCandidates
            End Get
        End Property

        ''' <summary>
        ''' Bound under the name MarkEqualsCandidates but runs
        ''' OnExecute_Command_MarkAllChangedFeaturesNameMarker, and is always enabled.
        ''' </summary>
        Public ReadOnly Property Command_MarkEqualsCandidates As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MarkEqualsCandidates Is Nothing Then
                    _Command_MarkEqualsCandidates = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnExecute_Command_MarkAllChangedFeaturesNameMarker(), Function(param) True)
                End If
                Return _Command_MarkEqualsCandidates
            End Get
        End Property

        ''' <summary>
        ''' Runs OnExecute_Command_MarkAllVectorPointsPresentInPP and is always enabled.
        ''' </summary>
        Public ReadOnly Property Command_MarkPOVectorPoints As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MarkPOVectorPoints Is Nothing Then
                    _Command_MarkPOVectorPoints = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(param) OnExecute_Command_MarkAllVectorPointsPresentInPP(), Function(param) True)
                End If
                Return _Command_MarkPOVectorPoints
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored field as it is, with no lazy creation, unlike every other command
        ''' property shown here.
        ''' </summary>
        Public ReadOnly Property Command_SelectedGroupStyle As Object
            Get
                Return _Command_SelectedGroupStyle
            End Get
        End Property

    End Class

End Namespace
