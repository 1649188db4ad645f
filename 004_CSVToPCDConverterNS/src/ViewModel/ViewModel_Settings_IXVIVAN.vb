' Presents the IXVIVAN import and export settings as a dockable tool pane whose properties a
' property grid displays, grouped by localized category, display name and description attributes.
' The class stores almost nothing itself: every grid property except Name reads and writes the
' shared ViewModel_Settings object in SettingsPresenter, then raises a change notification for the
' grid. The constructor must assign that presenter before any property is touched, because every
' forwarding accessor dereferences it. Enum properties get their dropdown entries from ItemsSource
' types. Turning multithreading on also recalculates the thread count before the flag is stored.
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Imports AvalonDock.Layout
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Localization.CSVConverterView
Imports Common.Localization.CSVConverterView.Localize
Imports Common.WpfCustomControlLib.SimplePropertyGrid
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel
Imports WindowDialogServices

Namespace ViewModel

    ''' <summary>
    ''' RefreshProperties.All asks a property grid to requery every property after any one of them
    ''' changes, so derived values such as IPDFileNameShort stay current.
    ''' </summary>
    <Localize.LocDisplayname("Displayname_ImportSettings")>
    <RefreshProperties(RefreshProperties.All)>
    Public Class ViewModel_Settings_IXVIVAN
        Inherits SettingsToolViewModel
        ''' <summary>
        ''' Public field shared with other code; if it is Nothing, every forwarding getter and
        ''' setter below throws.
        ''' </summary>
        Public SettingsPresenter As ViewModel_Settings

        ''' <summary>
        ''' Used both as the prefix of error captions and as the pane's ContentId in the docking
        ''' layout, so renaming it changes the pane's identity there.
        ''' </summary>
        Private Const ConstClassName As String = "ViewModel_Settings_IXVIVAN"

#Region "Constructor"
        ''' <summary>
        ''' Both arguments are reference types, so ByRef makes no difference to what is stored: the
        ''' pane keeps the same presenter object the caller holds, and changes made here are visible
        ''' to every other holder of it.
        ''' </summary>
        Public Sub New(ByRef _SettingsPresenter As ViewModel_Settings, ByRef parent As ViewModel_CSVFeatures)

            ' Caption for the error dialog, e.g. "ViewModel_Settings_IXVIVAN - Sub New()".
            Dim METHODE_NAME As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")

            Try
                'Assign View Model
                SettingsPresenter = _SettingsPresenter

                ' Set the tool icon
                Dim uri As New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Settings.png")
                ' Steps run in order inside the Try, so if loading the packed image fails,
                ' ContentId and Title are left unset while SettingsPresenter is already assigned.
                Dim bmp As New BitmapImage(uri)
                Me.IconSource = bmp
                Me.ContentId = ConstClassName
                ' Reads the localized title through parent; a Nothing parent throws here and lands
                ' in the Catch.
                Me.Title = parent.Localize.Title.Einstellungen


            Catch ex As Exception
                ' Errors are shown to the user rather than rethrown, so construction always
                ' completes and the caller gets a partly initialised pane instead of an exception.
                DialogService.ShowError(ex.Message, METHODE_NAME)
            End Try

        End Sub
#End Region


#Region "Properties"

#Region "General"
        ''' <summary>
        ''' Plain auto property kept in this object, not forwarded, and hidden from the grid.
        ''' </summary>
        <BrowsableAttribute(False)>
        Public Property Name As String

        <Localize.LocCategory("Displayname_Company")>
        <Localize.LocDisplayname("Displayname_Company")>
        <Localize.LocDescription("Description_Company")>
        Public Property Firma As ENUM_COMPANIES
            Get
                Return SettingsPresenter.Firma
            End Get
            Set
                ' Writing to the presenter before notifying means any listener that reads Firma in
                ' response already gets the new value; every setter in this class follows the same
                ' order.
                SettingsPresenter.Firma = Value
                OnPropertyChanged("Firma")
            End Set
        End Property

        <LocCategory("Category_ExportIXVIVANIpp")>
        <LocDisplayname("Displayname_IsShowMissingFeatures")>
        <LocDescription("Description_IsShowMissingFeatures")>
        Public Property IsShowMissingFeatures As Boolean
            Get
                Return SettingsPresenter.IsShowMissingFeatures
            End Get
            Set
                SettingsPresenter.IsShowMissingFeatures = Value
                OnPropertyChanged("IsShowMissingFeatures")
            End Set
        End Property

        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsAutoLoadCSV")>
        <LocDescription("Description_IsAutoLoadCSV")>
        Public Property IsAutoLoadCSV As Boolean
            Get
                Return SettingsPresenter.IsAutoLoadCSV
            End Get
            Set
                SettingsPresenter.IsAutoLoadCSV = Value
                OnPropertyChanged("IsAutoLoadCSV")
            End Set
        End Property

        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsShowXYZCoordColumn")>
        <LocDescription("Description_IsShowXYZCoordColumn")>
        Public Property IsShowXYZCoordColumn As Boolean
            Get
                Return SettingsPresenter.IsShowXYZCoordColumn
            End Get
            Set
                SettingsPresenter.IsShowXYZCoordColumn = Value
                OnPropertyChanged("IsShowXYZCoordColumn")
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid; the file name is shown only through IPDFileNameShort.
        ''' </summary>
        <Browsable(False)>
        <[ReadOnly](True)>
        Public Overridable Property IPDFileName As String
            Get
                Return SettingsPresenter.IPDFileName
            End Get
            Set(ByVal Value As String)
                SettingsPresenter.IPDFileName = Value
                ' IPDFileNameShort has no setter and is computed from this value, so its
                ' notification is raised here as well; without it the grid would keep showing the
                ' old short name.
                OnPropertyChanged("IPDFileNameShort")
                OnPropertyChanged("IPDFileName")
            End Set
        End Property

        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_IPDFile")>
        <LocDescription("Description_IPDFile")>
        <[ReadOnly](True)>
        Public Overridable ReadOnly Property IPDFileNameShort As String
            Get
                ' Reduces a full path to its file name, e.g. "C:\Data\part.ipd" becomes
                ' "part.ipd"; a null or empty value is returned unchanged, so the grid shows an
                ' empty cell.
                If Not String.IsNullOrEmpty(SettingsPresenter.IPDFileName) AndAlso
                    New System.IO.FileInfo(SettingsPresenter.IPDFileName) IsNot Nothing Then
                    Return New System.IO.FileInfo(SettingsPresenter.IPDFileName).Name
                Else
                    Return SettingsPresenter.IPDFileName
                End If
            End Get
        End Property

        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_WriteGroups")>
        <LocDescription("Description_WriteGroups")>
        Public Property IsWriteGroups As Boolean
            Get
                Return SettingsPresenter.IsWriteGroups
            End Get
            Set
                SettingsPresenter.IsWriteGroups = Value
                OnPropertyChanged("IsWriteGroups")
            End Set
        End Property

        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_AddTips")>
        <LocDescription("Description_AddTips")>
        Public Property IsWriteTip As Boolean
            Get
                Return SettingsPresenter.IsWriteTip
            End Get
            Set
                SettingsPresenter.IsWriteTip = Value
                OnPropertyChanged("IsWriteTip")
            End Set
        End Property

        ''' <summary>
        ''' ItemsSource names the type that supplies the dropdown entries for this enum instead of
        ''' the grid listing the raw enum members.
        ''' </summary>
        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_PointTyp")>
        <LocDescription("Description_PointTyp")>
        <ItemsSource(GetType(EnumPointtypSource))>
        Public Property PointTyp As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_POINTTYP
            Get
                Return SettingsPresenter.PointTyp
            End Get
            Set
                SettingsPresenter.PointTyp = Value
                OnPropertyChanged("PointTyp")
            End Set
        End Property

        ''' <summary>
        ''' Free text passed through unchanged; no validation happens in this class.
        ''' </summary>
        <LocCategory("Category_Elemente")>
        <LocDisplayname("DisplayName_InsertAtLabel")>
        <LocDescription("Description_InsertAtLabel")>
        Public Property InsertAtLabel As String
            Get
                Return SettingsPresenter.InsertAtLabel
            End Get
            Set
                SettingsPresenter.InsertAtLabel = Value
                OnPropertyChanged("InsertAtLabel")
            End Set
        End Property

        ''' <summary>
        ''' Browsable(True) is explicit here but matches the default for the other properties.
        ''' </summary>
        <Browsable(True)>
        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_InsertAtMode")>
        <LocDescription("Description_InsertAtMode")>
        <ItemsSource(GetType(EnumInsertAtModeSource))>
        Public Property InsertAtMode As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE
            Get
                Return SettingsPresenter.InsertAtMode
            End Get
            Set
                SettingsPresenter.InsertAtMode = Value
                OnPropertyChanged("InsertAtMode")
            End Set
        End Property

        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_CreateDimensions")>
        <LocDescription("Description_CreateDimensions")>
        <Bindable(True)>
        Public Property CreateDimensions As Boolean
            Get
                Return SettingsPresenter.CreateDimensions
            End Get
            Set(ByVal Value As Boolean)
                SettingsPresenter.CreateDimensions = Value
                OnPropertyChanged("CreateDimensions")
            End Set
        End Property

        ''' <summary>
        ''' Reuses the InsertAtMode display name and description keys, so in the grid only the
        ''' Dimensions category tells this row apart from the element InsertAtMode row.
        ''' </summary>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_InsertAtMode")>
        <LocDescription("Description_InsertAtMode")>
        <ItemsSource(GetType(EnumInsertAtModeSource))>
        Public Property DimensionWriteAt As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE
            Get
                Return SettingsPresenter.DimensionWriteAt
            End Get
            Set
                SettingsPresenter.DimensionWriteAt = Value
                OnPropertyChanged("DimensionWriteAt")
            End Set
        End Property

        ''' <summary>
        ''' Likewise shares its label and description keys with InsertAtLabel and differs only by
        ''' category.
        ''' </summary>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("DisplayName_InsertAtLabel")>
        <LocDescription("Description_InsertAtLabel")>
        Public Property DimensionsInsertAtLabel As String
            Get
                Return SettingsPresenter.DimensionsInsertAtLabel
            End Get
            Set(ByVal Value As String)
                SettingsPresenter.DimensionsInsertAtLabel = Value
                OnPropertyChanged("DimensionsInsertAtLabel")
            End Set
        End Property


#End Region

#Region "Ändeungsmanager"
        ''' <summary>
        ''' Flag forwarded as is; how the change manager uses comments is decided in the presenter.
        ''' </summary>
        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_IsChangemanagerSupportEnabledFor_Comments")>
        <LocDescription("Description_IsChangemanagerSupportEnabledFor_Comments")>
        Public Property IsChangemanagerSupportEnabledFor_Comments As Boolean
            Get
                Return SettingsPresenter.IsChangemanagerSupportEnabledFor_Comments
            End Get
            Set(ByVal Value As Boolean)
                SettingsPresenter.IsChangemanagerSupportEnabledFor_Comments = Value
                OnPropertyChanged("IsChangemanagerSupportEnabledFor_Comments")
            End Set
        End Property

        ''' <summary>
        ''' The thresholds are kept as strings and are not parsed or range-checked here, so
        ''' malformed numbers reach the presenter unchanged.
        ''' </summary>
        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_XYZ")>
        <LocDescription("Description_Threshold_XYZ")>
        Public Property Threshold_XYZ As String
            Get
                Return SettingsPresenter.Threshold_XYZ
            End Get
            Set
                SettingsPresenter.Threshold_XYZ = Value
                OnPropertyChanged("Threshold_XYZ")
            End Set
        End Property

        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_IJK")>
        <LocDescription("Description_Threshold_IJK")>
        Public Property Threshold_IJK As String
            Get
                Return SettingsPresenter.Threshold_IJK
            End Get
            Set
                SettingsPresenter.Threshold_IJK = Value
                OnPropertyChanged("Threshold_IJK")
            End Set
        End Property

        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_TOL")>
        <LocDescription("Description_Threshold_TOL")>
        Public Property Threshold_TOL As String
            Get
                Return SettingsPresenter.Threshold_TOL
            End Get
            Set
                SettingsPresenter.Threshold_TOL = Value
                OnPropertyChanged("Threshold_TOL")
            End Set
        End Property

        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_VAR")>
        <LocDescription("Description_Threshold_VAR")>
        Public Property Threshold_VAR As String
            Get
                Return SettingsPresenter.Threshold_VAR
            End Get
            Set
                SettingsPresenter.Threshold_VAR = Value
                OnPropertyChanged("Threshold_VAR")
            End Set
        End Property

        ''' <summary>
        ''' Unlike the string thresholds this one is a Double, so the grid's own conversion rejects
        ''' non-numeric input before the setter runs.
        ''' </summary>
        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_Mappen")>
        <LocDescription("Description_Threshold_Mappen")>
        Public Property Threshold_Mappen As Double
            Get
                Return SettingsPresenter.Threshold_Mappen
            End Get
            Set
                SettingsPresenter.Threshold_Mappen = Value
                OnPropertyChanged("Threshold_Mappen")
            End Set
        End Property

#End Region

#Region "MultiThreading"
        ''' <summary>
        ''' PropertyOrder 0 places this toggle above the thread count within its category.
        ''' </summary>
        <LocCategory("Category_MultiThreading")>
        <LocDisplayname("Displayname_EnableMultiThreading")>
        <LocDescription("Description_EnableMultiThreading")>
        <PropertyOrder(0)>
        Public Property IsMultiThreadingEnabled As Boolean
            Get
                Return SettingsPresenter.IsMultiThreadingEnabled
            End Get
            Set(ByVal value As Boolean)
                ' When the flag is set to True the thread count is recomputed first and assigned
                ' through the NumberOfThreads property so its own notification fires; setting True
                ' again while already enabled overwrites a count the user entered, while setting
                ' False keeps the last count.
                If value = True Then
                    NumberOfThreads = SettingsPresenter.CalculateOptimalThreadCount()
                End If
                SettingsPresenter.IsMultiThreadingEnabled = value
                OnPropertyChanged("IsMultiThreadingEnabled")
            End Set
        End Property

        <LocCategory("Category_MultiThreading")>
        <LocDisplayname("Displayname_NumberOfThreads")>
        <LocDescription("Description_NumberOfThreads")>
        <PropertyOrder(1)>
        <VisibleWhen("IsMultiThreadingEnabled", Nothing, VisibleWhenMatch.Truthy)>
        Public Property NumberOfThreads As Integer
            Get
                Return SettingsPresenter.NumberOfThreads
            End Get
            Set(ByVal value As Integer)
                ' No range check: zero, negative or very large counts are forwarded to the
                ' presenter as given.
                SettingsPresenter.NumberOfThreads = value
                OnPropertyChanged("NumberOfThreads")
            End Set
        End Property
#End Region

#End Region

    End Class
End Namespace
