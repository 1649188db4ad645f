' Exposes company-specific import and export settings to a localized property grid. Each property
' reads from and writes to the shared ViewModel_Settings passed to the constructor. Many setters
' also copy the value into the CSVSettings of the parent ViewModel_CSVFeatures, so the running
' export/import cycle sees the change at once, and then raise PropertyChanged so the grid
' refreshes. Changing the default dimension tolerance also walks every feature of the parent and
' rewrites those tolerance bounds that are marked as coming from the default. Both constructor
' arguments must be set, because the property bodies dereference them without checks.
Imports System.ComponentModel
Imports System.IO

Imports CSVConverter.ViewModel
Imports CSVConverter.DataAccessFromXMLFile
Imports System.Windows.Media.Imaging
Imports Common.ProcessINSFile.ProcessINSFile
Imports CSVConverter.Common
Imports Common.Localization.CSVConverterView
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.WpfCustomControlLib
Imports WindowDialogServices

Namespace ViewModel
    ''' <summary>
    ''' Represents the view-model for user-defined company-specific settings
    ''' <para>Derived from: <see cref="SettingsToolViewModel"/></para>
    ''' </summary>
    <Localize.LocDisplayname("Displayname_ImportSettings")>
    <RefreshProperties(RefreshProperties.All)>
    Public Class ViewModel_Settings_Evlelix : Inherits SettingsToolViewModel
        ''' <summary>
        ''' Shared settings store behind nearly every property of this class. It is assigned once in
        ''' the constructor and is read directly on each get, so no value is cached here.
        ''' </summary>
        Public i_VM_Settings As ViewModel_Settings
#Region "Private members"
        ' Name of current class for logging purposes
        Private Const ConstClassName As String = NameOf(ViewModel_Settings_Evlelix) 'nameof()
        ''' <summary>
        ''' Backing store for Name only. It is not linked to i_VM_Settings and is not persisted with
        ''' the other settings.
        ''' </summary>
        Private _Name As String
        ''' <summary>
        ''' Parent view-model, hidden from the debugger display. Setters reach through its
        ''' CSVFeatures.CSVSettings to mirror values into the current cycle, and Localize and
        ''' DimensionTolerance read through it as well.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_CSVFeatures As ViewModel_CSVFeatures
#End Region

#Region ".ctor()"
        ''' <summary>
        ''' Constructor: Create a new instance of <see cref="ViewModel_Settings_Evlelix"/> 
        ''' </summary>
        ''' <param name="VM_Settings"></param>
        Public Sub New(ByRef VM_Settings As ViewModel_Settings, ByRef parent As ViewModel_CSVFeatures)
            ' Action text and class name are combined into mName, which becomes the caption of the
            ' error dialog if construction fails.
            Const ConstActionText As String = "Sub New()"
            Dim mName = $"{ConstClassName} - {ConstActionText}"
            ' The parent and settings references are stored before the image is loaded. If loading
            ' the image or reading the localized title throws, the properties still work, but
            ' IconSource, Title and ContentId stay unset. The exception is shown to the user and
            ' not rethrown, so the caller always receives an instance.
            Try
                _VM_CSVFeatures = parent
                i_VM_Settings = VM_Settings

                ' The pack URI addresses Images/Settings.png as a resource compiled into the
                ' CSVToPCDConverter assembly. If that resource is missing, the BitmapImage
                ' constructor throws and the catch below reports it.
                Dim uriSource = New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Settings.png")

                ' Create source
                Dim bi3 = New BitmapImage(uriSource)

                ' IconSource, Title and ContentId are members of the SettingsToolViewModel base
                ' class. They are filled here so the hosting view can show and identify this tool.
                Me.IconSource = bi3
                ' The title comes from the parent's localization object. If parent is Nothing,
                ' this line raises a NullReferenceException that ends up in the error dialog.
                Me.Title = parent.Localize.Title.Einstellungen
                ' The class name is used as the content identifier, so every instance of this
                ' view-model carries the same ContentId.
                Me.ContentId = ConstClassName
            Catch ex As Exception
                ' Errors are only displayed. Construction continues to return normally, leaving
                ' any remaining initialization undone.
                DialogService.ShowError(ex.Message, mName)
            End Try
        End Sub

#End Region ' .ctor()

#Region "Properties"

        ''' <summary>
        ''' Hidden from the grid. It shadows the base member through Overloads and returns the
        ''' parent's localization object, so text lookups follow whatever language the parent uses.
        ''' </summary>
        <Browsable(False)>
        Public Overloads ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                ' Goes through the VM_CSVFeatures property, so a parent of Nothing gives a
                ' NullReferenceException here.
                Return VM_CSVFeatures.Localize
            End Get
        End Property

        ''' <summary>
        ''' Name of current view-model
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public Overloads Property Name As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the settings object held by i_VM_Settings, not the one inside the parent's
        ''' CSVFeatures. Setters in this class write to both places separately.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property CSVSettings As oCSVSettings
            Get
                Return i_VM_Settings.CSVSettings
            End Get
        End Property

        ''' <summary>
        ''' Gets <see cref="ViewModel_CSVFeatures"></see> of the current export/import cycle
        ''' </summary>
        ''' <returns>CSVFeatures of the current export/import cycle</returns>
        <Browsable(False)>
        Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
        End Property

        ''' <summary>
        ''' Gets the last used CSV directory
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public ReadOnly Property LastCSVDirectory As String
            Get
                ' Read-only pass-through; this class never sets the directory.
                Return i_VM_Settings.LastCSVDirectory
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the current <see cref="Common.CommonEnumerations.ENUM_COMPANIES">Company</see>
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Displayname_Company")>
        <Localize.LocDisplayname("Displayname_Company")>
        <Localize.LocDescription("Description_Company")>
        Public Overloads Property Firma As Common.CommonEnumerations.ENUM_COMPANIES
            Get
                ' The getter reads only i_VM_Settings. The setter below updates the parent's
                ' CSVSettings first and the shared settings second, then notifies.
                Return i_VM_Settings.Firma
            End Get
            Set(ByVal value As Common.CommonEnumerations.ENUM_COMPANIES)
                '============================================================================================================
                ' Company had to be stored locally to access CSVSettings.DefaultTolerances() which are being changed
                ' in dependence of company
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Firma = value
                i_VM_Settings.Firma = value
                '============================================================================================================
                OnPropertyChanged(NameOf(Firma))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if the standard part shall be loaded from the toolkit folder
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        <Localize.LocCategory("Category_Standardpart")>
        <Localize.LocDisplayname("Displayname_IsLoadStandardpartFromVWMPFolder")>
        <Localize.LocDescription("Description_IsLoadStandardpartFromVWMPFolder")>
        Public Overloads Property IsStandardpartFromToolkitFolder As Boolean
            Get
                ' This value lives only in i_VM_Settings. The setter does not mirror it into the
                ' parent's CSVSettings, unlike the tolerance-related and search-related settings.
                Return i_VM_Settings.IsStandardpartFromToolkitFolder
            End Get
            Set(ByVal value As Boolean)
                i_VM_Settings.IsStandardpartFromToolkitFolder = value
                OnPropertyChanged(NameOf(IsStandardpartFromToolkitFolder))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if CSV file will be automatically be loaded
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Others")>
        <Localize.LocDisplayname("Displayname_IsAutoLoadCSV")>
        <Localize.LocDescription("Description_IsAutoLoadCSV")>
        Public Overloads Property IsAutoLoadCSV As Boolean
            Get
                ' Pass-through to the shared settings. The setter raises PropertyChanged but does
                ' not touch the parent's CSVSettings.
                Return i_VM_Settings.IsAutoLoadCSV
            End Get
            Set(ByVal value As Boolean)
                i_VM_Settings.IsAutoLoadCSV = value
                OnPropertyChanged(NameOf(IsAutoLoadCSV))
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets if attached PP is visible in the data grid
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Others")>
        <Localize.LocDisplayname("Displayname_IsAttachedPPVisible")>
        <Localize.LocDescription("Description_IsAttachedPPVisible")>
        <Browsable(False)>
        Public Overloads Property IsAttachedPPVisible As Boolean
            Get
                ' Hidden from the grid, but still bindable. The setter stores the value only in
                ' the shared settings.
                Return i_VM_Settings.IsAttachedPPVisible
            End Get
            Set(ByVal value As Boolean)
                i_VM_Settings.IsAttachedPPVisible = value
                OnPropertyChanged(NameOf(IsAttachedPPVisible))
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets if the RMEAS dialog shall be shown
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Others")>
        <Localize.LocDisplayname("Displayname_IsAutoCreateRMEASFeatures")>
        <Localize.LocDescription("Description_IsAutoCreateRMEASFeatures")>
        <Browsable(False)>
        <[ReadOnly](False)>
        Public Property IsZeigeRMEASDialog As Boolean
            Get
                ' Declared without Overloads, unlike its neighbours. The ReadOnly(False) attribute
                ' keeps it editable wherever it is shown.
                Return i_VM_Settings.IsZeigeRMEASDialog
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsZeigeRMEASDialog = value
                OnPropertyChanged(NameOf(IsZeigeRMEASDialog))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the current Bereich
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Bereich")>
        <Localize.LocDisplayname("Displayname_StampingCarBody")>
        <Localize.LocDescription("Description_StampingCarBody")>
        <SimplePropertyGrid.ItemsSource(GetType(EnumBereich))>
        <Browsable(False)>
        Public Overloads Property Bereich As oCSVSettings.ENUM_BEREICH
            Get
                ' The EnumBereich items source supplies the choices for the grid drop-down when
                ' the property is displayed.
                Return i_VM_Settings.Bereich
            End Get
            Set(ByVal value As oCSVSettings.ENUM_BEREICH)
                ' Here the shared settings are written first and the parent's CSVSettings second,
                ' the reverse of the Firma setter. Neither write depends on the other.
                i_VM_Settings.Bereich = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Bereich = value
                OnPropertyChanged(NameOf(Bereich))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets used IPD file
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <[ReadOnly](True)>
        <Browsable(False)>
        Public Overridable Overloads Property IPDFileName As String
            Get
                ' Holds the full path. IPDFileNameShort derives the displayed file name from the
                ' same stored value.
                Return i_VM_Settings.IPDFileName
            End Get
            Set(ByVal value As String)
                i_VM_Settings.IPDFileName = value
                ' The short name is derived from the stored path and has no setter of its own.
                ' Notifying it here is the only way the grid learns to redraw it; without this
                ' line the old file name would stay visible.
                OnPropertyChanged(NameOf(IPDFileNameShort))
                OnPropertyChanged(NameOf(IPDFileName))
            End Set
        End Property

        ''' <summary>
        ''' Gets the file name of the current IPD file
        ''' </summary>
        <Localize.LocCategory("Category_Elemente")>
        <Localize.LocDisplayname("Displayname_IPDFile")>
        <Localize.LocDescription("Description_IPDFile")>
        <[ReadOnly](True)>
        <Browsable(True)>
        Public Overridable Overloads ReadOnly Property IPDFileNameShort As String
            Get
                ' Example: a stored path of C:\Work\body.ipd gives body.ipd through FileInfo.Name.
                ' Nothing or an empty string is returned unchanged, so the grid shows an empty
                ' cell.
                If Not String.IsNullOrEmpty(i_VM_Settings.IPDFileName) Then
                    Dim tmp = New FileInfo(i_VM_Settings.IPDFileName)
                    If tmp IsNot Nothing Then
                        Return tmp.Name
                    Else
                        Return i_VM_Settings.IPDFileName
                    End If
                Else
                    Return i_VM_Settings.IPDFileName
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets if groups shall be written
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Elemente")>
        <Localize.LocDisplayname("Displayname_WriteGroups")>
        <Localize.LocDescription("Description_WriteGroups")>
        <Browsable(False)>
        Public Overloads Property IsWriteGroups As Boolean
            Get
                ' The setter updates both the shared settings and the parent's CSVSettings, so the
                ' current cycle sees the new value at once.
                Return i_VM_Settings.IsWriteGroups
            End Get
            Set(ByVal value As Boolean)
                i_VM_Settings.IsWriteGroups = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteGroups = value
                OnPropertyChanged(NameOf(IsWriteGroups))
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets if tips shall be written
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Elemente")>
        <Localize.LocDisplayname("Displayname_AddTips")>
        <Localize.LocDescription("Description_AddTips")>
        Public Overloads Property IsWriteTip As Boolean
            Get
                ' Mirrored into the parent's CSVSettings in the same way as IsWriteGroups.
                Return i_VM_Settings.IsWriteTip
            End Get
            Set(ByVal value As Boolean)
                i_VM_Settings.IsWriteTip = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteTip = value
                OnPropertyChanged(NameOf(IsWriteTip))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if new features shall be inserted by label
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Elemente")>
        <Localize.LocDisplayname("DisplayName_InsertAtLabel")>
        <Localize.LocDescription("Description_InsertAtLabel")>
        Public Overloads Property InsertAtLabel As String
            Get
                ' Stored only in the shared settings. DimensionsInsertAtLabel, the dimension
                ' counterpart further down, is also copied to the parent's CSVSettings.
                Return i_VM_Settings.InsertAtLabel
            End Get
            Set(ByVal value As String)
                i_VM_Settings.InsertAtLabel = value
                OnPropertyChanged(NameOf(InsertAtLabel))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if newly created arm shall be assigned to the current environment of the corresponding feature
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Elemente")>
        <Localize.LocDisplayname("DisplayName_AutoAssignArms")>
        <Localize.LocDescription("Description_AutoAssignArms")>
        <Browsable(False)>
        Public Overloads Property IsAssignArmEnvironmentDuringImport As Boolean
            Get
                ' Hidden from the grid. The setter keeps the shared settings and the parent's
                ' CSVSettings in step.
                Return i_VM_Settings.IsAssignArmEnvironmentDuringImport
            End Get
            Set(ByVal value As Boolean)
                i_VM_Settings.IsAssignArmEnvironmentDuringImport = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsAssignArmEnvironmentDuringImport = value
                OnPropertyChanged(NameOf(IsAssignArmEnvironmentDuringImport))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if export shall starts from the first feature that was selected
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        <Localize.LocCategory("Category_Elemente")>
        <Localize.LocDisplayname("Displayname_IsSchreibenFromEventSelected")>
        <Localize.LocDescription("Description_IsSchreibenFromEventSelected")>
        Public Overloads Property IsSchreibenFromEventSelected As Boolean
            Get
                ' Same two-place update as the other element settings: shared settings, then the
                ' parent's CSVSettings, then notification.
                Return i_VM_Settings.IsSchreibenFromEventSelected
            End Get
            Set(ByVal value As Boolean)
                i_VM_Settings.IsSchreibenFromEventSelected = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsSchreibenFromEventSelected = value
                OnPropertyChanged(NameOf(IsSchreibenFromEventSelected))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the type of search
        ''' </summary>
        ''' <value>[SINGLE, CONTINUOUS]</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        <Localize.LocCategory("Category_Elemente")>
        <Localize.LocDisplayname("Displayname_Suchlauf")>
        <Localize.LocDescription("Description_Suchlauf")>
        <SimplePropertyGrid.ItemsSource(GetType(EnumSuchlaufTyp))>
        Public Overloads Property Suchlauf1 As oCSVSettings.ENUM_SUCHLAUF
            Get
                ' The EnumSuchlaufTyp items source lists the selectable values. The setter mirrors
                ' the choice into the parent's CSVSettings.
                Return i_VM_Settings.Suchlauf1
            End Get
            Set(ByVal value As oCSVSettings.ENUM_SUCHLAUF)
                i_VM_Settings.Suchlauf1 = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Suchlauf1 = value
                OnPropertyChanged(NameOf(Suchlauf1))
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the mode by which new features shall be inserted
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(True)>
        <Localize.LocCategory("Category_Elemente")>
        <Localize.LocDisplayname("Displayname_InsertAtMode")>
        <Localize.LocDescription("Description_InsertAtMode")>
        <SimplePropertyGrid.ItemsSource(GetType(EnumInsertAtModeSource))>
        Public Overloads Property InsertAtMode As oCSVSettings.ENUM_INSERTATMODE
            Get
                ' Visible in the grid, with its choices supplied by EnumInsertAtModeSource.
                ' DimensionWriteAt uses the same source but is stored separately.
                Return i_VM_Settings.InsertAtMode
            End Get
            Set(ByVal value As oCSVSettings.ENUM_INSERTATMODE)
                i_VM_Settings.InsertAtMode = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.InsertAtMode = value
                OnPropertyChanged(NameOf(InsertAtMode))
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets an additional "like" string to further specify the search to speed up the searching process 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        <Localize.LocCategory("Category_SearchFeatures")>
        <Localize.LocDisplayname("DisplayName_SearchLikeString")>
        <Localize.LocDescription("Description_SearchLikeString")>
        Public Overloads Property SearchWithLike As String
            Get
                ' Free text copied unchanged to both the shared settings and the parent's
                ' CSVSettings; no validation happens here.
                Return i_VM_Settings.SearchWithLike
            End Get
            Set(ByVal value As String)
                i_VM_Settings.SearchWithLike = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.SearchWithLike = value
                OnPropertyChanged(NameOf(SearchWithLike))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if XYZ coordinates shall be written unconditioned 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        <Localize.LocCategory("Category_Dimensions")>
        <Localize.LocDisplayname("Displayname_IsXYZOutputUnconditioned")>
        <Localize.LocDescription("Description_IsXYZOutputUnconditioned")>
        Public Overloads Property IsXYZOutputUnconditioned As Boolean
            Get
                ' Hidden from the grid. The setter stores the value in both places before
                ' notifying.
                Return i_VM_Settings.IsXYZOutputUnconditioned
            End Get
            Set(ByVal value As Boolean)
                i_VM_Settings.IsXYZOutputUnconditioned = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsXYZOutputUnconditioned = value
                OnPropertyChanged(NameOf(IsXYZOutputUnconditioned))
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets default tolerance of newly created dimensions
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Dimensions")>
        <Localize.LocDisplayname("Displayname_DimensionTolerance")>
        <Localize.LocDescription("Description_DimensionTolerance")>
        <Bindable(True)>
        Public Overloads Property DimensionTolerance As Double
            Get
                ' Reads the stored default. Changing it through the setter also updates tolerance
                ' values that already exist on loaded features.
                Return i_VM_Settings.DimensionTolerance
            End Get
            Set(ByVal value As Double)
                ' The new default is stored before the loop, so any exception inside UpdateTolItem
                ' cannot prevent the setting itself from changing.
                i_VM_Settings.DimensionTolerance = value

                ' Visits each entry in execution order. For each entry, all five tolerance items
                ' of every feature in VM_CSVFeatureList are updated. An entry whose VM is a
                ' ViewModel_CSV_OPR also has its single VM_CSVFeature updated. Example: with value
                ' 0.5, a tolerance item whose lower and upper bounds both come from the default
                ' ends up with Lower -0.500 and Upper 0.500.
                For Each Item As ViewModel_FeatureAndOperation In VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
                    For Each FO In Item.VM_CSVFeatureList
                        UpdateTolItem(FO.TolItem_1, value)
                        UpdateTolItem(FO.TolItem_2, value)
                        UpdateTolItem(FO.TolItem_3, value)
                        UpdateTolItem(FO.TolItem_4, value)
                        UpdateTolItem(FO.TolItem_5, value)
                    Next
                    ' TryCast yields Nothing for any other view-model type, so non-OPR entries
                    ' skip this block without an error.
                    Dim VM = TryCast(Item.VM, ViewModel_CSV_OPR)
                    If VM IsNot Nothing Then
                        UpdateTolItem(VM.VM_CSVFeature.TolItem_1, value)
                        UpdateTolItem(VM.VM_CSVFeature.TolItem_2, value)
                        UpdateTolItem(VM.VM_CSVFeature.TolItem_3, value)
                        UpdateTolItem(VM.VM_CSVFeature.TolItem_4, value)
                        UpdateTolItem(VM.VM_CSVFeature.TolItem_5, value)
                    End If
                Next

                ' Raised after all features are updated, so listeners see the new setting only
                ' once the existing tolerances are consistent with it.
                OnPropertyChanged(NameOf(DimensionTolerance))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets axis that shall be taken into account when surface vectors are written in PCD
        ''' </summary>
        ''' <value>["X","Y", "Z", "XY", "XZ", "YZ","XYZ"]</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Dimensions")>
        <Localize.LocDisplayname("Displayname_DimensionAxisForSurfaceVector")>
        <Localize.LocDescription("Description_DimensionAxisForSurfaceVector")>
        <Bindable(True)>
        <Browsable(False)>
        Public Overloads Property DimensionAxisForSurfaceVector As String
            Get
                ' Hidden from the grid. Per its documentation the value is an axis combination
                ' string, passed through without checking.
                Return i_VM_Settings.DimensionAxisForSurfaceVector
            End Get
            Set(ByVal value As String)
                ' Stores the value without raising PropertyChanged and without copying it to the
                ' parent's CSVSettings. A bound view is therefore not told about the change.
                i_VM_Settings.DimensionAxisForSurfaceVector = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if dimensions shall be created
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Dimensions")>
        <Localize.LocDisplayname("Displayname_CreateDimensions")>
        <Localize.LocDescription("Description_CreateDimensions")>
        <Bindable(True)>
        Public Overloads Property CreateDimensions As Boolean
            Get
                ' Stored only in the shared settings. The setter notifies but leaves the parent's
                ' CSVSettings untouched.
                Return i_VM_Settings.CreateDimensions
            End Get
            Set(ByVal value As Boolean)
                i_VM_Settings.CreateDimensions = value
                OnPropertyChanged(NameOf(CreateDimensions))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the current output case
        ''' </summary>
        <Browsable(False)>
        <Localize.LocCategory("Category_Dimensions")>
        <Localize.LocDisplayname("Displayname_OutputCase")>
        <Localize.LocDescription("Description_OutputCase")>
        <SimplePropertyGrid.ItemsSource(GetType(OuputCaseSource))>
        Public Overloads Property OuputCase As oCSVSettings.ENUM_OUTPUT
            Get
                ' The OuputCaseSource items source supplies the choices. The property name keeps
                ' its spelling, which must match the member name on the settings objects.
                Return i_VM_Settings.OuputCase
            End Get
            Set(ByVal value As oCSVSettings.ENUM_OUTPUT)
                i_VM_Settings.OuputCase = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.OuputCase = value
                OnPropertyChanged(NameOf(OuputCase))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if new dimensions shall be inserted at specific position by label
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Dimensions")>
        <Localize.LocDisplayname("Displayname_InsertAtMode")>
        <Localize.LocDescription("Description_InsertAtMode")>
        <SimplePropertyGrid.ItemsSource(GetType(EnumInsertAtModeSource))>
        Public Overloads Property DimensionWriteAt As oCSVSettings.ENUM_INSERTATMODE
            Get
                Return i_VM_Settings.DimensionWriteAt
            End Get
            Set(ByVal value As oCSVSettings.ENUM_INSERTATMODE)
                ' The shared settings name this DimensionWriteAt, while the parent's CSVSettings
                ' uses DimensionWriteAtMode; both receive the same enum value.
                i_VM_Settings.DimensionWriteAt = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.DimensionWriteAtMode = value
                OnPropertyChanged(NameOf(DimensionWriteAt))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if new dimensions shall be inserted before the selected label
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Dimensions")>
        <Localize.LocDisplayname("DisplayName_InsertAtLabel")>
        <Localize.LocDescription("Description_InsertAtLabel")>
        Public Overloads Property DimensionsInsertAtLabel As String
            Get
                Return i_VM_Settings.DimensionsInsertAtLabel
            End Get
            Set(ByVal value As String)
                ' Written to both the shared settings and the parent's CSVSettings, unlike the
                ' feature InsertAtLabel above.
                i_VM_Settings.DimensionsInsertAtLabel = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.DimensionsInsertAtLabel = value
                OnPropertyChanged(NameOf(DimensionsInsertAtLabel))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets shall the user be asked for a main alignment during processing of fixture commands?
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        <Localize.LocCategory("Category_Einstellen")>
        <Localize.LocDisplayname("Displayname_RPSAdjustment")>
        <Localize.LocDescription("Description_RPSAdjustment")>
        Public Overloads Property IsAskedForFixtureAdjustmentDuringMainAlignmentLoop As Boolean
            Get
                Return i_VM_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop
            End Get
            Set(ByVal value As Boolean)
                ' Hidden from the grid. The setter copies the value into the parent's CSVSettings
                ' as well as into the shared settings.
                i_VM_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
                OnPropertyChanged(NameOf(IsAskedForFixtureAdjustmentDuringMainAlignmentLoop))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if MP comments shall be removed during CSV export
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)>
        <Localize.LocCategory("Category_CSVExport")>
        <Localize.LocDisplayname("DisplayName_IsRemoveMPCommentDuringCSVExport")>
        <Localize.LocDescription("Description_IsRemoveMPCommentDuringCSVExport")>
        Public Overloads Property IsRemoveMPCommentDuringCSVExport As Boolean
            Get
                ' Only the shared settings hold this flag; the setter does not touch the parent's
                ' CSVSettings.
                Return i_VM_Settings.IsRemoveMPCommentDuringCSVExport
            End Get
            Set(ByVal value As Boolean)
                i_VM_Settings.IsRemoveMPCommentDuringCSVExport = value
                OnPropertyChanged(NameOf(IsRemoveMPCommentDuringCSVExport))
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets threshold in [mm] that is taken into account when comparing features
        ''' </summary>
        ''' <value>Integer in [mm]</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Änderungsmanager")>
        <Localize.LocDisplayname("Displayname_Threshold_XYZ")>
        <Localize.LocDescription("Description_Threshold_XYZ")>
        Public Overloads Property Threshold_XYZ As String
            Get
                ' Although documented as an integer, the threshold is held as a string and passed
                ' on unparsed. Any conversion happens wherever the value is used.
                Return i_VM_Settings.Threshold_XYZ
            End Get
            Set(ByVal value As String)
                i_VM_Settings.Threshold_XYZ = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_XYZ = value
                OnPropertyChanged(NameOf(Threshold_XYZ))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets threshold in [°] that is taken into account when comparing features
        ''' </summary>
        ''' <value>Integer in [°]</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Änderungsmanager")>
        <Localize.LocDisplayname("Displayname_Threshold_IJK")>
        <Localize.LocDescription("Description_Threshold_IJK")>
        Public Overloads Property Threshold_IJK As String
            Get
                ' Same string handling as Threshold_XYZ, with the value copied into both settings
                ' objects.
                Return i_VM_Settings.Threshold_IJK
            End Get
            Set(ByVal value As String)
                i_VM_Settings.Threshold_IJK = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_IJK = value
                OnPropertyChanged(NameOf(Threshold_IJK))
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets threshold in [] that is taken into account when comparing tolerances
        ''' </summary>
        ''' <value>Integer in []</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Localize.LocCategory("Category_Änderungsmanager")>
        <Localize.LocDisplayname("Displayname_Threshold_TOL")>
        <Localize.LocDescription("Description_Threshold_TOL")>
        Public Overloads Property Threshold_TOL As String
            Get
                ' Passed through as a string to both settings objects, without parsing or range
                ' checks.
                Return i_VM_Settings.Threshold_TOL
            End Get
            Set(ByVal value As String)
                i_VM_Settings.Threshold_TOL = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_TOL = value
                OnPropertyChanged(NameOf(Threshold_TOL))
            End Set
        End Property

        ''' <summary>
        ''' Belongs to the same change-manager category as the thresholds above and follows their
        ''' pattern: a string stored twice, then notified.
        ''' </summary>
        <Localize.LocCategory("Category_Änderungsmanager")>
        <Localize.LocDisplayname("Displayname_Threshold_VAR")>
        <Localize.LocDescription("Description_Threshold_VAR")>
        Public Overloads Property Threshold_VAR As String
            Get
                Return i_VM_Settings.Threshold_VAR
            End Get
            Set(ByVal value As String)
                i_VM_Settings.Threshold_VAR = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_VAR = value
                OnPropertyChanged(NameOf(Threshold_VAR))
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other thresholds, this one is a Double, so the grid's numeric conversion
        ''' applies before the setter runs.
        ''' </summary>
        <Localize.LocCategory("Category_Änderungsmanager")>
        <Localize.LocDisplayname("Displayname_Threshold_Mappen")>
        <Localize.LocDescription("Description_Threshold_Mappen")>
        Public Overloads Property Threshold_Mappen As Double
            Get
                Return i_VM_Settings.Threshold_Mappen
            End Get
            Set(ByVal value As Double)
                i_VM_Settings.Threshold_Mappen = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_Mappen = value
                OnPropertyChanged(NameOf(Threshold_Mappen))
            End Set
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' Update tolerance item
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function UpdateTolItem(ByRef Tol As CSV_TOL, ByVal dValue As Double) As Boolean
            ' The result is False only if an exception occurred. A Nothing tolerance still counts
            ' as success, and the callers ignore the return value.
            Dim bRetValue As Boolean = False
            Const ConstProcName As String = NameOf(UpdateTolItem) 'nameof()
            Const ConstActionText As String = "UpdateTolItem"
            ' Builds the caption for the error dialog shown by the catch block.
            Dim mName = $"{ConstClassName} - {ConstActionText}"
            Try

                ' Features may have empty tolerance slots. These are skipped rather than created.
                If Tol IsNot Nothing Then

                    ' Only bounds flagged as taken from the default are overwritten, so values the
                    ' user edited by hand survive a change of the default.
                    If Tol.IsLowerFromDefaultTolerance Then
                        ' The lower bound is the negated default, formatted with three decimals in
                        ' the current culture. Example: 0.25 gives -0.250, or -0,250 under a
                        ' culture that uses a comma as the decimal separator.
                        Tol.Lower = (-dValue).ToString("F3")
                    End If

                    If Tol.IsUpperFromDefaultTolerance Then
                        ' The upper bound is the positive default, formatted the same way.
                        ' Example: 0.25 gives 0.250.
                        Tol.Upper = dValue.ToString("F3")
                    End If

                End If

                ' Reached whether or not Tol was Nothing. Because Tol is never reassigned, passing
                ' it ByRef returns the same object to the caller.
                bRetValue = True
            Catch ex As Exception
                ' A failure on one tolerance item is shown and swallowed, so the
                ' DimensionTolerance loop carries on with the remaining items.
                DialogService.ShowError(ex.Message, mName)
            End Try
            Return bRetValue
        End Function
#End Region

    End Class


End Namespace
