' Holds the bindable state of a partial view-model that is itself a thread-aware observable
' collection of feature/operation items and a dockable pane. Most properties wrap a backing field
' and raise OnPropertyChanged. Filter flags also call Get_FilteredCollectionView so the visible
' list is recomputed. Group-filter setters rebuild a grouped view and persist the choice to
' application settings. Dialog, file-dialog and localization services are shared across instances
' and injected through static setters; an instance subscribes to culture changes in its
' parameterized constructor and detaches again in Dispose.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Helper.FormatUnit
Imports Common.Helper.MyWpfExtensions
Imports Common.MTObservableCollection
Imports Common.PCDConnect
Imports Common.PCDInfo
Imports Common.PCDWrapperPresenter
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.SerializableCommentClasses
Imports CSVConverter.DataAccessFromXMLFile
Imports ICSharpCode.AvalonEdit.Document


Namespace ViewModel

Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder
    Inherits Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Implements AvalonDock.Presentation.ViewModel.IAvalonPane, IDisposable


    ''' <summary>
    ''' Public writable field that starts out pointing at this instance's
    ''' UnsupportedFeaturesForFlipOperationTaskDialog, so any handler with the same delegate
    ''' signature can be assigned in its place before the flip check invokes it.
    ''' </summary>
    Public DelegateUnsupportedFeaturesForFlipOperationTaskDialog As UnsupportedFeaturesForFlipOperationDelegate = AddressOf Me.UnsupportedFeaturesForFlipOperationTaskDialog


''' <summary>
''' Tracks whether unsupported features were found. UnsupportedFeaturesMode starts as NOT_FOUND.
''' After the flip dialog it holds the user's choice: only unselect the unsupported features, or skip them.
''' </summary>
Enum ENUM_UNSUPPORTED_FEATURES
    NOT_FOUND
    FOUND
    ONLY_UNSELECT_UNSUPPORTED_FEATURES
    SKIP_UNSUPPORTED_FEATURES
End Enum

Public Property VM_AlignmentFeatures As ViewModel_AlignmentFeatures
    Get
        Return _VM_AlignmentFeatures
    End Get
    Set(ByVal value As ViewModel_AlignmentFeatures)
        _VM_AlignmentFeatures = value
        OnPropertyChanged("VM_AlignmentFeatures")
    End Set
End Property


Public Property VM_Einstellpunkte As ViewModel_Einstellpunkte
    Get
        Return _VM_Einstellpunkte
    End Get
    Set(ByVal value As ViewModel_Einstellpunkte)
        _VM_Einstellpunkte = value
        OnPropertyChanged("VM_Einstellpunkte")
    End Set
End Property

''' <summary>
''' Forwards to the workspace's PCD connection view-model and raises no change notification of its
''' own, so a binding picks up a replaced VM_PCD only when something else makes it re-read the
''' property.
''' </summary>
Public ReadOnly Property VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
    Get
        Return VM_Workspace.VM_PCD
    End Get
End Property




''' <summary>
''' A plain List rather than an observable collection, so adding or removing entries here does not
''' notify bindings.
''' </summary>
Public MarkedIndexCollection As New List(Of ViewModel_FeatureAndOperation)

    ''' <summary>
    ''' Expander open/closed state is kept in a JSON file whose location is built by the store's
    ''' GetDefaultFilePath from the application name and file name, so the state survives restarts.
    ''' </summary>
    Private _ExpanderStateStore As New Common.Helper.UIBehaviours.ExpanderBehaviors.PersistentExpanderStateStore(Common.Helper.UIBehaviours.ExpanderBehaviors.PersistentExpanderStateStore.GetDefaultFilePath("CSVToPCDConverter", "FeatAndOprs.ExpanderState.json"))
    ''' <summary>
    ''' Created eagerly so the collection is never Nothing, even before any CSV data has been
    ''' loaded.
    ''' </summary>
    Public NorralorMessbareTieflochBohrungenCollection As New CSVFeaturesViewCollectionClass

Public Property VM_FileInfo_ExportBFC As ViewModel_FileInfo
    Get
        Return _VM_FileInfo_ExportBFC
    End Get
    Set(ByVal value As ViewModel_FileInfo)
        _VM_FileInfo_ExportBFC = value
        OnPropertyChanged("VM_FileInfo_ExportBFC")
    End Set
End Property

Public Property IsValid321Alignment As Boolean
    Get
        Return _IsValid321Alignment
    End Get
    Set(ByVal value As Boolean)
        _IsValid321Alignment = value
        OnPropertyChanged("IsValid321Alignment")
    End Set
End Property


Public Property IsValidAlignment As Boolean
    Get
        Return _IsValidAlignment
    End Get
    Set(ByVal value As Boolean)
        _IsValidAlignment = value
        OnPropertyChanged("IsValidAlignment")
    End Set
End Property


Public Property IsPPEingelesen As Boolean
    Get
        Return _IsPPEingelesen
    End Get
    Set(ByVal value As Boolean)
        _IsPPEingelesen = value
        OnPropertyChanged("IsPPEingelesen")
    End Set
End Property


Public Property SelectedIndex As Integer
    Get
        Return _SelectedIndex
    End Get
    Set(ByVal value As Integer)
        _SelectedIndex = value
        OnPropertyChanged("SelectedIndex")
    End Set
End Property


Public Property SelectedItem As ViewModel_FeatureAndOperation
    Get
        Return _SelectedItem
    End Get
    Set(ByVal value As ViewModel_FeatureAndOperation)
        _SelectedItem = value
        OnPropertyChanged("SelectedItem")
    End Set
End Property


Public Property SelectedItemInMapView As ViewModel_FeatureAndOperation
    Get
        Return _SelectedItemInMapView
    End Get
    Set(ByVal value As ViewModel_FeatureAndOperation)
        _SelectedItemInMapView = value
        OnPropertyChanged("SelectedItemInMapView")
    End Set
End Property


Public Property SelectedCollectionViewGroup As CollectionViewGroup
    Get
        Return _SelectedCollectionViewGroup
    End Get
    Set(ByVal value As CollectionViewGroup)
        _SelectedCollectionViewGroup = value
        OnPropertyChanged("SelectedCollectionViewGroup")
    End Set
End Property

''' <summary>
''' Each filter flag below follows the same order: store the new value, rebuild the filtered view,
''' then notify. The field is assigned before Get_FilteredCollectionView runs so that any filter
''' logic reading it sees the new state.
''' </summary>
Public Property IsLevel4FilterSelected As Boolean
    Get
        Return _IsLevel4FilterSelected
    End Get
    Set(ByVal value As Boolean)
        _IsLevel4FilterSelected = value

        Get_FilteredCollectionView()
        OnPropertyChanged("IsLevel4FilterSelected")
    End Set
End Property

''' <summary>
''' Has no backing field here: the value lives in VM_CSVFeatures.VM_CSVSettings, so it persists with
''' the CSV settings and requires VM_CSVFeatures to be assigned before it is read or written.
''' </summary>
Public Property IsCenterlineFilterSelected As Boolean
    Get
        Return VM_CSVFeatures.VM_CSVSettings.IsCenterlineFilterSelected
    End Get
    Set(ByVal value As Boolean)
        VM_CSVFeatures.VM_CSVSettings.IsCenterlineFilterSelected = value
        Get_FilteredCollectionView()
        OnPropertyChanged("IsCenterlineFilterSelected")
    End Set
End Property

Public Property IsChangeFeaturesFilterSelected As Boolean
    Get
        Return _IsChangeFeaturesFilterSelected
    End Get
    Set(ByVal value As Boolean)
        _IsChangeFeaturesFilterSelected = value
        Get_FilteredCollectionView()
        OnPropertyChanged("IsChangeFeaturesFilterSelected")
    End Set
End Property


Public Property SelectedFeatAndOPR As ClsObserverableCollectionOfFeatureAndOpr
    Get
        Return _SelectedFeatAndOPR
    End Get
    Set(ByVal value As ClsObserverableCollectionOfFeatureAndOpr)
        _SelectedFeatAndOPR = value
        OnPropertyChanged("SelectedFeatAndOPR")
    End Set
End Property


Public Property SelectedItems() As ObservableCollection(Of ViewModel_FeatureAndOperation)
    Get
        Return _SelectedItems
    End Get
    Set(ByVal value As ObservableCollection(Of ViewModel_FeatureAndOperation))
        _SelectedItems = value
        OnPropertyChanged("SelectedItems")
    End Set
End Property


      Public Property MarkedItems() As MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Get
        Return _MarkedItems
    End Get
    Set(ByVal value As MTObservableCollection(Of ViewModel_FeatureAndOperation))
        _MarkedItems = value
        OnPropertyChanged("MarkedItems")
    End Set
End Property


Public Property HasMarkedItems As Boolean
    Get
        Return _HasMarkedItems
    End Get
    Set(ByVal value As Boolean)
        _HasMarkedItems = value
        OnPropertyChanged("HasMarkedItems")
    End Set
End Property


Public Property ChangeItems() As MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Get
        Return _ChangeItems
    End Get
    Set(ByVal value As MTObservableCollection(Of ViewModel_FeatureAndOperation))
        _ChangeItems = value
        OnPropertyChanged("ChangeItems")
    End Set
End Property


Public Property MeasuredFeatureDictionary() As MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Get
        Return _MeasuredFeatureDictionary
    End Get
    Set(ByVal value As MTObservableCollection(Of ViewModel_FeatureAndOperation))
        _MeasuredFeatureDictionary = value
        OnPropertyChanged("MeasuredFeatureDictionary")
    End Set
End Property


Public Property HasChangeItems As Boolean
    Get
        Return _HasChangeItems
    End Get
    Set(ByVal value As Boolean)
        _HasChangeItems = value
        OnPropertyChanged("HasChangeItems")
    End Set
End Property


Public Property IsChangeFeaturesSelectedAll As Boolean
    Get
        Return _IsChangeFeaturesSelectedAll
    End Get
    Set(ByVal value As Boolean)
        _IsChangeFeaturesSelectedAll = value
        Get_FilteredCollectionView()
        OnPropertyChanged("IsChangeFeaturesSelectedAll")
    End Set
End Property

Public Property IsChangeFeaturesSelectedWithXYZOnly As Boolean
    Get
        Return _IsChangeFeaturesSelectedWithXYZOnly
    End Get
    Set(ByVal value As Boolean)
        _IsChangeFeaturesSelectedWithXYZOnly = value

        Get_FilteredCollectionView()
        OnPropertyChanged("IsChangeFeaturesSelectedWithXYZOnly")
    End Set
End Property

Public Property IsFilterSelectedChangeDetectedOnReportVector As Boolean
    Get
        Return _IsFilterSelectedChangeDetectedOnReportVector
    End Get
    Set(ByVal value As Boolean)
        _IsFilterSelectedChangeDetectedOnReportVector = value
        Get_FilteredCollectionView()
        OnPropertyChanged("IsFilterSelectedChangeDetectedOnReportVector")
    End Set
End Property

Public Property IsChangeFeaturesSelectedWithoutXYZOnly As Boolean
    Get
        Return _IsChangeFeaturesSelectedWithoutXYZOnly
    End Get
    Set(ByVal value As Boolean)
        _IsChangeFeaturesSelectedWithoutXYZOnly = value
        Get_FilteredCollectionView()
        OnPropertyChanged("IsChangeFeaturesSelectedWithoutXYZOnly")
    End Set
End Property
Public Property IsFilterSelectedFidesLinesMissing As Boolean
    Get
        Return _IsFilterSelectedFidesLineMissing
    End Get
    Set(ByVal value As Boolean)
        _IsFilterSelectedFidesLineMissing = value
        Get_FilteredCollectionView()
        OnPropertyChanged("IsFilterSelectedFidesLinesMissing")
    End Set
End Property


Public Property IsFilterSelectedToleranceChangeDetected As Boolean
    Get
        Return _IsFilterSelectedToleranceChangeDetected
    End Get
    Set(ByVal value As Boolean)
        _IsFilterSelectedToleranceChangeDetected = value
        Get_FilteredCollectionView()
        OnPropertyChanged("IsFilterSelectedToleranceChangeDetected")
    End Set
End Property

Public Property IsFilterSelectedKFieldChangeDetected As Boolean
    Get
        Return _IsFilterSelectedKFieldChangeDetected
    End Get
    Set(ByVal value As Boolean)
        _IsFilterSelectedKFieldChangeDetected = value
        Get_FilteredCollectionView()
        OnPropertyChanged("IsFilterSelectedKFieldChangeDetected")
    End Set
End Property


Public Property IsPOPunktPresent As Boolean
    Get
        Return _IsPOPunktPresent
    End Get
    Set(ByVal value As Boolean)
        _IsPOPunktPresent = value
        OnPropertyChanged("IsPOPunktPresent")
    End Set
End Property

Public Property PO_VectorPointList As ViewModel_PO_Punkte
    Get
        Return _PO_VectorPointList
    End Get
    Set(ByVal value As ViewModel_PO_Punkte)
        _PO_VectorPointList = value
        OnPropertyChanged("PO_VectorPointList")
    End Set
End Property

Public Property IsPOWrittenEinstellpunktPresent As Boolean
    Get
        Return _IsPOWrittenEinstellpunktPresent
    End Get
    Set(ByVal value As Boolean)
        _IsPOWrittenEinstellpunktPresent = value
        OnPropertyChanged("IsPOWrittenEinstellpunktPresent")
    End Set
End Property

Public Property PO_WrittenEinstellpunkteList As ViewModel_WrittenPOEinstellPunkte
    Get
        Return _PO_WrittenEinstellpunkteList
    End Get
    Set(ByVal value As ViewModel_WrittenPOEinstellPunkte)
        _PO_WrittenEinstellpunkteList = value
        OnPropertyChanged("PO_WrittenEinstellpunkteList")
    End Set
End Property


Public Property MarkedUpdateCandidates() As MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Get
        Return _MarkedUpdateCandidates
    End Get
    Set(ByVal value As MTObservableCollection(Of ViewModel_FeatureAndOperation))
        _MarkedUpdateCandidates = value
        OnPropertyChanged("MarkedUpdateCandidates")
    End Set
End Property


Public Property CurrentItem As ViewModel_FeatureAndOperation
    Get
        Return _CurrentItem
    End Get
    Set(ByVal value As ViewModel_FeatureAndOperation)
        _CurrentItem = value
        OnPropertyChanged("CurrentItem")
    End Set
End Property




Public Property HasItems As Boolean
    Get
        Return _HasItems
    End Get
    Set(ByVal value As Boolean)
        _HasItems = value
        OnPropertyChanged("HasItems")
    End Set
End Property


Public Property IsFilterSelected As Boolean
    Get
        Return _IsFilterSelected
    End Get
    Set(ByVal value As Boolean)
        _IsFilterSelected = value
        OnPropertyChanged("IsFilterSelected")
    End Set
End Property

''' <summary>
''' Group-filter setters have no equality check, so every assignment, even of the same value,
''' rebuilds the grouped view and writes My.Settings to disk with Save before raising the change
''' notification.
''' </summary>
Public Property SelectedGroupFilterTELRILIN As ENUM_FILTER_TELRILIN
    Get
        Return _SelectedGroupFilterTELRILIN
    End Get
    Set(ByVal value As ENUM_FILTER_TELRILIN)
        _SelectedGroupFilterTELRILIN = value
        Me.Get_GroupedCollectionViewFromSelectedGroupFilterTELRILIN(_SelectedGroupFilterTELRILIN)
        My.Settings.SelectedGroupFilterTELRILIN = value
        My.Settings.Save()

        OnPropertyChanged("SelectedGroupFilterTELRILIN")
    End Set
End Property


Public Property SelectedGroupFilterLanromex As ENUM_FILTER_LANROMEX
    Get
        Return _SelectedGroupFilterLanromex
    End Get
    Set(ByVal value As ENUM_FILTER_LANROMEX)
        _SelectedGroupFilterLanromex = value

        Me.Get_GroupedCollectionViewFromSelectedLanromexGroupFilter(_SelectedGroupFilterLanromex)
        My.Settings.SelectedGroupFilterLanromex = value
        My.Settings.Save()
        OnPropertyChanged("SelectedGroupFilterLanromex")
    End Set
End Property
Public Property SelectedGroupFilterEvlelix As ENUM_FILTER_EVLELIX
    Get
        Return _SelectedGroupFilterEvlelix
    End Get
    Set(ByVal value As ENUM_FILTER_EVLELIX)
        _SelectedGroupFilterEvlelix = value

        Me.Get_GroupedCollectionViewFromSelectedEvlelixGroupFilter(_SelectedGroupFilterEvlelix)
        My.Settings.SelectedGroupFilterEvlelix = value
        My.Settings.Save()
        OnPropertyChanged("SelectedGroupFilterEvlelix")
    End Set
End Property

Public Property SelectedGroupFilterNorralor As ENUM_FILTER_NORRALOR
    Get
        Return _SelectedGroupFilterNorralor
    End Get
    Set(ByVal value As ENUM_FILTER_NORRALOR)
        _SelectedGroupFilterNorralor = value

        ' Passes value rather than the field, which is equivalent here because the field was
        ' assigned on the previous line.
        Me.Get_GroupedCollectionViewFromSelectedNORRALORGroupFilter(value)
        My.Settings.SelectedGroupFilterNorralor = value
        My.Settings.Save()
        OnPropertyChanged("SelectedGroupFilterNorralor")
    End Set
End Property

Public Property SelectedGroupFilterGeneric As ENUM_FILTER_GENERIC
    Get
        Return _SelectedGroupFilterGeneric
    End Get
    Set(ByVal value As ENUM_FILTER_GENERIC)
        _SelectedGroupFilterGeneric = value

        Me.Get_GroupedCollectionViewFromSelectedGENERICGroupFilter(value)
        My.Settings.SelectedGroupFilterGeneric = value
        My.Settings.Save()
        OnPropertyChanged("SelectedGroupFilterGeneric")
    End Set
End Property

Public Property SelectedGroupFilterGM As ENUM_FILTER_GM
    Get
        Return _SelectedGroupFilterGM
    End Get
    Set(ByVal value As ENUM_FILTER_GM)
        _SelectedGroupFilterGM = value
        Me.Get_GroupedCollectionViewFromSelectedGMGroupFilter(_SelectedGroupFilterGM)
        My.Settings.SelectedGroupFilterGM = value
        My.Settings.Save()

        OnPropertyChanged("SelectedGroupFilterGM")
    End Set
End Property

Public Property SelectedGroupFilterBMW As ENUM_FILTER_BMW
    Get
        Return _SelectedGroupFilterBMW
    End Get
    Set(ByVal value As ENUM_FILTER_BMW)
        _SelectedGroupFilterBMW = value

        Me.Get_GroupedCollectionViewFromSelectedBMWGroupFilter(_SelectedGroupFilterBMW)
        My.Settings.SelectedGroupFilterBMW = value
        My.Settings.Save()

        OnPropertyChanged("SelectedGroupFilterBMW")
    End Set
End Property

''' <summary>
''' Unlike the group filters above, this level filter neither rebuilds a view nor persists to
''' My.Settings; it only stores the value and notifies.
''' </summary>
Public Property SelectedLevelFilterLanromex As ENUM_LEVEL_FILTER_LANROMEX
    Get
        Return _SelectedLevelFilterLanromex
    End Get
    Set(ByVal value As ENUM_LEVEL_FILTER_LANROMEX)
        _SelectedLevelFilterLanromex = value
        OnPropertyChanged("SelectedLevelFilterLanromex")
    End Set
End Property


Public Property VM_NotSupportedFor_CM As List(Of ViewModel_FeatureAndOperation)
    Get
        Return _VM_NotSupportedFor_CM
    End Get
    Set(ByVal value As List(Of ViewModel_FeatureAndOperation))
        _VM_NotSupportedFor_CM = value
        OnPropertyChanged("VM_NotSupportedFor_CM")
    End Set
End Property


''' <summary>
''' The setter raises no PropertyChanged, so bindings on this list are not told when a new list is
''' assigned.
''' </summary>
Public Property ListOfFeaturesAndOperationFoundInPP As List(Of IVWFeature)
    Get
        Return _ListOfFeaturesAndOperationFoundInPP
    End Get

    Set(value As List(Of IVWFeature))
        _ListOfFeaturesAndOperationFoundInPP = value
    End Set
End Property

Private _VWFeaturesInPP As New PCDCommandClass

''' <summary>
''' Hidden from property grids via Browsable(False); the getter forwards to VM_CSVFeatures.Localize,
''' so it needs VM_CSVFeatures to be set.
''' </summary>
<ComponentModel.Browsable(False)>
Public ReadOnly Property Localize() As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
    Get
        Return VM_CSVFeatures.Localize
    End Get
End Property

Public Property Expanded() As Boolean
    Get
        Return _Expanded
    End Get
    Set(ByVal value As Boolean)
        _Expanded = value
        OnPropertyChanged("Expanded")
    End Set
End Property

Public Property IsBothSidesSelected As Boolean
    Get
        Return _IsBothSidesSelected
    End Get
    Set(ByVal value As Boolean)
        _IsBothSidesSelected = value
        OnPropertyChanged("IsBothSidesSelected")
    End Set
End Property

Public Property IsLeftSideOnlySelected As Boolean
    Get
        Return _IsLeftSideOnlySelected
    End Get
    Set(ByVal value As Boolean)
        _IsLeftSideOnlySelected = value
        OnPropertyChanged("IsLeftSideOnlySelected")
    End Set
End Property

Public Property IsRightSideOnlySelected As Boolean
    Get
        Return _IsRightSideOnlySelected
    End Get
    Set(ByVal value As Boolean)
        _IsRightSideOnlySelected = value
        OnPropertyChanged("IsRightSideOnlySelected")
    End Set
End Property
''' <summary>
''' Car side is stored in VM_CSVSettings rather than a local field. The setter then keeps the three
''' side flags mutually exclusive. For LEFT_SIDE_ONLY, both-sides and right-only are set False first
''' and left-only True last, so at no point are two flags True. After that the filtered view is
''' rebuilt. An enum value outside the three cases updates the settings and raises the notification
''' but leaves the flags and the view unchanged.
''' </summary>
Public Property SelectedCarSide As ENUM_CARSIDE
    Get
        Return VM_CSVSettings.SelectedCarSide
    End Get
    Set(value As ENUM_CARSIDE)
        VM_CSVSettings.SelectedCarSide = value

        Select Case value
            Case ENUM_CARSIDE.BOTH_SIDES
                Me.IsLeftSideOnlySelected = False
                Me.IsRightSideOnlySelected = False
                Me.IsBothSidesSelected = True
                Get_FilteredCollectionView()

            Case ENUM_CARSIDE.LEFT_SIDE_ONLY
                Me.IsBothSidesSelected = False
                Me.IsRightSideOnlySelected = False
                Me.IsLeftSideOnlySelected = True
                Get_FilteredCollectionView()

            Case ENUM_CARSIDE.RIGHT_SIDE_ONLY
                Me.IsBothSidesSelected = False
                Me.IsLeftSideOnlySelected = False
                Me.IsRightSideOnlySelected = True
                Get_FilteredCollectionView()

        End Select
        OnPropertyChanged("SelectedCarSide")
    End Set
End Property

Public Property MarkMode As ENUM_MARKMODE
    Get
        Return _MarkMode
    End Get
    Set(ByVal value As ENUM_MARKMODE)
        _MarkMode = value
        OnPropertyChanged("MarkMode")
    End Set
End Property

''' <summary>
''' PadLeft(4, " "c) on an empty string yields exactly four spaces.
''' </summary>
Public ReadOnly Property EmtyString As String
    Get
        Return String.Empty.PadLeft(4, " "c)
    End Get
End Property

''' <summary>
''' Parameterless constructor used by the WPF designer. At runtime it only sets Title and leaves
''' VM_CSVFeatures unassigned. In design mode it builds one selected sample item with import and
''' measurement-routine file infos so the designer has something to render.
''' </summary>
Sub New()
        Dim Message As String = String.Format("{0} - Sub New()", ConstClassName)
        Try
            Me.Title = "MoveLinesPresenter"
            ' A throwaway DependencyObject is enough for GetIsInDesignMode to report whether the
            ' code runs inside the XAML designer.
            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(New DependencyObject) Then
                VM_CSVFeatures = New ViewModel_CSVFeatures


                ' Settings are read as Object and later converted with CType to oCSVSettings,
                ' which throws InvalidCastException if the reader returns another type; the catch
                ' below would then show that error.
                Dim mySetting As Object = (New XMLSettingsReader).GetSettings

                Dim MyFeatAndOpr As New ViewModel_FeatureAndOperation With {.ID = "MyFeature", .VM_FeaturesAndOperationsInExecutionOrder = Me, .IsSelected = True}
                SelectedItem = MyFeatAndOpr
                SelectedItem.VM_FileInfo_ImportCSV = New ViewModel_FileInfo With {.VM_FeaturesAndOperationsInExecutionOrder = Me, .FI = New IO.FileInfo("C:\Temp\MyFeatureFile.csv")}
                SelectedItem.VM_FileInfo_MeasurementRoutine = New ViewModel_FileInfo With {.VM_FeaturesAndOperationsInExecutionOrder = Me, .FI = New IO.FileInfo("D:\PC-DMIS Daten\Messprogramme\MeinMessprogramm.prg")}


                Dim MyCSVFeature As New ClsCSVFeature With {.CSVFeatureName = "MyCSVFeature", .CSVSettings = CType(mySetting, oCSVSettings), .MST = New oCSV_MST With {.MSTName = "MyMST"}}

                Dim MyCSVFeaturePresenter As New ViewModel_CSVFeature


                ' The sample item is added before the ListCollectionView is created over Me, so
                ' the view starts out containing that one item.
                Me.Add(MyFeatAndOpr)
                CollectionView_FeatureAndOperation = New ListCollectionView(Me)

            End If

        Catch ex As Exception
            ' Any exception is shown through the shared dialog service with a caption made of the
            ' class name and constructor signature, for example "<ClassName> - Sub New()", rather
            ' than propagating to the caller.
            s_dialogService.ShowError(ex.Message, Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runtime constructor. VM_CSVFeatures is assigned first because the next line reads
    ''' ChangeManagerCompare from it, and properties such as IsCenterlineFilterSelected and Localize
    ''' forward to it. The refresh timer's Tick is wired to OnRefreshTick, dependent presenters are
    ''' created, and finally culture changes are subscribed. An exception in any step is reported
    ''' through the dialog service and leaves the object only partly initialised.
    ''' </summary>
    Sub New(ByRef _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim Message As String = String.Format("{0} - Sub New(1)", ConstClassName)

        Try
            VM_CSVFeatures = _CSVFeaturesPresenter
            Me.ChangeManagerCompare = VM_CSVFeatures.ChangeManagerCompare
            AddHandler _refreshTimer.Tick, AddressOf OnRefreshTick

            CreateAllDependentPresenters()
            SubscribeLocalization()

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, Message)
        End Try
    End Sub
    ''' <summary>
    ''' Static setters put the service in a shared field used by every instance; passing Nothing
    ''' throws ArgumentNullException, so the field can only be replaced with a non-null service.
    ''' </summary>
    Public Shared Sub SetDialogService(dialogService As Services.IUserDialogService)
    ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
    s_dialogService = dialogService
End Sub
Public Shared Sub SetFileDialogService(fileDialogService As Services.IFileDialogService)
    ArgumentNullException.ThrowIfNull(fileDialogService, NameOf(fileDialogService))
    s_fileDialogService = fileDialogService
End Sub
''' <summary>
''' Must be called before instances are constructed: SubscribeLocalization runs only from the
''' constructor, so an instance created while this service is Nothing never subscribes to
''' CultureChanged.
''' </summary>
Public Shared Sub SetLocalizationService(localizationService As Services.ILocalizationService)
    ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
    s_localizationService = localizationService
End Sub
''' <summary>
''' The subscribed flag prevents attaching the handler twice. The shared service is copied into the
''' instance field so that Dispose removes the handler from the same service it was added to, even
''' if the shared service is replaced later.
''' </summary>
Private Sub SubscribeLocalization()
    If Not _localizationSubscribed Then
        _localizationService = s_localizationService
        If _localizationService IsNot Nothing Then
            AddHandler _localizationService.CultureChanged, AddressOf OnCultureChanged
            _localizationSubscribed = True
        End If
    End If
End Sub

Private Sub OnCultureChanged(sender As Object, e As EventArgs)
    RefreshLocalizedStrings()
End Sub

''' <summary>
''' Reads the title from the current shared service and writes the backing field directly. It then
''' raises the Title notification unconditionally, so bindings re-read Title even when no service is
''' set.
''' </summary>
Private Sub RefreshLocalizedStrings()
    If s_localizationService IsNot Nothing Then
        _Title = s_localizationService.GetString("DocumentContent_FeaturesAndOperation_Title")
    End If
    OnPropertyChanged(NameOf(Title))
End Sub
''' <summary>
''' The _disposed flag makes repeated calls no-ops. Only the CultureChanged handler is detached
''' here, which stops the localization service from keeping this instance alive through its event.
''' </summary>
Public Sub Dispose() Implements IDisposable.Dispose
    If Not _disposed Then
        _disposed = True

        If _localizationSubscribed AndAlso _localizationService IsNot Nothing Then
            RemoveHandler _localizationService.CultureChanged, AddressOf OnCultureChanged
            _localizationSubscribed = False
        End If

        GC.SuppressFinalize(Me)
    End If
End Sub


End Class
End Namespace
