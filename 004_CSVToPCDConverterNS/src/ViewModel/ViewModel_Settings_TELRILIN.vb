' Exposes the converter's import and export settings to a property grid, using localized category,
' name and description attributes plus order and visibility rules. Almost every property reads
' from and writes to the ViewModel_Settings held in SettingsPresenter. Many setters also copy the
' value into VM_CSVFeatures.CSVFeatures.CSVSettings, and each setter raises PropertyChanged under
' its own name. The constructor wires up the parent feature view model, the workspace, the icon
' and the title, restores the last chosen standard part file, and for some companies hides and
' forces the dimension option. Choosing a standard part file stores its path in CSVSettings and
' saves it through a shared repository that can be swapped. SettingsPresenter and VM_CSVFeatures
' must be set before any property is used, and the constructor sets both.
#Region "Imports"
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Xml
Imports System.Xml.Serialization
Imports CSVToPCDConverter_NS.Controls
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.WpfCustomControlLib
Imports Common.Localization
Imports Common.SerializableCommentClasses
Imports CSVConverter.Viewmodel
Imports CSVConverter.Common
Imports Common.Math
Imports Common.PCDInfo
Imports PCDLRN

#End Region ' Imports

Namespace ViewModel

    ''' <summary>
    ''' Settings tool pane whose public properties form the rows of the settings property grid.
    ''' RefreshProperties.All asks a property grid to query every property again after one of them
    ''' changes. Most state is held in the presenter and in the parent's CSVSettings rather than in
    ''' this object.
    ''' </summary>
    <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_ImportSettings")>
    <RefreshProperties(RefreshProperties.All)>
    Public Class ViewModel_Settings_TELRILIN
        Inherits SettingsToolViewModel

#Region "Fields & Properties"

        ''' <summary>
        ''' Shared settings object behind nearly every getter and setter below. It is assigned in
        ''' the constructor, and properties read before that point fail with a
        ''' NullReferenceException.
        ''' </summary>
        Public SettingsPresenter As ViewModel_Settings
        Public i_FileInfo As FileInfo
        ''' <summary>
        ''' Used both as the pane's ContentId and as the prefix of error dialog titles.
        ''' </summary>
        Private Const ConstClassName As String = "ViewModel_Settings_TELRILIN"

        '########################################################################################
        ' TELRILIN Standardparts
        '########################################################################################

        Protected _VM_FileInfo_StandardPartFile As FileInfo
        ''' <summary>
        ''' Hidden from the grid. The setter does more than store the value: a new value is written
        ''' into CSVSettings and may be saved to disk at once.
        ''' </summary>
        <Browsable(False)>
        Public Property VM_FileInfo_StandardPartFile As FileInfo
            Get
                Return Me._VM_FileInfo_StandardPartFile
            End Get
            Set(value As FileInfo)
                ' FileInfo does not override Equals, so this check compares references. A new
                ' FileInfo for the same path therefore counts as a change, and the selection is
                ' persisted again.
                If Not Object.Equals(Me._VM_FileInfo_StandardPartFile, value) Then
                    Me._VM_FileInfo_StandardPartFile = value
                    ' Persisting happens before the notification, so listeners reacting to the
                    ' change see CSVSettings already holding the new path.
                    PersistStandardPartFileSelection(value)
                    OnPropertyChanged("VM_FileInfo_StandardPartFile")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shared by every instance of this class. Replacing it with SetCsvSettingsRepository
        ''' changes where every later standard part selection gets saved, for all instances.
        ''' </summary>
        Private Shared s_settingsRepository As ICsvSettingsRepository = New XmlCsvSettingsRepository()
        Private Shared ReadOnly ISC As ImageSourceConverter = New ImageSourceConverter()

        ''' <summary>
        ''' Lets callers supply another repository, for example an in-memory one. Nothing is
        ''' rejected, and the current repository stays in place unless a different one is given.
        ''' </summary>
        Public Shared Sub SetCsvSettingsRepository(repository As ICsvSettingsRepository)

            ' Throws ArgumentNullException before any assignment, so a failed call leaves the
            ' existing repository in effect.
            ArgumentNullException.ThrowIfNull(repository, NameOf(repository))
            s_settingsRepository = repository

        End Sub

        ''' <summary>
        ''' Stores the full path of the chosen standard part file in
        ''' CSVSettings.LastUserSelectedStandardpartFile, which the constructor reads back on the
        ''' next start.
        ''' </summary>
        Private Sub PersistStandardPartFileSelection(value As FileInfo)

            ' Clearing the selection (Nothing) or calling this before the presenter and its
            ' CSVSettings exist does nothing at all. The previously stored path is kept, not
            ' erased.
            If value Is Nothing OrElse SettingsPresenter Is Nothing OrElse SettingsPresenter.CSVSettings Is Nothing Then
                Return
            End If

            ' Only the path string is kept. Whether the file still exists is checked later, when
            ' the constructor reads the path back.
            SettingsPresenter.CSVSettings.LastUserSelectedStandardpartFile = value.FullName

            ' The repository writes only to a settings file that already exists. Without one, the
            ' new path stays in memory in CSVSettings and is lost unless something else saves it.
            If SettingsPresenter.FISettings IsNot Nothing AndAlso SettingsPresenter.FISettings.Exists Then
                s_settingsRepository.Save(SettingsPresenter.FISettings, SettingsPresenter.CSVSettings)
            End If

        End Sub

        ''' <summary>
        ''' Parent feature view model. It supplies localization, the workspace, the PCD view model,
        ''' and the CSVSettings that many setters mirror into.
        ''' </summary>
        Protected _VM_CSVFeatures As ViewModel_CSVFeatures
        <Browsable(False)>
        Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return Me._VM_CSVFeatures
            End Get
        End Property

        ''' <summary>
        ''' Workspace captured from the parent once, at construction. Later changes to the parent's
        ''' VM_AvalonWorkspace are not reflected here, while IsStandardpartFromToolkitFolder reads
        ''' the parent's current value directly.
        ''' </summary>
        Protected _VM_Workspace As ViewModel_Workspace
        <Browsable(False)>
        Public ReadOnly Property VM_Workspace As ViewModel_Workspace
            Get
                Return Me._VM_Workspace
            End Get
        End Property

#End Region ' Fields & Properties

#Region "Constructor"

        ''' <summary>
        ''' Any exception in the body is caught and shown as an error dialog rather than thrown. The
        ''' object is still created, possibly only partly initialized, for example without a title
        ''' when parent is Nothing.
        ''' </summary>
        Public Sub New(ByRef VM_Settings As ViewModel_Settings, ByRef parent As ViewModel_CSVFeatures)
            ' Gives an error title such as "ViewModel_Settings_TELRILIN - Sub New()".
            Dim STR_ExceptionMessageTitleAppendix As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
            Try

                MyBase.ContentId = ConstClassName
                Me._VM_CSVFeatures = parent
                ' Must come after the parent is stored, because VM_CSVFeatures reads the field
                ' assigned on the line above.
                Me._VM_Workspace = Me.VM_CSVFeatures.VM_AvalonWorkspace

                ' Assigned before the stored standard part path is read below. The property setter
                ' used there also needs SettingsPresenter in order to persist.
                SettingsPresenter = VM_Settings
                ' Loads the icon from an embedded resource through a WPF pack URI. A missing
                ' resource ends in the Catch, and the title is then never set.
                Dim myBitmapImage As BitmapImage = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Settings.png"))
                MyBase.IconSource = myBitmapImage
                ' The pane title comes from the parent's localization object, so it follows the
                ' parent's current language at construction time.
                MyBase.Title = parent.Localize.Title.Einstellungen

                ' Restores the last standard part chosen by the user. An empty or missing path
                ' leaves the selection unset.
                Dim lastUserSelectedStandardpartFile = SettingsPresenter.CSVSettings.LastUserSelectedStandardpartFile
                If Not String.IsNullOrEmpty(lastUserSelectedStandardpartFile) Then
                    Dim localStandardPart As New FileInfo(lastUserSelectedStandardpartFile)
                    ' A stored path whose file has since been deleted is ignored silently. The
                    ' stale path stays in CSVSettings because nothing is persisted in that case.
                    If (localStandardPart.Exists) Then
                        ' Goes through the property setter rather than the field. Restoring a file
                        ' therefore writes the same path back into CSVSettings and saves the
                        ' settings file again if it exists.
                        Me.VM_FileInfo_StandardPartFile = localStandardPart
                    End If
                End If

                ' Gets the BrowsableAttribute instance that TypeDescriptor reports for
                ' CreateDimensions. TypeDescriptor keeps per-type metadata, so this instance is
                ' shared by later lookups for the type, not tied to this object.
                Dim attr_Browseable1 As System.ComponentModel.BrowsableAttribute = DirectCast(TypeDescriptor.GetProperties(Me.GetType())("CreateDimensions").Attributes(GetType(System.ComponentModel.BrowsableAttribute)), System.ComponentModel.BrowsableAttribute)
                ' BrowsableAttribute keeps its flag in a private field, and the name of that field
                ' depends on the runtime. The first name is tried, then the second.
                Dim fld1 As System.Reflection.FieldInfo = attr_Browseable1.GetType.GetField("<Browsable>k__BackingField", BindingFlags.NonPublic Or BindingFlags.Instance)
                ' If neither name exists, fld1 stays Nothing and SetValue below throws. That
                ' happens only in the company cases, and the Catch turns it into an error dialog.
                If fld1 Is Nothing Then fld1 = attr_Browseable1.GetType.GetField("browsable", BindingFlags.NonPublic Or BindingFlags.Instance)
                ' Firma reads SettingsPresenter.Firma, so the choice follows the presenter's
                ' company value at construction. Changing Firma later does not run this block
                ' again.
                Select Case Me.Firma
                    ' For these two companies the CreateDimensions row disappears from the grid
                    ' and the option is switched on. Other companies keep the row visible with its
                    ' stored value.
                    Case Common.CommonEnumerations.ENUM_COMPANIES.GENERIC, Common.CommonEnumerations.ENUM_COMPANIES.VWGtorvirix
                        ' Changes the attribute's stored flag in place, so the grid then treats
                        ' CreateDimensions as not browsable. No code here sets it back to True.
                        fld1.SetValue(attr_Browseable1, False)
                        ' Goes through the property setter and is stored in the presenter only,
                        ' like any other CreateDimensions change.
                        Me.CreateDimensions = True
                End Select

            Catch ex As Exception
                WindowDialogServices.DialogService.ShowError(ex.Message, STR_ExceptionMessageTitleAppendix)
            End Try
        End Sub

#End Region ' Constructor

#Region "Localisation"

        ''' <summary>
        ''' Hidden from the grid and forwarded to the parent, so this pane and the feature view
        ''' always share one localization object.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                Return Me.VM_CSVFeatures.Localize
            End Get
        End Property

#End Region ' Localisation

#Region "Methods"

#End Region ' Methods

#Region "General CSV Settings (no PropertyGrid)"

        ' ################################################################################################
        'Hier steht:
        '  UserSelections

        Private _FI_StandardPartFile As FileInfo

#End Region

#Region "Company Presets & Features"

        '''''''''''''''''''''''''''''''''''''''''
        ' IsCompanySpecificSettings
        <Browsable(True)>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Displayname_Company")> ' "Unternehmen")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_Company")> ' "Unternehmen")> '
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_Company")>
        Public Property Firma As Common.CommonEnumerations.ENUM_COMPANIES
            Get
                ' The getter reads only the presenter, while the setter writes to two places. If
                ' they drift apart, the grid shows the presenter's value.
                Return Me.SettingsPresenter.Firma
            End Get
            Set(ByVal value As Common.CommonEnumerations.ENUM_COMPANIES)
                ' The company is written into the parent's CSVSettings first and then into the
                ' presenter. If the first write throws, neither is updated and no notification is
                ' raised.
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Firma = value
                SettingsPresenter.Firma = value
                ' Other rows use VisibleWhen("Firma", ...), so this notification is what lets the
                ' grid show or hide the company-specific write options.
                OnPropertyChanged("Firma")
            End Set
        End Property


#End Region

#Region "Standardpart"

        '--------------------------------------------------------------------------------------------------------------------
        ' "Standardbauteil"
        '--------------------------------------------------------------------------------------------------------------------

        <Browsable(False)>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Standardpart")> ' "Standardbauteil"),
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsLoadStandardpartFromVWMPFolder")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsLoadStandardpartFromVWMPFolder")>
        Public Property IsStandardpartFromToolkitFolder As Boolean
            Get
                ' Hidden from the grid. The value lives in the presenter and is not mirrored into
                ' CSVSettings.
                Return Me.SettingsPresenter.IsStandardpartFromToolkitFolder
            End Get
            Set(value As Boolean)
                ' The value is stored before the toolkit paths are derived, and the check below
                ' reads it back from the presenter rather than using value.
                Me.SettingsPresenter.IsStandardpartFromToolkitFolder = value

                ' Paths are derived only when the flag is being turned on and a PCD application
                ' object exists. Turning it off leaves any earlier toolkit folder and file
                ' unchanged.
                If SettingsPresenter.IsStandardpartFromToolkitFolder AndAlso
                   Me.VM_CSVFeatures.VM_AvalonWorkspace IsNot Nothing AndAlso
                   Me.VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD IsNot Nothing Then

                    ' The toolkit folder sits next to the running PCDLRN executable. For example,
                    ' a FullName of D:\App\pcdlrn.exe gives D:\App\Toolkit and
                    ' D:\App\Toolkit\TELRILIN_StandardParts.xml.
                    Dim FI_PCD As New FileInfo(CType(Me.VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD, PCDLRN.IApplication).FullName)
                    Dim toolkitpath As String = FI_PCD.DirectoryName & "\Toolkit"
                    ' The derived folder and file are set on the parent's VM_PCD, not on this
                    ' class's FI_StandardPartFile, so the grid property here is not changed by
                    ' this setter.
                    Me.VM_CSVFeatures.VM_PCD.DI_ToolKitFolder = New DirectoryInfo(toolkitpath)

                    ' The file name is fixed. Only the folder depends on where the PCDLRN
                    ' executable runs from, and the file is not checked for existence here.
                    Me.VM_CSVFeatures.VM_PCD.FI_StandardPartFile = New FileInfo(toolkitpath & "\TELRILIN_StandardParts.xml")
                End If

                ' Raised on every set, even when the value has not changed.
                OnPropertyChanged("IsStandardpartFromToolkitFolder")
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid. It is backed by _FI_StandardPartFile, which is separate from
        ''' VM_FileInfo_StandardPartFile, so setting it neither updates CSVSettings nor saves
        ''' anything.
        ''' </summary>
        <Browsable(False)>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Standardpart")> ' "Standardbauteil"),
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsLoadStandardpartFromVWMPFolder")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsLoadStandardpartFromVWMPFolder")>
        Public Property FI_StandardPartFile As FileInfo
            Get
                Return _FI_StandardPartFile
            End Get
            Set(value As FileInfo)
                ' Stored without an equality check, so assigning the same file again still raises
                ' PropertyChanged.
                Me._FI_StandardPartFile = value
                Dim p As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())("FI_StandardPartFile")
                OnPropertyChanged("FI_StandardPartFile")
            End Set
        End Property

#End Region

#Region "Punkte und Bezugssystem"

#End Region

#Region "Formen (nur zur Anzeige)"


#End Region

#Region "Others"

        ''' <summary>
        ''' PropertyOrder 1 in "Others", placed after the Browsable rows with lower numbers. The
        ''' value is forwarded to the presenter only and not copied into CSVSettings.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Others")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsBitOnLayerFilterEnabled")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsBitOnLayerFilterEnabled")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(1)>
        Public Property IsBitOnLayerFilterEnabled As Boolean
            Get
                ' Reads straight from the presenter, so a change made there elsewhere shows up
                ' after the next refresh of the grid.
                Return Me.SettingsPresenter.IsBitOnLayerFilterEnabled
            End Get
            Set(value As Boolean)
                Me.SettingsPresenter.IsBitOnLayerFilterEnabled = value
                OnPropertyChanged("IsBitOnLayerFilterEnabled")
            End Set
        End Property

        ''' <summary>
        ''' PropertyOrder 2, the same as IsAutoLoadMR. Only this one of the two is shown, because
        ''' IsAutoLoadMR is not browsable.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Others")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsAutoLoadCSV")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsAutoLoadCSV")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(2)>
        Public Property IsAutoLoadCSV As Boolean
            Get
                Return Me.SettingsPresenter.IsAutoLoadCSV
            End Get
            Set(value As Boolean)
                ' Presenter only. CSVSettings does not receive this flag from here.
                Me.SettingsPresenter.IsAutoLoadCSV = value
                OnPropertyChanged("IsAutoLoadCSV")
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid but still bindable. Code can change it through this property, and
        ''' the presenter holds the value.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Others")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsAutoLoadMR")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsAutoLoadMR")>
        <Browsable(False)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(2)>
        Public Property IsAutoLoadMR As Boolean
            Get
                Return Me.SettingsPresenter.IsAutoLoadMR
            End Get
            Set(value As Boolean)
                Me.SettingsPresenter.IsAutoLoadMR = value
                OnPropertyChanged("IsAutoLoadMR")
            End Set
        End Property


        ''' <summary>
        ''' Explicitly browsable and editable. The value is stored in the presenter only.
        ''' </summary>
        <Browsable(True)>
        <[ReadOnly](False)>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Others")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsAutoCreateRMEASFeatures")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsAutoCreateRMEASFeatures")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(3)>
        Public Property IsZeigeRMEASDialog As Boolean
            Get
                Return Me.SettingsPresenter.IsZeigeRMEASDialog
            End Get
            Set(value As Boolean)
                ' No copy into CSVSettings, unlike the comment and change-management settings
                ' further down.
                Me.SettingsPresenter.IsZeigeRMEASDialog = value
                OnPropertyChanged("IsZeigeRMEASDialog")
            End Set
        End Property

        ''' <summary>
        ''' Toggles a coordinate column in the feature view. The setter just forwards the value, so
        ''' the view must watch the presenter or this property to react.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Others")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsShowXYZCoordColumn")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsShowXYZCoordColumn")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(4)>
        Public Property IsShowXYZCoordColumn As Boolean
            Get
                Return Me.SettingsPresenter.IsShowXYZCoordColumn
            End Get
            Set(value As Boolean)
                Me.SettingsPresenter.IsShowXYZCoordColumn = value
                OnPropertyChanged("IsShowXYZCoordColumn")
            End Set
        End Property

        ''' <summary>
        ''' Sits in the write-options category. Its order number 3 only ranks it within that
        ''' category, so it does not clash with IsZeigeRMEASDialog in "Others".
        ''' </summary>
        <Browsable(True)>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_WriteOptions")> ' "4. Schreibe-Optionen ..."
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("DisplayName_IsVWNormSchritteSchreiben")> ' "Add MELLETOR-Sequences"
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsVWNormSchritteSchreiben")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(3)>
        Public Property IsVWNormSchritteSchreiben As Boolean
            Get
                Return Me.SettingsPresenter.IsVWNormSchritteSchreiben
            End Get
            Set(value As Boolean)
                ' Presenter only. Anything reading CSVSettings sees this flag only if it is copied
                ' there elsewhere.
                Me.SettingsPresenter.IsVWNormSchritteSchreiben = value
                OnPropertyChanged("IsVWNormSchritteSchreiben")
            End Set
        End Property


#End Region

#Region "Dimensions"

        ''' <summary>
        ''' The setter runs in a fixed order: presenter, view refresh, CSVSettings copy,
        ''' notification.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Dimensions")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsXYZOutputUnconditioned")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsXYZOutputUnconditioned")>
        Public Property IsXYZOutputUnconditioned As Boolean
            Get
                Return Me.SettingsPresenter.IsXYZOutputUnconditioned
            End Get
            Set(value As Boolean)
                ' Stored in the presenter before the view refresh starts, so the refresh helper
                ' can read the new value through the presenter.
                Me.SettingsPresenter.IsXYZOutputUnconditioned = value
                ' A new helper is created on each change, tied to the parent feature view model.
                ' Switching the flag twice quickly starts two independent refreshes.
                Dim myClassIsXYZOuputChange As New ClsUpdateViewOnIsXYZOutputChange(VM_CSVFeatures)
                myClassIsXYZOuputChange.ChangeUpdateView_FromBackgroundWorker()

                ' IsXYZOutputUnconditioned has to be copied from settings to CSVSettings
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsXYZOutputUnconditioned = value

                ' Raised last, after both stores and after the refresh has been started, but not
                ' necessarily after it has finished.
                OnPropertyChanged("IsXYZOutputUnconditioned")
            End Set
        End Property

        '''''''''''''''''''''''''''''''''''''''''
        ' IsCreateDimensions   
        <Browsable(True)>
        <BindableAttribute(True)>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Dimensions")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_CreateDimensions")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_CreateDimensions")>
        Public Property CreateDimensions As Boolean
            Get
                ' For GENERIC and VWGtorvirix the constructor forces this to True and hides the
                ' row, so in those cases only code can change it.
                Return Me.SettingsPresenter.CreateDimensions
            End Get
            Set(value As Boolean)
                ' Unlike most setters here, this writes only to the presenter. CSVFeatures.CSVSettings
                ' keeps its old value until something else copies it.
                Me.SettingsPresenter.CreateDimensions = value
                OnPropertyChanged("CreateDimensions")
            End Set
        End Property

#End Region

#Region "SettingsOfOldAdjust" 'Einstellen

        ''' <summary>
        ''' Mirrored into both the presenter and CSVSettings, so the main alignment loop can read it
        ''' from CSVSettings without going through the view model.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Einstellen")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_RPSAdjustment")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_RPSAdjustment")>
        Public Property IsAskedForFixtureAdjustmentDuringMainAlignmentLoop As Boolean
            Get
                Return Me.SettingsPresenter.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop
            End Get
            Set(value As Boolean)
                ' Presenter first, then CSVSettings. Both hold the same value once the setter
                ' completes.
                Me.SettingsPresenter.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
                OnPropertyChanged("IsAskedForFixtureAdjustmentDuringMainAlignmentLoop")
            End Set
        End Property

        ''' <summary>
        ''' The grid takes its list of choices from EnumFixturingCase, while the property itself
        ''' uses ENUM_FIXTURING_CASE. Values in the two must match for a choice to map correctly.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Einstellen")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_Einstellpunkte")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_Einstellpunkte")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSourceAttribute(GetType(EnumFixturingCase))>
        Public Property AdjustFixturingCase As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_FIXTURING_CASE
            Get
                Return Me.SettingsPresenter.AdjustFixturingCase
            End Get
            Set(ByVal value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_FIXTURING_CASE)
                ' Written to both stores, like the other adjustment setting above.
                Me.SettingsPresenter.AdjustFixturingCase = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.AdjustFixturingCase = value
                OnPropertyChanged("AdjustFixturingCase")
            End Set
        End Property


#End Region

#Region "SettingsOfOldComment" 'Einstellen

        ''' <summary>
        ''' A yes/no enum rather than a Boolean, with its choices listed by EnumJaNeinCase. It is
        ''' mirrored into CSVSettings.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Einstellen")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsFullScreenComment")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsFullScreenComment")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSourceAttribute(GetType(EnumJaNeinCase))>
        Public Property IsFullScreenComment As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_JANEIN
            Get
                Return Me.SettingsPresenter.IsFullScreenComment
            End Get
            Set(ByVal value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_JANEIN)
                ' The presenter and CSVSettings are updated one after the other, with no rollback
                ' if the second write throws.
                Me.SettingsPresenter.IsFullScreenComment = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsFullScreenComment = value
                OnPropertyChanged("IsFullScreenComment")
            End Set
        End Property


#End Region


#Region "SettingsOfOldChangeMangement" 'Änderungsmanagement

        ''' <summary>
        ''' Enables change-manager handling for comments. The flag is kept in both the presenter and
        ''' CSVSettings.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Änderungsmanager")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsChangemanagerSupportEnabledFor_Comments")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsChangemanagerSupportEnabledFor_Comments")>
        Public Property IsChangemanagerSupportEnabledFor_Comments As Boolean
            Get
                Return Me.SettingsPresenter.IsChangemanagerSupportEnabledFor_Comments
            End Get
            Set(ByVal value As Boolean)
                ' Both stores receive the same value before the notification is raised.
                Me.SettingsPresenter.IsChangemanagerSupportEnabledFor_Comments = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsChangemanagerSupportEnabledFor_Comments = value
                OnPropertyChanged("IsChangemanagerSupportEnabledFor_Comments")
            End Set
        End Property


        ''' <summary>
        ''' The alignment counterpart of the comment flag above, with the same two-store update.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Änderungsmanager")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IsChangemanagerSupportEnabledFor_Alignments")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsChangemanagerSupportEnabledFor_Alignments")>
        <Browsable(True)>
        Public Property IsChangemanagerSupportEnabledFor_Alignments As Boolean
            Get
                Return Me.SettingsPresenter.IsChangemanagerSupportEnabledFor_Alignments
            End Get
            Set(ByVal value As Boolean)
                Me.SettingsPresenter.IsChangemanagerSupportEnabledFor_Alignments = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsChangemanagerSupportEnabledFor_Alignments = value
                OnPropertyChanged("IsChangemanagerSupportEnabledFor_Alignments")
            End Set
        End Property


        ''' <summary>
        ''' The threshold is kept as text. No parsing or range check happens here, so anything
        ''' typed, including an empty string, is passed on to both stores unchanged.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Änderungsmanager")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_Threshold_XYZ")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_Threshold_XYZ")>
        Public Property Threshold_XYZ As String
            Get
                Return Me.SettingsPresenter.Threshold_XYZ
            End Get
            Set(ByVal value As String)
                ' The same string goes to the presenter and to CSVSettings. Converting it to a
                ' number is left to whoever reads it.
                Me.SettingsPresenter.Threshold_XYZ = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_XYZ = value
                OnPropertyChanged("Threshold_XYZ")
            End Set
        End Property


        ''' <summary>
        ''' Direction-vector threshold, also kept as unparsed text in both stores.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Änderungsmanager")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_Threshold_IJK")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_Threshold_IJK")>
        Public Property Threshold_IJK As String
            Get
                Return Me.SettingsPresenter.Threshold_IJK
            End Get
            Set(ByVal value As String)
                Me.SettingsPresenter.Threshold_IJK = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_IJK = value
                OnPropertyChanged("Threshold_IJK")
            End Set
        End Property


        ''' <summary>
        ''' Tolerance threshold, stored as text in both places like the XYZ and IJK thresholds.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Änderungsmanager")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_Threshold_TOL")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_Threshold_TOL")>
        Public Property Threshold_TOL As String
            Get
                Return Me.SettingsPresenter.Threshold_TOL
            End Get
            Set(value As String)
                Me.SettingsPresenter.Threshold_TOL = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_TOL = value
                OnPropertyChanged("Threshold_TOL")
            End Set
        End Property


#End Region

#Region "SettingsOfOldMultiThreading"

        ''' <summary>
        ''' PropertyOrder 0 puts the switch above the thread count, which VisibleWhen shows only
        ''' while this switch is on.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_MultiThreading")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_EnableMultiThreading")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_EnableMultiThreading")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(0)>
        Public Property IsMultiThreadingEnabled As Boolean
            Get
                Return Me.SettingsPresenter.IsMultiThreadingEnabled
            End Get
            Set(value As Boolean)
                ' Turning the switch on replaces any thread count entered earlier with the value
                ' the presenter computes. Turning it off keeps the last count.
                If value Then
                    ' Set through this class's property, so NumberOfThreads raises its own
                    ' notification before IsMultiThreadingEnabled does.
                    Me.NumberOfThreads = Me.SettingsPresenter.CalculateOptimalThreadCount()
                End If
                ' The flag is stored after the count, so anything that reacts to the presenter's
                ' flag already finds the recalculated count there.
                Me.SettingsPresenter.IsMultiThreadingEnabled = value
                OnPropertyChanged("IsMultiThreadingEnabled")
            End Set
        End Property

        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_MultiThreading")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_NumberOfThreads")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_NumberOfThreads")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(1)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.VisibleWhen("IsMultiThreadingEnabled", Nothing, Common.WpfCustomControlLib.SimplePropertyGrid.VisibleWhenMatch.IsTrue)> ' Only visible when IsMultiThreadingEnabled = True
        Public Property NumberOfThreads As Integer
            Get
                ' Read back from the presenter, so an automatic recalculation shows up here right
                ' away.
                Return Me.SettingsPresenter.NumberOfThreads
            End Get
            Set(value As Integer)
                ' No range check at this level. Zero or negative values reach the presenter
                ' exactly as entered.
                Me.SettingsPresenter.NumberOfThreads = value
                OnPropertyChanged("NumberOfThreads")
            End Set
        End Property

#End Region

#Region "LastCSVDirectory" 'nicht anzeigen

        ''' <summary>
        ''' Read-only and hidden. It exposes the presenter's last CSV folder, for example to start a
        ''' file dialog there.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property LastCSVDirectory As String
            Get
                Return Me.SettingsPresenter.LastCSVDirectory
            End Get
        End Property

#End Region

#Region "Create Elements"

        ''' <summary>
        ''' Insert position mode, listed first in "Create Elements" with its choices from
        ''' EnumInsertAtModeSource. It is stored in the presenter only.
        ''' </summary>
        <Browsable(True)>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")> ' , "Create Elements"
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_InsertAtMode")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_InsertAtMode")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(0)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSourceAttribute(GetType(EnumInsertAtModeSource))>
        Public Property InsertAtMode As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE
            Get
                Return Me.SettingsPresenter.InsertAtMode
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE)
                ' Not copied into CSVSettings, while InsertAtLabel just below is.
                Me.SettingsPresenter.InsertAtMode = value
                OnPropertyChanged("InsertAtMode")
            End Set
        End Property

        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")> ', "Create Elements")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("DisplayName_InsertAtLabel")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_InsertAtLabel")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(1)>
        Public Property InsertAtLabel As String
            Get
                Return Me.SettingsPresenter.InsertAtLabel
            End Get
            Set(value As String)
                ' The label text goes unchanged into the presenter and into CSVSettings.
                Me.SettingsPresenter.InsertAtLabel = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.InsertAtLabel = value
                OnPropertyChanged("InsertAtLabel")
            End Set
        End Property

        ''' <summary>
        ''' Hidden, holding the full path. The grid shows IPDFileNameShort instead, which is derived
        ''' from the same presenter value.
        ''' </summary>
        <Browsable(False)>
        <[ReadOnly](True)>
        Public Overridable Property IPDFileName As String
            Get
                Return Me.SettingsPresenter.IPDFileName
            End Get
            Set(value As String)
                ' Stored once in the presenter. Both notifications follow, so the visible
                ' short-name row refreshes along with the full path.
                Me.SettingsPresenter.IPDFileName = value
                OnPropertyChanged("IPDFileNameShort")
                OnPropertyChanged("IPDFileName")
            End Set
        End Property

        ''' <summary>
        ''' Read-only grid row derived on every read from the presenter's full IPD path.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")> '"Create Elements")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IPDFile")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IPDFile")>
        <Browsable(True)>
        <[ReadOnly](True)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(2)>
        Public Overridable ReadOnly Property IPDFileNameShort As String
            Get
                Dim ret As String
                ' A non-empty path is reduced to its file name. For example, C:\Data\part.ipd
                ' gives part.ipd.
                If Not String.IsNullOrEmpty(Me.SettingsPresenter.IPDFileName) Then
                    Dim FI = New FileInfo(Me.SettingsPresenter.IPDFileName)
                    If FI IsNot Nothing Then
                        ret = FI.Name
                    End If
                Else
                    ' An empty or Nothing path is returned exactly as the presenter holds it.
                    ret = Me.SettingsPresenter.IPDFileName
                End If
                Return ret
            End Get
        End Property

        ''' <summary>
        ''' Mirrored into CSVSettings so the writer can see whether to add tips.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_AddTips")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_AddTips")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(3)>
        Public Property IsWriteTip As Boolean
            Get
                Return Me.SettingsPresenter.IsWriteTip
            End Get
            Set(ByVal value As Boolean)
                Me.SettingsPresenter.IsWriteTip = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteTip = value
                OnPropertyChanged("IsWriteTip")
            End Set
        End Property


        ''' <summary>
        ''' Group writing is stored in both the presenter and CSVSettings.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_WriteGroups")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_WriteGroups")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(4)>
        Public Property IsWriteGroups As Boolean
            Get
                Return Me.SettingsPresenter.IsWriteGroups
            End Get
            Set(ByVal value As Boolean)
                Me.SettingsPresenter.IsWriteGroups = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteGroups = value
                OnPropertyChanged("IsWriteGroups")
            End Set
        End Property


        ''' <summary>
        ''' Shown only while Firma is ValroNo. For other companies the row is hidden and the getter
        ''' reports True anyway.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_WriteStructurLabels")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_WriteStructurLabels")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(5)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.VisibleWhen("Firma", Common.CommonEnumerations.ENUM_COMPANIES.ValroNo)>
        Public Property IsWriteStructurLabels As Boolean
            Get
                ' The override applies only on read. For example, with Firma GENERIC the getter
                ' returns True even if the presenter holds False.
                If SettingsPresenter.Firma <> Common.CommonEnumerations.ENUM_COMPANIES.ValroNo Then
                    Return True
                End If
                Return Me.SettingsPresenter.IsWriteStructurLabels
            End Get
            Set(ByVal value As Boolean)
                ' The setter ignores the company and stores the raw value in both places, so
                ' CSVSettings may hold False while the getter reports True.
                Me.SettingsPresenter.IsWriteStructurLabels = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteStructurLabels = value
                OnPropertyChanged("IsWriteStructurLabels")
            End Set
        End Property


        ''' <summary>
        ''' Visible only for ValroNo, where the stored value counts. For every other company the
        ''' getter reports False.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_WritePCDAutoFeature")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_WritePCDAutoFeature")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(6)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.VisibleWhen("Firma", Common.CommonEnumerations.ENUM_COMPANIES.ValroNo)>
        Public Property IsWritePCDAutoFeatureIfSupported As Boolean
            Get
                ' Forced to False outside ValroNo, the opposite of the forced True for structure
                ' labels above.
                If SettingsPresenter.Firma <> Common.CommonEnumerations.ENUM_COMPANIES.ValroNo Then
                    Return False
                Else
                    Return Me.SettingsPresenter.IsWritePCDAutoFeatureIfSupported
                End If
            End Get
            Set(ByVal value As Boolean)
                ' Stored in the presenter only, and regardless of company. It is not copied into
                ' CSVSettings.
                Me.SettingsPresenter.IsWritePCDAutoFeatureIfSupported = value
                OnPropertyChanged("IsWritePCDAutoFeatureIfSupported")
            End Set
        End Property


        ''' <summary>
        ''' The arm environment assignment flag is mirrored into CSVSettings so it can be applied
        ''' while importing.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("DisplayName_AutoAssignArms")> ' "Auto-assign arms")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_AutoAssignArms")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(7)>
        Public Property IsAssignArmEnvironmentDuringImport As Boolean
            Get
                Return Me.SettingsPresenter.IsAssignArmEnvironmentDuringImport
            End Get
            Set(ByVal value As Boolean)
                ' The presenter is updated first, then CSVSettings, and then listeners are told.
                Me.SettingsPresenter.IsAssignArmEnvironmentDuringImport = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsAssignArmEnvironmentDuringImport = value
                OnPropertyChanged("IsAssignArmEnvironmentDuringImport")
            End Set
        End Property


        ' ##################################
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_Suchlauf")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_Suchlauf")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(8)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSourceAttribute(GetType(EnumSuchlaufTyp))>
        Public Property Suchlauf1 As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_SUCHLAUF
            Get
                ' The search run type comes from the presenter, and the grid offers choices from
                ' EnumSuchlaufTyp.
                Return Me.SettingsPresenter.Suchlauf1
            End Get
            Set(ByVal value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_SUCHLAUF)
                ' Mirrored into CSVSettings, unlike the search depth settings that follow.
                Me.SettingsPresenter.Suchlauf1 = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Suchlauf1 = value
                OnPropertyChanged("Suchlauf1")
            End Set
        End Property

        '''''''''''''''''''''''''''''''''''''''''
        ' LochSuchlauftiefeModus   
        <Browsable(True)>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_SuchlauftiefeModus")> ' "2. Lochsuchlauftiefe Modus")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_SuchlauftiefeModus")> ' <Description("Definition des Modus der Lochsuchlauftiefen-Berechnung")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(9)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSourceAttribute(GetType(EnumSuchlauftiefe))>
        Public Property LochSuchlauftiefeModus As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE
            Get
                ' The mode controls whether the user-defined depth row is visible, through that
                ' row's VisibleWhen rule.
                Return Me.SettingsPresenter.LochSuchlauftiefeModus
            End Get
            Set(ByVal value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE)
                Me.SettingsPresenter.LochSuchlauftiefeModus = value
                ' Both notifications are raised, so the grid re-evaluates the depth row's
                ' visibility as soon as the mode changes.
                OnPropertyChanged("LochSuchlauftiefeModus")
                OnPropertyChanged("BenutzerDefinierteLochSuchlauftiefe")
            End Set
        End Property

        '''''''''''''''''''''''''''''''''''''''''''
        '' Benutzerdefinierte Lochsuchlauftiefe
        '''''''''''''''''''''''''''''''''''''''''''
        <Browsable(True)>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_Suchlauftiefe")> ' "3. User defined search drill depth")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_Suchlauftiefe")> ' <Description("Benutzer definierte Lochsuchlauftiefe Modus wenn 'Zusammenklappen' aktiv ist")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(10)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.VisibleWhen("LochSuchlauftiefeModus", Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE.BenutzerDefinierteLochsuchlauftiefe)>
        Public Property BenutzerDefinierteLochSuchlauftiefe As Double
            Get
                ' The stored depth is kept even while its row is hidden, so switching back to the
                ' user-defined mode shows the old number again.
                Return Me.SettingsPresenter.BenutzerDefinierteLochSuchlauftiefe
            End Get
            Set(ByVal value As Double)
                ' Any Double is accepted, including zero or negative, and it is stored in the
                ' presenter only.
                Me.SettingsPresenter.BenutzerDefinierteLochSuchlauftiefe = value
                OnPropertyChanged("BenutzerDefinierteLochSuchlauftiefe")
            End Set
        End Property


        '''''''''''''''''''''''''''''''''''''''''''
        '' LangesLochAusrichten    
        <Browsable(True)>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_Elemente")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_LangesLochAusrichten")> ' "4. Long Hole Alignment")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_LangesLochAusrichten")> ' <Description("Lange Löcher definieren (entlang einer Koordinatenachse bzw. Hauptachse)")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.PropertyOrderAttribute(11)>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSourceAttribute(GetType(EnumJaNein))>
        Public Property LangesLochAusrichten As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_JANEIN
            Get
                ' A yes/no enum with choices from EnumJaNein, stored in the presenter only.
                Return Me.SettingsPresenter.LangesLochAusrichten
            End Get
            Set(ByVal value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_JANEIN)
                Me.SettingsPresenter.LangesLochAusrichten = value
                OnPropertyChanged("LangesLochAusrichten")
            End Set
        End Property


#End Region

#Region "CSV Export Options"

        ''' <summary>
        ''' Export-side option. It is held by the presenter and not copied into CSVSettings.
        ''' </summary>
        <Common.Localization.CSVConverterView.Localize.LocCategory("Category_CSVExport")>
        <Common.Localization.CSVConverterView.Localize.LocDisplayname("DisplayName_IsRemoveMPCommentDuringCSVExport")>
        <Common.Localization.CSVConverterView.Localize.LocDescription("Description_IsRemoveMPCommentDuringCSVExport")>
        Public Property IsRemoveMPCommentDuringCSVExport As Boolean
            Get
                Return Me.SettingsPresenter.IsRemoveMPCommentDuringCSVExport
            End Get
            Set(ByVal value As Boolean)
                ' Forwarded to the presenter before the notification is raised.
                Me.SettingsPresenter.IsRemoveMPCommentDuringCSVExport = value
                OnPropertyChanged("IsRemoveMPCommentDuringCSVExport")
            End Set
        End Property

#End Region

#Region "EigenschaftenFenster"

#End Region

#Region "Overrides"

        ''' <summary>
        ''' Shadows the base IsVisible and forwards both get and set unchanged to it. Reading or
        ''' writing through this type or the base type gives the same result, and no extra
        ''' notification is raised here.
        ''' </summary>
        Public Shadows Property IsVisible As Boolean
            Get
                Return MyBase.IsVisible
            End Get
            Set(value As Boolean)
                MyBase.IsVisible = value
            End Set
        End Property

#End Region

#Region "PropertyChanged stuff"

#End Region 'PropertyChanged stuff

    End Class

#Region "Converter"

#End Region 'Converter

End Namespace
