' Exposes import, write and dimension options as a settings tool pane, with each property reading
' from and writing to the settings object handed to the constructor. Twelve setters write the new
' value twice, into that settings object and into the CSV settings reached through the parent
' features view model, so the two copies stay in step only while changes go through these
' properties. The other setters update the settings object alone. Every setter except
' DimensionAxisForSurfaceVector then raises PropertyChanged so bound views refresh. The
' constructor must complete before any property is used, because every getter dereferences
' i_VM_Settings and most setters reach through VM_CSVFeatures.
Imports CommunityToolkit.Mvvm.Input
Imports CSVToPCDConverter_NS.DataAccessFromXMLFile
Imports Common.BasisKlassen
Imports System.ComponentModel
Imports System.Windows.Media.Imaging
Imports Common.Localization
Imports Common.Localization.CSVConverterView
Imports Common.Localization.CSVConverterView.Localize
Imports Common.WpfCustomControlLib
Imports Common.WpfCustomControlLib.SimplePropertyGrid
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.CommonEnumerations
Imports Common.WriteToPCD


Namespace ViewModel
    ''' <summary>
    ''' The class display name comes from a localized resource key, and RefreshProperties.All asks a
    ''' property grid to re-read every property whenever one of them changes.
    ''' </summary>
    <LocDisplayname("Displayname_ImportSettings")>
    <RefreshProperties(RefreshProperties.All)>
    Public Class ViewModel_Settings_CoreView : Inherits SettingsToolViewModel

#Region "Fields"

        ''' <summary>
        ''' Backing store for every getter and setter below; it is assigned once, in the
        ''' constructor.
        ''' </summary>
        Public i_VM_Settings As viewModel_Settings

        ''' <summary>
        ''' Used to label error dialogs raised by the constructor and reused as the pane's
        ''' ContentId.
        ''' </summary>
        Private Const ConstClassName As String = "ViewModel_Settings_CoreView"

#End Region

#Region "Properties"

#End Region

#Region "CTor."
        ''' <summary>
        ''' Links the pane to its parent and its settings, then sets icon, title and identifier. Any
        ''' exception is shown in an error dialog and not rethrown, so a failed construction leaves
        ''' later steps undone, and properties that need the parent or the settings may then fail on
        ''' null.
        ''' </summary>
        Public Sub New(ByRef VM_Settings As viewModel_Settings, ByRef parent As ViewModel_CSVFeatures)

            Dim METHOD_NAME As String = $"{ConstClassName} - Sub New()"

            Try
                ' Must come before the next line, which reads the workspace through
                ' VM_CSVFeatures; in the reverse order that read would hit a null parent.
                _VM_CSVFeatures = parent
                Me._VM_Workspace = VM_CSVFeatures.VM_AvalonWorkspace

                Me.i_VM_Settings = VM_Settings

                ' Loads the pane icon from the application's embedded resources through a pack
                ' URI; if the resource cannot be loaded, the catch block runs and Title and
                ' ContentId stay unset.
                Dim img As New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Settings.png"))
                IconSource = img
                ' The title text comes from the parent's localization object, so it follows the
                ' parent's current language strings.
                Title = parent.Localize.Title.Einstellungen

                ' Every instance gets the same identifier, the class name, which lets the hosting
                ' workspace find the pane by a fixed id.
                Me.ContentId = ConstClassName

            Catch ex As Exception
                WindowDialogServices.DialogService.ShowError(ex.Message, METHOD_NAME)
            End Try
        End Sub
#End Region
#Region "Binding Methods"
        ''' <summary>
        ''' Zugriff auf die Strings in MyStrings.xaml
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                ' Delegates to the parent, so this returns nothing useful if the constructor
                ' failed before the parent was stored.
                Return VM_CSVFeatures.Localize
            End Get
        End Property

        ''' <summary>
        ''' A read-only auto-property, so only the constructor can assign its backing field;
        ''' Browsable(False) keeps it out of the grid.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property VM_Workspace As ViewModel_Workspace


        ''' <summary>
        ''' Der Name dieses Ansichtsmodells. Fügt den ViewModel-Objekten einen Namen hinzu,
        ''' ohne ihre Typen binden zu müssen.
        ''' </summary>
        <Browsable(False)>
        Public Property Name As String

        ''' <summary>
        ''' Set only through its backing field in the constructor; the other members reach the
        ''' shared CSV settings through it.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures

#End Region
#Region "Save Data for Settings"
        ''' <summary>
        ''' One of the three properties declared here that the grid shows, alongside IsAutoLoadCSV
        ''' and SearchWithLike. Its setter writes the CSV settings first and the settings object
        ''' second, while the getter reads only the settings object.
        ''' </summary>
        <LocCategory("Displayname_Company")>
        <LocDisplayname("Displayname_Company")>
        <LocDescription("Description_Company")>
        Public Property Firma As Common.CommonEnumerations.ENUM_COMPANIES
            Get
                Return Me.i_VM_Settings.Firma
            End Get
            Set
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.Firma = Value
                Me.i_VM_Settings.Firma = Value
                OnPropertyChanged("Firma")

            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid, and its setter updates only the settings object, not the CSV
        ''' settings.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Standardpart")>
        <LocDisplayname("Displayname_IsLoadStandardpartFromDALSARIXFolder")>
        <LocDescription("Description_IsLoadStandardpartFromDALSARIXFolder")>
        Public Property IsStandardpartFromToolkitFolder As Boolean
            Get
                Return Me.i_VM_Settings.IsStandardpartFromToolkitFolder
            End Get
            Set(value As Boolean)
                Me.i_VM_Settings.IsStandardpartFromToolkitFolder = value
                OnPropertyChanged("IsStandardpartFromToolkitFolder")
            End Set
        End Property

        ''' <summary>
        ''' Shown in the grid because it has no Browsable attribute; like the property above, it
        ''' changes only the settings object.
        ''' </summary>
        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsAutoLoadCSV")>
        <LocDescription("Description_IsAutoLoadCSV")>
        Public Property IsAutoLoadCSV As Boolean
            Get
                Return Me.i_VM_Settings.IsAutoLoadCSV
            End Get
            Set(value As Boolean)
                Me.i_VM_Settings.IsAutoLoadCSV = value
                OnPropertyChanged("IsAutoLoadCSV")
            End Set
        End Property

        ''' <summary>
        ''' The explicit ReadOnly(False) has no visible effect while Browsable(False) hides the
        ''' property; the value stays only in the settings object.
        ''' </summary>
        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsAutoCreateRMEASFeatures")>
        <LocDescription("Description_IsAutoCreateRMEASFeatures")>
        <Browsable(False)>
        <[ReadOnly](False)>
        Public Property IsZeigeRMEASDialog As Boolean
            Get
                Return Me.i_VM_Settings.IsZeigeRMEASDialog
            End Get
            Set(value As Boolean)
                Me.i_VM_Settings.IsZeigeRMEASDialog = value
                OnPropertyChanged("IsZeigeRMEASDialog")
            End Set
        End Property

        ''' <summary>
        ''' ItemsSource supplies the list of choices for the grid editor; the setter writes the
        ''' settings object before the CSV settings, the reverse of Firma.
        ''' </summary>
        <LocCategory("Category_Bereich")>
        <LocDisplayname("Displayname_StampingCarBody")> 'Bereich
        <LocDescription("Description_StampingCarBody")>
        <Browsable(False)>
        <ItemsSource(GetType(EnumBereich))>
        Public Property Bereich As oCSVSettings.ENUM_BEREICH
            Get
                Return Me.i_VM_Settings.Bereich
            End Get
            Set(value As oCSVSettings.ENUM_BEREICH)
                Me.i_VM_Settings.Bereich = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.Bereich = value
                OnPropertyChanged("Bereich")
            End Set
        End Property

        ''' <summary>
        ''' Its setter also raises a change for IPDFileNameShort, because that property is computed
        ''' from the same value and has no setter to announce its own changes.
        ''' </summary>
        <Browsable(False)>
        <[ReadOnly](True)>
        Public Overridable Property IPDFileName As String
            Get
                Return Me.i_VM_Settings.IPDFileName
            End Get
            Set(value As String)
                Me.i_VM_Settings.IPDFileName = value
                OnPropertyChanged("IPDFileNameShort")
                OnPropertyChanged("IPDFileName")
            End Set
        End Property

        ''' <summary>
        ''' Derives a display name from the full path: for "C:\data\part.ipd" it returns "part.ipd",
        ''' while a null or empty path is returned unchanged.
        ''' </summary>
        <LocCategory("Category_WriteOptions")>
        <LocDisplayname("Displayname_IPDFile")>
        <LocDescription("Description_IPDFile")>
        <Browsable(False)>
        <[ReadOnly](True)>
        Public Overridable ReadOnly Property IPDFileNameShort As String
            Get
                Dim fi As IO.FileInfo
                Dim fileName As String
                ' The guard keeps null or empty values away from the FileInfo constructor, which
                ' rejects them.
                If Not String.IsNullOrEmpty(Me.i_VM_Settings.IPDFileName) Then
                    fi = New IO.FileInfo(Me.i_VM_Settings.IPDFileName)
                    If fi IsNot Nothing Then
                        fileName = fi.Name
                    Else
                        fileName = Me.i_VM_Settings.IPDFileName
                    End If
                Else
                    fileName = Me.i_VM_Settings.IPDFileName
                End If
                Return fileName
            End Get
        End Property

        ''' <summary>
        ''' From here on, most write options follow the same pattern: both copies are written, then
        ''' the change is announced.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_WriteOptions")>
        <LocDisplayname("Displayname_WriteGroups")>
        <LocDescription("Description_WriteGroups")>
        Public Property IsWriteGroups As Boolean
            Get
                Return Me.i_VM_Settings.IsWriteGroups
            End Get
            Set(value As Boolean)
                Me.i_VM_Settings.IsWriteGroups = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteGroups = value
                OnPropertyChanged("IsWriteGroups")
            End Set
        End Property


        <Browsable(False)>
        <LocCategory("Category_WriteOptions")>
        <LocDisplayname("Displayname_AddTips")>
        <LocDescription("Description_AddTips")>
        Public Property IsWriteTip As Boolean
            Get
                Return Me.i_VM_Settings.IsWriteTip
            End Get
            Set(value As Boolean)
                Me.i_VM_Settings.IsWriteTip = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteTip = value
                OnPropertyChanged("IsWriteTip")
            End Set
        End Property


        ''' <summary>
        ''' The label string is passed on unchecked, so an empty or null value reaches the CSV
        ''' settings as it is.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_WriteOptions")>
        <LocDisplayname("DisplayName_InsertAtLabel")>
        <LocDescription("Description_InsertAtLabel")>
        Public Property InsertAtLabel As String
            Get
                Return Me.i_VM_Settings.InsertAtLabel
            End Get
            Set(value As String)
                Me.i_VM_Settings.InsertAtLabel = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.InsertAtLabel = value
                OnPropertyChanged("InsertAtLabel")
            End Set
        End Property

        ''' <summary>
        ''' A plain flag mirrored into the CSV settings, so the import sees the user's choice.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_WriteOptions")>
        <LocDisplayname("DisplayName_AutoAssignArms")>
        <LocDescription("Description_AutoAssignArms")>
        Public Property IsAssignArmEnvironmentDuringImport As Boolean
            Get
                Return Me.i_VM_Settings.IsAssignArmEnvironmentDuringImport
            End Get
            Set(value As Boolean)
                Me.i_VM_Settings.IsAssignArmEnvironmentDuringImport = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.IsAssignArmEnvironmentDuringImport = value
                OnPropertyChanged("IsAssignArmEnvironmentDuringImport")
            End Set
        End Property

        ''' <summary>
        ''' Mirrored into both settings copies like the write options above it.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_WriteOptions")>
        <LocDisplayname("Displayname_IsSchreibenFromEventSelected")>
        <LocDescription("Description_IsSchreibenFromEventSelected")> 'Ist die bei Welcher Type wird der Schreiben Befehl geschrieben
        Public Property IsSchreibenFromEventSelected As Boolean
            Get
                Return Me.i_VM_Settings.IsSchreibenFromEventSelected
            End Get
            Set(value As Boolean)
                Me.i_VM_Settings.IsSchreibenFromEventSelected = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.IsSchreibenFromEventSelected = value
                OnPropertyChanged("IsSchreibenFromEventSelected")
            End Set
        End Property

        ''' <summary>
        ''' The enum choices for the editor come from the type named in ItemsSource.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_WriteOptions")>
        <LocDisplayname("Displayname_Suchlauf")>
        <LocDescription("Description_Suchlauf")>
        <ItemsSource(GetType(EnumSuchlaufTyp))>
        Public Property Suchlauf1 As oCSVSettings.ENUM_SUCHLAUF
            Get
                Return Me.i_VM_Settings.Suchlauf1
            End Get
            Set(value As oCSVSettings.ENUM_SUCHLAUF)
                Me.i_VM_Settings.Suchlauf1 = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.Suchlauf1 = value
                OnPropertyChanged("Suchlauf1")
            End Set
        End Property

        ''' <summary>
        ''' The only property marked Browsable(True) explicitly; the text is stored in both copies
        ''' without validation.
        ''' </summary>
        <Browsable(True)>
        <LocCategory("Category_SearchFeatures")>
        <LocDisplayname("DisplayName_SearchLikeString")>
        <LocDescription("Description_SearchLikeString")>
        Public Property SearchWithLike As String
            Get
                Return Me.i_VM_Settings.SearchWithLike
            End Get
            Set(value As String)
                Me.i_VM_Settings.SearchWithLike = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.SearchWithLike = value
                OnPropertyChanged("SearchWithLike")
            End Set
        End Property

        ''' <summary>
        ''' Mirrored into both copies, like the other write options.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_IsXYZOutputUnconditioned")>
        <LocDescription("Description_IsXYZOutputUnconditioned")>
        Public Property IsXYZOutputUnconditioned As Boolean
            Get
                Return Me.i_VM_Settings.IsXYZOutputUnconditioned
            End Get
            Set(value As Boolean)
                Me.i_VM_Settings.IsXYZOutputUnconditioned = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.IsXYZOutputUnconditioned = value
                OnPropertyChanged("IsXYZOutputUnconditioned")
            End Set
        End Property

        ''' <summary>
        ''' Stored only in the settings object, not in the CSV settings, and accepted without a
        ''' range check, so zero or negative tolerances are kept as given.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_DimensionTolerance")>
        <LocDescription("Description_DimensionTolerance")>
        <Bindable(True)>
        Public Property DimensionTolerance As Double
            Get
                Return Me.i_VM_Settings.DimensionTolerance
            End Get
            Set(value As Double)
                Me.i_VM_Settings.DimensionTolerance = value
                OnPropertyChanged("DimensionTolerance")
            End Set
        End Property

        ''' <summary>
        ''' Unlike its neighbours, the setter raises no change notification and does not copy the
        ''' value to the CSV settings, so a bound view refreshes only on some other property's
        ''' notification.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_DimensionAxisForSurfaceVector")>
        <LocDescription("Description_DimensionAxisForSurfaceVector")>
        <Bindable(True)>
        Public Property DimensionAxisForSurfaceVector As String
            Get
                Return Me.i_VM_Settings.DimensionAxisForSurfaceVector
            End Get
            Set(value As String)
                Me.i_VM_Settings.DimensionAxisForSurfaceVector = value
            End Set
        End Property


        ''' <summary>
        ''' Held only in the settings object; the CSV settings receive no copy.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_CreateDimensions")>
        <LocDescription("Description_CreateDimensions")>
        <Bindable(True)>
        Public Property CreateDimensions As Boolean
            Get
                Return Me.i_VM_Settings.CreateDimensions
            End Get
            Set(value As Boolean)
                Me.i_VM_Settings.CreateDimensions = value
                OnPropertyChanged("CreateDimensions")
            End Set
        End Property

        ''' <summary>
        ''' Both copies are written, so the flag reaches the CSV settings as well as the settings
        ''' object.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Einstellen")>
        <LocDisplayname("Displayname_RPSAdjustment")>
        <LocDescription("Description_RPSAdjustment")>
        Public Property IsAskedForFixtureAdjustmentDuringMainAlignmentLoop As Boolean
            Get
                Return Me.i_VM_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop

            End Get
            Set(value As Boolean)
                Me.i_VM_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
                OnPropertyChanged("IsAskedForFixtureAdjustmentDuringMainAlignmentLoop")
            End Set
        End Property


        ''' <summary>
        ''' The choices for the editor come from the ItemsSource type, and the value is mirrored
        ''' into the CSV settings.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Einstellen")>
        <LocDisplayname("Displayname_Einstellpunkte")>
        <LocDescription("Description_Einstellpunkte")>
        <ItemsSource(GetType(EnumFixturingCase))>
        Public Property AdjustFixturingCase As oCSVSettings.ENUM_FIXTURING_CASE
            Get
                Return Me.i_VM_Settings.AdjustFixturingCase
            End Get
            Set(value As oCSVSettings.ENUM_FIXTURING_CASE)
                Me.i_VM_Settings.AdjustFixturingCase = value
                Me.VM_CSVFeatures.CSVFeatures.CSVSettings.AdjustFixturingCase = value
                OnPropertyChanged("AdjustFixturingCase")
            End Set
        End Property

        ''' <summary>
        ''' Held only in the settings object; the CSV settings are not updated.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_CSVExport")>
        <LocDisplayname("DisplayName_IsRemoveMPCommentDuringCSVExport")>
        <LocDescription("Description_IsRemoveMPCommentDuringCSVExport")>
        Public Property IsRemoveMPCommentDuringCSVExport As Boolean
            Get
                Return i_VM_Settings.IsRemoveMPCommentDuringCSVExport
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsRemoveMPCommentDuringCSVExport = value
                OnPropertyChanged("IsRemoveMPCommentDuringCSVExport")
            End Set
        End Property
#End Region

    End Class
End Namespace
