Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Data

Imports Common.Presentation.ViewModel
Imports Common.BasisKlassen.RelayCommand
Imports Common.CommonEnumerations
Imports Common.QuavoRio
Imports Common.MTObservableCollection
Imports Common.PCDConnect.ViewModel
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.SerializableCommentClasses

Imports CSVConverter.Viewmodel

Imports RecentFileListLib_NS.Common
Namespace ViewModel

Partial Public Class ViewModel_CSVFeatures
	Inherits ViewModelBaseCommon
	Implements IDisposable
	Implements INotifyPropertyChanged

#Region "Field"

#Region "Lists for ComboBox ItemSources"

	''' <summary>
	''' Backing field for EnumCarsideValues. It stays Nothing until the first read.
	''' </summary>
	Private _enumCarsideValues As ObservableCollection(Of ENUM_CARSIDE)
	''' <summary>
	''' Item source for the car-side combo box. It holds every value of ENUM_CARSIDE.
	''' </summary>
	Public Property EnumCarsideValues As ObservableCollection(Of ENUM_CARSIDE)
		Get
			' The list is built lazily on the first read. Building it does not raise
			' PropertyChanged, because the binding that triggered the read already receives the
			' value.
			If _enumCarsideValues Is Nothing Then
				' Enum.GetValues returns the values sorted by their underlying numbers, not in
				' declaration order. For an enum declared as A = 2, B = 1, the combo box lists B,
				' then A. Each instance builds its own copy on first read, so adding or removing
				' items here changes only this view model's lists.
				_enumCarsideValues = New ObservableCollection(Of ENUM_CARSIDE)(System.Enum.GetValues(GetType(ENUM_CARSIDE)).Cast(Of ENUM_CARSIDE)())
			End If
			Return _enumCarsideValues
		End Get
		Set(value As ObservableCollection(Of ENUM_CARSIDE))
			' There is no equality check, so PropertyChanged is raised even when the same
			' collection is assigned again. Assigning Nothing makes the next read rebuild the full
			' enum list, so a binding never sees Nothing.
			_enumCarsideValues = value
			' This string must stay equal to the property name. A rename that misses it leaves
			' bound combo boxes on the old collection.
			OnPropertyChanged("EnumCarsideValues")
		End Set
	End Property

	Private _enumFilterTELRILINValues As ObservableCollection(Of ENUM_FILTER_TELRILIN)
	''' <summary>
	''' Same lazy pattern as EnumCarsideValues: the values are ordered by their underlying numbers,
	''' and assigning Nothing rebuilds the list on the next read.
	''' </summary>
	Public Property EnumFilterTELRILINValues As ObservableCollection(Of ENUM_FILTER_TELRILIN)
		Get
			If _enumFilterTELRILINValues Is Nothing Then
				_enumFilterTELRILINValues = New ObservableCollection(Of ENUM_FILTER_TELRILIN)(System.Enum.GetValues(GetType(ENUM_FILTER_TELRILIN)).Cast(Of ENUM_FILTER_TELRILIN)())
			End If
			Return _enumFilterTELRILINValues
		End Get
		Set(value As ObservableCollection(Of ENUM_FILTER_TELRILIN))
			_enumFilterTELRILINValues = value
			' Must match the property name EnumFilterTELRILINValues exactly.
			OnPropertyChanged("EnumFilterTELRILINValues")
		End Set
	End Property

	Private _enumFilterLanromexValues As ObservableCollection(Of ENUM_FILTER_LANROMEX)
	''' <summary>
	''' Same lazy pattern as EnumCarsideValues, built from ENUM_FILTER_LANROMEX.
	''' </summary>
	Public Property EnumFilterLanromexValues As ObservableCollection(Of ENUM_FILTER_LANROMEX)
		Get
			If _enumFilterLanromexValues Is Nothing Then
				_enumFilterLanromexValues = New ObservableCollection(Of ENUM_FILTER_LANROMEX)(System.Enum.GetValues(GetType(ENUM_FILTER_LANROMEX)).Cast(Of ENUM_FILTER_LANROMEX)())
			End If
			Return _enumFilterLanromexValues
		End Get
		Set(value As ObservableCollection(Of ENUM_FILTER_LANROMEX))
			_enumFilterLanromexValues = value
			' Must match the property name EnumFilterLanromexValues exactly.
			OnPropertyChanged("EnumFilterLanromexValues")
		End Set
	End Property

	Private _enumFilterEvlelixValues As ObservableCollection(Of ENUM_FILTER_EVLELIX)
	''' <summary>
	''' Same lazy pattern as EnumCarsideValues, built from ENUM_FILTER_EVLELIX.
	''' </summary>
	Public Property EnumFilterEvlelixValues As ObservableCollection(Of ENUM_FILTER_EVLELIX)
		Get
			If _enumFilterEvlelixValues Is Nothing Then
				_enumFilterEvlelixValues = New ObservableCollection(Of ENUM_FILTER_EVLELIX)(System.Enum.GetValues(GetType(ENUM_FILTER_EVLELIX)).Cast(Of ENUM_FILTER_EVLELIX)())
			End If
			Return _enumFilterEvlelixValues
		End Get
		Set(value As ObservableCollection(Of ENUM_FILTER_EVLELIX))
			_enumFilterEvlelixValues = value
			' Must match the property name EnumFilterEvlelixValues exactly.
			OnPropertyChanged("EnumFilterEvlelixValues")
		End Set
	End Property

	Private _enumFilterGMValues As ObservableCollection(Of ENUM_FILTER_GM)
	''' <summary>
	''' Same lazy pattern as EnumCarsideValues, built from ENUM_FILTER_GM.
	''' </summary>
	Public Property EnumFilterGMValues As ObservableCollection(Of ENUM_FILTER_GM)
		Get
			If _enumFilterGMValues Is Nothing Then
				_enumFilterGMValues = New ObservableCollection(Of ENUM_FILTER_GM)(System.Enum.GetValues(GetType(ENUM_FILTER_GM)).Cast(Of ENUM_FILTER_GM)())
			End If
			Return _enumFilterGMValues
		End Get
		Set(value As ObservableCollection(Of ENUM_FILTER_GM))
			_enumFilterGMValues = value
			' Must match the property name EnumFilterGMValues exactly.
			OnPropertyChanged("EnumFilterGMValues")
		End Set
	End Property

	Private _enumLevelFilterLanromexValues As ObservableCollection(Of ENUM_LEVEL_FILTER_LANROMEX)
	''' <summary>
	''' Same lazy pattern as EnumCarsideValues, built from ENUM_LEVEL_FILTER_LANROMEX. This list is
	''' separate from EnumFilterLanromexValues and uses its own enum.
	''' </summary>
	Public Property EnumLevelFilterLanromexValues As ObservableCollection(Of ENUM_LEVEL_FILTER_LANROMEX)
		Get
			If _enumLevelFilterLanromexValues Is Nothing Then
				_enumLevelFilterLanromexValues = New ObservableCollection(Of ENUM_LEVEL_FILTER_LANROMEX)(System.Enum.GetValues(GetType(ENUM_LEVEL_FILTER_LANROMEX)).Cast(Of ENUM_LEVEL_FILTER_LANROMEX)())
			End If
			Return _enumLevelFilterLanromexValues
		End Get
		Set(value As ObservableCollection(Of ENUM_LEVEL_FILTER_LANROMEX))
			_enumLevelFilterLanromexValues = value
			' Must match the property name EnumLevelFilterLanromexValues exactly.
			OnPropertyChanged("EnumLevelFilterLanromexValues")
		End Set
	End Property

	Private _enumFilterBMWValues As ObservableCollection(Of ENUM_FILTER_BMW)
	''' <summary>
	''' Same lazy pattern as EnumCarsideValues, built from ENUM_FILTER_BMW.
	''' </summary>
	Public Property EnumFilterBMWValues As ObservableCollection(Of ENUM_FILTER_BMW)
		Get
			If _enumFilterBMWValues Is Nothing Then
				_enumFilterBMWValues = New ObservableCollection(Of ENUM_FILTER_BMW)(System.Enum.GetValues(GetType(ENUM_FILTER_BMW)).Cast(Of ENUM_FILTER_BMW)())
			End If
			Return _enumFilterBMWValues
		End Get
		Set(value As ObservableCollection(Of ENUM_FILTER_BMW))
			_enumFilterBMWValues = value
			' Must match the property name EnumFilterBMWValues exactly.
			OnPropertyChanged("EnumFilterBMWValues")
		End Set
	End Property

	Private _enumFilterNorralorValues As ObservableCollection(Of ENUM_FILTER_NORRALOR)
	''' <summary>
	''' Same lazy pattern as EnumCarsideValues, built from ENUM_FILTER_NORRALOR.
	''' </summary>
	Public Property EnumFilterNorralorValues As ObservableCollection(Of ENUM_FILTER_NORRALOR)
		Get
			If _enumFilterNorralorValues Is Nothing Then
				_enumFilterNorralorValues = New ObservableCollection(Of ENUM_FILTER_NORRALOR)(System.Enum.GetValues(GetType(ENUM_FILTER_NORRALOR)).Cast(Of ENUM_FILTER_NORRALOR)())
			End If
			Return _enumFilterNorralorValues
		End Get
		Set(value As ObservableCollection(Of ENUM_FILTER_NORRALOR))
			_enumFilterNorralorValues = value
			' Must match the property name EnumFilterNorralorValues exactly.
			OnPropertyChanged("EnumFilterNorralorValues")
		End Set
	End Property

	Private _enumFilterGenericValues As ObservableCollection(Of ENUM_FILTER_GENERIC)
	''' <summary>
	''' Same lazy pattern as EnumCarsideValues, built from ENUM_FILTER_GENERIC.
	''' </summary>
	Public Property EnumFilterGenericValues As ObservableCollection(Of ENUM_FILTER_GENERIC)
		Get
			If _enumFilterGenericValues Is Nothing Then
				_enumFilterGenericValues = New ObservableCollection(Of ENUM_FILTER_GENERIC)(System.Enum.GetValues(GetType(ENUM_FILTER_GENERIC)).Cast(Of ENUM_FILTER_GENERIC)())
			End If
			Return _enumFilterGenericValues
		End Get
		Set(value As ObservableCollection(Of ENUM_FILTER_GENERIC))
			_enumFilterGenericValues = value
			' Must match the property name EnumFilterGenericValues exactly.
			OnPropertyChanged("EnumFilterGenericValues")
		End Set
	End Property

	''' <summary>
	''' Protected, so derived view models can assign this command. The command argument is the menu
	''' click of the CSV recent-file list.
	''' </summary>
	Protected _Command_RecentFileListCSVClick As AsyncRelayCommand(Of RecentFileList.MenuClickEventArgs)
	Private _Command_ImportCSV As AsyncRelayCommand
	''' <summary>
	''' The full namespace path fixes this field to the Common.BasisKlassen.RelayCommand type,
	''' whatever other imports bring in.
	''' </summary>
	Private _Command_ImportRecent As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
	Private cmdIppFormattedCSVFileContentComment As PCDLRN.Command
	Private _Command_ImportFromIppCSVComment As AsyncRelayCommand
	Private _Command_CompareTwoCSVFiles As AsyncRelayCommand
	Private _Command_CompareFeatures As AsyncRelayCommand
	Private _Command_AddLeftCSVFeatures As AsyncRelayCommand
	Private _Command_ImportINS As Common.BasisKlassen.RelayCommand.RelayCommand
	Private _Command_ShowVerifyPane As Common.BasisKlassen.RelayCommand.RelayCommand
	Private _Command_ShowStatusFeaturesPane As Common.BasisKlassen.RelayCommand.RelayCommand
	Private _Command_VerifyMessprogramm As AsyncRelayCommand
	Private _Command_WriteFileToComment As Common.BasisKlassen.RelayCommand.RelayCommand
	Private _Command_CompareDebug As RelayCommand
	Private _Command_ZeigeEigenschaftenPCDApplication As RelayCommand
	Private _Command_AnalisiereMessprogramm As AsyncRelayCommand
	Private _Command_EinlesenMessprogrammNeu As RelayCommand(Of Boolean)
	Private _Command_ZeigePerformancePane As RelayCommand
	Private _Command_AnzeigenDerAngehängtenMessprogramme As RelayCommand
	Private SelectedPOPointsList As List(Of ViewModel_FeatureAndOperation)
	Private _Command_ComputeAutoMoveLine As RelayCommand
	Private _Command_CreateSortedListViews As RelayCommand
	Private _Command_AutoInsertMoves As RelayCommand
	Private _Command_ShowAllVWMPsFromPP As AsyncRelayCommand
	Private _Command_ImportRecentCSVDateiNeu As Common.BasisKlassen.RelayCommand.RelayCommand
	Private _Command_CADInfo As RelayCommand
	Private _Command_ReadFromCommand As RelayCommand
	Private _Command_WriteToCommentCommand As RelayCommand
	Private _Command_MappingOfInspectionPlanFeaturesToPCDCommands As RelayCommand
	Private _Command_ToIppDMS As RelayCommand
	Private _Command_ImportIppDMSProductStructure As RelayCommand
	Private _Command_ShowAlignmentInformation As RelayCommand
	Private _IsImportImbeddedPossible As Boolean
	Private _Command_ImportImbedded As AsyncRelayCommand
	Private _Command_WriteImbeddedInspectionFiles As RelayCommand
	Private _Command_ImportImbeddedCSVFeaturesOnly As RelayCommand
	Private _Command_ImportIppDms As RelayCommand
	Private _Command_CreatePresenters As AsyncRelayCommand
	Private _Command_UpdateListCollectionView As RelayCommand
	Private _Command_ImportIppDmsCSVFeaturesOnly As RelayCommand
	Private _Command_ImportRecentIppDMS As RelayCommand
	Private _Command_ImportRecentIppDMSCSVFeaturesOnly As RelayCommand
	Private _IsImportBMWIppCSVFromCommentPossible As Boolean
	Private _Command_CreateFeatureAndOprView As RelayCommand
	Private _Command_ShowFeatureAndOprView As RelayCommand
	Private _Command_ImportFUM As RelayCommand
	Private _Command_CM_VerifyMarked As AsyncRelayCommand
	Private _Command_CM_SaveStatus As AsyncRelayCommand
	Private _Command_SaveLayoutToString As RelayCommand
	Private _Command_ExportToIP As RelayCommand
	Private _Command_ExportMarkedToIP As RelayCommand
	Private _Command_ExportToCoreView As RelayCommand
	Private _Command_ExportMarkedToCoreView As RelayCommand
	Private _Command_ExpandGroups As AsyncRelayCommand
	Private _Command_CollapsGroups As AsyncRelayCommand
	Private _Command_CreateGroups As AsyncRelayCommand
	Private _Command_DeleteGroups As AsyncRelayCommand
	Private _Command_AddWorkplane As AsyncRelayCommand
	Private _Command_ImportIPEMapTableFromCommentCommand As RelayCommand
	Private _Command_DeleteStructurLabels As AsyncRelayCommand
	Protected _Command_SelectIPDFile As Common.BasisKlassen.RelayCommand.RelayCommand
	Protected _Command_SelectProbeFile As Common.BasisKlassen.RelayCommand.RelayCommand
	Protected _Command_SelectStandardPartFile As Common.BasisKlassen.RelayCommand.RelayCommand
	Private _Command_FullDisplayOn As RelayCommand
	Private _Command_FullDisplayOff As RelayCommand
	Protected _Command_UpdateRecentFileListCSV As RelayCommand
	''' <summary>
	''' Protected, like the CSV recent-file command above. Its argument comes from the IPP-DMS
	''' recent-file list instead.
	''' </summary>
	Protected _Command_RecentFileListIPPDMSClick As RelayCommand(Of RecentIppDmsFileList.MenuClickEventArgs)
	Protected _Command_UpdateRecentFileListIPPDMS As RelayCommand

	Private _CurrentPCDVersion As ClsPCDInfo

	''' <summary>
	''' This ReadOnly field can be set only by an initializer or a constructor of this class.
	''' Otherwise it stays False for the lifetime of the object.
	''' </summary>
	Public ReadOnly PCDMISPresenter As Boolean

#Region "Property for Debug"

	Private _TimeItTakesList As ObservableCollection(Of Common.BasisKlassen.ClsTimeItTakes)
	Private _LCVTimeItTakes As ListCollectionView

	Private _MainWindow As Window


#End Region

#Region "Dictionaries on List of FeatureAndOperation with Key=Featurename"

#End Region

#Region "Klassen, die die Befehle ausführen"

	Private _Einlesemodus As ENUM_EINLESEMODUSVWMP

#Region "Klassen zum Verifizieren , Updaten - aktuelle Messprogramm"

#Region "Allgemeine Klassen aktuelle und abgelegte Messprogramme"

	Private _ChangeManagerCompare As ClsChangeManagerCompare
	Private _ChangeManagerUpdate As ClsChangeManagerUpdate

#End Region

#Region "Verifizieren und Updaten des aktiven Messprogramms"

	Private _EinlesenMessprogramm As ClsEinlesenMessprogramm
	Private _ReplacePOVectorPoints As ClsReplacePOVectorPoints
	Private _WritePOAlignment As ClsWritePOAlignment

#End Region

#Region "Klassen zum sichern des aktuellen Messprogramms als *FUM Datei oder als Ausgabedatei *.CSV - Richtungspunkte"

	Private _ExportToFumFile As ClsExportToFumFile
	Private _ExportToXYZFiles As ClsExportToXYZFiles
	Private _WriteSelectedToCSVFile As ClsWriteSelectedToCSVFile
	Private _ShowVWMPsFromPP As ClsShowVWMPsFromPP

#End Region

#End Region

	Private _ImportXYZ As ClsImportXYZ
	Private _GroupCommands As ClsGroupCommands
	Private _ImportCSV As ClsImportCSV
	Private _ImportIppDms As ClsImportIppDms
	Private _ExportToCoreView As ClsExportToCoreView
	Private _ExportToIP As ClsExportToIP
	Private _VerifyAll As ClsVerifyAll

	Private _InspectionFilesFromComment As ClsExportToIP
	Private _AccessTheInspectionFilesComment As ClsAccessTheInspectionFilesCommentCommand

#End Region

	Private _CompareOptimizedFeatAndOprPresenterList As List(Of ViewModel_FeatureAndOperation)

	Private _ViewOperations As ClsViewOperations

	Private _MappingPlanFeatureToCommandsPresenter As ClsInspectionPlanMappen

#Region "Konstanten"

	Private _CreatePresentersMode As ENUM_CREATE_PRESENTERS


#End Region

#End Region

#Region "PCD Info"


#End Region

	''' <summary>
	''' Die MessPrgListView wird benötigt, um MesspRoutinen auswählen zu können
	''' </summary>


	Private _MessprogrammPresenter As ClsAktivesMessprogrammPresenter
	Private _ExportToBMWIppPresenter As ClsExportToBMWIppPanePresenter

	Private _MappenItems As IPP_DMS.ClsIPEMappenItems

	Private _WrappedCommands As ClsCommandsWrapper
	''' <summary>
	''' Muss das PCDWrapper Paket einbinden
	''' wird bei DMS im Modus  der Fakelieferung verwendet
	''' </summary>

	Private _WrappedPPs As ClsPPsWrapper
	Private _IsPPAccessible As Boolean


	Private _DatagridSettingsView As DatagridSettingsView

	Private _DebugSettingsPresenter As DebugSettingsPresenter

	Private _ALGCommandsView As ClsALGCommandsPresenter

	''' <summary>
	''' wird vom IDMS Export oder Import benötigt
	''' </summary>

#Region "PPInformation"

#End Region

#Region "oVWMP Information"

	''' <summary>
	''' Sub Viewmodel, die als property der Settings dient
	''' </summary>

	''' <summary>
	''' Fehlerbehandlung bei Access auf MDB Funktionen
	''' </summary>

	''' <summary>
	''' Property für alle Messmerkmaltypen
	''' Muss viel übersichtlicher sein, denn Klassifizierung und Position 
	''' stehen in keinem Vergleich, deshalb muss die definiert werden
	''' </summary>

#Region "Measured Feature Container"

    <Browsable(False)>
	Protected _VM_MeasuredFeatures As ClsMeasuredFeaturesPresenter
#End Region

#Region "Vergleich - Presenter"

	Private _CompareTwoIppFormattedInspectionFilesView As ViewModel_CompareTwoIppFormattedInspectionFiles

#End Region

#End Region

	''' <summary>
	''' Liste mit Messmerkmalen, die die Reihenfolge des aktiven Messprogramm darstellen
	''' Und noch die Messstrategie, wenn angegeben, beinhalten
	''' </summary>

	Private _FeaturesFromImbeddedPlanInExecutionOrderPresenter As ViewModel_FeaturesAndOperationsInExecutionOrder


	Private _VM_ErrorWarningMessagesNeu As ViewModel_ErrorsWarningsMessages    ' Mit Messageanzeige

	Private _VM_FumDatei As ViewModel_FumDatei

#Region "Avalondock ViewModel"

#End Region

#Region "IP-Export-Defaults"

#End Region
#Region "Commands as List of oPCDcommand"

#End Region

	''' <summary>
	''' Keyed by string, with one update candidate per key. Adding under an existing key fails
	''' instead of overwriting unless an indexer or update method is used.
	''' </summary>
	Private _UpdateCandidatesDictionary As ConcurrentDictionary(Of String, IVWFeature)
	Private _CompareCSVFeaturesList As List(Of ClsCSVFeatures)



	''' <summary>
	''' Flag wird gebraucht, um in INS-Datei - Verfikationswert zu sehen, ob eine Verifikation notwendig ist.
	''' </summary>

	''' <summary>
	''' Dieser sollte mit einem pcd Commando überpüfen, ob eine verbindung zu pcdmis erstellt werden konnte
	''' ist dies nicht der fall, so muss ich einen manual connect anfordern. 
	''' </summary>

#Region "WPF CheckBox"

	Private _CSVFeatures As ClsCSVFeatures
	Private _CSVFeaturesMeasured As ClsCSVFeatures


#End Region

	''' <summary>
	''' sollte true werden, nachdem eine csv Datei eingelesen worden ist
	''' wird in der ViewModel_ESF benötigt um die Messagemanager zu definieren.
	''' </summary>

	''' <summary>
	''' INS Datei consistent, das heisst dass alle iterierten Piloten eine WKS sind
	''' </summary>

	''' <summary>
	''' Flag, welche anzeigt, ob der XYZ-Folder existiert
	''' </summary>

	''' <summary>
	''' LeftsideOnly PPT und FUM ie 
	''' </summary>

	''' <summary>
	''' RightSideOnly, subset PPT und FUM Datei
	''' </summary>

	''' <summary>
	''' PPT Datei ie 4630BL-PM81-ABS-D01.INS und er zugehörige Subset Dialog 
	''' </summary>

	''' <summary>
	''' für das Lesen der PowerPoint Datei benötigt
	''' brauche ich, damit der Lesevorgang unterbrochen wird.
	''' </summary>

	Private _SectionCutPlanesView As SectionCutPlanesView
	Private _WriteSectionPlanesToPCD As ClsWriteSectionPlanesToPCDView

	''' <summary>
	''' Flag wird benötigt, um festzulegen, ob Bewegungskommandos automatisch eingefügt werden sollen.
	''' </summary>

#Region "Messprogramm-Klasse um syntax Fehler bei den Messprogramm-Commands zu erkennen."

#End Region

	Private _ActiveMessprogammView As ClsMessprogrammView


	Private _IsBusy As Boolean

	Private _localizationService As Services.ILocalizationService
	Private _localizationSubscribed As Boolean
#End Region

	''' <summary>
	''' Set once the instance has been disposed. It lets later calls detect a disposed view model.
	''' </summary>
	Private _disposed As Boolean




	''' <summary>
	''' A CancellationTokenSource is IDisposable. Replacing this field leaves the previous instance
	''' to be cancelled and disposed by whoever holds it.
	''' </summary>
	Private _importCts As CancellationTokenSource







	''' <summary>
	''' Dient zur Erstellung der Option Exportliste aller Merkmale
	''' </summary>
	Protected _VM_FeaturesInList As ViewModel_FeaturesInList



	Public AsyncWorker As Global.System.ComponentModel.BackgroundWorker

	Private FI_RecentFileCSV As FileInfo

	Private FI_RecentFileIPPDMS As FileInfo
	Protected _Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
	''' <summary>
	''' Der Hulldesigner ist nicht berücksichtigt
	''' </summary>

	Private _HullLicensePresenter As HullLicenseViewModel

	''' <summary>
	''' These are Shared, so every ViewModel_CSVFeatures instance uses the same service objects.
	''' They are created once, before the type is first used. Assigning a new one replaces it for
	''' all instances at once.
	''' </summary>
	Private Shared s_dialogService As Services.IUserDialogService = New Services.MessageBoxUserDialogService()
	Private Shared s_fileDialogService As Services.IFileDialogService = New Services.CommonFileDialogService()
	Private Shared s_localizationService As Services.ILocalizationService = New Services.ResxLocalizationService()
	Private Shared s_settingsRepository As Services.ICsvSettingsRepository = New Services.XmlCsvSettingsRepository()

End Class
End Namespace
