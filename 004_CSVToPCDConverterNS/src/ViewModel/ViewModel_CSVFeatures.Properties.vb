' Holds the bindable state of the CSV-features view model: links to sibling view models and
' presenters, one settings view model per company, feature collections, and the flags the UI binds
' to. Most setters store the value in a backing field and then raise OnPropertyChanged with the
' property's own name, so bindings re-read it. Auto-properties raise nothing. Several getters
' build an empty collection on first read so callers never see Nothing. Others take their value
' from VM_CSVSettings.Firma, VM_AvalonWorkspace or CSVFeatures instead of a field. The shared
' Set...Service methods fill static fields that instances read later, and Dispose unhooks the
' localization handler and cancels the running import.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Windows

Imports Common.BasisKlassen.Presenter_Klass_BV_Koo_Vers
Imports Common.CommonEnumerations
Imports Common.QuavoRio
Imports Common.QuavoRioPresenter
Imports Common.Math.Information_einer_Ader
Imports Common.MTObservableCollection
Imports Common.PCDCommandsMVVM
Imports Common.PCDConnect.ViewModel
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.Presentation.ViewModel
Imports Common.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.SerializableCommentClasses.IPP_DMS

Imports CSVConverter.Common

Imports System.Threading

Namespace ViewModel
    Partial Public Class ViewModel_CSVFeatures
        Inherits ViewModelBaseCommon
        Implements System.IDisposable

#Region "Other properties"
        ''' <summary>
        ''' The auto-properties in this block raise no PropertyChanged. A view already bound to one
        ''' of them does not see a new value assigned after binding until it reads the property
        ''' again.
        ''' </summary>
        Public Property LicenseModuleCSV As QuavoRioClass
        Public Property LicenseModuleBMW As QuavoRioClass
        Public Property PCDInfo As ClsPCDInfo
        Public Property LicenseInformationView As Common.QuavoRioPresenter.ViewModel.ClsLicenceInformationView
        ''' <summary>
        ''' The element type is the same as in the RMEAS lists further down. This collection is a
        ''' separate instance and is not kept in step with them by any code here.
        ''' </summary>
        Public Property VM_FeaturesThatNeedsCOPCommand As MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Public Property ExternalPCDCommandsView As Common.PCDCommandsMVVM.ViewModel_TreeView.ViewModel_PCDCommands
        Public Property MessprogammeView As ViewModel_Messprogramme
        Public Property FeaturesAndOperationsPane As AvalonDock.Presentation.ViewModel.IAvalonPane

        ''' <summary>
        ''' Has no backing field and forwards both get and set to CSVFeatures.Operation, so it
        ''' raises no notification of its own. Reading or writing it while CSVFeatures is Nothing
        ''' throws a NullReferenceException, so CSVFeatures must be assigned first.
        ''' </summary>
        Public Property Operation As ENUM_OPERATION
            Get
                Return CSVFeatures.Operation
            End Get
            Set(value As ENUM_OPERATION)
                CSVFeatures.Operation = value
            End Set
        End Property

        ''' <summary>
        ''' Replacing the presenter notifies only this property. Bindings that reach into members of
        ''' the old presenter rebind through the new reference.
        ''' </summary>
        Public Property MessprogrammPresenter As ClsAktivesMessprogrammPresenter
            Get
                Return _MessprogrammPresenter
            End Get
            Set(value As ClsAktivesMessprogrammPresenter)
                _MessprogrammPresenter = value
                OnPropertyChanged(NameOf(MessprogrammPresenter))
            End Set
        End Property

        ''' <summary>
        ''' Created lazily on the first read, with Me passed in so the presenter can reach back into
        ''' this view model. That creation raises no PropertyChanged; only an explicit assignment
        ''' does.
        ''' </summary>
        Public Property ExportToBMWIppPresenter As ClsExportToBMWIppPanePresenter
            Get
                ' Assigning Nothing does not disable the pane: the next read builds a fresh
                ' presenter.
                If _ExportToBMWIppPresenter Is Nothing Then
                    _ExportToBMWIppPresenter = New ClsExportToBMWIppPanePresenter(Me)
                End If
                Return _ExportToBMWIppPresenter
            End Get
            Set(value As ClsExportToBMWIppPanePresenter)
                _ExportToBMWIppPresenter = value
                OnPropertyChanged(NameOf(ExportToBMWIppPresenter))
            End Set
        End Property

        ''' <summary>
        ''' The setter notifies only when the reference changes. Changes inside the
        ''' ClsIPEMappenItems instance must be announced by that object itself.
        ''' </summary>
        Public Property MappenItems As ClsIPEMappenItems
            Get
                Return _MappenItems
            End Get
            Set(value As ClsIPEMappenItems)
                _MappenItems = value
                OnPropertyChanged(NameOf(MappenItems))
            End Set
        End Property

        ''' <summary>
        ''' Falls back to the commands of the first wrapped program when no commands object was set
        ''' directly. With WrappedPPs holding no entries, FirstOrDefault returns Nothing and the ?.
        ''' operator makes the result Nothing. Once a non-Nothing value is set, the fallback is
        ''' bypassed. Setting Nothing again re-enables it.
        ''' </summary>
        Public Property WrappedCommands As ClsCommandsWrapper
            Get
                If _WrappedCommands Is Nothing AndAlso WrappedPPs IsNot Nothing Then
                    Return WrappedPPs.FirstOrDefault()?.WrappedCommands
                Else
                    Return _WrappedCommands
                End If
            End Get
            Set(value As ClsCommandsWrapper)
                _WrappedCommands = value
            End Set
        End Property

        Public Property WrappedPPs As ClsPPsWrapper
            Get
                Return _WrappedPPs
            End Get
            Set(value As ClsPPsWrapper)
                _WrappedPPs = value
                OnPropertyChanged(NameOf(WrappedPPs))
            End Set
        End Property

        ''' <summary>
        ''' A flag stored locally and set from outside. It is independent of
        ''' IsPPAccessibleFromAutomation, which asks VM_PCD live on every read.
        ''' </summary>
        Public Property IsPPAccessible As Boolean
            Get
                Return _IsPPAccessible
            End Get
            Set(value As Boolean)
                _IsPPAccessible = value
                OnPropertyChanged(NameOf(IsPPAccessible))
            End Set
        End Property

        ''' <summary>
        ''' These view and presenter properties stay Nothing until some caller assigns them. No
        ''' getter in this block creates them on demand.
        ''' </summary>
        Public Property DatagridSettingsView As DatagridSettingsView
            Get
                Return _DatagridSettingsView
            End Get
            Set(value As DatagridSettingsView)
                _DatagridSettingsView = value
                OnPropertyChanged(NameOf(DatagridSettingsView))
            End Set
        End Property

        Public Property DebugSettingsPresenter As DebugSettingsPresenter
            Get
                Return _DebugSettingsPresenter
            End Get
            Set(value As DebugSettingsPresenter)
                _DebugSettingsPresenter = value
                OnPropertyChanged(NameOf(DebugSettingsPresenter))
            End Set
        End Property

        Public Property ALGCommandsView As ClsALGCommandsPresenter
            Get
                Return _ALGCommandsView
            End Get
            Set(value As ClsALGCommandsPresenter)
                _ALGCommandsView = value
                OnPropertyChanged(NameOf(ALGCommandsView))
            End Set
        End Property

        ''' <summary>
        ''' Read-only pass-through to the current settings view model. It is not re-notified when
        ''' VM_CSVSettings is replaced, and it throws while VM_CSVSettings is Nothing.
        ''' </summary>
        Public ReadOnly Property CSVSettings As Common.ProcessINSFile.ProcessINSFile.oCSVSettings
            Get
                Return VM_CSVSettings.CSVSettings
            End Get
        End Property

        ''' <summary>
        ''' The company named in the first Case forces Visible and ignores the stored value. For
        ''' example, with that company active, setting Collapsed still reads back Visible. After
        ''' Firma switches to another company, the stored Collapsed shows, but no PropertyChanged is
        ''' raised for this property when Firma changes.
        ''' </summary>
        Public Property IsIppDMSVisibility As Visibility
            Get
                Select Case VM_CSVSettings.Firma
                    Case ENUM_COMPANIES.BMW
                        Return Visibility.Visible
                    Case Else
                        Return _IsIppDMSVisibility
                End Select
            End Get
            Set(value As Visibility)
                _IsIppDMSVisibility = value
                OnPropertyChanged(NameOf(IsIppDMSVisibility))
            End Set
        End Property

        ''' <summary>
        ''' For the two companies in the first Case the getter always returns False, whatever was
        ''' stored. Every other company returns the stored flag. VM_CSVSettings must be non-Nothing
        ''' before this is read.
        ''' </summary>
        Public Property IsINSSupported As Boolean
            Get
                Select Case VM_CSVSettings.Firma
                    Case ENUM_COMPANIES.BMW, ENUM_COMPANIES.CoreView
                        Return False
                    Case Else
                        Return _IsINSSupported
                End Select
            End Get
            Set(value As Boolean)
                _IsINSSupported = value
                OnPropertyChanged(NameOf(IsINSSupported))
            End Set
        End Property

        ''' <summary>
        ''' PPInfo and CSVFeaturesToCompare are auto-properties without notification and start as
        ''' Nothing.
        ''' </summary>
        Public Property PPInfo As Common.ProcessINSFile.ProcessINSFile.oPPInfo
        Public Property CSVFeaturesToCompare As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures

        Private _VM_CSVSettings As ViewModel_Settings
        ''' <summary>
        ''' Only VM_CSVSettings itself is notified here. The dependent properties CSVSettings,
        ''' IsIppDMSVisibility and IsINSSupported are not re-announced when the settings object is
        ''' swapped.
        ''' </summary>
        Public Property VM_CSVSettings As ViewModel_Settings
            Get
                Return _VM_CSVSettings
            End Get
            Set(value As ViewModel_Settings)
                _VM_CSVSettings = value
                OnPropertyChanged(NameOf(VM_CSVSettings))
            End Set
        End Property

        Private _ErrorHandling As Common.ProcessINSFile.ProcessINSFile.ErrorHandling
        ''' <summary>
        ''' The setter notifies on reassignment only. State changes inside the ErrorHandling object
        ''' are not seen through this property.
        ''' </summary>
        Public Property ErrorHandling As Common.ProcessINSFile.ProcessINSFile.ErrorHandling
            Get
                Return _ErrorHandling
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.ErrorHandling)
                _ErrorHandling = value
                OnPropertyChanged(NameOf(ErrorHandling))
            End Set
        End Property

        Private _VM_Mappen As ViewModel_MappenClass
        Public Property VM_Mappen As ViewModel_MappenClass
            Get
                Return _VM_Mappen
            End Get
            Set(value As ViewModel_MappenClass)
                _VM_Mappen = value
                OnPropertyChanged(NameOf(VM_Mappen))
            End Set
        End Property

        Private _VM_MainWindow As ViewModel_MainWindow
        ''' <summary>
        ''' Holds a reference to the main window's view model, letting this view model reach
        ''' window-level state without the window passing it on each call.
        ''' </summary>
        Public Property VM_MainWindow As ViewModel_MainWindow
            Get
                Return _VM_MainWindow
            End Get
            Set(value As ViewModel_MainWindow)
                _VM_MainWindow = value
                OnPropertyChanged(NameOf(VM_MainWindow))
            End Set
        End Property

        Private _VM_RMEASFeatOrOPRList As List(Of ViewModel_FeatureAndOperation)
        ''' <summary>
        ''' Built empty on the first read, so callers can add to it without a null check. Assigning
        ''' Nothing is allowed, and the following read then creates a new empty list. Being a plain
        ''' List, adding or removing items raises no collection notification.
        ''' </summary>
        Public Property VM_RMEASFeatOrOPRList As List(Of ViewModel_FeatureAndOperation)
            Get
                If _VM_RMEASFeatOrOPRList Is Nothing Then
                    _VM_RMEASFeatOrOPRList = New List(Of ViewModel_FeatureAndOperation)
                End If
                Return _VM_RMEASFeatOrOPRList
            End Get
            Set(value As List(Of ViewModel_FeatureAndOperation))
                _VM_RMEASFeatOrOPRList = value
                OnPropertyChanged(NameOf(VM_RMEASFeatOrOPRList))
            End Set
        End Property

        ''' <summary>
        ''' Each company has its own settings view model in this group. VM_CSVSettings, which the
        ''' company-dependent getters read, is a separate property and is not derived from any of
        ''' these.
        ''' </summary>
        Private _VM_CSVSettingsTELRILIN As ViewModel_Settings_TELRILIN
        Public Property VM_CSVSettingsTELRILIN As ViewModel_Settings_TELRILIN
            Get
                Return _VM_CSVSettingsTELRILIN
            End Get
            Set(value As ViewModel_Settings_TELRILIN)
                _VM_CSVSettingsTELRILIN = value
                OnPropertyChanged(NameOf(VM_CSVSettingsTELRILIN))
            End Set
        End Property

        Private _VM_CSVSettingsLanromex As ViewModel_Settings_Lanromex
        Public Property VM_CSVSettingsLanromex As ViewModel_Settings_Lanromex
            Get
                Return _VM_CSVSettingsLanromex
            End Get
            Set(value As ViewModel_Settings_Lanromex)
                _VM_CSVSettingsLanromex = value
                OnPropertyChanged(NameOf(VM_CSVSettingsLanromex))
            End Set
        End Property

        ''' <summary>
        ''' Unlike its neighbours, this settings property is an auto-property and raises no
        ''' PropertyChanged when reassigned.
        ''' </summary>
        Public Property VM_CSVSettingsTest As ViewModel_Settings_Test

        Private _VM_CSVSettingsEvlelix As ViewModel_Settings_Evlelix
        Public Property VM_CSVSettingsEvlelix As ViewModel_Settings_Evlelix
            Get
                Return _VM_CSVSettingsEvlelix
            End Get
            Set(value As ViewModel_Settings_Evlelix)
                _VM_CSVSettingsEvlelix = value
                OnPropertyChanged(NameOf(VM_CSVSettingsEvlelix))
            End Set
        End Property

        Private _VM_CSVSettingsGM As ViewModel_Settings_GM
        Public Property VM_CSVSettingsGM As ViewModel_Settings_GM
            Get
                Return _VM_CSVSettingsGM
            End Get
            Set(value As ViewModel_Settings_GM)
                _VM_CSVSettingsGM = value
                OnPropertyChanged(NameOf(VM_CSVSettingsGM))
            End Set
        End Property

        Private _VM_CSVSettingsNORRALOR As ViewModel_Settings_NORRALOR
        Public Property VM_CSVSettingsNORRALOR As ViewModel_Settings_NORRALOR
            Get
                Return _VM_CSVSettingsNORRALOR
            End Get
            Set(value As ViewModel_Settings_NORRALOR)
                _VM_CSVSettingsNORRALOR = value
                OnPropertyChanged(NameOf(VM_CSVSettingsNORRALOR))
            End Set
        End Property

        Private _VM_CSVSettingsBMW As ViewModel_Settings_BMW
        Public Property VM_CSVSettingsBMW As ViewModel_Settings_BMW
            Get
                Return _VM_CSVSettingsBMW
            End Get
            Set(value As ViewModel_Settings_BMW)
                _VM_CSVSettingsBMW = value
                OnPropertyChanged(NameOf(VM_CSVSettingsBMW))
            End Set
        End Property

        Private _VM_CSVSettingsCoreView As ViewModel_Settings_CoreView
        Public Property VM_CSVSettingsCoreView As ViewModel_Settings_CoreView
            Get
                Return _VM_CSVSettingsCoreView
            End Get
            Set(value As ViewModel_Settings_CoreView)
                _VM_CSVSettingsCoreView = value
                OnPropertyChanged(NameOf(VM_CSVSettingsCoreView))
            End Set
        End Property

        Private _VM_CSVSettingsGeneric As ViewModel_Settings_Generic
        Public Property VM_CSVSettingsGeneric As ViewModel_Settings_Generic
            Get
                Return _VM_CSVSettingsGeneric
            End Get
            Set(value As ViewModel_Settings_Generic)
                _VM_CSVSettingsGeneric = value
                OnPropertyChanged(NameOf(VM_CSVSettingsGeneric))
            End Set
        End Property

        Private _VM_CSVFeatures As MTObservableCollection(Of ViewModel_CSVFeature)
        ''' <summary>
        ''' Created empty on the first read, so bindings and loops never get Nothing. Replacing the
        ''' whole collection raises PropertyChanged, so a bound control switches to the new
        ''' instance.
        ''' </summary>
        Public Property VM_CSVFeatures As MTObservableCollection(Of ViewModel_CSVFeature)
            Get
                If _VM_CSVFeatures Is Nothing Then
                    _VM_CSVFeatures = New MTObservableCollection(Of ViewModel_CSVFeature)
                End If
                Return _VM_CSVFeatures
            End Get
            Set(value As MTObservableCollection(Of ViewModel_CSVFeature))
                _VM_CSVFeatures = value
                OnPropertyChanged(NameOf(VM_CSVFeatures))
            End Set
        End Property

        ''' <summary>
        ''' Holds the presenter for measured features. It is Nothing until assigned, and only
        ''' reassignment is announced.
        ''' </summary>
        Public Property VM_MeasuredFeatures As ClsMeasuredFeaturesPresenter
            Get
                Return _VM_MeasuredFeatures
            End Get
            Set(value As ClsMeasuredFeaturesPresenter)
                _VM_MeasuredFeatures = value
                OnPropertyChanged(NameOf(VM_MeasuredFeatures))
            End Set
        End Property

        ''' <summary>
        ''' A presenter for comparing two inspection files. Reads return Nothing until a caller
        ''' assigns it.
        ''' </summary>
        Public Property CompareTwoIppFormattedInspectionFilesView As ViewModel_CompareTwoIppFormattedInspectionFiles
            Get
                Return _CompareTwoIppFormattedInspectionFilesView
            End Get
            Set(value As ViewModel_CompareTwoIppFormattedInspectionFiles)
                _CompareTwoIppFormattedInspectionFilesView = value
                OnPropertyChanged(NameOf(CompareTwoIppFormattedInspectionFilesView))
            End Set
        End Property

        Private _VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder
        ''' <summary>
        ''' Holds the features and operations in execution order.
        ''' FeaturesFromImbeddedPlanInExecutionOrderPresenter and VM_ItemsToExport have the same
        ''' type but are separate fields and objects.
        ''' </summary>
        Public Property VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder
            Get
                Return _VM_FeaturesAndOperationsInExecutionOrder
            End Get
            Set(value As ViewModel_FeaturesAndOperationsInExecutionOrder)
                _VM_FeaturesAndOperationsInExecutionOrder = value
                OnPropertyChanged(NameOf(VM_FeaturesAndOperationsInExecutionOrder))
            End Set
        End Property

        ''' <summary>
        ''' Shares its type with VM_FeaturesAndOperationsInExecutionOrder but keeps its own backing
        ''' field, so assigning one never changes the other.
        ''' </summary>
        Public Property FeaturesFromImbeddedPlanInExecutionOrderPresenter As ViewModel_FeaturesAndOperationsInExecutionOrder
            Get
                Return _FeaturesFromImbeddedPlanInExecutionOrderPresenter
            End Get
            Set(value As ViewModel_FeaturesAndOperationsInExecutionOrder)
                _FeaturesFromImbeddedPlanInExecutionOrderPresenter = value
                OnPropertyChanged(NameOf(FeaturesFromImbeddedPlanInExecutionOrderPresenter))
            End Set
        End Property

        Private _IsWriteRMEASFeatures As Boolean
        ''' <summary>
        ''' A notifying flag. Nothing in this class reads it, so its effect comes from whatever code
        ''' or binding checks it.
        ''' </summary>
        Public Property IsWriteRMEASFeatures As Boolean
            Get
                Return _IsWriteRMEASFeatures
            End Get
            Set(value As Boolean)
                _IsWriteRMEASFeatures = value
                OnPropertyChanged(NameOf(IsWriteRMEASFeatures))
            End Set
        End Property

        Private _VM_MissingRMEASFeatureAndOPR As List(Of ViewModel_FeatureAndOperation)
        ''' <summary>
        ''' This list and the two after it have no lazy creation, unlike VM_RMEASFeatOrOPRList. They
        ''' return Nothing until assigned, so a caller must check before enumerating.
        ''' </summary>
        Public Property VM_MissingRMEASFeatureAndOPR As List(Of ViewModel_FeatureAndOperation)
            Get
                Return _VM_MissingRMEASFeatureAndOPR
            End Get
            Set(value As List(Of ViewModel_FeatureAndOperation))
                _VM_MissingRMEASFeatureAndOPR = value
                OnPropertyChanged(NameOf(VM_MissingRMEASFeatureAndOPR))
            End Set
        End Property

        Private _VM_RMEASFeatureNotAtAllInList As List(Of ViewModel_FeatureAndOperation)
        Public Property VM_RMEASFeatureNotAtAllInList As List(Of ViewModel_FeatureAndOperation)
            Get
                Return _VM_RMEASFeatureNotAtAllInList
            End Get
            Set(value As List(Of ViewModel_FeatureAndOperation))
                _VM_RMEASFeatureNotAtAllInList = value
                OnPropertyChanged(NameOf(VM_RMEASFeatureNotAtAllInList))
            End Set
        End Property

        Private _VM_FeaturesInRMEASOrder As List(Of ViewModel_FeatureAndOperation)
        Public Property VM_FeaturesInRMEASOrder As List(Of ViewModel_FeatureAndOperation)
            Get
                Return _VM_FeaturesInRMEASOrder
            End Get
            Set(value As List(Of ViewModel_FeatureAndOperation))
                _VM_FeaturesInRMEASOrder = value
                OnPropertyChanged(NameOf(VM_FeaturesInRMEASOrder))
            End Set
        End Property

        Private _VM_ItemsToExport As ViewModel_FeaturesAndOperationsInExecutionOrder
        ''' <summary>
        ''' Created empty on the first read with the parameterless constructor, so export code can
        ''' fill it directly. Assigning Nothing makes the next read build a new empty instance.
        ''' </summary>
        Public Property VM_ItemsToExport As ViewModel_FeaturesAndOperationsInExecutionOrder
            Get
                If _VM_ItemsToExport Is Nothing Then
                    _VM_ItemsToExport = New ViewModel_FeaturesAndOperationsInExecutionOrder
                End If
                Return _VM_ItemsToExport
            End Get
            Set(value As ViewModel_FeaturesAndOperationsInExecutionOrder)
                _VM_ItemsToExport = value
                OnPropertyChanged(NameOf(VM_ItemsToExport))
            End Set
        End Property

        Private _VM_AvailableESFsTactileAndOptical As ViewModel_AvailableESFsTactileAndOptical
        ''' <summary>
        ''' Only replacing the whole view model raises a notification here. Changes inside it are
        ''' that object's own concern.
        ''' </summary>
        Public Property VM_AvailableESFsTactileAndOptical As ViewModel_AvailableESFsTactileAndOptical
            Get
                Return _VM_AvailableESFsTactileAndOptical
            End Get
            Set(value As ViewModel_AvailableESFsTactileAndOptical)
                _VM_AvailableESFsTactileAndOptical = value
                OnPropertyChanged(NameOf(VM_AvailableESFsTactileAndOptical))
            End Set
        End Property

        ''' <summary>
        ''' The property name and its backing field _VM_ErrorWarningMessagesNeu differ, so a search
        ''' for writes to this value has to cover both names.
        ''' </summary>
        Public Property VM_ErrorWarningMessages As ViewModel_ErrorsWarningsMessages
            Get
                Return _VM_ErrorWarningMessagesNeu
            End Get
            Set(value As ViewModel_ErrorsWarningsMessages)
                _VM_ErrorWarningMessagesNeu = value
                OnPropertyChanged(NameOf(VM_ErrorWarningMessages))
            End Set
        End Property

        Private _VM_StandardParts_LayoutDocument As ViewModel_StandardParts_LayoutDocument
        Public Property VM_StandardParts_LayoutDocument As ViewModel_StandardParts_LayoutDocument
            Get
                Return _VM_StandardParts_LayoutDocument
            End Get
            Set(value As ViewModel_StandardParts_LayoutDocument)
                _VM_StandardParts_LayoutDocument = value
                OnPropertyChanged(NameOf(VM_StandardParts_LayoutDocument))
            End Set
        End Property

        Private _VM_FilterBitOnLayerPane As ViewModel_FilterBitOnLayerPane
        ''' <summary>
        ''' A plain notifying reference to the layer filter pane's view model. It is Nothing until
        ''' assigned.
        ''' </summary>
        Public Property VM_FilterBitOnLayerPane As ViewModel_FilterBitOnLayerPane
            Get
                Return _VM_FilterBitOnLayerPane
            End Get
            Set(value As ViewModel_FilterBitOnLayerPane)
                _VM_FilterBitOnLayerPane = value
                OnPropertyChanged(NameOf(VM_FilterBitOnLayerPane))
            End Set
        End Property

        Private _VM_ESFs As ViewModel_ESF
        Public Property VM_ESFs As ViewModel_ESF
            Get
                Return _VM_ESFs
            End Get
            Set(value As ViewModel_ESF)
                _VM_ESFs = value
                OnPropertyChanged(NameOf(VM_ESFs))
            End Set
        End Property

        ''' <summary>
        ''' Notifies on reassignment. No lazy creation, so reads before assignment return Nothing.
        ''' </summary>
        Public Property VM_FumDatei As ViewModel_FumDatei
            Get
                Return _VM_FumDatei
            End Get
            Set(value As ViewModel_FumDatei)
                _VM_FumDatei = value
                OnPropertyChanged(NameOf(VM_FumDatei))
            End Set
        End Property

        ''' <summary>
        ''' A stored flag. No code here derives it from other state, so it only changes when a
        ''' caller sets it.
        ''' </summary>
        Public Property IsVWMPInActive As Boolean
            Get
                Return _IsVWMPInActive
            End Get
            Set(value As Boolean)
                _IsVWMPInActive = value
                OnPropertyChanged(NameOf(IsVWMPInActive))
            End Set
        End Property

        ''' <summary>
        ''' An auto-property without notification. VM_PCD and, through it,
        ''' IsPPAccessibleFromAutomation and IsPCDAccessible depend on it, yet none of them is
        ''' re-announced when it is assigned.
        ''' </summary>
        Public Property VM_AvalonWorkspace As ViewModel_Workspace

        Private _VM_IPExport_Defaults As ViewModel_IPExport_Defaults
        Public Property VM_IPExport_Defaults As ViewModel_IPExport_Defaults
            Get
                Return _VM_IPExport_Defaults
            End Get
            Set(value As ViewModel_IPExport_Defaults)
                _VM_IPExport_Defaults = value
                OnPropertyChanged(NameOf(VM_IPExport_Defaults))
            End Set
        End Property

        Private _VM_Commands As ViewModel_Commands
        ''' <summary>
        ''' Reassignment raises PropertyChanged so command bindings pick up the new command set.
        ''' </summary>
        Public Property VM_Commands As ViewModel_Commands
            Get
                Return _VM_Commands
            End Get
            Set(value As ViewModel_Commands)
                _VM_Commands = value
                OnPropertyChanged(NameOf(VM_Commands))
            End Set
        End Property

        Private _VM_Funktionsmasse As ViewModel_Funktionsmasse
        Public Property VM_Funktionsmasse As ViewModel_Funktionsmasse
            Get
                Return _VM_Funktionsmasse
            End Get
            Set(value As ViewModel_Funktionsmasse)
                _VM_Funktionsmasse = value
                OnPropertyChanged(NameOf(VM_Funktionsmasse))
            End Set
        End Property

        Private _VM_FunktionsmasseMTA As ViewModel_FunktionsmasseMTA
        ''' <summary>
        ''' Kept separate from VM_Funktionsmasse. Each has its own field, and setting one leaves the
        ''' other untouched.
        ''' </summary>
        Public Property VM_FunktionsmasseMTA As ViewModel_FunktionsmasseMTA
            Get
                Return _VM_FunktionsmasseMTA
            End Get
            Set(value As ViewModel_FunktionsmasseMTA)
                _VM_FunktionsmasseMTA = value
                OnPropertyChanged(NameOf(VM_FunktionsmasseMTA))
            End Set
        End Property

        Private _VM_PCDCommands As ViewModel_PCDCommands
        Public Property VM_PCDCommands As ViewModel_PCDCommands
            Get
                Return _VM_PCDCommands
            End Get
            Set(value As ViewModel_PCDCommands)
                _VM_PCDCommands = value
                OnPropertyChanged(NameOf(VM_PCDCommands))
            End Set
        End Property

        ''' <summary>
        ''' Reaches through the workspace to its PCD connection view model. It returns Nothing while
        ''' VM_AvalonWorkspace is Nothing, and it never raises PropertyChanged.
        ''' </summary>
        Public ReadOnly Property VM_PCD As ViewModel_PCDConnect
            Get
                If VM_AvalonWorkspace IsNot Nothing Then
                    Return VM_AvalonWorkspace.VM_PCD
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private _SelectedItem_Funktionsmass As ViewModel_Funktionsmass
        ''' <summary>
        ''' Holds the currently selected item; a selection binding can write it two-way. Nothing
        ''' means no item is selected.
        ''' </summary>
        Public Property SelectedItem_Funktionsmass As ViewModel_Funktionsmass
            Get
                Return _SelectedItem_Funktionsmass
            End Get
            Set(value As ViewModel_Funktionsmass)
                _SelectedItem_Funktionsmass = value
                OnPropertyChanged(NameOf(SelectedItem_Funktionsmass))
            End Set
        End Property

        ''' <summary>
        ''' An Integer, so it reads 0 before first assignment. That is the first tab index, not a
        ''' "no selection" marker.
        ''' </summary>
        Public Property SelectedContentIndex_LayoutDocument As Integer
            Get
                Return _SelectedContentIndex_LayoutDocument
            End Get
            Set(value As Integer)
                _SelectedContentIndex_LayoutDocument = value
                OnPropertyChanged(NameOf(SelectedContentIndex_LayoutDocument))
            End Set
        End Property

        Private _StyleSelector As ViewModel_AvalonPaneSelectorStyle
        ''' <summary>
        ''' Replacing the selector notifies bindings, which re-evaluate pane styles through the new
        ''' instance.
        ''' </summary>
        Public Property StyleSelector As ViewModel_AvalonPaneSelectorStyle
            Get
                Return _StyleSelector
            End Get
            Set(value As ViewModel_AvalonPaneSelectorStyle)
                _StyleSelector = value
                OnPropertyChanged(NameOf(StyleSelector))
            End Set
        End Property

        Private _UpdateCandidates As Common.ProcessINSFile.ProcessINSFile.VWFeatures
        ''' <summary>
        ''' Created empty on the first read, so candidates can be added without a null check.
        ''' Assigning Nothing makes the next read create a fresh empty collection.
        ''' </summary>
        Public Property UpdateCandidates As Common.ProcessINSFile.ProcessINSFile.VWFeatures
            Get
                If _UpdateCandidates Is Nothing Then
                    _UpdateCandidates = New Common.ProcessINSFile.ProcessINSFile.VWFeatures
                End If
                Return _UpdateCandidates
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.VWFeatures)
                _UpdateCandidates = value
                OnPropertyChanged(NameOf(UpdateCandidates))
            End Set
        End Property

        ''' <summary>
        ''' Not lazily created, so it is Nothing until assigned. The ConcurrentDictionary type
        ''' allows adds and lookups from several threads at once, keyed by String.
        ''' </summary>
        Public Property UpdateCandidatesDictionary As ConcurrentDictionary(Of String, Common.ProcessINSFile.ProcessINSFile.IVWFeature)
            Get
                Return _UpdateCandidatesDictionary
            End Get
            Set(value As ConcurrentDictionary(Of String, Common.ProcessINSFile.ProcessINSFile.IVWFeature))
                _UpdateCandidatesDictionary = value
                OnPropertyChanged(NameOf(UpdateCandidatesDictionary))
            End Set
        End Property

        Private _VWFeaturesForCSVExportToMTA As Common.ProcessINSFile.ProcessINSFile.VWFeatures
        ''' <summary>
        ''' Same lazy rule as UpdateCandidates: the first read creates an empty VWFeatures, and
        ''' assigning Nothing resets it to a new empty one on the next read.
        ''' </summary>
        Public Property VWFeaturesForCSVExportToMTA As Common.ProcessINSFile.ProcessINSFile.VWFeatures
            Get
                If _VWFeaturesForCSVExportToMTA Is Nothing Then
                    _VWFeaturesForCSVExportToMTA = New Common.ProcessINSFile.ProcessINSFile.VWFeatures
                End If
                Return _VWFeaturesForCSVExportToMTA
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.VWFeatures)
                _VWFeaturesForCSVExportToMTA = value
                OnPropertyChanged(NameOf(VWFeaturesForCSVExportToMTA))
            End Set
        End Property

        ''' <summary>
        ''' Created lazily on the first read. The setter raises no PropertyChanged, so a bound view
        ''' does not see a replaced list until it re-reads the property.
        ''' </summary>
        Public Property CompareCSVFeaturesList As List(Of Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures)
            Get
                If _CompareCSVFeaturesList Is Nothing Then
                    _CompareCSVFeaturesList = New List(Of Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures)
                End If
                Return _CompareCSVFeaturesList
            End Get
            Set(value As List(Of Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures))
                _CompareCSVFeaturesList = value
            End Set
        End Property

        Private _FeaturesFoundMoreThanOnce As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
        ''' <summary>
        ''' Lazily created like the list above, and its setter likewise raises no notification.
        ''' </summary>
        Public Property FeaturesFoundMoreThanOnce As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
            Get
                If _FeaturesFoundMoreThanOnce Is Nothing Then
                    _FeaturesFoundMoreThanOnce = New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                End If
                Return _FeaturesFoundMoreThanOnce
            End Get
            Set(value As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass)
                _FeaturesFoundMoreThanOnce = value
            End Set
        End Property

        Private _DictionaryListOfFeatures As List(Of ClsFeaturesInPP)
        ''' <summary>
        ''' Created empty on the first read. Unlike the two properties above, reassignment is
        ''' announced.
        ''' </summary>
        Public Property DictionaryListOfFeatures As List(Of ClsFeaturesInPP)
            Get
                If _DictionaryListOfFeatures Is Nothing Then
                    _DictionaryListOfFeatures = New List(Of ClsFeaturesInPP)
                End If
                Return _DictionaryListOfFeatures
            End Get
            Set(value As List(Of ClsFeaturesInPP))
                _DictionaryListOfFeatures = value
                OnPropertyChanged(NameOf(DictionaryListOfFeatures))
            End Set
        End Property

#End Region

#Region "Properties"

        Private _UpdateCandidatesVWMP As MTObservableCollection(Of Common.ProcessINSFile.ProcessINSFile.ICSVFeature)
        ''' <summary>
        ''' Created empty on the first read. Replacing it notifies bindings so they attach to the
        ''' new collection instance.
        ''' </summary>
        Public Property UpdateCandidatesVWMP As MTObservableCollection(Of Common.ProcessINSFile.ProcessINSFile.ICSVFeature)
            Get
                If _UpdateCandidatesVWMP Is Nothing Then
                    _UpdateCandidatesVWMP = New MTObservableCollection(Of Common.ProcessINSFile.ProcessINSFile.ICSVFeature)
                End If
                Return _UpdateCandidatesVWMP
            End Get
            Set(value As MTObservableCollection(Of Common.ProcessINSFile.ProcessINSFile.ICSVFeature))
                _UpdateCandidatesVWMP = value
                OnPropertyChanged(NameOf(UpdateCandidatesVWMP))
            End Set
        End Property

        ''' <summary>
        ''' Evaluated live from VM_PCD on each read, with no caching and no notification. When
        ''' VM_AvalonWorkspace is Nothing, VM_PCD returns Nothing and this getter throws a
        ''' NullReferenceException.
        ''' </summary>
        Public ReadOnly Property IsPPAccessibleFromAutomation As Boolean
            Get
                Return VM_PCD.IsPPAccessible
            End Get
        End Property

        Private _IsMakePCDVisibleButtonAccessible As Boolean
        Public Property IsMakePCDVisibleButtonAccessible As Boolean
            Get
                Return _IsMakePCDVisibleButtonAccessible
            End Get
            Set(value As Boolean)
                _IsMakePCDVisibleButtonAccessible = value
                OnPropertyChanged(NameOf(IsMakePCDVisibleButtonAccessible))
            End Set
        End Property

        Public Property IsVerifyAllNecessary As Boolean
            Get
                Return _IsVerifyAllNecessary
            End Get
            Set(value As Boolean)
                _IsVerifyAllNecessary = value
                OnPropertyChanged(NameOf(IsVerifyAllNecessary))
            End Set
        End Property

        ''' <summary>
        ''' Setting True also sets IsAnalysiereMessprogrammNotwendig to True, and that flag's
        ''' notification fires before this one's. Setting False leaves the analyse flag as it was,
        ''' so clearing the read flag never clears a pending analysis.
        ''' </summary>
        Public Property IsReadMessprogrammNecessary As Boolean
            Get
                Return _IsReadMessprogrammNecessary
            End Get
            Set(value As Boolean)
                _IsReadMessprogrammNecessary = value
                If value Then
                    IsAnalysiereMessprogrammNotwendig = True
                End If
                OnPropertyChanged(NameOf(IsReadMessprogrammNecessary))
            End Set
        End Property

        Public Property IstLesenAngehängteMessprogrammeNotwendig As Boolean
            Get
                Return _IstLesenAngehängteMessprogrammeNotwendig
            End Get
            Set(value As Boolean)
                _IstLesenAngehängteMessprogrammeNotwendig = value
                OnPropertyChanged(NameOf(IstLesenAngehängteMessprogrammeNotwendig))
            End Set
        End Property

        Public Property IsAnalysiereMessprogrammNotwendig As Boolean
            Get
                Return _IsAnalysiereMessprogrammNotwendig
            End Get
            Set(value As Boolean)
                _IsAnalysiereMessprogrammNotwendig = value
                OnPropertyChanged(NameOf(IsAnalysiereMessprogrammNotwendig))
            End Set
        End Property

        ''' <summary>
        ''' Like IsPPAccessibleFromAutomation, it forwards to VM_PCD without a null check. It throws
        ''' while no workspace is assigned and never raises PropertyChanged.
        ''' </summary>
        Public ReadOnly Property IsPCDAccessible As Boolean
            Get
                Return VM_PCD.IsPCDAccessible
            End Get
        End Property

        ''' <summary>
        ''' Always returns False in every build configuration. Anything bound to it treats the
        ''' application as a non-debug build.
        ''' </summary>
        Public ReadOnly Property IsDebugConfiguration As Boolean
            Get
                Return False
            End Get
        End Property

        Private _IsManualPCDConnectRequested As Boolean
        ''' <summary>
        ''' A notifying flag stored locally. Nothing in this class reads it.
        ''' </summary>
        Public Property IsManualPCDConnectRequested As Boolean
            Get
                Return _IsManualPCDConnectRequested
            End Get
            Set(value As Boolean)
                _IsManualPCDConnectRequested = value
                OnPropertyChanged(NameOf(IsManualPCDConnectRequested))
            End Set
        End Property

        ''' <summary>
        ''' Reads the application setting on every access, so it reflects the setting's current
        ''' value. No PropertyChanged is raised when the setting changes.
        ''' </summary>
        Public ReadOnly Property IsXMLButton_SwitchedOFF_FromCommandline As Boolean
            Get
                Return My.Settings.IsXMLExport_SwitchedOFF
            End Get
        End Property

        ''' <summary>
        ''' Operation reads and writes through this object, so assigning a different ClsCSVFeatures
        ''' also changes the value Operation reports. PropertyChanged is raised only for
        ''' CSVFeatures.
        ''' </summary>
        Public Property CSVFeatures As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures
            Get
                Return _CSVFeatures
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures)
                _CSVFeatures = value
                OnPropertyChanged(NameOf(CSVFeatures))
            End Set
        End Property

        ''' <summary>
        ''' Kept apart from CSVFeatures and CSVFeaturesToCompare. Each holds its own reference, and
        ''' none is derived from another.
        ''' </summary>
        Public Property CSVFeaturesMeasured As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures
            Get
                Return _CSVFeaturesMeasured
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures)
                _CSVFeaturesMeasured = value
                OnPropertyChanged(NameOf(CSVFeaturesMeasured))
            End Set
        End Property

        Private _IsCSVFileImported As Boolean
        ''' <summary>
        ''' A plain notifying flag. Importing does not set it automatically here; whoever performs
        ''' the import must assign it.
        ''' </summary>
        Public Property IsCSVFileImported As Boolean
            Get
                Return _IsCSVFileImported
            End Get
            Set(value As Boolean)
                _IsCSVFileImported = value
                OnPropertyChanged(NameOf(IsCSVFileImported))
            End Set
        End Property

        Public Property IsIterativeWKSAlignmentNotPresent As Boolean
            Get
                Return _IsIterativeWKSAlignmentNotPresent
            End Get
            Set(value As Boolean)
                _IsIterativeWKSAlignmentNotPresent = value
                OnPropertyChanged(NameOf(IsIterativeWKSAlignmentNotPresent))
            End Set
        End Property

        Private _IsXYZFolderPresent As Boolean
        Public Property IsXYZFolderPresent As Boolean
            Get
                Return _IsXYZFolderPresent
            End Get
            Set(value As Boolean)
                _IsXYZFolderPresent = value
                OnPropertyChanged(NameOf(IsXYZFolderPresent))
            End Set
        End Property

        Private _IsLeftSideOnlySelected As Boolean
        ''' <summary>
        ''' The left, right and both-sides flags are independent. Setting one does not clear the
        ''' others, so keeping them exclusive is up to the caller or the binding.
        ''' </summary>
        Public Property IsLeftSideOnlySelected As Boolean
            Get
                Return _IsLeftSideOnlySelected
            End Get
            Set(value As Boolean)
                _IsLeftSideOnlySelected = value
                OnPropertyChanged(NameOf(IsLeftSideOnlySelected))
            End Set
        End Property

        Private _IsRightSideOnlySelected As Boolean
        Public Property IsRightSideOnlySelected As Boolean
            Get
                Return _IsRightSideOnlySelected
            End Get
            Set(value As Boolean)
                _IsRightSideOnlySelected = value
                OnPropertyChanged(NameOf(IsRightSideOnlySelected))
            End Set
        End Property

        Public Property IsBothSidesSelected As Boolean
            Get
                Return _IsBothSidesSelected
            End Get
            Set(value As Boolean)
                _IsBothSidesSelected = value
                OnPropertyChanged(NameOf(IsBothSidesSelected))
            End Set
        End Property

        Private _IsPPTImported As Boolean
        ''' <summary>
        ''' A stored, notifying flag. Nothing here ties it to IsCSVFileImported.
        ''' </summary>
        Public Property IsPPTImported As Boolean
            Get
                Return _IsPPTImported
            End Get
            Set(value As Boolean)
                _IsPPTImported = value
                OnPropertyChanged(NameOf(IsPPTImported))
            End Set
        End Property

        ''' <summary>
        ''' Both section-plane views are Nothing until assigned, and only reassignment is announced.
        ''' </summary>
        Public Property SectionCutPlanesView As SectionCutPlanesView
            Get
                Return _SectionCutPlanesView
            End Get
            Set(value As SectionCutPlanesView)
                _SectionCutPlanesView = value
                OnPropertyChanged(NameOf(SectionCutPlanesView))
            End Set
        End Property

        Public Property WriteSectionPlanesToPCD As ClsWriteSectionPlanesToPCDView
            Get
                Return _WriteSectionPlanesToPCD
            End Get
            Set(value As ClsWriteSectionPlanesToPCDView)
                _WriteSectionPlanesToPCD = value
                OnPropertyChanged(NameOf(WriteSectionPlanesToPCD))
            End Set
        End Property

        Private _IsAutoInsertMovesRequested As Boolean
        ''' <summary>
        ''' A notifying flag. Its effect depends on code that reads it.
        ''' </summary>
        Public Property IsAutoInsertMovesRequested As Boolean
            Get
                Return _IsAutoInsertMovesRequested
            End Get
            Set(value As Boolean)
                _IsAutoInsertMovesRequested = value
                OnPropertyChanged(NameOf(IsAutoInsertMovesRequested))
            End Set
        End Property

        Private _Messprogramm As ClsMessprogramm
        ''' <summary>
        ''' Notifies on reassignment. The active program's view and presenter are held in separate
        ''' properties and are not updated from this one.
        ''' </summary>
        Public Property Messprogramm As ClsMessprogramm
            Get
                Return _Messprogramm
            End Get
            Set(value As ClsMessprogramm)
                _Messprogramm = value
                OnPropertyChanged(NameOf(Messprogramm))
            End Set
        End Property

        Public Property IsAttachedWrappedPPsHaveBeenVerified As Boolean
            Get
                Return _IsAttachedWrappedPPsHaveBeenVerified
            End Get
            Set(value As Boolean)
                _IsAttachedWrappedPPsHaveBeenVerified = value
                OnPropertyChanged(NameOf(IsAttachedWrappedPPsHaveBeenVerified))
            End Set
        End Property

        Public Property ActiveMessprogammView As ClsMessprogrammView
            Get
                Return _ActiveMessprogammView
            End Get
            Set(value As ClsMessprogrammView)
                _ActiveMessprogammView = value
                OnPropertyChanged(NameOf(ActiveMessprogammView))
            End Set
        End Property

        ''' <summary>
        ''' Reads are not marshalled. Only the setter switches to the UI thread.
        ''' </summary>
        Public Property IsBusy As Boolean
            Get
                Return _IsBusy
            End Get
            Set(value As Boolean)
                ' When a WPF dispatcher exists and the caller is on another thread, the setter
                ' re-runs itself through Dispatcher.Invoke. Invoke blocks the calling thread until
                ' the UI thread has stored the value and raised PropertyChanged. On the UI thread,
                ' or with no Application.Current, the value is stored directly on the calling
                ' thread.
                If Application.Current?.Dispatcher IsNot Nothing AndAlso Not Application.Current.Dispatcher.CheckAccess() Then
                    Application.Current.Dispatcher.Invoke(New Action(Sub() IsBusy = value))
                    ' Returns so the value is not also written from the background thread. The
                    ' nested call on the UI thread has already done the write.
                    Return
                End If
                _IsBusy = value
                OnPropertyChanged(NameOf(IsBusy))
            End Set
        End Property

#End Region

#Region "Services"

        ''' <summary>
        ''' The four shared setters reject Nothing with ArgumentNullException and replace the
        ''' service for every instance. They must run before instances need the services. An
        ''' instance that has already subscribed keeps the localization service it copied, even if a
        ''' new one is set later.
        ''' </summary>
        Public Shared Sub SetDialogService(dialogService As Services.IUserDialogService)
            ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
            s_dialogService = dialogService
        End Sub

        Public Shared Sub SetFileDialogService(fileDialogService As Services.IFileDialogService)
            ArgumentNullException.ThrowIfNull(fileDialogService, NameOf(fileDialogService))
            s_fileDialogService = fileDialogService
        End Sub

        Public Shared Sub SetLocalizationService(localizationService As Services.ILocalizationService)
            ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
            s_localizationService = localizationService
        End Sub

        Public Shared Sub SetCsvSettingsRepository(repository As Services.ICsvSettingsRepository)
            ArgumentNullException.ThrowIfNull(repository, NameOf(repository))
            s_settingsRepository = repository
        End Sub

        ''' <summary>
        ''' The flag keeps repeated calls from attaching the handler twice. If no shared service is
        ''' set yet, the flag stays False, so a later call can still subscribe. The copied reference
        ''' lets Dispose detach from the same service it attached to.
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

        ''' <summary>
        ''' Forwards culture changes from the localization service to RefreshLocalizedStrings. The
        ''' sender and event data are not used.
        ''' </summary>
        Private Sub OnCultureChanged(ByVal sender As Object, ByVal e As EventArgs)
            RefreshLocalizedStrings()
        End Sub

        ''' <summary>
        ''' Raises PropertyChanged for each localized menu header so bound menus re-read their text
        ''' in the new culture. A new localized header property is refreshed on a culture change
        ''' only if it is added to this list.
        ''' </summary>
        Private Sub RefreshLocalizedStrings()
            OnPropertyChanged(NameOf(MenuItem_MarkAll_Header))
            OnPropertyChanged(NameOf(MenuItem_UnmarkAll_Header))
            OnPropertyChanged(NameOf(MenuItem_View_Header))
            OnPropertyChanged(NameOf(MenuItem_ExportToIP_Header))
            OnPropertyChanged(NameOf(MenuItem_ExportMarkedToIP_Header))
        End Sub

#End Region

#Region "Disposable / Cancellation"

        ''' <summary>
        ''' Safe to call more than once: the _disposed flag makes later calls do nothing. Removing
        ''' the handler matters because the service's event holds a delegate that references this
        ''' view model. Without removal, the service keeps the view model reachable.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not _disposed Then
                _disposed = True
                If _localizationSubscribed AndAlso _localizationService IsNot Nothing Then
                    RemoveHandler _localizationService.CultureChanged, AddressOf OnCultureChanged
                    _localizationSubscribed = False
                End If
                ' Cancellation runs before the token source is disposed and cleared.
                CancelCurrentOperation()
                If _importCts IsNot Nothing Then
                    _importCts.Dispose()
                    _importCts = Nothing
                End If
                GC.SuppressFinalize(Me)
            End If
        End Sub

        ''' <summary>
        ''' Cancels whatever operation is running before a new CancellationTokenSource replaces
        ''' _importCts. Each import therefore gets a fresh token, an earlier import sees
        ''' cancellation once a new one starts, and Dispose later cancels and disposes only the
        ''' source current at that time.
        ''' </summary>
        Private Function BeginImportOperation() As CancellationToken
            CancelCurrentOperation()
            _importCts = New CancellationTokenSource()
            Return _importCts.Token
        End Function

#End Region

    End Class
End Namespace
