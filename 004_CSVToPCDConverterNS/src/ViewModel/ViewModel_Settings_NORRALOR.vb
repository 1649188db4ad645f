' Presents the converter's import settings in a property grid and keeps them in step with the
' shared ViewModel_Settings object (i_VM_Settings) and the parent ViewModel_CSVFeatures. Most
' properties read from and write to i_VM_Settings. Many setters also copy the value into
' _VM_CSVFeatures.CSVFeatures.CSVSettings, so the running conversion sees the change without a
' reload, and then raise PropertyChanged. Probe offsets are stored as Point values and shown as
' read-only formatted strings, so every point setter also notifies the string built from it. The
' DimensionTolerance setter walks every feature of the parent and rewrites the tolerance bounds
' that came from the default. The constructor must receive both the settings and the parent before
' any property is used, because the getters and setters dereference them without checks.
Imports Common
Imports Common.Enumerations
Imports Common.Localization.CSVConverterView
Imports Common.Localization.CSVConverterView.Localize
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Math.WAI
Imports Common.PCDConnect.ViewModel
Imports Common.PCDInfo
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib.SimplePropertyGrid
Imports CSVConverter.Common
Imports CSVConverter.Viewmodel
Imports IppDMSServiceLibrary
Imports System.IO
Imports System.Windows.Media.Imaging
Imports WindowDialogServices

Namespace ViewModel

	''' <summary>
	''' LocDisplayname supplies the localized caption of the settings pane. RefreshProperties.All
	''' tells a property grid to re-query every property after any edit, which keeps derived rows
	''' such as the Offset strings and InkrementB current.
	''' </summary>
	<LocDisplayname("Displayname_ImportSettings")>
	<ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)>
	Public Class ViewModel_Settings_NORRALOR
		Inherits SettingsToolViewModel




#Region "Constructors"

		''' <summary>
		''' Shared settings store behind almost every property. It is assigned only in the
		''' constructor. If it is Nothing, every getter that reads through it throws
		''' NullReferenceException.
		''' </summary>
		Public i_VM_Settings As ViewModel_Settings
		''' <summary>
		''' Used as this pane's ContentId and as the prefix of the constructor's error caption.
		''' </summary>
		Private Const ConstClassName As String = NameOf(ViewModel_Settings_Evlelix)
		Private _Name As String
		Private _ProbeHeadOrientation As String

		''' <summary>
		''' Stores the parent first and then the settings. A missing settings object throws inside
		''' the Try, so the error is shown in a dialog and the object is still built, but without
		''' ContentId, icon, title or event hook. The ByRef parameters are only read here; the
		''' caller's variables are never reassigned.
		''' </summary>
		Sub New(ByRef VM_Settings As ViewModel_Settings, ByRef parent As ViewModel_CSVFeatures)
			Dim HeaderMsg = $"{ConstClassName} - Sub New()"
			Try

				_VM_CSVFeatures = parent

				i_VM_Settings = VM_Settings
				If VM_Settings Is Nothing Then Throw New NullReferenceException

				ContentId = ConstClassName

				' Loads Settings.png from the CSVToPCDConverter assembly through a WPF pack URI.
				' If the resource cannot be resolved, the exception lands in the Catch below and
				' the steps after this one are skipped.
				Dim MyBitmapImage As BitmapImage = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Settings.png"))
				IconSource = MyBitmapImage

				Title = parent.Localize.Title.Einstellungen

				' Subscribes only when the parent already has a VM_PCD. If VM_PCD is created
				' later, this pane never receives OpenPartProgramEvent.
				If Not VM_CSVFeatures.VM_PCD Is Nothing Then
					AddHandler VM_CSVFeatures.VM_PCD.OpenPartProgramEvent, AddressOf EventHandlerMeasurementRoutineOpens
				End If

			Catch ex As Exception
				DialogService.ShowError(ex.Message, HeaderMsg)

			End Try

		End Sub

		''' <summary>
		''' Runs when VM_PCD raises OpenPartProgramEvent. It reads the parent's CurrentPCDVersion,
		''' and any exception from that read is shown in a dialog instead of reaching the code that
		''' raised the event.
		''' </summary>
		Public Sub EventHandlerMeasurementRoutineOpens()
			Try
				Dim s As String = VM_CSVFeatures.CurrentPCDVersion

			Catch ex As Exception
				Dim Msg = ex.Message, Caption = $"{NameOf(ViewModel_Settings_NORRALOR)} - {NameOf(EventHandlerMeasurementRoutineOpens)}"
				DialogService.ShowError(Msg, Caption)

			End Try
		End Sub

#End Region ' Constructors


		''' <summary>
		''' Browsable(False) keeps this pass-through out of the property grid. The same attribute
		''' hides every other infrastructure member here, and many settings as well.
		''' </summary>
		<ComponentModel.Browsable(False)>
		Public ReadOnly Property Localize As LocalizeCSV
			Get
				Return VM_CSVFeatures.Localize
			End Get
		End Property


		<ComponentModel.Browsable(False)>
		Public Property Name As String
			Get
				Return _Name
			End Get
			Set(value As String)
				_Name = value
			End Set
		End Property

		''' <summary>
		''' Reads CSVSettings from the shared settings object. The setters in this class write
		''' through a different path, _VM_CSVFeatures.CSVFeatures.CSVSettings.
		''' </summary>
		<ComponentModel.Browsable(False)>
		Public ReadOnly Property CSVSettings As ProcessINSFile.oCSVSettings
			Get

				Return i_VM_Settings.CSVSettings
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures
			Get
				Return _VM_CSVFeatures
			End Get
		End Property
		''' <summary>
		''' Set once in the constructor. Every setter that copies into CSVFeatures.CSVSettings
		''' dereferences it without a null check, so those setters need a non-null parent.
		''' </summary>
		Protected WithEvents _VM_CSVFeatures As ViewModel_CSVFeatures
		<ComponentModel.Browsable(False)>
		Public ReadOnly Property LastCSVDirectory As String
			Get
				Return i_VM_Settings.LastCSVDirectory
			End Get
		End Property


		''' <summary>
		''' Sets or gets the Firma name
		''' </summary>
		<LocCategory("Displayname_Company")>
		<LocDisplayname("Displayname_Company")>
		<LocDescription("Description_Company")>
		Public Property Firma As CommonEnumerations.ENUM_COMPANIES
			Get
				Return i_VM_Settings.Firma

			End Get
			Set(value As CommonEnumerations.ENUM_COMPANIES)
				' Writes to the parent's CSVSettings before the shared settings. If the first
				' write throws, the shared settings keep the old value.
				_VM_CSVFeatures.CSVFeatures.CSVSettings.Firma = value
				i_VM_Settings.Firma = value

				OnPropertyChanged(NameOf(Firma))
			End Set
		End Property

		''' <summary>
		''' Hidden from the grid even though it carries localization attributes. The value is kept
		''' only in the shared settings and is not copied to the parent's CSVSettings.
		''' </summary>
		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Standardpart")>
		<LocDisplayname("Displayname_IsLoadStandardpartFromVWMPFolder")>
		<LocDescription("Description_IsLoadStandardpartFromVWMPFolder")>
		Public Property IsStandardpartFromToolkitFolder As Boolean
			Get
				Return i_VM_Settings.IsStandardpartFromToolkitFolder
			End Get
			Set(value As Boolean)
				i_VM_Settings.IsStandardpartFromToolkitFolder = value

				OnPropertyChanged(NameOf(IsStandardpartFromToolkitFolder))
			End Set
		End Property

		''' <summary>
		''' Visible under Category_Others. Like IsAttachedPPVisible and IsZeigeRMEASDialog, it is
		''' stored only in the shared settings.
		''' </summary>
		<LocCategory("Category_Others")>
		<LocDisplayname("Displayname_IsAutoLoadCSV")>
		<LocDescription("Description_IsAutoLoadCSV")>
		Public Property IsAutoLoadCSV As Boolean
			Get
				Return i_VM_Settings.IsAutoLoadCSV
			End Get
			Set(value As Boolean)
				i_VM_Settings.IsAutoLoadCSV = value
				OnPropertyChanged(NameOf(IsAutoLoadCSV))
			End Set
		End Property

		<LocCategory("Category_Others")>
		<LocDisplayname("Displayname_IsAttachedPPVisible")>
		<LocDescription("Description_IsAttachedPPVisible")>
		<ComponentModel.Browsable(False)>
		Public Property IsAttachedPPVisible As Boolean
			Get
				Return i_VM_Settings.IsAttachedPPVisible
			End Get
			Set(value As Boolean)
				i_VM_Settings.IsAttachedPPVisible = value
				OnPropertyChanged(NameOf(IsAttachedPPVisible))
			End Set
		End Property


		<LocCategory("Category_Others")>
		<LocDisplayname("Displayname_IsAutoCreateRMEASFeatures")>
		<LocDescription("Description_IsAutoCreateRMEASFeatures")>
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(False)>
		Public Property IsZeigeRMEASDialog As Boolean
			Get
				Return i_VM_Settings.IsZeigeRMEASDialog
			End Get
			Set(value As Boolean)
				i_VM_Settings.IsZeigeRMEASDialog = value
				OnPropertyChanged(NameOf(IsZeigeRMEASDialog))
			End Set
		End Property

		''' <summary>
		''' ItemsSource gives the grid editor the EnumBereich list of choices. The setter updates
		''' the shared settings first and the parent's CSVSettings second.
		''' </summary>
		<LocCategory("Category_Bereich")>
		<LocDisplayname("Displayname_StampingCarBody")>
		<LocDescription("Description_StampingCarBody")>
		<ItemsSource(GetType(EnumBereich))>
		<ComponentModel.Browsable(False)>
		Public Property Bereich As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_BEREICH
			Get

				Return i_VM_Settings.Bereich
			End Get

			Set(value As ProcessINSFile.oCSVSettings.ENUM_BEREICH)

				i_VM_Settings.Bereich = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.Bereich = value

				OnPropertyChanged(NameOf(Bereich))

			End Set
		End Property

		''' <summary>
		''' Overridable point behind the formatted OffsetArm_T1A0B0 row. The setter notifies the
		''' string name as well, because the grid shows only the string. Assigning Nothing, as
		''' ClearProbeOffset does, makes that string empty.
		''' </summary>
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(True)>
		Public Overridable Property OffsetArmPoint_T1A0B0 As Point
			Get
				Return i_VM_Settings.OffsetArmPoint_T1A0B0
			End Get
			Set(value As Point)
				i_VM_Settings.OffsetArmPoint_T1A0B0 = value
				OnPropertyChanged(NameOf(OffsetArm_T1A0B0))
				OnPropertyChanged(NameOf(OffsetArmPoint_T1A0B0))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(True)>
		Public Overridable Property OffsetArmPoint_T2A0B0 As Point
			Get
				Return i_VM_Settings.OffsetArmPoint_T2A0B0
			End Get
			Set(value As Point)
				i_VM_Settings.OffsetArmPoint_T2A0B0 = value
				OnPropertyChanged(NameOf(OffsetArm_T2A0B0))
				OnPropertyChanged(NameOf(OffsetArmPoint_T2A0B0))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(True)>
		Public Overridable Property OffsetArmPoint_T3A0B0 As Point
			Get
				Return i_VM_Settings.OffsetArmPoint_T3A0B0
			End Get
			Set(value As Point)
				i_VM_Settings.OffsetArmPoint_T3A0B0 = value
				OnPropertyChanged(NameOf(OffsetArm_T3A0B0))
				OnPropertyChanged(NameOf(OffsetArmPoint_T3A0B0))
			End Set
		End Property

		''' <summary>
		''' The view-model's OffsetTasterPoint_* names map to i_VM_Settings.OffsetTaster_* points.
		''' In this class the OffsetTaster_* names are the formatted strings, so each setter raises
		''' both names.
		''' </summary>
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(True)>
		Public Overridable Property OffsetTasterPoint_T1A0B0 As Point
			Get
				Return i_VM_Settings.OffsetTaster_T1A0B0
			End Get
			Set(value As Point)
				i_VM_Settings.OffsetTaster_T1A0B0 = value
				OnPropertyChanged(NameOf(OffsetTaster_T1A0B0))
				OnPropertyChanged(NameOf(OffsetTasterPoint_T1A0B0))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(True)>
		Public Overridable Property OffsetTasterPoint_T2A0B0 As Point
			Get
				Return i_VM_Settings.OffsetTaster_T2A0B0
			End Get
			Set(value As Point)
				i_VM_Settings.OffsetTaster_T2A0B0 = value
				OnPropertyChanged(NameOf(OffsetTaster_T2A0B0))
				OnPropertyChanged(NameOf(OffsetTasterPoint_T2A0B0))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(True)>
		Public Overridable Property OffsetTasterPoint_T3A0B0 As Point
			Get
				Return i_VM_Settings.OffsetTaster_T3A0B0
			End Get
			Set(value As Point)
				i_VM_Settings.OffsetTaster_T3A0B0 = value
				OnPropertyChanged(NameOf(OffsetTaster_T3A0B0))
				OnPropertyChanged(NameOf(OffsetTasterPoint_T3A0B0))
			End Set
		End Property
		''' <summary>
		''' Returns Nothing unless both T1 and T2 arm offsets are set; otherwise it returns T2 minus
		''' T1 using the Point subtraction operator. No setter raises a notification for this name,
		''' so a binding updates only through the class-wide refresh.
		''' </summary>
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(True)>
		Public ReadOnly Property Delta_T2zuT1 As Point
			Get
				Dim oP As Point = Nothing
				If Not OffsetArmPoint_T1A0B0 Is Nothing AndAlso
				  Not OffsetArmPoint_T2A0B0 Is Nothing Then
					oP = OffsetArmPoint_T2A0B0 - OffsetArmPoint_T1A0B0
				End If

				Return oP
			End Get
		End Property


		''' <summary>
		''' Full path, kept hidden. The setter also notifies ProbeFileNameShort, because that
		''' visible row is derived from this value.
		''' </summary>
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(True)>
		Public Overridable Property ProbeFileName As String
			Get

				Return i_VM_Settings.ProbeFileName

			End Get

			Set(value As String)
				i_VM_Settings.ProbeFileName = value
				OnPropertyChanged(NameOf(ProbeFileNameShort))
				OnPropertyChanged(NameOf(ProbeFileName))
			End Set

		End Property
		<LocCategory("Category_ProbeFile")>
		<LocDisplayname("Displayname_ProbeFile")>
		<LocDescription("Description_ProbeFile")>
		<ComponentModel.Browsable(True)>
		<ComponentModel.ReadOnly(True)>
		<PropertyOrder(0)>
		Public Overridable ReadOnly Property ProbeFileNameShort As String
			Get
				' Null or empty paths fall through and are returned unchanged. Otherwise
				' FileInfo.Name keeps the last path segment, so C:\Probes\arm1.prb shows as
				' arm1.prb. A path with characters that FileInfo rejects makes this getter throw.
				If Not String.IsNullOrEmpty(i_VM_Settings.ProbeFileName) Then
					Dim fi As New FileInfo(i_VM_Settings.ProbeFileName)
					If Not fi Is Nothing Then
						Return fi.Name
					End If
				End If
				Return i_VM_Settings.ProbeFileName
			End Get

		End Property
		''' <summary>
		''' PropertyOrder 0 to 6 puts the probe file name first and then the six offset rows, in the
		''' order T1, T2, T3 for the arm and then for the probe.
		''' </summary>
		<LocCategory("Category_ProbeFile")>
		<ComponentModel.DisplayName("Offset T1A0B0")>
		<ComponentModel.Description("Offset der Tastspitze T1A0B0 zum Arm")>
		<ComponentModel.Browsable(True)>
		<ComponentModel.ReadOnly(True)>
		<PropertyOrder(1)>
		Public Overridable ReadOnly Property OffsetArm_T1A0B0 As String
			Get
				Dim s As String = String.Empty
				If Not OffsetArmPoint_T1A0B0 Is Nothing Then
					' Each coordinate is right-aligned in six characters with one decimal, using
					' the current culture's decimal separator. X=12.345, Y=-4.06, Z=250 gives
					' "XYZ=  12.3,   -4.1,  250.0". A missing point gives an empty string.
					s = $"{"XYZ="}{OffsetArmPoint_T1A0B0.X,6:F1}, {OffsetArmPoint_T1A0B0.Y,6:F1}, {OffsetArmPoint_T1A0B0.Z,6:F1}"
				End If

				Return s
			End Get

		End Property
		<LocCategory("Category_ProbeFile")>
		<ComponentModel.DisplayName("Offset T2A0B0")>
		<ComponentModel.Description("Offset der Tastspitze T2A0B0 zum Arm")>
		<ComponentModel.Browsable(True)>
		<ComponentModel.ReadOnly(True)>
		<PropertyOrder(2)>
		Public Overridable ReadOnly Property OffsetArm_T2A0B0 As String
			Get
				Dim s As String = String.Empty
				If Not OffsetArmPoint_T2A0B0 Is Nothing Then
					s = $"{"XYZ="}{OffsetArmPoint_T2A0B0.X,6:F1}, {OffsetArmPoint_T2A0B0.Y,6:F1}, {OffsetArmPoint_T2A0B0.Z,6:F1}"
				End If

				Return s
			End Get

		End Property
		<LocCategory("Category_ProbeFile")>
		<ComponentModel.DisplayName("Offset T3A0B0")>
		<ComponentModel.Description("Offset der Tastspitze T3A0B0 zum Arm")>
		<ComponentModel.Browsable(True)>
		<ComponentModel.ReadOnly(True)>
		<PropertyOrder(3)>
		Public Overridable ReadOnly Property OffsetArm_T3A0B0 As String
			Get
				Dim s As String = String.Empty
				If Not OffsetArmPoint_T3A0B0 Is Nothing Then
					s = $"{"XYZ="}{OffsetArmPoint_T3A0B0.X,6:F1}, {OffsetArmPoint_T3A0B0.Y,6:F1}, {OffsetArmPoint_T3A0B0.Z,6:F1}"
				End If

				Return s
			End Get

		End Property

		<LocCategory("Category_ProbeFile")>
		<ComponentModel.DisplayName("OffsetTaster T1A0B0")>
		<ComponentModel.Description("Offset der Tastspitze T1A0B0 zum Taster")>
		<ComponentModel.Browsable(True)>
		<ComponentModel.ReadOnly(True)>
		<PropertyOrder(4)>
		Public Overridable ReadOnly Property OffsetTaster_T1A0B0 As String
			Get
				Dim s As String = String.Empty
				If Not OffsetTasterPoint_T1A0B0 Is Nothing Then
					s = $"{"XYZ="}{OffsetTasterPoint_T1A0B0.X,6:F1}, {OffsetTasterPoint_T1A0B0.Y,6:F1}, {OffsetTasterPoint_T1A0B0.Z,6:F1}"
				End If

				Return s
			End Get

		End Property
		<LocCategory("Category_ProbeFile")>
		<ComponentModel.DisplayName("OffsetTaster T2A0B0")>
		<ComponentModel.Description("Offset der Tastspitze T2A0B0 zum Taster")>
		<ComponentModel.Browsable(True)>
		<ComponentModel.ReadOnly(True)>
		<PropertyOrder(5)>
		Public Overridable ReadOnly Property OffsetTaster_T2A0B0 As String
			Get
				Dim s As String = String.Empty
				If Not OffsetTasterPoint_T2A0B0 Is Nothing Then
					s = $"{"XYZ="}{OffsetTasterPoint_T2A0B0.X,6:F1}, {OffsetTasterPoint_T2A0B0.Y,6:F1}, {OffsetTasterPoint_T2A0B0.Z,6:F1}"
				End If

				Return s
			End Get

		End Property
		<LocCategory("Category_ProbeFile")>
		<ComponentModel.DisplayName("OffsetTaster T3A0B0")>
		<ComponentModel.Description("Offset der Tastspitze T3A0B0 zum Taster")>
		<ComponentModel.Browsable(True)>
		<ComponentModel.ReadOnly(True)>
		<PropertyOrder(6)>
		Public Overridable ReadOnly Property OffsetTaster_T3A0B0 As String
			Get
				Dim s As String = String.Empty
				If Not OffsetTasterPoint_T3A0B0 Is Nothing Then
					s = $"{"XYZ="}{OffsetTasterPoint_T3A0B0.X,6:F1}, {OffsetTasterPoint_T3A0B0.Y,6:F1}, {OffsetTasterPoint_T3A0B0.Z,6:F1}"
				End If

				Return s
			End Get

		End Property

		''' <summary>
		''' Hidden and marked read-only for the grid, but code can set it; ClearProbeOffset resets
		''' it to 0.
		''' </summary>
		<LocCategory("Category_ProbeFile")>
		<ComponentModel.DisplayName("Auflösung B")>
		<ComponentModel.Description("Auflösung der B Achse")>
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(True)>
		<PropertyOrder(7)>
		Public Property ResolutionBAxis As Double
			Get
				Return i_VM_Settings.ResolutionBAxis
			End Get

			Set(value As Double)
				i_VM_Settings.ResolutionBAxis = value
				OnPropertyChanged(NameOf(ResolutionBAxis))
			End Set
		End Property
		''' <summary>
		''' Besides its own name, the setter raises InkrementB, so a displayed increment is re-read
		''' after each change of the multiplier.
		''' </summary>
		<LocCategory("Category_ProbeFile")>
		<ComponentModel.DisplayName("Multiplikant für B")>
		<ComponentModel.Description("Multiplikant für das zu verwendende Inkrement der B Achse")>
		<ComponentModel.Browsable(False)>
		<PropertyOrder(8)>
		Public Property MultiplikantInkrementB As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_EINSZWEIDREI
			Get
				Return i_VM_Settings.MultiplikantInkrementB
			End Get

			Set(value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_EINSZWEIDREI)


				i_VM_Settings.MultiplikantInkrementB = value
				OnPropertyChanged(NameOf(MultiplikantInkrementB))
				OnPropertyChanged(NameOf(InkrementB))
			End Set
		End Property
		''' <summary>
		''' ReadOnly(True) only stops editing in the grid. The setter remains public, and
		''' ClearProbeOffset uses it to write 0.
		''' </summary>
		<LocCategory("Category_ProbeFile")>
		<ComponentModel.DisplayName("Inkrement B")>
		<ComponentModel.Description("Das zu verwendende Inkrement für die Tasterdrehungen um die B Achse")>
		<ComponentModel.Browsable(True)>
		<ComponentModel.ReadOnly(True)>
		<PropertyOrder(9)>
		Public Property InkrementB As Double
			Get
				Return i_VM_Settings.InkrementB
			End Get

			Set(value As Double)
				i_VM_Settings.InkrementB = value
				OnPropertyChanged(NameOf(InkrementB))
			End Set
		End Property

		''' <summary>
		''' Same pattern as ProbeFileName: the full path stays hidden and the setter also refreshes
		''' the visible short-name row.
		''' </summary>
		<ComponentModel.Browsable(False)>
		<ComponentModel.ReadOnly(True)>
		Public Overridable Property IPDFileName As String
			Get

				Return i_VM_Settings.IPDFileName

			End Get

			Set(value As String)
				i_VM_Settings.IPDFileName = value
				OnPropertyChanged(NameOf(IPDFileNameShort))
				OnPropertyChanged(NameOf(IPDFileName))
			End Set

		End Property
		<LocCategory("Category_Elemente")>
		<LocDisplayname("Displayname_IPDFile")>
		<LocDescription("Description_IPDFile")>
		<ComponentModel.Browsable(True)>
		<ComponentModel.ReadOnly(True)>
		Public Overridable ReadOnly Property IPDFileNameShort As String
			Get
				' Same short-name rule as ProbeFileNameShort: empty or null is returned unchanged,
				' otherwise only the file name part is returned.
				If Not String.IsNullOrEmpty(i_VM_Settings.IPDFileName) Then
					Dim fi As New FileInfo(i_VM_Settings.IPDFileName)
					If Not fi Is Nothing Then
						Return fi.Name
					End If
				End If
				Return i_VM_Settings.IPDFileName
			End Get

		End Property
		''' <summary>
		''' PropertyOrder 2 places this after IsWriteTip (order 1) inside Category_Elemente. The
		''' value is copied to the parent's CSVSettings.
		''' </summary>
		<LocCategory("Category_Elemente")>
		<LocDisplayname("Displayname_WriteGroups")>
		<LocDescription("Description_WriteGroups")>
		<PropertyOrder(2)>
		Public Property IsWriteGroups As Boolean
			Get
				Return i_VM_Settings.IsWriteGroups
			End Get
			Set(value As Boolean)
				i_VM_Settings.IsWriteGroups = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteGroups = value
				OnPropertyChanged(NameOf(IsWriteGroups))
			End Set
		End Property

		<LocCategory("Category_Elemente")>
		<LocDisplayname("Displayname_AddTips")>
		<LocDescription("Description_AddTips")>
		<ComponentModel.Browsable(False)>
		<PropertyOrder(1)>
		Public Property IsWriteTip As Boolean
			Get
				Return i_VM_Settings.IsWriteTip
			End Get
			Set(value As Boolean)
				i_VM_Settings.IsWriteTip = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteTip = value
				OnPropertyChanged(NameOf(IsWriteTip))
			End Set
		End Property

		''' <summary>
		''' Stored only in the shared settings. DimensionsInsertAtLabel, by contrast, is also copied
		''' to the parent's CSVSettings.
		''' </summary>
		<LocCategory("Category_Elemente")>
		<LocDisplayname("DisplayName_InsertAtLabel")>
		<LocDescription("Description_InsertAtLabel")>
		Public Property InsertAtLabel As String
			Get
				Return i_VM_Settings.InsertAtLabel
			End Get
			Set(value As String)
				i_VM_Settings.InsertAtLabel = value
				OnPropertyChanged(NameOf(InsertAtLabel))
			End Set
		End Property
		<LocCategory("Category_Elemente")>
		<LocDisplayname("DisplayName_AutoAssignArms")>
		<LocDescription("Description_AutoAssignArms")>
		<ComponentModel.Browsable(False)>
		Public Property IsAssignArmEnvironmentDuringImport As Boolean
			Get
				Return i_VM_Settings.IsAssignArmEnvironmentDuringImport
			End Get
			Set(value As Boolean)
				i_VM_Settings.IsAssignArmEnvironmentDuringImport = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.IsAssignArmEnvironmentDuringImport = value
				OnPropertyChanged(NameOf(IsAssignArmEnvironmentDuringImport))
			End Set
		End Property

		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Elemente")>
		<LocDisplayname("Displayname_IsSchreibenFromEventSelected")>
		<LocDescription("Description_IsSchreibenFromEventSelected")>
		Public Property IsSchreibenFromEventSelected As Boolean
			Get
				Return i_VM_Settings.IsSchreibenFromEventSelected
			End Get
			Set(value As Boolean)
				i_VM_Settings.IsSchreibenFromEventSelected = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.IsSchreibenFromEventSelected = value
				OnPropertyChanged(NameOf(IsSchreibenFromEventSelected))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Elemente")>
		<LocDisplayname("Displayname_Suchlauf")>
		<LocDescription("Description_Suchlauf")>
		<ItemsSource(GetType(EnumSuchlaufTyp))>
		Public Property Suchlauf1 As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_SUCHLAUF
			Get
				Return i_VM_Settings.Suchlauf1
			End Get

			Set(value As ProcessINSFile.oCSVSettings.ENUM_SUCHLAUF)

				i_VM_Settings.Suchlauf1 = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.Suchlauf1 = value

				OnPropertyChanged(NameOf(Suchlauf1))
			End Set
		End Property
		''' <summary>
		''' One of the few enum settings left visible. Its choices come from EnumInsertAtModeSource,
		''' and the value is copied to the parent's CSVSettings.
		''' </summary>
		<ComponentModel.Browsable(True)>
		<LocCategory("Category_Elemente")>
		<LocDisplayname("Displayname_InsertAtMode")>
		<LocDescription("Description_InsertAtMode")>
		<ItemsSource(GetType(EnumInsertAtModeSource))>
		Public Property InsertAtMode As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE
			Get
				Return i_VM_Settings.InsertAtMode
			End Get

			Set(value As ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE)

				i_VM_Settings.InsertAtMode = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.InsertAtMode = value

				OnPropertyChanged(NameOf(InsertAtMode))
			End Set
		End Property
		''' <summary>
		''' The search text is passed on as given, with no trimming or validation, to both the
		''' shared settings and the parent's CSVSettings.
		''' </summary>
		<ComponentModel.Browsable(False)>
		<LocCategory("Category_SearchFeatures")>
		<LocDisplayname("DisplayName_SearchLikeString")>
		<LocDescription("Description_SearchLikeString")>
		Public Property SearchWithLike As String
			Get
				Return i_VM_Settings.SearchWithLike
			End Get

			Set(value As String)

				i_VM_Settings.SearchWithLike = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.SearchWithLike = value

				OnPropertyChanged(NameOf(SearchWithLike))
			End Set
		End Property

		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Dimensions")>
		<LocDisplayname("Displayname_IsXYZOutputUnconditioned")>
		<LocDescription("Description_IsXYZOutputUnconditioned")>
		Public Property IsXYZOutputUnconditioned As Boolean
			Get
				Return i_VM_Settings.IsXYZOutputUnconditioned
			End Get

			Set(value As Boolean)

				i_VM_Settings.IsXYZOutputUnconditioned = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.IsXYZOutputUnconditioned = value

				OnPropertyChanged(NameOf(IsXYZOutputUnconditioned))
			End Set
		End Property

		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Dimensions")>
		<LocDisplayname("Displayname_DimensionTolerance")>
		<LocDescription("Description_DimensionTolerance")>
		<ComponentModel.Bindable(True)>
		Public Property DimensionTolerance As Double
			Get
				Return i_VM_Settings.DimensionTolerance
			End Get

			Set(value As Double)

				' The value is stored before the feature walk, so the shared settings hold the new
				' tolerance even if the walk throws partway. The walk runs over every feature list
				' in execution order. With no features, only the value is stored and the
				' notification is raised.
				i_VM_Settings.DimensionTolerance = value
				For Each itemFOPIEO In VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
					For Each itemFeature In itemFOPIEO.VM_CSVFeatureList
						' Each TolItem is passed to a ByRef parameter. Visual Basic copies a
						' property argument back through its setter after the call, so each
						' feature's TolItem_n setter also runs. Any exception inside UpdateTolItem
						' is caught there, so the loop goes on with the next item.
						UpdateTolItem(itemFeature.TolItem_1, value)
						UpdateTolItem(itemFeature.TolItem_2, value)
						UpdateTolItem(itemFeature.TolItem_3, value)
						UpdateTolItem(itemFeature.TolItem_4, value)
						UpdateTolItem(itemFeature.TolItem_5, value)
					Next
				Next

				OnPropertyChanged(NameOf(DimensionTolerance))
			End Set
		End Property

		<LocCategory("Category_Dimensions")>
		<LocDisplayname("Displayname_DimensionAxisForSurfaceVector")>
		<LocDescription("Description_DimensionAxisForSurfaceVector")>
		<ComponentModel.Bindable(True)>
		<ComponentModel.Browsable(False)>
		Public Property DimensionAxisForSurfaceVector As String
			Get
				Return i_VM_Settings.DimensionAxisForSurfaceVector
			End Get

			Set(value As String)

				' Only the shared settings change. No notification is raised and nothing is copied
				' into the parent's CSVSettings.
				i_VM_Settings.DimensionAxisForSurfaceVector = value

			End Set
		End Property

		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Dimensions")>
		<LocDisplayname("Displayname_CreateDimensions")>
		<LocDescription("Description_CreateDimensions")>
		<ComponentModel.Bindable(True)>
		Public Property CreateDimensions As Boolean
			Get
				Return i_VM_Settings.CreateDimensions
			End Get

			Set(value As Boolean)

				' Like DimensionAxisForSurfaceVector, this reaches only the shared settings.
				i_VM_Settings.CreateDimensions = value

				OnPropertyChanged(NameOf(CreateDimensions))
			End Set
		End Property

		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Dimensions")>
		<LocDisplayname("Displayname_OutputCase")>
		<LocDescription("Description_OutputCase")>
		<ItemsSource(GetType(OuputCaseSource))>
		Public Property OuputCase As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_OUTPUT
			Get
				' OuputCase keeps its spelling throughout, including its ItemsSource type
				' OuputCaseSource. The value is copied to the parent's CSVSettings.
				Return i_VM_Settings.OuputCase
			End Get

			Set(value As ProcessINSFile.oCSVSettings.ENUM_OUTPUT)

				i_VM_Settings.OuputCase = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.OuputCase = value

				OnPropertyChanged(NameOf(OuputCase))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Dimensions")>
		<LocDisplayname("Displayname_InsertAtMode")>
		<LocDescription("Description_InsertAtMode")>
		<ItemsSource(GetType(EnumInsertAtModeSource))>
		Public Property DimensionWriteAt As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE
			Get
				' Reuses the InsertAtMode localization keys and enum, but it is a separate
				' setting. It is written to the parent's CSVSettings under the name
				' DimensionWriteAtMode.
				Return i_VM_Settings.DimensionWriteAt

			End Get

			Set(value As ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE)

				i_VM_Settings.DimensionWriteAt = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.DimensionWriteAtMode = value

				OnPropertyChanged(NameOf(DimensionWriteAt))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Dimensions")>
		<LocDisplayname("DisplayName_InsertAtLabel")>
		<LocDescription("Description_InsertAtLabel")>
		Public Property DimensionsInsertAtLabel As String
			Get
				Return i_VM_Settings.DimensionsInsertAtLabel
			End Get
			Set(value As String)
				i_VM_Settings.DimensionsInsertAtLabel = value
				_VM_CSVFeatures.CSVFeatures.CSVSettings.DimensionsInsertAtLabel = value

				OnPropertyChanged(NameOf(DimensionsInsertAtLabel))
			End Set
		End Property

		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Einstellen")>
		<LocDisplayname("Displayname_RPSAdjustment")>
		<LocDescription("Description_RPSAdjustment")>
		Public Property IsAskedForFixtureAdjustmentDuringMainAlignmentLoop As Boolean
			Get
				' Copied to the parent's CSVSettings so a change affects the conversion at once.
				' The setting is hidden from the grid.
				Return i_VM_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop
			End Get
			Set(value As Boolean)
				i_VM_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value

				_VM_CSVFeatures.CSVFeatures.CSVSettings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value

				OnPropertyChanged(NameOf(IsAskedForFixtureAdjustmentDuringMainAlignmentLoop))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<LocCategory("Category_CSVExport")>
		<LocDisplayname("DisplayName_IsRemoveMPCommentDuringCSVExport")>
		<LocDescription("Description_IsRemoveMPCommentDuringCSVExport")>
		Public Property IsRemoveMPCommentDuringCSVExport As Boolean
			Get
				' Stored only in the shared settings; the parent's CSVSettings are not updated.
				Return i_VM_Settings.IsRemoveMPCommentDuringCSVExport
			End Get
			Set(value As Boolean)
				i_VM_Settings.IsRemoveMPCommentDuringCSVExport = value
				OnPropertyChanged(NameOf(IsRemoveMPCommentDuringCSVExport))
			End Set
		End Property

		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Änderungsmanager")>
		<LocDisplayname("Displayname_Threshold_XYZ")>
		<LocDescription("Description_Threshold_XYZ")>
		Public Property Threshold_XYZ As String
			Get
				' The threshold is kept as text and passed on unparsed. Any number format check
				' happens wherever CSVSettings consumes it. Threshold_IJK, Threshold_TOL and
				' Threshold_VAR follow the same pattern.
				Return i_VM_Settings.Threshold_XYZ
			End Get

			Set(value As String)

				i_VM_Settings.Threshold_XYZ = value
				_VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_XYZ = value
				OnPropertyChanged(NameOf(Threshold_XYZ))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Änderungsmanager")>
		<LocDisplayname("Displayname_Threshold_IJK")>
		<LocDescription("Description_Threshold_IJK")>
		Public Property Threshold_IJK As String
			Get
				Return i_VM_Settings.Threshold_IJK
			End Get

			Set(value As String)

				i_VM_Settings.Threshold_IJK = value
				_VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_IJK = value
				OnPropertyChanged(NameOf(Threshold_IJK))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Änderungsmanager")>
		<LocDisplayname("Displayname_Threshold_TOL")>
		<LocDescription("Description_Threshold_TOL")>
		Public Property Threshold_TOL As String
			Get
				Return i_VM_Settings.Threshold_TOL
			End Get

			Set(value As String)

				i_VM_Settings.Threshold_TOL = value
				_VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_TOL = value
				OnPropertyChanged(NameOf(Threshold_TOL))
			End Set
		End Property
		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Änderungsmanager")>
		<LocDisplayname("Displayname_Threshold_VAR")>
		<LocDescription("Description_Threshold_VAR")>
		Public Property Threshold_VAR As String
			Get
				Return i_VM_Settings.Threshold_VAR
			End Get

			Set(value As String)

				i_VM_Settings.Threshold_VAR = value
				_VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_VAR = value
				OnPropertyChanged(NameOf(Threshold_VAR))
			End Set
		End Property

		<ComponentModel.Browsable(False)>
		<LocCategory("Category_Änderungsmanager")>
		<LocDisplayname("Displayname_Threshold_Mappen")>
		<LocDescription("Description_Threshold_Mappen")>
		Public Property Threshold_Mappen As Double
			Get
				' Unlike the other thresholds, this one is a Double, so the grid converts the
				' entered text before the setter runs.
				Return i_VM_Settings.Threshold_Mappen
			End Get

			Set(value As Double)

				i_VM_Settings.Threshold_Mappen = value
				_VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_Mappen = value
				OnPropertyChanged(NameOf(Threshold_Mappen))
			End Set
		End Property


#Region "Methods"

		''' <summary>
		''' Clears through the property setters, not the fields, so every point and its formatted
		''' string raise change notifications and the Offset rows become empty. File names and
		''' MultiplikantInkrementB are left unchanged. An error is shown and then rethrown to the
		''' caller; fields cleared before the failure stay cleared.
		''' </summary>
		Public Sub ClearProbeOffset()
			Try

				OffsetArmPoint_T1A0B0 = Nothing
				OffsetArmPoint_T2A0B0 = Nothing
				OffsetArmPoint_T3A0B0 = Nothing
				OffsetTasterPoint_T1A0B0 = Nothing
				OffsetTasterPoint_T2A0B0 = Nothing
				OffsetTasterPoint_T3A0B0 = Nothing
				InkrementB = 0
				ResolutionBAxis = 0

			Catch ex As Exception
				Dim m = ex.Message, Caption = $"{NameOf(ViewModel_Settings_NORRALOR)} - {NameOf(ClearProbeOffset)}()"
				DialogService.ShowError(m, Caption)
				Throw
			End Try
		End Sub

		''' <summary>
		''' Returns True whenever no exception occurs, including when Tol is Nothing. It returns
		''' False only after showing an error dialog.
		''' </summary>
		Private Function UpdateTolItem(ByRef Tol As ProcessINSFile.CSV_TOL, dValue As Double) As Boolean
			Dim retVal As Boolean = False

			Try
				If Tol Is Nothing = False Then
					If Tol.IsLowerFromDefaultTolerance Then
						' Only bounds flagged as taken from the default tolerance are rewritten,
						' so bounds the user edited keep their values. With dValue 0.25 the result
						' is Lower "-0.250" and Upper "0.250", formatted with three decimals in
						' the current culture. A negative dValue flips the signs.
						Tol.Lower = (-dValue).ToString("F3")
					End If
					If Tol.IsUpperFromDefaultTolerance Then
						Tol.Upper = dValue.ToString("F3")

					End If

				End If

				retVal = True

			Catch ex As Exception
				DialogService.ShowError(ex.Message, $"{NameOf(ViewModel_Settings_Lanromex)} - {NameOf(UpdateTolItem)}()")
			End Try

			Return retVal
		End Function


#End Region ' Methods

	End Class
End Namespace
