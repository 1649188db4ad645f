' Wraps the shared oCSVSettings object as a bindable view model for a property grid, and writes
' most changes to an XML file in the user's application-data folder. The constructor makes sure
' that folder and a DefaultCSVSettings.xml file exist. It keeps references to the settings object
' and to the parent ViewModel_CSVFeatures, then forces some company-dependent write flags and the
' coordinate system. Nearly every setter follows one sequence: store the value in _Settings,
' serialize the whole object to FISettings if that file exists, then raise PropertyChanged. Some
' getters hide stored values depending on Firma, and some setters reach into the parent's
' workspace to show, hide or add panes. CalculateOptimalThreadCount derives a recommended thread
' count from the processor count.
Imports Common.CommonEnumerations
Imports Common.CSVSettings
Imports Common.Math
Imports Common.ProcessINSFile
Imports CSVConverter.Common
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports System.Windows.Media.Media3D
Imports Common.WpfCustomControlLib.SimplePropertyGrid


Namespace ViewModel

	''' <summary>
	''' Class ViewModel_Settings
	''' </summary>
	Public Class ViewModel_Settings
		Implements INotifyPropertyChanged

		''' <summary>
		''' Every wrapper property reads and writes through this object, so assigning a different
		''' object here redirects all of them at once.
		''' </summary>
		<Browsable(False)>
		Public Property _Settings As ProcessINSFile.oCSVSettings
		''' <summary>
		''' Built from the Windows Forms CompanyName and ProductName under the application-data
		''' folder. It is initialized before the constructor body runs, which is why the constructor
		''' can test DI.Exists straight away.
		''' </summary>
		Public Property DI As New IO.DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\" & System.Windows.Forms.Application.CompanyName & "\" & System.Windows.Forms.Application.ProductName)
		''' <summary>
		''' Assigned only in the constructor. Most setters call FISettings.Exists, so they depend on
		''' the constructor having got past the assignment below without an exception.
		''' </summary>
		Public Property FISettings As FileInfo

		''' <summary>
		''' Used as the prefix in trace messages and as the error-dialog caption.
		''' </summary>
		Const ConstClassName As String = "ViewModel_Settings"

		''' <summary>
		''' Raised only by the Firma setter, after the company-dependent write flags have been
		''' adjusted.
		''' </summary>
		Public Event PropertyFirmaChanged As PropertyFirmaChangedEventHandler
		Public Delegate Sub PropertyFirmaChangedEventHandler(sender As Object, e As PropertyChangedEventArgs)

		''' <summary>
		''' Raised only by the EnumShowIppFeatureMode setter, before the settings file is written.
		''' </summary>
		Public Event SettingsPropertyHasChanged As SettingsPropertyHasChangedEventHandler
		Public Delegate Sub SettingsPropertyHasChangedEventHandler(sender As Object, e As PropertyChangedEventArgs)


		''' <summary>
		''' The constructor only makes sure the settings file exists; it never reads values back
		''' from it. The values come from the Settings object the caller passes in.
		''' </summary>
		Sub New(ByRef Settings As ProcessINSFile.oCSVSettings, ByRef parent As ViewModel_CSVFeatures)
			Dim strMethodeName As String = $"{ConstClassName} - Sub New()"

			Try
				' DirectoryInfo.Create also creates any missing parent folders, such as the
				' company folder.
				If Not DI.Exists Then DI.Create()
				' The file name is fixed, so every instance of this view model writes to the same
				' file.
				FISettings = New FileInfo(DI.FullName & "\DefaultCSVSettings.xml")
				' Create returns an open FileStream; disposing it at once releases the handle so
				' later XMLSerialize calls can open the file. An existing file is left untouched,
				' and a new one starts empty.
				If Not FISettings.Exists Then FISettings.Create().Dispose()
				' FileInfo caches its state when Exists is first read on the line above. Without
				' Refresh, Exists would still report False after the create, and every setter
				' would silently skip saving.
				FISettings.Refresh()
				' A file that is still missing is only traced. The object is still built, and
				' changes then stay in memory because the setters check Exists.
				If Not FISettings.Exists Then
					Trace.WriteLine("Error - DefaultSettingsFile does not exist : " & FISettings.FullName)
				Else
					Trace.WriteLine("DefaultSettingsFile : " & FISettings.FullName)
				End If

				' The parent must be set here, because later code such as CommandsView and the
				' pane-handling setters reaches through VM_CSVFeatures.
				_VM_CSVFeatures = parent
				_Settings = Settings

				''''''''''''''''''''''''''''''''''''''''''''''''''''
				'' Die Variable IsWriteLabels kann aufgrund der 
				'' Kundenvorgaben nicht auf false geschaltet 
				'' werden. Aus diesem Grunde ist die Variable 
				'' aus der Firmeneinstellung (Settings.Firma) vor-
				'' behalten.
				''''''''''''''''''''''''''''''''''''''''''''''''''''
				Select Case _Settings.Firma
					' These assignments go directly to _Settings, not through the properties, so
					' they neither write the file nor raise notifications. They take effect on the
					' next save done by any setter.
					Case ENUM_COMPANIES.WELRIREN_AT1
						_Settings.IsWriteGroups = False
						_Settings.IsWriteCSVGroup = False
						_Settings.IsWriteLabels = False
					' At construction, every company other than WELRIREN_AT1 gets IsWriteCSVGroup
					' False. The Firma setter sets the same flag True for these companies, so the
					' result depends on whether the company was set at startup or changed later.
					Case Else
						_Settings.IsWriteLabels = True
						_Settings.IsWriteCSVGroup = False
				End Select
				' The title is a localized resource string, not a persisted setting.
				_Title = Services.MiscViewModelLocalization.GetString("Displayname_ImportSettings")

				'Important - Hidden !!
				Koordinatensystem = ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.Arm

				' This is the first assignment, so _SelectedCulture is still Nothing and the
				' setter only stores the culture, without comparing languages or saving. The
				' Koordinatensystem assignment just before it goes through its property setter, so
				' it has already saved the file and raised PropertyChanged.
				SelectedCulture = CSVSettings.SelectedCulture
			Catch ex As Exception
				' Any exception in the steps above goes to an error dialog, and the constructor
				' then returns normally. The object may be only partly set up, for example without
				' FISettings or without the parent.
				WindowDialogServices.DialogService.ShowError(ex.Message, strMethodeName)
			End Try
		End Sub

		''' <summary>
		''' The parent view model gives access to the command, workspace and filter-pane view models
		''' that some setters below modify.
		''' </summary>
		Private _VM_CSVFeatures As ViewModel_CSVFeatures

		<Browsable(False)> _
		Public Property VM_CSVFeatures As ViewModel_CSVFeatures
			Get
				Return _VM_CSVFeatures
			End Get
			Set(ByVal value As ViewModel_CSVFeatures)
				' Replacing the parent raises no notification, so bindings to CommandsView are not
				' refreshed.
				_VM_CSVFeatures = value
			End Set
		End Property

		''' <summary>
		''' Returns Nothing while no parent is set. IsAutoLoadMR checks for this before it runs a
		''' command.
		''' </summary>
		Public ReadOnly Property CommandsView As ViewModel_Commands
			Get
				If VM_CSVFeatures IsNot Nothing Then
					Return VM_CSVFeatures.VM_Commands
				Else
					Return Nothing
				End If
			End Get
		End Property

		''' <summary>
		''' Exposes the same object as _Settings, read-only. SelectedCulture writes SelectedLanguage
		''' through it.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property CSVSettings As ProcessINSFile.oCSVSettings
			Get
				Return _Settings
			End Get
		End Property

		''' <summary>
		''' Only applies when Firma is IPP_DMS. For any other company the getter returns False, and
		''' the setter ignores the value but still raises PropertyChanged.
		''' </summary>
		Public Property IsLastImportIPPDms As Boolean
			Get
				Select Case Firma
					Case ENUM_COMPANIES.IPP_DMS
						Return _Settings.IsLastImportIPPDms
					Case Else
						Return False
				End Select
			End Get
			Set(value As Boolean)
				Select Case Firma
					Case ENUM_COMPANIES.IPP_DMS
						_Settings.IsLastImportIPPDms = value
						' The file is saved only inside the IPP_DMS branch, because the value is
						' only stored there.
						If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				End Select
				OnPropertyChanged("IsLastImportIPPDms")
			End Set
		End Property


		''' <summary>
		''' Typical wrapper: each set rewrites the whole serialized settings object, not just one
		''' field. If the file has gone missing, the change is kept in memory only.
		''' </summary>
		Public Property IsAskedForFixtureAdjustmentDuringMainAlignmentLoop As Boolean
			Get
				Return _Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop
			End Get
			Set(value As Boolean)
				_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsAskedForFixtureAdjustmentDuringMainAlignmentLoop")
			End Set
		End Property

		Public Property IsStandardpartFromToolkitFolder As Boolean
			Get
				Return _Settings.IsStandardpartFromToolkitFolder
			End Get
			Set(value As Boolean)
				_Settings.IsStandardpartFromToolkitFolder = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsStandardpartFromToolkitFolder")
			End Set
		End Property

		''' <summary>
		''' Changing the company also rewrites several dependent write flags and raises
		''' PropertyFirmaChanged, so grid items marked VisibleWhen Firma can change their
		''' visibility.
		''' </summary>
		Public Property Firma As ENUM_COMPANIES
			Get
				Return _Settings.Firma
			End Get
			Set(ByVal value As ENUM_COMPANIES)
				_Settings.Firma = value
				' The file is saved before the Select below changes the dependent flags. Those
				' flag changes therefore stay in memory only until some later setter saves again.
				SerializeSettings()
				OnPropertyChanged("Firma")

				Select Case value
					' WELRIREN_AT1 clears three write flags, but only IsWriteGroups raises a
					' notification. Bindings to the other two keep their old values until they
					' read again.
					Case ENUM_COMPANIES.WELRIREN_AT1
						_Settings.IsWriteGroups = False
						OnPropertyChanged("IsWriteGroups")
						_Settings.IsWriteCSVGroup = False
						_Settings.IsWriteLabels = False
					' For every other company, labels and CSV groups are switched on.
					Case Else
						_Settings.IsWriteLabels = True
						_Settings.IsWriteCSVGroup = True
				End Select

				' Raised last, so handlers already see the adjusted write flags.
				RaiseEvent PropertyFirmaChanged(Me, New PropertyChangedEventArgs("Firma"))
			End Set
		End Property

		''' <summary>
		''' Shared by Firma and EnumShowIppFeatureMode. Other setters repeat the same Exists check
		''' inline.
		''' </summary>
		Private Sub SerializeSettings()
			If FISettings.Exists Then
				_Settings.XMLSerialize(FISettings.FullName)
			End If
		End Sub

		''' <summary>
		''' The getter ignores the stored ShowIppFeatureMode. It returns FEATURES only when Firma is
		''' IPP_DMS and the last-import flag is True, and BOTH in every other case. So a value set
		''' here is saved but not read back through this property.
		''' </summary>
		Public Property EnumShowIppFeatureMode() As ENUM_SHOW_IPPFEATURE_MODE
			Get
				Dim myEnum As ENUM_SHOW_IPPFEATURE_MODE
				If IsLastImportIPPDms = True Then
					myEnum = ENUM_SHOW_IPPFEATURE_MODE.FEATURES
				Else
					myEnum = ENUM_SHOW_IPPFEATURE_MODE.BOTH
				End If
				Return myEnum
			End Get
			Set(ByVal value As ENUM_SHOW_IPPFEATURE_MODE)
				_Settings.ShowIppFeatureMode = value
				' Raised before the file write, so handlers see the new value in memory while the
				' file may still hold the old one.
				RaiseEvent SettingsPropertyHasChanged(Me, New PropertyChangedEventArgs("EnumShowIppFeatureMode"))
				SerializeSettings()
				OnPropertyChanged("EnumShowIppFeatureMode")
			End Set
		End Property

		Public Property SearchWithLike As String
			Get
				Return _Settings.SearchWithLike
			End Get
			Set(ByVal value As String)
				_Settings.SearchWithLike = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("SearchWithLike")
			End Set
		End Property

		''' <summary>
		''' The Firma setter and the constructor also change this flag directly in _Settings,
		''' without going through this setter.
		''' </summary>
		Public Property IsWriteGroups As Boolean
			Get
				Return _Settings.IsWriteGroups
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsWriteGroups = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsWriteGroups")
			End Set
		End Property

		''' <summary>
		''' Shown in the property grid only while Firma is WELRIREN_AT1.
		''' </summary>
		<VisibleWhen("Firma", ENUM_COMPANIES.WELRIREN_AT1)>
		Public Property IsWriteStructurLabels As Boolean
			Get
				Return _Settings.IsWriteStructurLabels
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsWriteStructurLabels = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsWriteStructurLabels")
			End Set
		End Property

		''' <summary>
		''' This item is shown or hidden in the grid according to Firma, the same way
		''' IsWriteStructurLabels is.
		''' </summary>
		<VisibleWhen("Firma", ENUM_COMPANIES.WELRIREN_AT1)>
		Public Property IsWritePCDAutoFeatureIfSupported As Boolean
			Get
				Return _Settings.IsWritePCDAutoFeatureIfSupported
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsWritePCDAutoFeatureIfSupported = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsWritePCDAutoFeatureIfSupported")
			End Set
		End Property

		''' <summary>
		''' The getter returns False whatever value was stored, so the grid always shows this as
		''' unchecked.
		''' </summary>
		Public Property IsPCDVisible As Boolean
			Get
				Dim myPCDIsVisible As Boolean = False

				Return myPCDIsVisible
			End Get
			Set(ByVal value As Boolean)
				' This setter stores the flag but never saves the file. The flag reaches disk only
				' when another setter serializes the settings.
				_Settings.IsPCDVisible = value
				' The PCD view is updated only when the whole chain from parent to PCD object is
				' present. Otherwise only the stored flag changes.
				If VM_CSVFeatures IsNot Nothing AndAlso VM_CSVFeatures.VM_AvalonWorkspace IsNot Nothing AndAlso VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD IsNot Nothing AndAlso VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD IsNot Nothing Then
					VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD.Visible = value
					VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.IsPCDVisible = value
					' Assigning VM_PCD to itself runs that property's setter again with the same
					' instance, so whatever it does on assignment is repeated.
					VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD = VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD
				End If
				OnPropertyChanged("IsPCDVisible")
			End Set
		End Property

		Public Property IsWriteTip As Boolean
			Get
				Return _Settings.IsWriteTip
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsWriteTip = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsWriteTip")
			End Set
		End Property

		''' <summary>
		''' Dieser Property-Zugriff gibt den zuletzt eingegebenen Label-Namen zurück.
		''' </summary>
		Public Property InsertAtLabel As String
			Get
				Return _Settings.InsertAtLabel
			End Get
			Set(value As String)
				_Settings.InsertAtLabel = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("InsertAtLabel")
			End Set
		End Property

		Public Property IsAssignArmEnvironmentDuringImport As Boolean
			Get
				Return _Settings.IsAssignArmEnvironmentDuringImport
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsAssignArmEnvironmentDuringImport = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsAssignArmEnvironmentDuringImport")
			End Set
		End Property

		<Browsable(False)> _
		Public Property IsSchreibenFromEventSelected As Boolean
			Get
				Return _Settings.IsSchreibenFromEventSelected
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsSchreibenFromEventSelected = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsSchreibenFromEventSelected")
			End Set
		End Property

		''' <summary>
		''' The constructor sets this to Arm through this setter on every start, so any other value
		''' saved earlier is overwritten and saved again at startup.
		''' </summary>
		Public Property Koordinatensystem As ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM
			Get
				Return _Settings.Koordinatensystem
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM)
				_Settings.Koordinatensystem = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("Koordinatensystem")
			End Set
		End Property

		Public Property LochSuchlauftiefeModus As ProcessINSFile.oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE
			Get
				Return _Settings.LochSuchlauftiefeModus
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE)
				_Settings.LochSuchlauftiefeModus = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("LochSuchlauftiefeModus")
			End Set
		End Property

		''' <summary>
		''' Shown in the grid only while LochSuchlauftiefeModus is BenutzerDefiniert. The value is
		''' stored without a range check.
		''' </summary>
		<VisibleWhen("LochSuchlauftiefeModus", ProcessINSFile.oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE.BenutzerDefiniert)>
		Public Property BenutzerDefinierteLochSuchlauftiefe As Double
			Get
				Return _Settings.BenutzerDefinierteLochSuchlauftiefe
			End Get
			Set(ByVal value As Double)
				_Settings.BenutzerDefinierteLochSuchlauftiefe = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("BenutzerDefinierteLochSuchlauftiefe")
			End Set
		End Property

		Public Property LangesLochAusrichten As ProcessINSFile.oCSVSettings.ENUM_JANEIN
			Get
				Return _Settings.LangesLochAusrichten
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_JANEIN)
				_Settings.LangesLochAusrichten = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("LangesLochAusrichten")
			End Set
		End Property

		Public Property InsertAtMode As ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE
			Get
				Return _Settings.InsertAtMode
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE)
				_Settings.InsertAtMode = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("InsertAtMode")
			End Set
		End Property

		Public Property ProbeFileName As String
			Get
				Return _Settings.ProbeFileName
			End Get
			Set(ByVal value As String)
				_Settings.ProbeFileName = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("ProbeFileName")
			End Set
		End Property

		''' <summary>
		''' The T1 to T3 arm and probe offsets below all follow the same store, save and notify
		''' sequence, without any validation of the point.
		''' </summary>
		Public Property OffsetArmPoint_T1A0B0 As WAI.Point
			Get
				Return _Settings.OffsetArmPoint_T1A0B0
			End Get
			Set(ByVal value As WAI.Point)
				_Settings.OffsetArmPoint_T1A0B0 = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("OffsetArmPoint_T1A0B0")
			End Set
		End Property

		Public Property OffsetArmPoint_T2A0B0 As WAI.Point
			Get
				Return _Settings.OffsetArmPoint_T2A0B0
			End Get
			Set(ByVal value As WAI.Point)
				_Settings.OffsetArmPoint_T2A0B0 = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("OffsetArmPoint_T2A0B0")
			End Set
		End Property

		Public Property OffsetArmPoint_T3A0B0 As WAI.Point
			Get
				Return _Settings.OffsetArmPoint_T3A0B0
			End Get
			Set(ByVal value As WAI.Point)
				_Settings.OffsetArmPoint_T3A0B0 = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("OffsetArmPoint_T3A0B0")
			End Set
		End Property

		Public Property OffsetTaster_T1A0B0 As WAI.Point
			Get
				Return _Settings.OffsetTaster_T1A0B0
			End Get
			Set(ByVal value As WAI.Point)
				_Settings.OffsetTaster_T1A0B0 = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("OffsetTaster_T1A0B0")
			End Set
		End Property

		Public Property OffsetTaster_T2A0B0 As WAI.Point
			Get
				Return _Settings.OffsetTaster_T2A0B0
			End Get
			Set(ByVal value As WAI.Point)
				_Settings.OffsetTaster_T2A0B0 = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("OffsetTaster_T2A0B0")
			End Set
		End Property

		Public Property OffsetTaster_T3A0B0 As WAI.Point
			Get
				Return _Settings.OffsetTaster_T3A0B0
			End Get
			Set(ByVal value As WAI.Point)
				_Settings.OffsetTaster_T3A0B0 = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("OffsetTaster_T3A0B0")
			End Set
		End Property

		Public Property ResolutionBAxis As Double
			Get
				Return _Settings.ResolutionBAxis
			End Get
			Set(ByVal value As Double)
				_Settings.ResolutionBAxis = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("ResolutionBAxis")
			End Set
		End Property

		Public Property InkrementB As Double
			Get
				Return _Settings.InkrementB
			End Get
			Set(ByVal value As Double)
				_Settings.InkrementB = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("InkrementB")
			End Set
		End Property

		Public Property MultiplikantInkrementB As ProcessINSFile.oCSVSettings.ENUM_EINSZWEIDREI
			Get
				Return _Settings.MultiplikantInkrementB
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_EINSZWEIDREI)
				_Settings.MultiplikantInkrementB = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("MultiplikantInkrementB")
			End Set
		End Property
		Public Property IPDFileName As String
			Get
				Return _Settings.IPDFileName
			End Get
			Set(ByVal value As String)
				_Settings.IPDFileName = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IPDFileName")
			End Set
		End Property

		''' <summary>
		''' This setter saves but raises no PropertyChanged, so bound views do not refresh on
		''' change.
		''' </summary>
		Public Property LastSelectedBMWIppDMSExportFile As String
			Get
				Return _Settings.LastSelectedBMWIppDMSExportFile
			End Get
			Set(value As String)
				_Settings.LastSelectedBMWIppDMSExportFile = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
			End Set
		End Property

		Public Property DefaultStandardPartFileName As String
			Get
				Return _Settings.DefaultStandardPartFileName
			End Get
			Set(value As String)
				_Settings.DefaultStandardPartFileName = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("DefaultStandardPartFileName")
			End Set
		End Property

		Public Property IsVWNormSchritteSchreiben As Boolean
			Get
				Return _Settings.IsVWNormSchritteSchreiben
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsVWNormSchritteSchreiben = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsVWNormSchritteSchreiben")
			End Set
		End Property

		Public Property Suchlauf1 As ProcessINSFile.oCSVSettings.ENUM_SUCHLAUF
			Get
				Return _Settings.Suchlauf1
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_SUCHLAUF)
				_Settings.Suchlauf1 = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("Suchlauf1")
			End Set
		End Property

		''' <summary>
		''' The view-model name PointTyp maps to the stored field PointType. Notifications use the
		''' view-model name.
		''' </summary>
		Public Property PointTyp As ProcessINSFile.oCSVSettings.ENUM_POINTTYP
			Get
				Return _Settings.PointType
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_POINTTYP)
				_Settings.PointType = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("PointTyp")
			End Set
		End Property

		Public Property Bereich As ProcessINSFile.oCSVSettings.ENUM_BEREICH
			Get
				Return _Settings.Bereich
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_BEREICH)
				_Settings.Bereich = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("Bereich")
			End Set
		End Property

		Public Property IsXYZOutputUnconditioned As Boolean
			Get
				Return _Settings.IsXYZOutputUnconditioned
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsXYZOutputUnconditioned = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsXYZOutputUnconditioned")
			End Set
		End Property

		Public Property OuputCase As ProcessINSFile.oCSVSettings.ENUM_OUTPUT
			Get
				Return _Settings.OuputCase
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_OUTPUT)
				_Settings.OuputCase = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("OuputCase")
			End Set
		End Property

		''' <summary>
		''' Shares its enum type with InsertAtMode but is stored separately as DimensionWriteAtMode.
		''' </summary>
		Public Property DimensionWriteAt As ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE
			Get
				Return _Settings.DimensionWriteAtMode
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE)
				_Settings.DimensionWriteAtMode = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("DimensionWriteAt")
			End Set
		End Property

		Public Property DimensionsInsertAtLabel As String
			Get
				Return _Settings.DimensionsInsertAtLabel
			End Get
			Set(value As String)
				_Settings.DimensionsInsertAtLabel = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("DimensionsInsertAtLabel")
			End Set
		End Property

		Public Property DimensionTolerance As Double
			Get
				Return _Settings.DimensionTolerance
			End Get
			Set(value As Double)
				' This value and the next two are saved when set, like the other settings.
				_Settings.DimensionTolerance = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("DimensionTolerance")
			End Set
		End Property

		Public Property DimensionAxisForSurfaceVector As String
			Get
				Return _Settings.DimensionAxisForSurfaceVector
			End Get
			Set(value As String)
				_Settings.DimensionAxisForSurfaceVector = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("DimensionAxisForSurfaceVector")
			End Set
		End Property

		Public Property CreateDimensions As Boolean
			Get
				Return _Settings.CreateDimensions
			End Get
			Set(value As Boolean)
				_Settings.CreateDimensions = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("CreateDimensions")
			End Set
		End Property

		Public Property AdjustFixturingCase As ProcessINSFile.oCSVSettings.ENUM_FIXTURING_CASE
			Get
				Return _Settings.AdjustFixturingCase
			End Get
			Set(value As ProcessINSFile.oCSVSettings.ENUM_FIXTURING_CASE)
				_Settings.AdjustFixturingCase = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("AdjustFixturingCase")
			End Set
		End Property

		Public Property IsFullScreenComment As ProcessINSFile.oCSVSettings.ENUM_JANEIN
			Get
				Return _Settings.IsFullScreenComment
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_JANEIN)
				_Settings.IsFullScreenComment = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsFullScreenComment")
			End Set
		End Property

		''' <summary>
		''' The view-model name IsCenterlineFilterSelected maps to the stored field
		''' IsCenterlineVisible.
		''' </summary>
		Public Property IsCenterlineFilterSelected As Boolean
			Get
				Return _Settings.IsCenterlineVisible
			End Get
			Set(value As Boolean)
				_Settings.IsCenterlineVisible = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsCenterlineFilterSelected")
			End Set
		End Property

		Public Property IsShowMissingFeatures As Boolean
			Get
				Return _Settings.IsShowMissingFeatures
			End Get
			Set(value As Boolean)
				_Settings.IsShowMissingFeatures = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsShowMissingFeatures")
			End Set
		End Property

		''' <summary>
		''' Only OTHERS, WELRIREN_AT1 and BMW keep this flag. For every other company it reads as
		''' False, although the setter still stores and saves it.
		''' </summary>
		Public Property IsSearchOnCommentsEnabled As Boolean
			Get
				Select Case Firma
					Case ENUM_COMPANIES.OTHERS,
					 ENUM_COMPANIES.WELRIREN_AT1, ENUM_COMPANIES.BMW
						Return _Settings.IsSearchOnCommentsEnabled
					Case Else
						Return False
				End Select

			End Get
			Set(value As Boolean)
				_Settings.IsSearchOnCommentsEnabled = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsSearchOnCommentsEnabled")
			End Set
		End Property

		Public Property IsBitOnLayerFilterSelected As Boolean
			Get
				Return _Settings.IsBitOnLayerFilterSelected
			End Get
			Set(value As Boolean)
				_Settings.IsBitOnLayerFilterSelected = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsBitOnLayerFilterSelected")
			End Set
		End Property

		''' <summary>
		''' Only BMW, AUDI, EVLELIX and OTHERS see the stored value. For every other company it
		''' reads as False.
		''' </summary>
		Public Property IsBitOnLayerFilterEnabled As Boolean
			Get

				Select Case Firma
					Case ENUM_COMPANIES.BMW,
					 ENUM_COMPANIES.AUDI, ENUM_COMPANIES.EVLELIX,
					 ENUM_COMPANIES.OTHERS
						Return _Settings.IsBitOnLayerFilterEnabled
					Case Else
						Return False
				End Select
			End Get
			Set(value As Boolean)
				' Unlike IsPCDVisible, this setter does not guard against a missing parent, filter
				' pane or workspace. They must exist, or the setter throws before anything is
				' saved.
				_Settings.IsBitOnLayerFilterEnabled = value
				VM_CSVFeatures.VM_FilterBitOnLayerPane.IsBitOnLayerFilterSelected = value
				' Whether the pane is present is checked once, before any change, so both branches
				' below decide on the state before this call.
				Dim _vmAnchorExists As Boolean = VM_CSVFeatures.VM_AvalonWorkspace._files.Contains(VM_CSVFeatures.VM_FilterBitOnLayerPane)

				' Four cases: True and absent adds the pane and selects it; False and present
				' removes it; True and present, or False and absent, leaves the collection
				' unchanged.
				If _vmAnchorExists = True Then
					If value = False Then
						VM_CSVFeatures.VM_AvalonWorkspace._files.Remove(VM_CSVFeatures.VM_FilterBitOnLayerPane)
					End If
				End If

				' The pane is shown regardless of Firma, even though the getter reports False for
				' companies outside its list.
				If value = True AndAlso _vmAnchorExists = False Then
					VM_CSVFeatures.VM_AvalonWorkspace._files.Add(VM_CSVFeatures.VM_FilterBitOnLayerPane)
					VM_CSVFeatures.VM_FilterBitOnLayerPane.IsSelected = True
				End If

				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsBitOnLayerFilterEnabled")
			End Set
		End Property

		Public Property IsAnimatedSwitchBitOnLayerFilterEnabled As Boolean
			Get
				Return _Settings.IsAnimatedSwitchBitOnLayerFilterEnabled
			End Get
			Set(value As Boolean)
				_Settings.IsAnimatedSwitchBitOnLayerFilterEnabled = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsAnimatedSwitchBitOnLayerFilterEnabled")
			End Set
		End Property

		Public Property IsAutoLoadCSV As Boolean
			Get
				Return _Settings.IsAutoLoadCSV
			End Get
			Set(value As Boolean)
				_Settings.IsAutoLoadCSV = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsAutoLoadCSV")
			End Set
		End Property

		Public Property IsAutoLoadMR As Boolean
			Get
				Return _Settings.IsAutoLoadMR
			End Get
			Set(value As Boolean)
				_Settings.IsAutoLoadMR = value
				' Switching the flag on with a parent present runs the show-program command at
				' once, before the save. Setting True again when it is already True runs the
				' command again.
				If value = True AndAlso CommandsView IsNot Nothing Then CommandsView.Command_ShowMessprogramm.Execute(Nothing)
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsAutoLoadMR")
			End Set
		End Property

		Public Property LastSelectedFileForExportToDCA3Plus As String
			Get
				Return _Settings.LastSelectedFileForExportToDCA3Plus
			End Get
			Set(value As String)
				_Settings.LastSelectedFileForExportToDCA3Plus = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("LastSelectedFileForExportToDCA3Plus")
			End Set
		End Property


		Public Property ImportedFileFormat As ProcessINSFile.oCSVSettings.ENUM_IMPORT_FILEFORMAT
			Get
				Return _Settings.ImportedFileFormat
			End Get
			Set(ByVal value As ProcessINSFile.oCSVSettings.ENUM_IMPORT_FILEFORMAT)
				_Settings.ImportedFileFormat = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("ImportedFileFormat")
			End Set
		End Property

		Public Property IsZeigeRMEASDialog As Boolean
			Get
				Return _Settings.IsZeigeRMEASDialog
			End Get
			Set(value As Boolean)
				_Settings.IsZeigeRMEASDialog = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsZeigeRMEASDialog")
			End Set
		End Property

		Public Property IsShowXYZCoordColumn As Boolean
			Get
				Return _Settings.IsShowXYZCoordColumn
			End Get
			Set(value As Boolean)
				_Settings.IsShowXYZCoordColumn = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsShowXYZCoordColumn")
			End Set
		End Property

		Public Property IsAttachedPPVisible As Boolean
			Get
				Return _Settings.IsAttachedPPVisible
			End Get
			Set(value As Boolean)
				_Settings.IsAttachedPPVisible = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsAttachedPPVisible")
			End Set
		End Property

		Public Property IsChangemanagerSupportEnabledFor_Comments As Boolean
			Get
				Return _Settings.IsChangemanagerSupportEnabledFor_Comments
			End Get
			Set(value As Boolean)
				_Settings.IsChangemanagerSupportEnabledFor_Comments = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsChangemanagerSupportEnabledFor_Comments")
			End Set
		End Property

		Public Property IsChangemanagerSupportEnabledFor_Alignments As Boolean
			Get
				Return _Settings.IsChangemanagerSupportEnabledFor_Alignments
			End Get
			Set(value As Boolean)
				_Settings.IsChangemanagerSupportEnabledFor_Alignments = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsChangemanagerSupportEnabledFor_Alignments")
			End Set
		End Property

		Public Property Threshold_XYZ As String
			Get
				Return _Settings.Threshold_XYZ
			End Get
			Set(value As String)
				_Settings.Threshold_XYZ = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("Threshold_XYZ")
			End Set
		End Property

		Public Property Threshold_IJK As String
			Get
				Return _Settings.Threshold_IJK
			End Get
			Set(value As String)
				_Settings.Threshold_IJK = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("Threshold_IJK")
			End Set
		End Property

		Public Property Threshold_TOL As String
			Get
				Return _Settings.Threshold_TOL
			End Get
			Set(value As String)
				_Settings.Threshold_TOL = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("Threshold_TOL")
			End Set
		End Property

		Public Property Threshold_VAR As String
			Get
				Return _Settings.Threshold_VAR
			End Get
			Set(value As String)
				_Settings.Threshold_VAR = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("Threshold_VAR")
			End Set
		End Property

		Public Property Threshold_Mappen As Double
			Get
				Return _Settings.Threshold_Mappen
			End Get
			Set(value As Double)
				_Settings.Threshold_Mappen = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("Threshold_Mappen")
			End Set
		End Property

		Public Property IsMultiThreadingEnabled As Boolean
			Get
				' Only IPP, WELRIREN_AT1, BMW, IPP_DMS and OTHERS keep this flag. For every other
				' company it reads as False.
				Select Case Firma
					Case ENUM_COMPANIES.IPP,
						 ENUM_COMPANIES.WELRIREN_AT1, ENUM_COMPANIES.BMW,
						 ENUM_COMPANIES.IPP_DMS, ENUM_COMPANIES.OTHERS
						Return _Settings.IsMultiThreadingEnabled
					Case Else
						Return False
				End Select

			End Get
			Set(value As Boolean)
				_Settings.IsMultiThreadingEnabled = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsMultiThreadingEnabled")
			End Set
		End Property

		''' <summary>
		''' Shown only while IsMultiThreadingEnabled reads True. Because that getter returns False
		''' for companies outside its list, the field stays hidden for them even if the stored flag
		''' is True. No range check is applied to the count.
		''' </summary>
		<VisibleWhen("IsMultiThreadingEnabled", Nothing, VisibleWhenMatch.IsTrue)>
		Public Property NumberOfThreads As Integer
			Get
				Return _Settings.NumberOfThreads
			End Get
			Set(value As Integer)
				_Settings.NumberOfThreads = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("NumberOfThreads")
			End Set
		End Property

		Public Property SelectedAnchorable As Integer
			Get
				Return _Settings.SelectedAnchorable
			End Get
			Set(value As Integer)
				_Settings.SelectedAnchorable = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("SelectedAnchorable")
			End Set
		End Property

		Public Property ModuleReadOrder As Integer
			Get
				Return _Settings.ModuleReadOrder
			End Get
			Set(value As Integer)
				_Settings.ModuleReadOrder = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("ModuleReadOrder")
			End Set
		End Property

		''' <summary>
		''' Read-only here. It changes only when SelectedCulture switches to a different two-letter
		''' language.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property SelectedLanguage As String
			Get
				Return _Settings.SelectedLanguage
			End Get
		End Property

		<Browsable(False)> _
		Public Property SelectedProbeFile As String
			Get
				Return _Settings.SelectedProbeFile
			End Get
			Set(value As String)
				' This setter saves but raises no PropertyChanged.
				_Settings.SelectedProbeFile = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
			End Set
		End Property

		<Browsable(False)> _
		Public Property SelectedCarSide As ENUM_CARSIDE
			Get
				' CType on an enum does not validate, so a stored number outside ENUM_CARSIDE
				' comes back unchanged as an undefined member.
				Return CType(_Settings.SelectedCarside, ENUM_CARSIDE)
			End Get
			Set(ByVal value As ENUM_CARSIDE)
				_Settings.SelectedCarside = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("SelectedCarSide")
			End Set
		End Property

		<Browsable(False)> _
		Public Property SelectedGroupFilterExportESF As ENUM_FILTER_EXPORT_ESF
			Get
				' The stored value is cast to the enum, then checked with Enum.IsDefined before it
				' is returned.
				Dim myEnumSelectedFilter = CType(_Settings.SelectedGroupFilterExportESF, ENUM_FILTER_EXPORT_ESF)

				' An undefined stored number, such as one outside the enum's members, reads as
				' SETS. The stored number itself is not corrected until this setter runs.
				If System.Enum.IsDefined(GetType(ENUM_FILTER_EXPORT_ESF), myEnumSelectedFilter) Then
					Return myEnumSelectedFilter
				Else
					Return ENUM_FILTER_EXPORT_ESF.SETS
				End If

			End Get
			Set(ByVal value As ENUM_FILTER_EXPORT_ESF)
				_Settings.SelectedGroupFilterExportESF = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("SelectedGroupFilterExportESF")
			End Set
		End Property

#Region "Translations"


		''' <summary>
		''' Backing field that is not persisted directly. Only its two-letter language code reaches
		''' the settings file.
		''' </summary>
		Private _SelectedCulture As System.Globalization.CultureInfo
		<Browsable(False)> _
		Public Property SelectedCulture As System.Globalization.CultureInfo
			Get
				Return _SelectedCulture
			End Get
			Set(ByVal value As System.Globalization.CultureInfo)
				' The first assignment, from the constructor, only stores the culture. After that,
				' value must not be Nothing, because its TwoLetterISOLanguageName is read.
				If Not _SelectedCulture Is Nothing Then

					' An ordinal comparison of language codes: going from en-US to en-GB gives
					' "en" both times, so nothing is saved, while going from en-US to de-DE stores
					' "de" and saves.
					If Not String.Equals(_SelectedCulture.TwoLetterISOLanguageName, value.TwoLetterISOLanguageName) Then
						CSVSettings.SelectedLanguage = value.TwoLetterISOLanguageName
						If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
					End If
				End If

				' The culture is stored and notified even when the language code has not changed.
				_SelectedCulture = value
				OnPropertyChanged("SelectedCulture")
			End Set
		End Property

		''' <summary>
		''' Retrieve the last directory of a selected csv file.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property LastCSVDirectory As String
			Get
				' Read from the application's My.Settings, not from _Settings, so this value is
				' not part of the XML settings file.
				Return My.Settings.sLastSelectedCSVFileDirectory
			End Get
		End Property

		<Browsable(False)> _
		Public Property ImportedCSVFileList As List(Of String)
			Get
				' The getter returns the stored list itself. Adding to or removing from it does
				' not save the file; only assigning a list through the setter does.
				Return _Settings.ImportedCSVFileList
			End Get
			Set(ByVal value As List(Of String))
				' Assigning a list saves the file but raises no PropertyChanged.
				_Settings.ImportedCSVFileList = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
			End Set
		End Property

		<Browsable(False)> _
		Public Property ImportedIppDmsFileList As List(Of String)
			Get
				Return _Settings.ImportedIppDMSFileList
			End Get
			Set(ByVal value As List(Of String))
				_Settings.ImportedIppDMSFileList = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
			End Set
		End Property


		''' <summary>
		''' Protected so derived classes can set the title without triggering a notification.
		''' </summary>
		Protected _Title As String
		<Browsable(False)> _
		Public Property Title() As String
			Get
				Return _Title
			End Get
			Set(ByVal value As String)
				_Title = value
				OnPropertyChanged("Title")
			End Set
		End Property

		<Browsable(False)> _
		Public Property LastFileFormatForCoreViewExport As String
			Get
				Return _Settings.LastFileFormatForCoreViewExport
			End Get
			Set(ByVal value As String)
				' This setter saves but raises no notification, like the other hidden last-used
				' values.
				_Settings.LastFileFormatForCoreViewExport = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
			End Set
		End Property

#End Region


		<Browsable(False)> _
		Public Property IntervalTimer_PCD As Integer
			Get
				Return _Settings.IntervalTimer_PCD
			End Get
			Set(ByVal value As Integer)
				' The PCD and PP timer intervals are stored without a range check, and values of
				' zero or below pass through unchanged.
				_Settings.IntervalTimer_PCD = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IntervalTimer_PCD")
			End Set
		End Property

		<Browsable(False)> _
		Public Property IntervalTimer_PP As Integer
			Get
				Return _Settings.IntervalTimer_PP
			End Get
			Set(ByVal value As Integer)
				_Settings.IntervalTimer_PP = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IntervalTimer_PP")
			End Set
		End Property

		''' <summary>
		''' Dieser Parameter enthält den zuletzt importierten CMStatus als Dateiname raus.
		''' </summary>
		<Browsable(False)> _
		Public Property LetzteStatusCMDatei As String
			Get
				Return _Settings.LetzteStatusCMDatei
			End Get
			Set(ByVal value As String)
				_Settings.LetzteStatusCMDatei = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("LetzteStatusCMDatei")
			End Set
		End Property

		''' <summary>
		''' Sie können vor Erzeugung der CSV-Datei die Kommentare
		''' entfernen, die durch die CAD-Berechnung als Diff-Kommentar
		''' erzeugt wurden sind.
		''' </summary>
		Public Property IsRemoveMPCommentDuringCSVExport As Boolean
			Get
				Return _Settings.IsRemoveMPCommentDuringCSVExport
			End Get
			Set(ByVal value As Boolean)
				_Settings.IsRemoveMPCommentDuringCSVExport = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("IsRemoveMPCommentDuringCSVExport")
			End Set
		End Property

		''' <summary>
		''' Die maximale Anzahl an gefundenen Ergebnissen aus der CAD Berechnung
		''' 'NumberOfHitsForUpdateFromCAD'.
		''' </summary>
		''' <returns>
		''' Integer-Wert.
		''' </returns>
		Public Property NumberOfHits As Integer
			Get
				' The view-model name NumberOfHits maps to the stored field
				' NumberOfHitsForUpdateFromCAD.
				Return _Settings.NumberOfHitsForUpdateFromCAD
			End Get
			Set(ByVal value As Integer)
				_Settings.NumberOfHitsForUpdateFromCAD = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("NumberOfHits")
			End Set
		End Property

		''' <summary>
		''' Der Wert für die Suchlänge. Dieser muss vom Benutzer verstellt werden
		''' können.
		''' </summary>
		Public Property MaxSearchLength As Double
			Get
				Return _Settings.MaxSearchLength
			End Get
			Set(ByVal value As Double)
				_Settings.MaxSearchLength = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("MaxSearchLength")
			End Set
		End Property

		''' <summary>
		''' Die maximale Distanz zwischen ESF-Messwert zu CAD im Mittel.
		''' </summary>
		Public Property MaxDistanceESFToCAD As Double
			Get
				Return _Settings.MaxDistanceESFToCAD
			End Get
			Set(ByVal value As Double)
				_Settings.MaxDistanceESFToCAD = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("MaxDistanceESFToCAD")
			End Set
		End Property


		''' <summary>
		''' Zeigt den Dialog zur Auswahl der CAD-Tabelle.
		''' </summary>
		Public Property OpenESFDialog As Boolean
			Get
				' Always reads False, so the grid shows the option unchecked again after each
				' refresh. The setter still stores and saves the value the user chose.
				Return False
			End Get
			Set(ByVal value As Boolean)
				_Settings.OpenESFDialog = value
				If FISettings.Exists Then _Settings.XMLSerialize(FISettings.FullName)
				OnPropertyChanged("OpenESFDialog")
			End Set
		End Property

		''' <summary>
		''' Dynamisch berechnet die optimale Anzahl an Threads basierend auf:
		''' - Anzahl der CPU-Kerne
		''' - Sicherheitspuffer für COM-Interop (PC-DMIS COM-Calls)
		''' Dies erlaubt Off-lineprogrammierung ohne Blockierung auch bei CPU-lastigen Operationen.
		''' </summary>
		''' <returns>Optimale Thread-Anzahl (minimum 2, maximum 24)</returns>
		Public Function CalculateOptimalThreadCount() As Integer
			' Worked examples: 1 core gives 2; 4 gives 6; 5 gives CInt(7.5) = 8 and 7 gives
			' CInt(10.5) = 10, because CInt rounds halves to even; 12 gives 15; 20 gives 24; 64
			' gives 76.8, capped at 24.
			Try
				Dim cpuCores As Integer = Environment.ProcessorCount

				' Hyper-Threading berücksichtigen
				' Moderne CPUs haben 2+ Threads pro Kern, aber nicht alle verfügbar sind optimal
				' Empfehlung: Cores + Sicherheitspuffer, abhängig von Kernanzahl
				' Bei weniger Kernen: 1-2 Threads reservieren
				' Bei vielen Kernen: Konservativer sein, da COM-Willkür möglich ist

				Dim optimalThreads As Integer

				' Cases are tested in order and the first match wins, so each processor count
				' falls into exactly one range.
				Select Case cpuCores
					Case <= 2
						' Sehr wenige Kerne: mindestens max(2, cores) Threads
						optimalThreads = Math.Max(2, cpuCores)

					Case 3 To 4
						' 3-4 Kerne: Cores + 2 Puffer (z.B. 4 Kerne = 6 Threads)
						optimalThreads = cpuCores + 2

					Case 5 To 8
						' 5-8 Kerne: Cores * 1.5 (z.B. 6 Kerne = 9 Threads)
						optimalThreads = CInt(cpuCores * 1.5)

					Case 9 To 16
						' 9-16 Kerne: Cores * 1.25 (z.B. 12 Kerne = 15 Threads)
						optimalThreads = CInt(cpuCores * 1.25)

					Case > 16
						' Viele Kerne: Konservativer (z.B. 64 Kerne = max 24 Threads)
						' COM-Interop kann Kontextwechsel verursachen bei vielen Threads
						optimalThreads = Math.Min(24, CInt(cpuCores * 1.2))

					Case Else
						optimalThreads = 4
				End Select

				' Sicherstellen, dass Wert zwischen Min und Max liegt
				optimalThreads = Math.Max(2, Math.Min(32, optimalThreads))

				Trace.WriteLine($"{ConstClassName}.CalculateOptimalThreadCount: CPU-Kerne={cpuCores}, Empfohlene Threads={optimalThreads}")

				Return optimalThreads

			Catch ex As Exception
				' Any exception in the calculation falls back to a fixed 4 threads.
				Trace.WriteLine($"{ConstClassName}.CalculateOptimalThreadCount: Fehler - {ex.Message}. Verwende Fallback: 4 Threads")
				Return 4
			End Try
		End Function

		''' <summary>
		''' Gibt eine lesbare Info über die empfohlene Thread-Anzahl zurück
		''' Nützlich für UI-Beschreibungen und Benutzerfeedback.
		''' </summary>
		Public Function GetRecommendedThreadCountInfo() As String
			' Calling this also traces the calculation again. The recommendation is only reported;
			' NumberOfThreads is not changed.
			Dim recommendedCount As Integer = CalculateOptimalThreadCount()
			Dim cpuCores As Integer = Environment.ProcessorCount
			' A German-language message with the recommended count and the processor count on two
			' lines.
			Return $"Empfohlene Thread-Anzahl: {recommendedCount} (basierend auf {cpuCores} CPU-Kernen)" & Environment.NewLine &
				   $"Hinweis: Für COM-Interop mit PC-DMIS ist {recommendedCount} optimal für Ihre Hardware."
		End Function

		''' <summary>
		''' Bindings and the property grid listen here. The two custom events above are separate and
		''' are raised only by their own setters.
		''' </summary>
		Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

		''' <summary>
		''' Property names are passed as string literals, so renaming a property also means updating
		''' its string, or bound views stop refreshing. Derived classes can override this method to
		''' add behavior.
		''' </summary>
		Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End Sub

	End Class
End Namespace
