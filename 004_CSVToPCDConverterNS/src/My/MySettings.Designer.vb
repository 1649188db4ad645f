Namespace My
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.11.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property iLastSelectedLanguage() As Integer
        Get
            Return CType(Me("iLastSelectedLanguage"), Integer)
        End Get
        Set(value As Integer)
            Me("iLastSelectedLanguage") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedCSVFile() As String
        Get
            Return CType(Me("sLastSelectedCSVFile"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedCSVFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedCSVFileDirectory() As String
        Get
            Return CType(Me("sLastSelectedCSVFileDirectory"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedCSVFileDirectory") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property Suchlauf1() As Integer
        Get
            Return CType(Me("Suchlauf1"), Integer)
        End Get
        Set(value As Integer)
            Me("Suchlauf1") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property Firma() As Integer
        Get
            Return CType(Me("Firma"), Integer)
        End Get
        Set(value As Integer)
            Me("Firma") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsWriteGroups() As Boolean
        Get
            Return CType(Me("IsWriteGroups"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsWriteGroups") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property IsPCDVisible() As Boolean
        Get
            Return CType(Me("IsPCDVisible"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsPCDVisible") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property HowToWriteGroups() As Integer
        Get
            Return CType(Me("HowToWriteGroups"), Integer)
        End Get
        Set(value As Integer)
            Me("HowToWriteGroups") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsWriteTip() As Boolean
        Get
            Return CType(Me("IsWriteTip"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsWriteTip") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Transparent")> _
    Public Property BackColor_Column_X() As Global.System.Drawing.Color
        Get
            Return CType(Me("BackColor_Column_X"), Global.System.Drawing.Color)
        End Get
        Set(value As Global.System.Drawing.Color)
            Me("BackColor_Column_X") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property SearchWithLike() As String
        Get
            Return CType(Me("SearchWithLike"), String)
        End Get
        Set(value As String)
            Me("SearchWithLike") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsAskedForAutoFeatures() As Boolean
        Get
            Return CType(Me("IsAskedForAutoFeatures"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsAskedForAutoFeatures") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsAssignArmEnvironmentDuringImport() As Boolean
        Get
            Return CType(Me("IsAssignArmEnvironmentDuringImport"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsAssignArmEnvironmentDuringImport") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_AA() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_AA"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_AA") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_AC() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_AC"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_AC") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_BA() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_BA"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_BA") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_BK() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_BK"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_BK") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_BF() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_BF"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_BF") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_BH() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_BH"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_BH") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_CA() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_CA"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_CA") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_BM() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_BM"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_BM") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property IsXMLExport_SwitchedOFF() As Boolean
        Get
            Return CType(Me("IsXMLExport_SwitchedOFF"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsXMLExport_SwitchedOFF") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastExportedXMLFile() As String
        Get
            Return CType(Me("sLastExportedXMLFile"), String)
        End Get
        Set(value As String)
            Me("sLastExportedXMLFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_BP() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_BP"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_BP") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_BN() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_BN"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_BN") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_DG() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_DG"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_DG") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsXYZOutputUnconditioned() As Boolean
        Get
            Return CType(Me("IsXYZOutputUnconditioned"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsXYZOutputUnconditioned") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SuchlaufKriterium() As Integer
        Get
            Return CType(Me("SuchlaufKriterium"), Integer)
        End Get
        Set(value As Integer)
            Me("SuchlaufKriterium") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property EnumAvalonTheme() As Integer
        Get
            Return CType(Me("EnumAvalonTheme"), Integer)
        End Get
        Set(value As Integer)
            Me("EnumAvalonTheme") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedStandarPartFileDirectory() As String
        Get
            Return CType(Me("sLastSelectedStandarPartFileDirectory"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedStandarPartFileDirectory") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedStandarPartFile() As String
        Get
            Return CType(Me("sLastSelectedStandarPartFile"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedStandarPartFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedIPExportFile() As String
        Get
            Return CType(Me("sLastSelectedIPExportFile"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedIPExportFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_CB() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_CB"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_CB") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_CD() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_CD"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_CD") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_HA() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_HA"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_HA") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_HD() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_HD"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_HD") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_HB() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_HB"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_HB") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedFUMExportFile() As String
        Get
            Return CType(Me("sLastSelectedFUMExportFile"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedFUMExportFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_EG() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_EG"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_EG") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_GA() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_GA"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_GA") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_IG() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_IG"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_IG") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_LE() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_LE"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_LE") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_DH() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_DH"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_DH") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_EI() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_EI"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_EI") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_GD() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_GD"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_GD") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsAskedForFixtureAdjustmentDuringMainAlignmentLoop() As Boolean
        Get
            Return CType(Me("IsAskedForFixtureAdjustmentDuringMainAlignmentLoop"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsAskedForFixtureAdjustmentDuringMainAlignmentLoop") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property InsertAtLabel() As String
        Get
            Return CType(Me("InsertAtLabel"), String)
        End Get
        Set(value As String)
            Me("InsertAtLabel") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_EH() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_EH"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_EH") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_IH() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_IH"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_IH") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_GB() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_GB"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_GB") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsAutoLoadCSV() As Boolean
        Get
            Return CType(Me("IsAutoLoadCSV"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsAutoLoadCSV") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsZeigeRMEASDialog() As Boolean
        Get
            Return CType(Me("IsZeigeRMEASDialog"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsZeigeRMEASDialog") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsEnableEvents() As Boolean
        Get
            Return CType(Me("IsEnableEvents"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsEnableEvents") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_LA() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_LA"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_LA") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_LB() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_LB"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_LB") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_LC() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_LC"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_LC") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_LD() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_LD"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_LD") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_LF() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_LF"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_LF") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_LG() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_LG"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_LG") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_DI() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_DI"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_DI") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsSupportThereFor_II() As Boolean
        Get
            Return CType(Me("IsSupportThereFor_II"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsSupportThereFor_II") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property AdjustFixturingCase() As Integer
        Get
            Return CType(Me("AdjustFixturingCase"), Integer)
        End Get
        Set(value As Integer)
            Me("AdjustFixturingCase") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LetzteStatusCMDatei() As String
        Get
            Return CType(Me("LetzteStatusCMDatei"), String)
        End Get
        Set(value As String)
            Me("LetzteStatusCMDatei") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsRemoveMPCommentDuringCSVExport() As Boolean
        Get
            Return CType(Me("IsRemoveMPCommentDuringCSVExport"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsRemoveMPCommentDuringCSVExport") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsStandardpartFromToolkitFolder() As Boolean
        Get
            Return CType(Me("IsStandardpartFromToolkitFolder"), Boolean)
        End Get
        Set(value As Boolean)
            Me("IsStandardpartFromToolkitFolder") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SelectedGroupFilterTELRILIN() As Integer
        Get
            Return CType(Me("SelectedGroupFilterTELRILIN"), Integer)
        End Get
        Set(value As Integer)
            Me("SelectedGroupFilterTELRILIN") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedCoreViewExportFile() As String
        Get
            Return CType(Me("sLastSelectedCoreViewExportFile"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedCoreViewExportFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SelectedGroupFilterLanromex() As Integer
        Get
            Return CType(Me("SelectedGroupFilterLanromex"), Integer)
        End Get
        Set(value As Integer)
            Me("SelectedGroupFilterLanromex") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedBMWIppExportFile() As String
        Get
            Return CType(Me("sLastSelectedBMWIppExportFile"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedBMWIppExportFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SelectedGroupFilterEvlelix() As Integer
        Get
            Return CType(Me("SelectedGroupFilterEvlelix"), Integer)
        End Get
        Set(value As Integer)
            Me("SelectedGroupFilterEvlelix") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SelectedGroupFilterGM() As Integer
        Get
            Return CType(Me("SelectedGroupFilterGM"), Integer)
        End Get
        Set(value As Integer)
            Me("SelectedGroupFilterGM") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedINSFile() As String
        Get
            Return CType(Me("sLastSelectedINSFile"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedINSFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sCommandLineArgTwo() As String
        Get
            Return CType(Me("sCommandLineArgTwo"), String)
        End Get
        Set(value As String)
            Me("sCommandLineArgTwo") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sSelectedLanguage() As String
        Get
            Return CType(Me("sSelectedLanguage"), String)
        End Get
        Set(value As String)
            Me("sSelectedLanguage") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedIppDmsFileDirectory() As String
        Get
            Return CType(Me("sLastSelectedIppDmsFileDirectory"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedIppDmsFileDirectory") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedIppDmsFile() As String
        Get
            Return CType(Me("sLastSelectedIppDmsFile"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedIppDmsFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SelectedGroupFilterNorralor() As Integer
        Get
            Return CType(Me("SelectedGroupFilterNorralor"), Integer)
        End Get
        Set(value As Integer)
            Me("SelectedGroupFilterNorralor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedCompareTwoFiles() As String
        Get
            Return CType(Me("sLastSelectedCompareTwoFiles"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedCompareTwoFiles") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SelectedGroupFilterGeneric() As Integer
        Get
            Return CType(Me("SelectedGroupFilterGeneric"), Integer)
        End Get
        Set(value As Integer)
            Me("SelectedGroupFilterGeneric") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property sLastSelectedEBMFile() As String
        Get
            Return CType(Me("sLastSelectedEBMFile"), String)
        End Get
        Set(value As String)
            Me("sLastSelectedEBMFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("11")> _
    Public Property SelectedGroupFilterExportESF() As Integer
        Get
            Return CType(Me("SelectedGroupFilterExportESF"), Integer)
        End Get
        Set(value As Integer)
            Me("SelectedGroupFilterExportESF") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SelectedGroupFilterBMW() As Integer
        Get
            Return CType(Me("SelectedGroupFilterBMW"), Integer)
        End Get
        Set(value As Integer)
            Me("SelectedGroupFilterBMW") = value
        End Set
    End Property
End Class

<Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
Friend Module MySettingsProperty

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.CSVToPCDConverter_NS.My.MySettings
        Get
            Return Global.CSVToPCDConverter_NS.My.MySettings.Default
        End Get
    End Property
End Module
End Namespace
