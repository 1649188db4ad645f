Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports AvalonDock.Presentation.ViewModel
Imports Common.BasisKlassen.RelayCommand
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.MTObservableCollection
Imports Common.PCDInfo
Imports Common.ProcessINSFile.ProcessINSFile
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports AsyncRelayCommand = CommunityToolkit.Mvvm.Input.AsyncRelayCommand

Namespace ViewModel

    ''' <summary>
    ''' Orchestrates all standard-part operations as a Layout Document.
    ''' Delegates UI interactions to <see cref="IUserDialogService"/>,
    ''' persistence to <see cref="IStandardPartsRepository"/>, mapping to
    ''' <see cref="StandardPartMapper"/> and verification to <see cref="StandardPartsVerifier"/>.
    ''' Wire concrete implementations at startup via the static Set* methods.
    ''' </summary>
    Public Class ViewModel_StandardParts_LayoutDocument
        Inherits ObservableObject
        Implements IAvalonAnchorable
        Implements IDisposable

        ' DI by properties - Set* methods to replace defaults (e.g. in tests)

        Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
        Private Shared s_repository As IStandardPartsRepository = New XmlStandardPartsRepository()
        Private Shared s_settingsRepository As ICsvSettingsRepository = New XmlCsvSettingsRepository()
        Private Shared s_fileDialogService As IFileDialogService = New CommonFileDialogService()
        Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()
        Private Shared s_windowService As IWindowService = New WpfWindowService()

        ''' <summary>
        ''' The constructors copy the shared services into read-only fields. A Set* call therefore
        ''' affects only instances created afterwards. The exceptions are s_windowService and
        ''' ShowError's s_dialogService, which are read at call time.
        ''' </summary>
        Public Shared Sub SetDialogService(dialogService As IUserDialogService)
            ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
            s_dialogService = dialogService
        End Sub

        Public Shared Sub SetStandardPartsRepository(repository As IStandardPartsRepository)
            ArgumentNullException.ThrowIfNull(repository, NameOf(repository))
            s_repository = repository
        End Sub

        Public Shared Sub SetCsvSettingsRepository(repository As ICsvSettingsRepository)
            ArgumentNullException.ThrowIfNull(repository, NameOf(repository))
            s_settingsRepository = repository
        End Sub

        Public Shared Sub SetFileDialogService(fileDialogService As IFileDialogService)
            ArgumentNullException.ThrowIfNull(fileDialogService, NameOf(fileDialogService))
            s_fileDialogService = fileDialogService
        End Sub

        Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
            ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
            s_localizationService = localizationService
        End Sub

        Public Shared Sub SetWindowService(windowService As IWindowService)
            ArgumentNullException.ThrowIfNull(windowService, NameOf(windowService))
            s_windowService = windowService
        End Sub

        ''' <summary>
        ''' CallerMemberName fills in the calling method's name, giving
        ''' "ViewModel_StandardParts_LayoutDocument - OnCloseDocumentExecuted" for the close
        ''' command.
        ''' </summary>
        Private Shared Function MessageHeader(<CallerMemberName> Optional memberName As String = Nothing) As String
            Return $"{NameOf(ViewModel_StandardParts_LayoutDocument)} - {memberName}"
        End Function

        ''' <summary>
        ''' This uses the shared s_dialogService, not the instance's _dialogService. Errors
        ''' therefore go to whatever SetDialogService last installed, even when a dialog service was
        ''' passed to the constructor.
        ''' </summary>
        Private Shared Sub ShowError(ex As Exception, <CallerMemberName> Optional memberName As String = Nothing)
            Dim caption = $"{NameOf(ViewModel_StandardParts_LayoutDocument)} - {memberName}"
            s_dialogService.ShowError(ex.Message, caption)
        End Sub

        ' Private fields folllowing

        Private CSVFeaturesPresenter As ViewModel_CSVFeatures
        Private ReadOnly WorkspacePresenter As ViewModel_Workspace


        Private ReadOnly _dialogService As IUserDialogService
        Private ReadOnly _repository As IStandardPartsRepository
        Private ReadOnly _settingsRepository As ICsvSettingsRepository
        Private ReadOnly _fileDialogService As IFileDialogService
        Private ReadOnly _localizationService As ILocalizationService
        Private _disposed As Boolean

        ''' <summary>
        ''' Helper class to set persistent for a ViewModel
        ''' </summary>
        Private NotInheritable Class ExpandedStatusScope
            Implements IDisposable

            Private ReadOnly _vmFeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder

            Public Sub New(vmFeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder)

                _vmFeaturesAndOperations = vmFeaturesAndOperations
                ' The expanded state is stored on construction and restored on Dispose. A Nothing
                ' view model makes both steps no-ops.
                _vmFeaturesAndOperations?.CollectionView_FeatureAndOperation_StoreExpandedStatus()

            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                _vmFeaturesAndOperations?.CollectionView_FeatureAndOperation_RestoreExpandedStatus()
            End Sub

        End Class

        ''' <summary>
        ''' Enable LiveShaping und restore the original value
        ''' </summary>
        Private NotInheritable Class LiveShapingScope
            Implements IDisposable
            Private ReadOnly _view As ICollectionViewLiveShaping

            Private ReadOnly _origFiltering As Boolean
            Private ReadOnly _origGrouping As Boolean
            Private ReadOnly _origSorting As Boolean

            Public Sub New(view As ICollectionViewLiveShaping)
                _view = view
                If _view Is Nothing Then Return
                ' GetValueOrDefault turns an unset (Nothing) flag into False. On Dispose such a
                ' view is restored to False, not Nothing.
                _origFiltering = _view.IsLiveFiltering.GetValueOrDefault()
                _origGrouping = _view.IsLiveGrouping.GetValueOrDefault()
                _origSorting = _view.IsLiveSorting.GetValueOrDefault()

                ' While enabled, filtering, grouping and sorting re-evaluate as item properties
                ' change during a bulk update.
                _view.IsLiveFiltering = True
                _view.IsLiveGrouping = True
                _view.IsLiveSorting = True
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                If _view Is Nothing Then Return
                _view.IsLiveFiltering = _origFiltering
                _view.IsLiveGrouping = _origGrouping
                _view.IsLiveSorting = _origSorting
            End Sub
        End Class

        Private Function CreateIsNormteilMissingView() As ListCollectionView
            Dim FieldsView As New ListCollectionView(VM_FeaturesAndOperations)
            ' A new filtered view is built on every call. A Nothing VM_FeaturesAndOperations makes
            ' the ListCollectionView constructor throw.
            FieldsView.Filter = AddressOf ViewModel_FeaturesAndOperationsInExecutionOrder.IsNormteilMissingFilter
            Return FieldsView
        End Function

        ''' <summary>
        ''' Liefert alle <see cref="ViewModel_FeatureAndOperation"/>-Objekte, denen ein Normteil
        ''' mit der gegebenen ID zugeordnet ist.
        ''' </summary>
        ''' <param name="onlyNotInPP">True: Nur Features zurückgeben, die
        ''' noch nicht im aktuellen Part-Program vorhanden sind.</param>
        Private Function GetFeatAndOpsAssignedToStandardPart(standardPartId As String, Optional onlyNotInPP As Boolean = False) As List(Of ViewModel_FeatureAndOperation)
            ' String.Equals is ordinal, so standard-part IDs match case-sensitively. Entries
            ' without a CSV feature or standard part are skipped.
            Return VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Where(
                Function(x) (Not onlyNotInPP OrElse Not x.IsAlreadyPresentInPP) AndAlso (x.VM_CSVFeature IsNot Nothing AndAlso x.VM_CSVFeature.VM_StandardPart IsNot Nothing AndAlso String.Equals(x.VM_CSVFeature.VM_StandardPart.ID, standardPartId))).ToList()
        End Function

        ''' <summary>
        ''' Liefert alle <see cref="ViewModel_FeatureAndOperation"/>-Objekte,
        ''' deren ID dem angegebenen CSV-Feature entspricht.
        ''' </summary>
        Private Function GetFeatAndOpsForCsvFeatureId(csvFeatureId As String) As List(Of ViewModel_FeatureAndOperation)
            Return VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Where(
                Function(x) (x.VM_CSVFeature IsNot Nothing AndAlso String.Equals(x.ID, csvFeatureId))).ToList()
        End Function

        ''' <summary>
        ''' Deserializes a Normteil collection from <paramref name="FI"/> and delegates to
        ''' <see cref="LoadStandardPartsFromDeserialized"/>.
        ''' </summary>
        Private Sub LoadStandardPartsFromFile(FI As FileInfo)
            Dim LocNormTeile = Normteile.XmlDeserializeFromFile(FI.FullName)
            LoadStandardPartsFromDeserialized(FI, LocNormTeile)
        End Sub

        ''' <summary>
        ''' Applies an already-loaded <paramref name="LocNormTeile"/> collection
        ''' (set <see cref="VM_FileInfoStandardPartFile"/>, refresh lists, re-verify).
        ''' Used by the async load path after the deserialization has completed off the UI thread.
        ''' </summary>
        Private Sub LoadStandardPartsFromDeserialized(FI As FileInfo, LocNormTeile As Normteile)
            ' wenn alles ok ist, dann können wir die Daten übernehmen:
            VM_FileInfoStandardPartFile = FI

            ' hier holen wir uns die ursprüngliche collection:
            VM_VorhandeneNormteile.Clear()

            ' und fügen sie dann der UI hinzu:
            For Each Normteil As Normteil In LocNormTeile
                ' Each part view model receives VM_VorhandeneNormteile as its collection argument.
                VM_VorhandeneNormteile.Add(New ViewModel_StandardPart(Normteil, VM_VorhandeneNormteile, VM_CSVFeatures))
            Next

            Map_BenötigteStandartPartsList_With_VorhandeneStandartPartsList()

            VM_VorhandeneNormteile.Refresh_OrderedLists()
            VM_BenötigteNormteile.Refresh_OrderedLists()
            Verify_AllStandardParts()

        End Sub

        ''' <summary>
        ''' Determines the initial directory and suggested filename for the SaveAs dialog.
        ''' Priority: TELRILIN settings file → toolkit folder → last selected (settings fallback).
        ''' </summary>
        Private Function ResolveSaveAsInitialLocation() As (InitialDirectory As DirectoryInfo, DefaultFileName As String)
            Dim initialDirectory As DirectoryInfo = Nothing
            Dim defaultFileName As String = Nothing

            ' The TELRILIN settings file is used only if it exists on disk. Otherwise the toolkit
            ' folder or the last selection decides.
            If VM_CSVFeatures.VM_CSVSettingsTELRILIN IsNot Nothing AndAlso VM_CSVFeatures.VM_CSVSettingsTELRILIN.FI_StandardPartFile IsNot Nothing AndAlso VM_CSVFeatures.VM_CSVSettingsTELRILIN.FI_StandardPartFile.Exists Then
                defaultFileName = VM_CSVFeatures.VM_CSVSettingsTELRILIN.FI_StandardPartFile.Name
                initialDirectory = VM_CSVFeatures.VM_CSVSettingsTELRILIN.FI_StandardPartFile.Directory
            ElseIf CSVFeaturesPresenter.VM_CSVSettings.IsStandardpartFromToolkitFolder _
                   AndAlso VM_CSVFeatures.VM_PCD.DI_ToolKitFolder IsNot Nothing Then
                initialDirectory = VM_CSVFeatures.VM_PCD.DI_ToolKitFolder
                defaultFileName = VM_CSVFeatures.VM_PCD.FI_StandardPartFile.Name
            Else
                defaultFileName = My.Settings.sLastSelectedStandarPartFile
                ' This writes the Documents folder back into My.Settings as a side effect when no
                ' directory is stored.
                If String.IsNullOrEmpty(My.Settings.sLastSelectedStandarPartFileDirectory) Then _
                    My.Settings.sLastSelectedStandarPartFileDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                initialDirectory = New DirectoryInfo(My.Settings.sLastSelectedStandarPartFileDirectory)
            End If

            ' CoreView default file takes final priority
            Dim coreViewFile = TryGetCoreViewDefaultFile()
            If coreViewFile IsNot Nothing Then
                initialDirectory = coreViewFile.Directory
                defaultFileName = coreViewFile.Name
            End If

            Return (initialDirectory, defaultFileName)
        End Function

        ''' <summary>
        ''' Resolves which Normteile XML file to load on startup and access via <see cref="LoadVorhandeneNormteileFromStandartPartFile"/>.
        ''' </summary>
        ''' <remarks>Resolution order:
        ''' <list type="number">
        ''' <item>No FeaturesAndOps loaded (no PC-DMIS connection) → only the user's last manually selected file (<see cref="Settings_TELRILIN.LastUserSelectedStandardpartFile"/>); returns Nothing when absent.</item>
        ''' <item>FeaturesAndOps present → candidate path from PC-DMIS install (PC-DMIS 2025 subfolder preferred over PC-DMIS 2026).</item>
        ''' <item>Candidate overridden by the CoreView default file when one is configured and exists (via <see cref="TryGetCoreViewDefaultFile"/>).</item>
        ''' <item>Returns Nothing when no valid file is found.</item>
        '''</list>
        ''' </remarks>
        Private Function ResolveStandardPartFileForReading() As FileInfo
            Dim fileNameLastUserSelected As String = CSVFeaturesPresenter.VM_CSVSettingsTELRILIN.SettingsPresenter.CSVSettings.LastUserSelectedStandardpartFile
            Dim fileInfoStandardPart As FileInfo = Nothing

            ' Only fall back to the user's last manually selected file when no PC-DMIS Part-Program
            ' is loaded.
            If VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Count = 0 Then
                If String.IsNullOrEmpty(fileNameLastUserSelected) Then
                    Return Nothing
                End If
                fileInfoStandardPart = New FileInfo(fileNameLastUserSelected)
            Else
                Dim fileName2025 As String = ClsPCDInfo.GetSpecialFolder(Common.CommonEnumerations.ENUM_SPECIAL_FOLDER.ENUM_CSIDL_COMMON_DOCUMENTS) &
                                              "\Hexagon\PC-DMIS\ESF\TELRILIN_StandardParts.xml"
                Dim fileName2026 As String = ClsPCDInfo.GetSpecialFolder(Common.CommonEnumerations.ENUM_SPECIAL_FOLDER.ENUM_CSIDL_COMMON_DOCUMENTS) &
                                              "\WAI\PC-DMIS\ESF\TELRILIN_StandardParts.xml"
                Dim fiPcDmis2025 = New FileInfo(fileName2025)
                Dim fiPcDmis2026 = New FileInfo(fileName2026)

                If fiPcDmis2025.Exists Then
                    fileInfoStandardPart = fiPcDmis2025
                ElseIf fiPcDmis2026.Exists Then
                    fileInfoStandardPart = fiPcDmis2026
                End If
            End If

            ' When neither candidate exists, this returns before the CoreView check. A configured
            ' CoreView file is used only if a candidate was found first.
            If fileInfoStandardPart Is Nothing OrElse Not fileInfoStandardPart.Exists Then Return Nothing

            ' CSVSettings for core view overwrites the files auto selected by 2025 or 2026
            Dim coreViewFile = TryGetCoreViewDefaultFile()
            If coreViewFile IsNot Nothing Then fileInfoStandardPart = coreViewFile

            Return fileInfoStandardPart
        End Function

        ''' <summary>
        ''' Returns the CoreView default standard-part file when core view is active and the
        ''' configured path exists; otherwise Nothing.
        ''' </summary>
        Private Function TryGetCoreViewDefaultFile() As FileInfo
            ' All three must hold: a configured name, an active core view, and an existing file.
            Dim defaultFileName = CSVFeaturesPresenter?.VM_CSVSettings?.DefaultStandardPartFileName
            If String.IsNullOrEmpty(defaultFileName) Then Return Nothing
            If CSVFeaturesPresenter.VM_AvalonWorkspace Is Nothing OrElse Not CSVFeaturesPresenter.VM_AvalonWorkspace.IsCoreView Then Return Nothing
            Dim fileInfo = New FileInfo(defaultFileName)
            If Not fileInfo.Exists Then Return Nothing
            Return fileInfo
        End Function

        ''' <summary>
        ''' Parameterless constructor – uses default service implementations.
        ''' </summary>
        Public Sub New()
            ' This constructor sets no presenter and no culture subscription, and it leaves Title
            ' Nothing. Members that dereference CSVFeaturesPresenter throw until one is set.
            _dialogService = s_dialogService
            _repository = s_repository
            _settingsRepository = s_settingsRepository
            _fileDialogService = s_fileDialogService
            _localizationService = s_localizationService
        End Sub

        Public Sub New(VM_CSVFeatures As ViewModel_CSVFeatures)
            Me.New(VM_CSVFeatures, s_dialogService, s_repository, s_settingsRepository, s_fileDialogService, s_localizationService)
        End Sub

        ''' <summary>
        ''' Test-support constructor – inject service dependencies directly.
        ''' </summary>
        Public Sub New(VM_CSVFeatures As ViewModel_CSVFeatures,
                       dialogService As IUserDialogService,
                       repository As IStandardPartsRepository,
                       settingsRepository As ICsvSettingsRepository,
                       fileDialogService As IFileDialogService,
                       localizationService As ILocalizationService)

            ' Validations
            ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
            ArgumentNullException.ThrowIfNull(repository, NameOf(repository))
            ArgumentNullException.ThrowIfNull(settingsRepository, NameOf(settingsRepository))
            ArgumentNullException.ThrowIfNull(fileDialogService, NameOf(fileDialogService))
            ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
            ' Assignments – constructor-injected services override the shared defaults
            _dialogService = dialogService
            _repository = repository
            _settingsRepository = settingsRepository
            _fileDialogService = fileDialogService
            _localizationService = localizationService

            ' Constructor failures are shown, not thrown, so a partly initialised instance can
            ' result. A Nothing VM_CSVFeatures fails here.
            Try
                CSVFeaturesPresenter = VM_CSVFeatures
                WorkspacePresenter = VM_CSVFeatures.VM_AvalonWorkspace

                ' Calls Verify_StarndardParts at end:
                Update_ViewModel(VM_CSVFeatures)

                ' Subscribe to culture changes for live localization refresh
                AddHandler _localizationService.CultureChanged, AddressOf OnCultureChanged
                RefreshLocalizedStrings()

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Updates the Title property from the current localization strings.
        ''' </summary>
        Private Sub RefreshLocalizedStrings()
            Title = _localizationService.GetString("DocumentContent_Normteile_Title")
        End Sub

        ''' <summary>
        ''' Called when the application culture changes – refreshes all localized text.
        ''' </summary>
        Private Sub OnCultureChanged(sender As Object, e As EventArgs)
            RefreshLocalizedStrings()
        End Sub

        ''' <summary>
        ''' Releases the CultureChanged event subscription to prevent memory leaks.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dispose can be called repeatedly; only the first call removes the handler.
            If Not _disposed Then
                _disposed = True
                If _localizationService IsNot Nothing Then
                    RemoveHandler _localizationService.CultureChanged, AddressOf OnCultureChanged
                End If
                GC.SuppressFinalize(Me)
            End If
        End Sub

        Private Sub Update_VM_Visiblity()
            Dim vm As ViewModel_Settings_TELRILIN = CSVFeaturesPresenter?.VM_CSVSettingsTELRILIN
            Dim fi As FileInfo = vm?.VM_FileInfo_StandardPartFile
            ' The panel stays hidden while no file is set or its name is empty.
            If fi Is Nothing OrElse String.IsNullOrEmpty(fi.Name) Then
                VM_Visiblity = Visibility.Hidden
            Else
                VM_Visiblity = Visibility.Visible
            End If
        End Sub

        ''' <summary>
        ''' This property has no backing field; the value lives in the TELRILIN settings view model.
        ''' Visibility is updated before PropertyChanged is raised.
        ''' </summary>
        Public Property VM_FileInfoStandardPartFile As FileInfo
            Get
                Return CSVFeaturesPresenter.VM_CSVSettingsTELRILIN.VM_FileInfo_StandardPartFile
            End Get
            Set(value As FileInfo)
                CSVFeaturesPresenter.VM_CSVSettingsTELRILIN.VM_FileInfo_StandardPartFile = value

                Update_VM_Visiblity()

                OnPropertyChanged(NameOf(VM_FileInfoStandardPartFile))
            End Set
        End Property


        Public ReadOnly Property VM_CSVFeatures() As ViewModel_CSVFeatures
            Get
                Return CSVFeaturesPresenter
            End Get
        End Property

        Public ReadOnly Property VM_FeaturesAndOperations() As ViewModel_FeaturesAndOperationsInExecutionOrder
            Get
                If CSVFeaturesPresenter IsNot Nothing AndAlso CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                    Return CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
                End If
                Return Nothing
            End Get
        End Property

        Protected _VM_Visiblity As Visibility = Visibility.Hidden

        Public Property VM_Visiblity() As Visibility
            Get
                Return _VM_Visiblity
            End Get
            Set(ByVal value As Visibility)
                SetProperty(_VM_Visiblity, value)
            End Set
        End Property

        ''' <summary>
        ''' _VM_VorhandeneNormteile -ReadOnly-Liste - Alle Normteile die im TELRILIN Standardpart vorhanden sind werden hier aufgezählt
        ''' </summary>

        Protected _VM_VorhandeneNormteile As New ViewModel_StandardParts

        Public Property VM_VorhandeneNormteile() As ViewModel_StandardParts
            Get
                Return _VM_VorhandeneNormteile
            End Get
            Set(ByVal value As ViewModel_StandardParts)
                SetProperty(_VM_VorhandeneNormteile, value)
            End Set
        End Property

        ''' <summary>
        ''' _VM_BenötigteNormteile - Liste von Normteilen die im Part-Program benötigt werden, weil der Roboter sie programmieren möchte
        '''                          oder aber weil sie (noch) nicht realisierbar sind (Xmst3 - Datei geht davon aus, dass sie vorhanden sind aber
        '''                          es muß geprüft werden, ob alle aus Xmst3 abgeleiteten Messungen auch mit vorhanden Normteile gemessen werden können
        '''                          Wenn nicht dann wird ggf. der Standpunkt geändert</summary>
        ''' <remarks></remarks>
        Protected _VM_BenötigteNormteile As New ViewModel_StandardParts

        Public Property VM_BenötigteNormteile() As ViewModel_StandardParts
            Get
                Return _VM_BenötigteNormteile
            End Get
            Set(value As ViewModel_StandardParts)
                SetProperty(_VM_BenötigteNormteile, value)
            End Set
        End Property

        ''' <summary>
        ''' Localization access invokes instance from CSVFeatures with data loading at startings
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Localize() As LocalizeCSV
            Get
                Return CSVFeaturesPresenter.Localize
            End Get
        End Property

#Region "Command Normteile get"
        ''' <summary>
        ''' Vorhandene Normteile aus einer vorhandenen xml Datei laden
        ''' </summary>
        Private _Command_StandardParts_Load As AsyncRelayCommand

        ''' <summary>
        ''' Command enabling non-blocking UI upon clicking the contextmenu or the submenu in the main menu
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Command_StandardParts_Load() As AsyncRelayCommand
            Get
                ' Each command is created on first access and reused afterwards. AsyncRelayCommand
                ' supplies the CancellationToken to the handler.
                If _Command_StandardParts_Load Is Nothing Then _Command_StandardParts_Load =
                    New AsyncRelayCommand(AddressOf OnLoadExecutedAsync)

                Return _Command_StandardParts_Load
            End Get
        End Property

        Private Async Function OnLoadExecutedAsync(cancellationToken As CancellationToken) As Task
            Try
                Dim locDefDir As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))

                ' With the toolkit option active, the toolkit folder becomes the start directory,
                ' and its file name overwrites the remembered file name in My.Settings.
                If CSVFeaturesPresenter.VM_CSVSettings.IsStandardpartFromToolkitFolder AndAlso VM_CSVFeatures.VM_PCD.DI_ToolKitFolder IsNot Nothing Then
                    locDefDir = VM_CSVFeatures.VM_PCD.DI_ToolKitFolder
                    My.Settings.sLastSelectedStandarPartFile = VM_CSVFeatures.VM_PCD.FI_StandardPartFile.Name
                End If

                ' EnsureFileExists makes the dialog reject names of files that do not exist.
                Dim options As New FileDialogOptions With {.Title = _localizationService.GetString("CommonDialog_OpenNormteil"), .DefaultExtension = "XMLDataAccess", .DefaultFileName = My.Settings.sLastSelectedStandarPartFile, .InitialDirectory = locDefDir, .EnsureFileExists = True, .FilterDisplayName = "Standard Parts", .FilterPattern = "*.XMLDataAccess"}

                Dim result = _fileDialogService.PickOpenFile(options)
                If result Is Nothing Then Return

                ' Deserialization runs off the UI thread. The token only stops the task from
                ' starting, so cancellation is checked again afterwards and a cancelled load never
                ' replaces the list.
                Dim deserialized = Await Task.Run(Function() Normteile.XmlDeserializeFromFile(result.FullName), cancellationToken)
                cancellationToken.ThrowIfCancellationRequested()

                ' The Await resumes on the captured UI context, so the lists are changed on the UI
                ' thread.
                LoadStandardPartsFromDeserialized(result, deserialized)

            Catch ex As OperationCanceledException
            Catch ex As Exception
                ShowError(ex)
            End Try
        End Function

        ''' <summary>
        ''' Command: Normteile unter einem neuen Dateinamen speichern
        ''' </summary>
        Private _Command_StandardParts_SaveAs As AsyncRelayCommand

        Public ReadOnly Property Command_StandardParts_SaveAs() As AsyncRelayCommand
            Get
                If _Command_StandardParts_SaveAs Is Nothing Then _Command_StandardParts_SaveAs =
                    New AsyncRelayCommand(AddressOf OnSaveAsExecutedAsync)
                Return _Command_StandardParts_SaveAs
            End Get
        End Property

        Private Async Function OnSaveAsExecutedAsync(cancellationToken As CancellationToken) As Task
            Try
                Dim loc = ResolveSaveAsInitialLocation()

                Dim options As New FileDialogOptions With {.Title = _localizationService.GetString("CommonDialog_SaveNormteil"), .DefaultExtension = "XMLDataAccess", .DefaultFileName = loc.DefaultFileName, .InitialDirectory = loc.InitialDirectory, .FilterDisplayName = _localizationService.GetString("CommonDialog_Normteil_Filter"), .FilterPattern = "*.XMLDataAccess"}

                Dim result = _fileDialogService.PickSaveFile(options)
                If result Is Nothing Then Return

                ' The part list is read on the UI thread before the background save starts.
                Dim normteile = VM_VorhandeneNormteile.Normteile
                Await Task.Run(Sub() _repository.Save(result, normteile), cancellationToken)

                cancellationToken.ThrowIfCancellationRequested()
                ' The current file is updated only after the save finished without cancellation or
                ' error.
                VM_FileInfoStandardPartFile = result
            Catch ex As OperationCanceledException
            Catch ex As Exception
                ShowError(ex)
            End Try
        End Function

        Private _Command_StandardParts_SaveAsDefault As AsyncRelayCommand

        Public ReadOnly Property Command_StandardParts_SaveAsDefault() As AsyncRelayCommand
            Get
                If _Command_StandardParts_SaveAsDefault Is Nothing Then _Command_StandardParts_SaveAsDefault =
                    New AsyncRelayCommand(AddressOf OnSaveAsDefaultExecutedAsync)

                Return _Command_StandardParts_SaveAsDefault
            End Get
        End Property

        Private Async Function OnSaveAsDefaultExecutedAsync(cancellationToken As CancellationToken) As Task
            Try
                ' This returns silently when no default file is set, so callers such as Add and
                ' Delete get no save and no message.
                If VM_CSVFeatures.VM_CSVSettingsTELRILIN Is Nothing OrElse VM_CSVFeatures.VM_CSVSettingsTELRILIN.VM_FileInfo_StandardPartFile Is Nothing Then Return

                Dim fileNameWithPath = VM_CSVFeatures.VM_CSVSettingsTELRILIN.VM_FileInfo_StandardPartFile.FullName
                Dim message = String.Format(Localize.MessageBoxLocalize.DefaultStandardPartFileUpdate.Message, Environment.NewLine, fileNameWithPath)
                Dim caption = Localize.MessageBoxLocalize.DefaultStandardPartFileUpdate.Caption

                ' If the user declines, nothing is written and no information message is shown.
                If Not _dialogService.Confirm(message, caption) Then Return

                Dim fileInfo = New FileInfo(fileNameWithPath)
                Dim normteileCopy = VM_VorhandeneNormteile.Normteile
                Await Task.Run(Sub() _repository.Save(fileInfo, normteileCopy), cancellationToken)

                cancellationToken.ThrowIfCancellationRequested()

                ' The path is framed by blank lines in the final message.
                message = String.Format(Localize.MessageBoxLocalize.DefaultStandardPartFileAsWritten.Message, $"{Environment.NewLine}{Environment.NewLine}{fileNameWithPath}{Environment.NewLine}{Environment.NewLine}")
                caption = Localize.MessageBoxLocalize.DefaultStandardPartFileAsWritten.Caption
                _dialogService.ShowInformation(message, caption)

            Catch ex As OperationCanceledException
            Catch ex As Exception
                ShowError(ex)
            End Try
        End Function



        ''' <summary>
        ''' Normteil in der Liste hinzufügen
        ''' </summary>
        ''' <remarks></remarks>

        Private _Command_StandardParts_Add As RelayCommand
        Public ReadOnly Property Command_StandardParts_Add() As RelayCommand
            Get
                If _Command_StandardParts_Add Is Nothing Then _Command_StandardParts_Add =
                    New RelayCommand(AddressOf OnAddExecuted, Function(p) True)

                Return _Command_StandardParts_Add
            End Get
        End Property


        Private Sub OnAddExecuted(p As Object)
            Try

                ' The grouped view's SourceCollection must be a ViewModel_StandardParts. Otherwise
                ' the cast throws and ShowError displays it.
                Dim LocVM_StandardParts As ViewModel_StandardParts = CType(CType(CollectionViewSource.GetDefaultView(CType(VM_VorhandeneNormteile.StandardParts_Grouped, ListCollectionView)), ListCollectionView).SourceCollection, ViewModel_StandardParts)

                For Each item As ViewModel_StandardPart In LocVM_StandardParts
                    item.IsSelected = False
                Next

                Dim Normteil As New Normteil

                ' The new part has no collection argument and joins the lists only after the
                ' dialog is confirmed.
                Dim VM_VorhandeneNormteil As New ViewModel_StandardPart(Normteil, Nothing, VM_CSVFeatures) With {
                    .TypToAdd = ENUM_NORMTEIL_TO_ADD.GEWINDE,
                    .AddEditMode = ViewModel_StandardPart.ENUM_NORMTEIL_ADD_EDIT_MODE.ADD_NEW
                }

                Dim result = s_windowService.ShowDialogWithResult(Function() New Window_AddEditAssignNormteil(VM_VorhandeneNormteil, VM_VorhandeneNormteile, VM_CSVFeatures), Nothing)
                ' The dialog result is a nullable Boolean; both Nothing and False skip the add.
                If result = True Then
                    ' The part is added to both the model list and the view-model list.
                    VM_CSVFeatures.CSVFeatures.VorhandeneNormteile.Add(VM_VorhandeneNormteil.Normteil)

                    LocVM_StandardParts.Add(VM_VorhandeneNormteil)

                    LocVM_StandardParts.Refresh_OrderedLists()

                    ' All parts are deselected so that only the new part ends up selected.
                    For Each item As ViewModel_StandardPart In VM_VorhandeneNormteile
                        item.IsSelected = False
                    Next

                    VM_VorhandeneNormteil.IsSelected = True

                    ' Execute starts the async save and returns without awaiting it. The
                    ' confirmation dialog is shown before the first Await, but the file may still
                    ' be being written when this method returns.
                    Command_StandardParts_SaveAsDefault.Execute(Nothing)
                End If


            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Command_StandardParts_CreateNewForExistingID
        ''' </summary>
        ''' <remarks>It should be allowed to assign StandardParts with Icon_NW ("you have to make it yourself") and without icon</remarks>
        Private _Command_StandardParts_CreateNewForExistingID As RelayCommand
        Public ReadOnly Property Command_StandardParts_CreateNewForExistingID() As RelayCommand
            Get
                If _Command_StandardParts_CreateNewForExistingID Is Nothing Then _Command_StandardParts_CreateNewForExistingID =
                    New RelayCommand(AddressOf OnCreateNewForExistingIDExecuted, AddressOf CanCreateNewForExistingID)

                Return _Command_StandardParts_CreateNewForExistingID
            End Get
        End Property

        Private Sub OnCreateNewForExistingIDExecuted(p As Object)
            Try
                Dim Normteil As New Normteil With {.Typ = NORMTEILTYP.GEWINDE}
                Dim VM_NormteilToAdd As New ViewModel_StandardPart(Normteil, Nothing, VM_CSVFeatures) With {
                    .TypToAdd = ENUM_NORMTEIL_TO_ADD.GEWINDE,
                    .AddEditMode = ViewModel_StandardPart.ENUM_NORMTEIL_ADD_EDIT_MODE.CREATE_NEW_FOR_MISSING,
                    .ID = VM_BenötigteNormteile.SelectedItem.ID,
                    .IsReadOnlyNormteilID = True
                }

                ' This overrides the initializer above. The ID is editable only when the selected
                ' needed part had no ID.
                If Not String.IsNullOrEmpty(VM_NormteilToAdd.ID) Then
                    VM_NormteilToAdd.IsReadOnlyNormteilID = True
                Else
                    VM_NormteilToAdd.IsReadOnlyNormteilID = False
                End If
                VM_NormteilToAdd.IsReadOnly = False ' flags for xml-file persistency

                Dim IsNormteilMissing_View = CreateIsNormteilMissingView()

                Dim result = s_windowService.ShowDialogWithResult(Function() New Window_AddEditAssignNormteil(VM_NormteilToAdd, VM_VorhandeneNormteile, VM_CSVFeatures), Nothing)
                ' The dialog can leave the ID blank. Nothing is applied in that case, even if the
                ' dialog was confirmed.
                If String.IsNullOrWhiteSpace(VM_NormteilToAdd.ID) Then Return

                If result = True Then
                    Using New LiveShapingScope(VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation)

                        Dim VM_BenötigtesNormteil As ViewModel_StandardPart = VM_BenötigteNormteile.SelectedItem
                        ' The lookup matches the feature-and-operation ID against FuerCSVFeature.
                        ' Only entries that have a VM_CSVFeature are returned.
                        Dim VM_FeaturesAndOps As List(Of ViewModel_FeatureAndOperation) = GetFeatAndOpsForCsvFeatureId(VM_BenötigtesNormteil.FuerCSVFeature)

                        VM_NormteilToAdd.IsSelected = True
                        VM_VorhandeneNormteile.Add(VM_NormteilToAdd)
                        VM_VorhandeneNormteile.Refresh_OrderedLists()

                        For Each featAndOp In VM_FeaturesAndOps
                            featAndOp.IsNormteilMissing = False
                            featAndOp.VM_CSVFeature.IsNormteilMissing = False

                            ' Normteil must be assigned before SetTELRILIN_STANDARDPART reads its
                            ' ID. Each feature receives two separate Clone results, one for the
                            ' model and one for the view model.
                            featAndOp.VM_CSVFeature.CSVFeature.Normteil = DirectCast(Normteil.Clone(), Normteil)

                            featAndOp.VM_CSVFeature.CSVFeature.SetTELRILIN_STANDARDPART(featAndOp.VM_CSVFeature.CSVFeature.Normteil.ID)

                            featAndOp.VM_CSVFeature.VM_StandardPart = New ViewModel_StandardPart(DirectCast(Normteil.Clone(), Normteil), Nothing, VM_CSVFeatures) With {
                                .IsSelected = True
                            }
                        Next

                        ' Lists are re-sorted first, then verified, then saved as default. The
                        ' missing view is updated last, so it reflects the verified state.
                        VM_BenötigteNormteile.Refresh_OrderedLists()
                        Verify_AllStandardParts()

                        ' Neues Normteil wird zusätzlich als Default gespeichert
                        Command_StandardParts_SaveAsDefault.Execute(Nothing)

                        StandardPartsVerifier.UpdateIsNormteilMissingView(IsNormteilMissing_View)

                    End Using
                End If

            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Ein einzelnes benötigtes Normteil, das unbekannt oder ein MST-Parameter ist und noch nicht im Part-Program steht
        ''' </summary>
        ''' <param name="p"></param>
        ''' <returns></returns>
        Private Function CanCreateNewForExistingID(p As Object) As Boolean
            ' Multi-selection disables the command. SelectedItems may be Nothing and is then
            ' ignored.
            If VM_BenötigteNormteile.SelectedItems IsNot Nothing AndAlso VM_BenötigteNormteile.SelectedItems.Count > 1 Then Return False

            Dim VM_Selected As ViewModel_StandardPart = VM_BenötigteNormteile.SelectedItem
            If VM_Selected Is Nothing Then Return False

            If VM_Selected.FeatAndOprView IsNot Nothing AndAlso VM_Selected.FeatAndOprView.IsAlreadyPresentInPP Then Return False

            ' Only parts of type UNBEKANNT or MST_PARAMETER can have a new part created for them.
            If VM_Selected.Typ = ENUM_NORMTEIL.UNBEKANNT OrElse VM_Selected.Typ = ENUM_NORMTEIL.MST_PARAMETER Then Return True

            Return False
        End Function

        ''' <summary>
        ''' Überschreibt die Funktion "Exchange" der Vorhandenen Normteile mit neuen Parameter des selektierten Normteils
        ''' </summary>
        ''' <remarks></remarks>

        Private _Command_StandardParts_Exchange As RelayCommand
        Public ReadOnly Property Command_StandardParts_Exchange() As RelayCommand
            Get
                If _Command_StandardParts_Exchange Is Nothing Then _Command_StandardParts_Exchange =
                    New RelayCommand(AddressOf OnExchangeExecuted, AddressOf CanExchange)

                Return _Command_StandardParts_Exchange
            End Get
        End Property


        Private Sub OnExchangeExecuted(p As Object)

            Try
                Dim msg = String.Empty

                Dim IsNormteilMissing_View = CreateIsNormteilMissingView()


                Dim VM_AssignExistingStandardPart As ViewModel_AssignExistingStandardPart = New ViewModel_AssignExistingStandardPart(VM_VorhandeneNormteile)
                ' Single selection is forced while the exchange dialog is open and set back to
                ' Extended once it closes.
                VM_VorhandeneNormteile.SelectionMode = SelectionMode.Single

                Dim result = s_windowService.ShowDialogWithResult(Function() New Window_ExchangeNew(VM_AssignExistingStandardPart), Nothing)

                VM_VorhandeneNormteile.SelectionMode = SelectionMode.Extended

                If result = True Then
                    Dim VM_WarningsAndErrors = CSVFeaturesPresenter.VM_ErrorWarningMessages
                    ' The dialog reports its choice through the existing list's SelectedItem.
                    ' Confirming with no selection throws here, and ShowError displays it.
                    Dim VM_VorhandenesNormteil As ViewModel_StandardPart = VM_VorhandeneNormteile.SelectedItem
                    ArgumentNullException.ThrowIfNull(VM_VorhandenesNormteil, "SelectedNormteilForExcangeView")

                    Dim FeatAndOpsToVerify_View As ListCollectionView = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation

                    ' Using blocks dispose in reverse order. Live shaping is restored before the
                    ' expanded status, including when an exception leaves the block.
                    Using New ExpandedStatusScope(CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder)
                        Using New LiveShapingScope(FeatAndOpsToVerify_View)

                            GetFeatAndOpsAssignedToStandardPart(VM_VorhandenesNormteil.ID, False)

                            ' Every selected needed part is mapped onto the one existing part
                            ' picked in the dialog.
                            For Each VM_BenötigtesNormteil As ViewModel_StandardPart In VM_BenötigteNormteile.SelectedItems
                                ' Replace Benötigte Normteile durch entsprechende vorhandene Normteile
                                StandardPartMapper.Map_Benötigtes_With_Vorhandenem_StandardPart(VM_BenötigtesNormteil, VM_VorhandenesNormteil)
                                VM_BenötigtesNormteil.IsReadyForMeasurement = True

                                ' Needed parts whose FuerCSVFeature matches no feature are mapped
                                ' but leave no feature updated.
                                Dim VM_CSVFeature = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_CSVFeature_ById(VM_BenötigtesNormteil.FuerCSVFeature)
                                If VM_CSVFeature IsNot Nothing Then
                                    VM_CSVFeature.VM_FeatOrOPR.IsNormteilMissing = False
                                    VM_CSVFeature.Update_ReferencedInFeatAndOPRList()
                                    VM_CSVFeature.CSVFeature.Normteil = DirectCast(VM_VorhandenesNormteil.Normteil.Clone, Normteil)
                                    VM_CSVFeature.CSVFeature.SetTELRILIN_STANDARDPART(VM_CSVFeature.CSVFeature.Normteil.ID)
                                    ' Unlike the create path, this view model wraps the same
                                    ' Normteil instance that was just assigned to
                                    ' CSVFeature.Normteil.
                                    VM_CSVFeature.VM_StandardPart = New ViewModel_StandardPart(VM_CSVFeature.CSVFeature.Normteil, Nothing, VM_CSVFeatures) With {
                                        .IsSelected = True
                                    }
                                    VM_CSVFeature.UpdateRelatedLists()
                                End If
                            Next
                            VM_WarningsAndErrors.LCV.Refresh()

                            ' Update tabellarische Ansicht
                            StandardPartsVerifier.UpdateIsNormteilMissingView(IsNormteilMissing_View)

                            VM_BenötigteNormteile.Refresh_OrderedLists()
                            Verify_AllStandardParts()
                            FeatAndOpsToVerify_View.Refresh()
                        End Using
                    End Using

                End If

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Ist ein vorhandenes Normteil oder Kandidat für einen Austausch?
        ''' </summary>
        ''' <param name="p"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CanExchange(p As Object) As Boolean

            Dim VM_Normteile = VM_BenötigteNormteile.SelectedItems
            Dim ListeVon = (From element In VM_Normteile Where element.Typ = ENUM_NORMTEIL.UNBEKANNT).ToList

            If VM_Normteile.Count = 0 Then Return False ' Gibt es ein Normteil in der Liste?

            'Ist das zu messende Feature schon im PC-DMIS Part-Program?
            If VM_BenötigteNormteile.SelectedItem IsNot Nothing AndAlso VM_BenötigteNormteile.SelectedItem.FeatAndOprView IsNot Nothing AndAlso VM_BenötigteNormteile.SelectedItem.FeatAndOprView.IsAlreadyPresentInPP Then Return False

            Return True ' Austauschen

        End Function

        ''' <summary>
        ''' Command Normteile löschen
        ''' </summary>
        ''' <remarks></remarks>

        Private _Command_StandardParts_Delete As RelayCommand
        Public ReadOnly Property Command_StandardParts_Delete() As RelayCommand
            Get
                If _Command_StandardParts_Delete Is Nothing Then _Command_StandardParts_Delete =
                    New RelayCommand(AddressOf OnDeleteExecuted, AddressOf CanDelete)

                Return _Command_StandardParts_Delete
            End Get
        End Property


        Private Sub OnDeleteExecuted(p As Object)
            Try
                Dim LocVM_StandardParts As ViewModel_StandardParts = CType(CType(CollectionViewSource.GetDefaultView(CType(VM_VorhandeneNormteile.StandardParts_Grouped, ListCollectionView)), ListCollectionView).SourceCollection, ViewModel_StandardParts)
                ' The selection is copied first, so removing items below cannot change the
                ' sequence being iterated.
                Dim LocSelectedNormTeile As New List(Of ViewModel_StandardPart)(VM_VorhandeneNormteile.SelectedItems.Cast(Of ViewModel_StandardPart))

                ' Diese Loop geht durch die Liste und löscht nur "Seleted items"
                Dim FeatAndOpsToVerify_View As ListCollectionView = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                Using New ExpandedStatusScope(CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder)
                    Using New LiveShapingScope(FeatAndOpsToVerify_View)

                        For Each VM_StandardPart In LocSelectedNormTeile

                            ' Features, die an dem zu löschenden Standardpart hängen und noch nicht im Part-Program sind
                            Dim VM_FeaturesAndOpsToReset As List(Of ViewModel_FeatureAndOperation) = GetFeatAndOpsAssignedToStandardPart(VM_StandardPart.ID, True)

                            ' The part is removed from both the model list and the view-model list
                            ' so the two stay aligned.
                            VM_CSVFeatures.CSVFeatures.VorhandeneNormteile.Remove(VM_StandardPart.Normteil)

                            LocVM_StandardParts.Remove(VM_StandardPart)

                            For Each featAndOp In VM_FeaturesAndOpsToReset
                                featAndOp.IsNormteilMissing = True
                                featAndOp.VM_CSVFeature.VM_StandardPart = Nothing
                                featAndOp.VM_CSVFeature.IsNormteilMissing = True
                            Next
                        Next

                        ' Remapping runs once, after all removals. It must precede the refresh,
                        ' verify and default save below.
                        Map_BenötigteStandartPartsList_With_VorhandeneStandartPartsList()   ' hier ändert sich die Sortierung
                        VM_VorhandeneNormteile.Refresh_OrderedLists()  ' Normteileliste
                        VM_BenötigteNormteile.Refresh_OrderedLists()  ' Feature View
                        Verify_AllStandardParts()
                        Command_StandardParts_SaveAsDefault.Execute(Nothing)
                    End Using
                End Using

            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Prüft, ob Normteile zum Löschen selektiert sind
        ''' </summary>
        ''' <param name="p"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CanDelete(p As Object) As Boolean
            ' Delete ist enabled, wenn mindestens ein Item in VM_VorhandeneNormteile selektiert ist
            Return VM_VorhandeneNormteile IsNot Nothing AndAlso VM_VorhandeneNormteile.SelectedItems IsNot Nothing AndAlso VM_VorhandeneNormteile.SelectedItems.Count > 0
        End Function

        ''' <summary>
        ''' Normteil Edit
        ''' </summary>
        ''' <remarks></remarks>
        Private _Command_StandardParts_Edit As RelayCommand
        Public ReadOnly Property Command_StandardParts_Edit() As RelayCommand
            Get
                If _Command_StandardParts_Edit Is Nothing Then _Command_StandardParts_Edit =
                    New RelayCommand(AddressOf OnEditExecuted, AddressOf CanEdit)

                Return _Command_StandardParts_Edit
            End Get
        End Property


        Private Sub OnEditExecuted(p As Object)
            'Hier wird der Dialog "Window_AddEditAssignNormteil" aufgemacht
            Try
                ' CanEdit guarantees exactly one selected item here.
                Dim VM_NormteilToEdit As ViewModel_StandardPart = VM_VorhandeneNormteile.SelectedItems(0)

                VM_VorhandeneNormteile.IndexOf(VM_NormteilToEdit)

                ' CType between two enumerations converts by numeric value. ENUM_NORMTEIL and
                ' ENUM_NORMTEIL_TO_ADD must keep matching numbers for the dialog to open on the
                ' right type.
                VM_NormteilToEdit.TypToAdd = CType(VM_NormteilToEdit.Typ, ENUM_NORMTEIL_TO_ADD)
                VM_NormteilToEdit.AddEditMode = ViewModel_StandardPart.ENUM_NORMTEIL_ADD_EDIT_MODE.EDIT_EXISTING

                Dim result = s_windowService.ShowDialogWithResult(Function() New Window_AddEditAssignNormteil(VM_NormteilToEdit, VM_VorhandeneNormteile, VM_CSVFeatures), Nothing)
                If result = True Then
                    '  List mit Normteilen neu ordnen und gruppieren
                    VM_VorhandeneNormteile.Refresh_OrderedLists()
                End If

            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Es wird ein einzelnes Element selektiert, wenn veränderbar
        ''' </summary>
        ''' <param name="p"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CanEdit(p As Object) As Boolean
            ' Edit is enabled only if exactly one item is selected in VM_VorhandeneNormteile
            Return VM_VorhandeneNormteile IsNot Nothing AndAlso VM_VorhandeneNormteile.SelectedItems IsNot Nothing AndAlso VM_VorhandeneNormteile.SelectedItems.Count = 1
        End Function

        ''' <summary>
        ''' Command: alle benötigten Normteile verifizieren
        ''' </summary>
        ''' <remarks></remarks>
        Private _Command_StandardParts_VerifyAll As RelayCommand
        Public ReadOnly Property Command_StandardParts_VerifyAll() As RelayCommand
            Get
                If _Command_StandardParts_VerifyAll Is Nothing Then _Command_StandardParts_VerifyAll =
                    New RelayCommand(AddressOf OnVerifyAllExecuted, Function(p) True)

                Return _Command_StandardParts_VerifyAll
            End Get
        End Property


        Private Sub OnVerifyAllExecuted(p As Object)
            Try
                Verify_AllStandardParts()
            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub


        ''' <summary>
        ''' Command testen, ob in der Liste VM_BenötigtenNormteile ausgewählte StandardParts enthalten sind
        ''' </summary>
        ''' <remarks></remarks>
        Private _Command_StandardParts_VerifySelected As RelayCommand
        Public ReadOnly Property Command_StandardParts_VerifySelected() As RelayCommand
            Get
                If _Command_StandardParts_VerifySelected Is Nothing Then _Command_StandardParts_VerifySelected =
                    New RelayCommand(AddressOf OnVerifySelectedExecuted, Function(p) True)

                Return _Command_StandardParts_VerifySelected
            End Get
        End Property


        Private Sub OnVerifySelectedExecuted(p As Object)
            Try
                ' False limits the check to features marked for writing. No
                ' features-and-operations view is passed.
                Dim normteile = BuildBenoetigteNormteile(False)
                StandardPartsVerifier.Verify(VM_CSVFeatures, Nothing, VM_VorhandeneNormteile, VM_BenötigteNormteile, normteile, AddressOf Map_BenötigteStandartPartsList_With_VorhandeneStandartPartsList)
            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub


        ''' <summary>
        ''' Command Layoutdokument schließen
        ''' </summary>
        ''' <remarks></remarks>
        Private _Command_CloseDocument As RelayCommand
        Public ReadOnly Property Command_CloseDocument() As RelayCommand
            Get
                If _Command_CloseDocument Is Nothing Then _Command_CloseDocument =
                    New RelayCommand(AddressOf OnCloseDocumentExecuted, Function(p) True)

                Return _Command_CloseDocument
            End Get
        End Property


        Private Sub OnCloseDocumentExecuted(p As Object)
            Dim msg = MessageHeader()
            Try

                ' WorkspacePresenter is Nothing for instances built with the parameterless
                ' constructor.
                WorkspacePresenter._files.Remove(Me)
                Trace.WriteLine(msg)

            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub
#End Region

#Region "SelectionChanged Command"
        Private ReadOnly _SelectionChangedCommand As New RelayCommand(Of SelectionChangedEventArgs)(AddressOf OnSelectionChangedCommand)

        Public ReadOnly Property SelectionChangedCommand As RelayCommand(Of SelectionChangedEventArgs)
            Get
                Return _SelectionChangedCommand
            End Get
        End Property

        Private Sub OnSelectionChangedCommand(e As SelectionChangedEventArgs)
            ' Das ist eine View notwendigkeit, um die selektierten Items von BenötigtenNormteile zu melden

            Dim LocSelectedItems = (From element In VM_BenötigteNormteile Where element.IsSelected).ToList

            VM_BenötigteNormteile.SelectedItems.Clear()

            For Each item In LocSelectedItems
                VM_BenötigteNormteile.SelectedItems.Add(item)
            Next
        End Sub
#End Region


#Region "help functions"
        ''' <summary>
        ''' Verifiziert, ob alle benötigten Normteile vorhanden sind
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Verify_AllStandardParts()
            Try
                Dim normteile = BuildBenoetigteNormteile(True)
                ' The mapping routine is passed as a callback for the verifier to call.
                StandardPartsVerifier.Verify(VM_CSVFeatures, VM_FeaturesAndOperations, VM_VorhandeneNormteile, VM_BenötigteNormteile, normteile, AddressOf Map_BenötigteStandartPartsList_With_VorhandeneStandartPartsList)
            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub


        ''' <summary>
        ''' Update all View, Collections und objects, from "ViewModel_CSVFeatures"
        ''' </summary>
        ''' <param name="VM_CSVFeatures"></param>
        ''' <remarks></remarks>
        Public Function Update_ViewModel(VM_CSVFeatures As ViewModel_CSVFeatures) As Boolean
            Try
                ' The backing fields are assigned directly, bypassing SetProperty; PropertyChanged
                ' for VM_VorhandeneNormteile and VM_BenötigteNormteile is raised once both lists
                ' are built, so an open standard-parts pane shows the new lists.
                Me.CSVFeaturesPresenter = VM_CSVFeatures

                ' lädt die vorhandenen Normteile aus der Standardpart-Datei
                Me._VM_VorhandeneNormteile = LoadVorhandeneNormteileFromStandartPartFile()

                ' lädt die Liste von Normteilen neu:
                Me._VM_BenötigteNormteile = New ViewModel_StandardParts(BuildBenoetigteNormteile(True), VM_CSVFeatures)

                ' mappt die Eigenschaften gleicher Element von AllenBenötigtenNormteilen zu allenVorhandenenNormteilen
                Map_BenötigteStandartPartsList_With_VorhandeneStandartPartsList()
                Me._VM_VorhandeneNormteile.Refresh_OrderedLists()
                Me._VM_BenötigteNormteile.Refresh_OrderedLists()
                OnPropertyChanged(NameOf(VM_VorhandeneNormteile))
                OnPropertyChanged(NameOf(VM_BenötigteNormteile))

                ' verifiziert, ob alle benötigten Normteile vorhanden sind
                Verify_AllStandardParts() ' hier nach Init wichtig

                ' The grouped view is refreshed only after verification, so groups reflect the
                ' verified flags.
                VM_BenötigteNormteile.StandardParts_Grouped.Refresh()

                Return True
            Catch ex As Exception
                ShowError(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Lädt die vorhandenen Normteile
        ''' Diese Funktion ersetzt die Funktion Update_AllStandardParts
        ''' Diese Liste ist noch roh und muß verifiziert werden.
        ''' Verifizieren heißt, dass die Liste auf Roboter messbare Messelemente erweitert wird und dass die Vorhandenen Normteile mit
        ''' den benötigten Normteilen verknüpft werden
        ''' </summary>
        ''' <remarks></remarks>
        Public Function LoadVorhandeneNormteileFromStandartPartFile() As ViewModel_StandardParts
            Dim VM_Normteile As New ViewModel_StandardParts

            Try
                ' the correct file is resolved in ResolveStandardPartFileForReading:
                Dim result = ResolveStandardPartFileForReading()
                ' When no file resolves, an empty list is returned and the model list and settings
                ' are left unchanged.
                If result Is Nothing Then Return VM_Normteile

                Dim VM_SettingsTELRILIN = CSVFeaturesPresenter.VM_CSVSettingsTELRILIN

                ' The model list is cleared before loading. If Load throws, it stays empty and an
                ' empty view-model list is returned.
                VM_CSVFeatures.CSVFeatures.VorhandeneNormteile.Clear()

                VM_CSVFeatures.CSVFeatures.VorhandeneNormteile = _repository.Load(result)
                VM_Normteile = New ViewModel_StandardParts(VM_CSVFeatures.CSVFeatures.VorhandeneNormteile, VM_CSVFeatures)
                VM_CSVFeatures.VM_CSVSettingsTELRILIN.VM_FileInfo_StandardPartFile = result
                ' A successful load is stored as the last user-selected file and written to the
                ' settings file at once.
                VM_SettingsTELRILIN.SettingsPresenter.CSVSettings.LastUserSelectedStandardpartFile = result.FullName
                _settingsRepository.Save(VM_SettingsTELRILIN.SettingsPresenter.FISettings, VM_SettingsTELRILIN.SettingsPresenter.CSVSettings)
            Catch ex As Exception
                ShowError(ex)
            End Try
            Return VM_Normteile


        End Function

        ''' <summary>
        ''' Mappt jedes benötigte Normteil auf das vorhandene Normteil mit gleicher ID
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Map_BenötigteStandartPartsList_With_VorhandeneStandartPartsList()
            Try
                For Each VM_Benötigt As ViewModel_StandardPart In VM_BenötigteNormteile
                    Dim vm = VM_VorhandeneNormteile.FindByID(VM_Benötigt.ID)
                    ' Needed parts with no existing part of the same ID keep their current state.
                    If vm IsNot Nothing Then StandardPartMapper.Map_Benötigtes_With_Vorhandenem_StandardPart(VM_Benötigt, vm)
                Next
            Catch ex As Exception
                ShowError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Erzeugt einen Unbekannten Messtaster nach einem Benötigten
        ''' Nur die Id wird als Property im Normteil erzeugt
        ''' </summary>
        ''' <param name="VM_Benötigt"></param>
        ''' <returns>VMNormteil</returns>
        ''' <remarks></remarks>
        Private Function CreateUnbekanntStandardPart(VM_Benötigt As ViewModel_StandardPart) As ViewModel_StandardPart
            Dim Normteil As New Normteil
            Return New ViewModel_StandardPart(Normteil, Nothing, VM_CSVFeatures) With {
                .ID = VM_Benötigt.ID,
                .Typ = IIf(VM_Benötigt.Typ = ENUM_NORMTEIL.MST_PARAMETER, VM_Benötigt.Typ, NORMTEILTYP.UNBEKANNT)
            }
        End Function

        ''' <summary>
        ''' Bildet die Benötigte Normteileliste. Stammt aus XMST_3-Datei und es ist die Liste, die sich immer ändert
        ''' </summary>
        ''' <remarks></remarks>
        ''' <param name="IsLookingForAllFeatures">working on Product Make ON/ Off or IsMarkForIt</param>
        Private Function BuildBenoetigteNormteile(Optional IsLookingForAllFeatures As Boolean = False) As Normteile
            ' When IsLookingForAllFeatures is False, only features with IsMarkedForWriteIt are
            ' considered. If an exception occurs, the entries collected so far are returned.
            Dim BenoetigteNormteile As New Normteile

            Try
                Const mstPrmName As String = "TELRILIN_STANDARDPART"

                For Each z As ClsCSVFeature In VM_CSVFeatures.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.OfType(Of ClsCSVFeature)()
                    If IsLookingForAllFeatures OrElse z.IsMarkedForWriteIt Then
                        ' The ElseIf runs when the feature has no Normteil or its Normteil already
                        ' exists in the list. In both cases its MST parameter pairs are scanned
                        ' instead.
                        If z.Normteil IsNot Nothing AndAlso VM_VorhandeneNormteile.FindByID(z.Normteil.ID) Is Nothing Then
                            ' Die Verbindung:
                            ' der Key vom Normteil ist nichts aus CSV datei, deswegen ist hier die ID eingeführt.
                            If z.IsMeasureableFromMSTParameters Then z.Normteil.Typ = NORMTEILTYP.MST_PARAMETER
                            z.Normteil.FuerCSVFeature = z.CSVFeatureName
                            BenoetigteNormteile.Add(z.Normteil)
                        ElseIf z.MST IsNot Nothing AndAlso z.MST.ParamPairs IsNot Nothing Then
                            For Each element As oParamPair In z.MST.ParamPairs
                                ' Option Compare Text makes this = comparison case-insensitive, so
                                ' any casing of TELRILIN_STANDARDPART matches. The String.Equals
                                ' calls in this file stay ordinal and case-sensitive.
                                If element.ParamName = mstPrmName Then
                                    ' Die Verbindung: ist notwendig, um das Verbindungselement "FuerCSVFeature" zu bilden.
                                    Dim Normteil As New Normteil With {
                                        .FuerCSVFeature = z.CSVFeatureName,
                                        .ID = element.ParamValue
                                    }
                                    ' Each matching parameter pair adds one entry, and duplicate
                                    ' IDs are not merged. FuerCSVFeature is the link later used by
                                    ' Find_VM_CSVFeature_ById and GetFeatAndOpsForCsvFeatureId.
                                    BenoetigteNormteile.Add(Normteil)
                                End If
                            Next element
                        End If
                    End If
                Next

            Catch ex As Exception
                ShowError(ex)
            End Try
            Return BenoetigteNormteile
        End Function


#End Region

#Region "IAvalonAnchorable"
        ''' <summary>
        ''' Required to extend the generic AvalonAnchorable interface ...
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Public Property ContentId As String Implements IAvalonAnchorable.ContentId

        ''' <summary>
        ''' The pack URI names the CSVToPCDConverter assembly. The image must be a resource there,
        ''' or the first IconSource read throws.
        ''' </summary>
        Private Const IconSourceUri As String = "pack://application:,,,/CSVToPCDConverter;component/Images/StandardPart.jpg"

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _IconSource As ImageSource

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _IsSelected As Boolean

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _IsActive As Boolean

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _Title As String

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _CanClose As Boolean = True

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _IsVisible As Boolean = False

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _CanHide As Boolean = True

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _AutoHideMinWidth As Double = 100

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _AutoHideMinHeight As Double = 100

        Public Property IconSource As ImageSource Implements IAvalonAnchorable.IconSource
            Get
                ' The icon is loaded lazily on first read and then cached.
                If _IconSource Is Nothing Then _IconSource = New BitmapImage(New Uri(IconSourceUri))
                Return _IconSource
            End Get
            Set(value As ImageSource)
                SetProperty(_IconSource, value)
            End Set
        End Property

        Public Property IsSelected As Boolean Implements IAvalonAnchorable.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                SetProperty(_IsSelected, value)
            End Set
        End Property

        Public Property IsActive As Boolean Implements IAvalonAnchorable.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                SetProperty(_IsActive, value)
            End Set
        End Property

        Public Property Title As String Implements IAvalonAnchorable.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                SetProperty(_Title, value)
            End Set
        End Property

        Public Property CanClose As Boolean Implements IAvalonAnchorable.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                SetProperty(_CanClose, value)
            End Set
        End Property

        Public Property IsVisible As Boolean Implements IAvalonAnchorable.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                SetProperty(_IsVisible, value)
            End Set
        End Property

        Public Property CanHide As Boolean Implements IAvalonAnchorable.CanHide
            Get
                Return _CanHide
            End Get
            Set(value As Boolean)
                SetProperty(_CanHide, value)
            End Set
        End Property

        Public Property AutoHideMinWidth As Double Implements IAvalonAnchorable.AutoHideMinWidth
            Get
                Return _AutoHideMinWidth
            End Get
            Set(value As Double)
                SetProperty(_AutoHideMinWidth, value)
            End Set
        End Property

        Public Property AutoHideMinHeight As Double Implements IAvalonAnchorable.AutoHideMinHeight
            Get
                Return _AutoHideMinHeight
            End Get
            Set(value As Double)
                SetProperty(_AutoHideMinHeight, value)
            End Set
        End Property

#End Region


    End Class

End Namespace
