' Provides two settings view models that a property grid and a docking layout can show.
' ViewModel_Settings_Generic keeps no setting values of its own: every setting getter reads from a
' shared ViewModel_Settings object, and every setter writes back to it and usually raises a change
' notification. Many setters also copy the value into the parent ViewModel_CSVFeatures'
' CSVFeatures.CSVSettings, so both objects stay in step. For that reason the constructor must
' receive both objects before any setting is touched. ViewModel_Settings_Test re-exposes its base
' class's docking properties as browsable grid entries and has a command that hides the panel.
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Common.CommonEnumerations
Imports System.Windows
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Input
Imports Microsoft.VisualBasic.Logging
Imports CSVToPCDConverter_NS.Commands
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.Localization.CSVConverterView
Imports System.ComponentModel
Imports Common.WpfCustomControlLib.SimplePropertyGrid
Imports WindowDialogServices

Namespace ViewModel

    ''' <summary>
    ''' Property-grid view of the shared settings; of the properties declared in this class, only
    ''' Firma and IsAutoLoadCSV lack Browsable(False), so they are the only ones a property grid
    ''' honouring that attribute lists. RefreshProperties(All) asks the grid to re-read every
    ''' property after any edit.
    ''' </summary>
    <Localize.LocDisplayname("Displayname_ImportSettings")>
    <RefreshProperties(RefreshProperties.All)>
    Public Class ViewModel_Settings_Generic
        Inherits SettingsToolViewModel

        ''' <summary>
        ''' Shared settings object that every setting getter reads; it is public, so callers can
        ''' swap it after construction and the properties follow the new object at once.
        ''' </summary>
        Public i_VM_Settings As ViewModel_Settings

        ''' <summary>
        ''' Used only to prefix method names shown in error dialogs.
        ''' </summary>
        Const ConstClassName As String = "ViewModel_Settings_Generic"


        ''' <summary>
        ''' ByRef has no effect here because neither parameter is reassigned; both references are
        ''' stored as given.
        ''' </summary>
        Public Sub New(ByRef VM_Settings As ViewModel_Settings, ByRef parent As ViewModel_CSVFeatures)

            ' Identifies the method in the error dialog, e.g. "ViewModel_Settings_Generic - Sub
            ' New()".
            Dim actMethodName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
            Try
                ' Both references are stored before the icon is loaded, so a failing image load
                ' still leaves the setters usable; only IconSource and Title stay unset.
                _VM_CSVFeatures = parent
                i_VM_Settings = VM_Settings
                ContentId = ConstClassName
                ' Pack URI into the CSVToPCDConverter assembly's resources; if the resource is
                ' missing, the BitmapImage constructor throws and the error is shown through
                ' DialogService instead of being rethrown.
                Dim uriSource As New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Settings.png")
                Dim bitmap = New BitmapImage(uriSource)
                IconSource = bitmap
                ' Title comes from the parent's localisation object; a Nothing parent throws here
                ' and lands in the Catch.
                Title = parent.Localize.Title.Einstellungen

            Catch ex As Exception
                ' Errors are reported to the user and swallowed, so construction always returns an
                ' object even when it is partly initialised.
                DialogService.ShowError(ex.Message, actMethodName)
            End Try

        End Sub

        ''' <summary>
        ''' Plain backing field that is not tied to the shared settings object and raises no
        ''' notification.
        ''' </summary>
        Private _Name As String
        <Browsable(False)>
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                ' Forwards to the parent's localisation object; it throws a NullReferenceException
                ' if the constructor received no parent.
                Localize = VM_CSVFeatures.Localize
            End Get
        End Property

        ''' <summary>
        ''' Hidden from debugger variable windows; protected so derived view models can reach the
        ''' parent directly.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_CSVFeatures As ViewModel_CSVFeatures

        <Browsable(False)>
        Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
        End Property

        <Localize.LocDisplayname("Displayname_Company")>
        <Localize.LocDescription("Description_Company")>
        <Localize.LocCategory("Displayname_Company")>
        Public Property Firma As ENUM_COMPANIES
            Get
                ' Reads from i_VM_Settings only; the CSVSettings copy is never consulted by any
                ' getter here.
                Return i_VM_Settings.Firma
            End Get
            Set(value As ENUM_COMPANIES)
                ' The CSVSettings copy is written before i_VM_Settings, so a failure here leaves
                ' i_VM_Settings unchanged; the other mirrored setters write i_VM_Settings first.
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Firma = value
                i_VM_Settings.Firma = value
                OnPropertyChanged("Firma")
            End Set
        End Property

        <Browsable(False)>
        <Localize.LocDisplayname("Displayname_IsLoadStandardpartFromVWMPFolder")>
        <Localize.LocDescription("Description_IsLoadStandardpartFromVWMPFolder")>
        <Localize.LocCategory("Category_Standardpart")>
        Public Property IsStandardpartFromToolkitFolder As Boolean
            Get
                Return i_VM_Settings.IsStandardpartFromToolkitFolder
            End Get
            Set(value As Boolean)
                ' Not mirrored into CSVSettings; only the shared settings object changes.
                i_VM_Settings.IsStandardpartFromToolkitFolder = value
                OnPropertyChanged("IsStandardpartFromToolkitFolder")
            End Set
        End Property

        <Localize.LocDisplayname("Displayname_IsAutoLoadCSV")>
        <Localize.LocDescription("Description_IsAutoLoadCSV")>
        <Localize.LocCategory("Category_Others")>
        Public Property IsAutoLoadCSV As Boolean
            Get
                Return i_VM_Settings.IsAutoLoadCSV
            End Get
            Set(value As Boolean)
                ' Stored only in the shared settings object, with no copy in CSVSettings.
                i_VM_Settings.IsAutoLoadCSV = value
                OnPropertyChanged("IsAutoLoadCSV")
            End Set
        End Property

        <Localize.LocDisplayname("Displayname_IsAutoCreateRMEASFeatures")>
        <Localize.LocDescription("Description_IsAutoCreateRMEASFeatures")>
        <Localize.LocCategory("Category_Others")>
        <[ReadOnly](False)>
        <Browsable(False)>
        Public Property IsZeigeRMEASDialog As Boolean
            Get
                Return i_VM_Settings.IsZeigeRMEASDialog
            End Get
            Set(value As Boolean)
                ' Hidden from the grid even though ReadOnly(False) would otherwise allow editing;
                ' the value lives only in i_VM_Settings.
                i_VM_Settings.IsZeigeRMEASDialog = value
                OnPropertyChanged("IsZeigeRMEASDialog")
            End Set
        End Property

        <Localize.LocDisplayname("Displayname_StampingCarBody")>
        <Localize.LocDescription("Description_StampingCarBody")>
        <Localize.LocCategory("Category_Bereich")>
        <Browsable(False)>
        <ItemsSource(GetType(EnumBereich))>
        Public Property Bereich As oCSVSettings.ENUM_BEREICH
            Get
                ' The ItemsSource attribute names EnumBereich as the list of choices offered for
                ' this enum value.
                Return i_VM_Settings.Bereich
            End Get
            Set(value As oCSVSettings.ENUM_BEREICH)
                ' Mirrored into CSVSettings so the parent's feature data uses the same area.
                i_VM_Settings.Bereich = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Bereich = value
                OnPropertyChanged("Bereich")
            End Set
        End Property

        <[ReadOnly](True)>
        <Browsable(False)>
        Public Overridable Property IPDFileName As String
            Get
                ' ReadOnly(True) only stops editing in the grid; code can still assign through the
                ' setter.
                Return i_VM_Settings.IPDFileName
            End Get
            Set(value As String)
                i_VM_Settings.IPDFileName = value
                ' IPDFileNameShort is derived from this value, so it is announced as well; e.g.
                ' setting "C:\Data\part.ipd" makes the short name "part.ipd".
                OnPropertyChanged("IPDFileNameShort")
                OnPropertyChanged("IPDFileName")
            End Set
        End Property

        <Localize.LocDisplayname("Displayname_IPDFile")>
        <Localize.LocDescription("Description_IPDFile")>
        <[ReadOnly](True)>
        <Localize.LocCategory("Category_WriteOptions")>
        <Browsable(False)>
        Public Overridable ReadOnly Property IPDFileNameShort As String
            Get
                ' For Nothing or an empty string the raw value is returned unchanged by the final
                ' Return.
                If Not String.IsNullOrEmpty(i_VM_Settings.IPDFileName) Then
                    ' FileInfo throws for a path with invalid characters, and that exception
                    ' reaches the binding because the getter does not catch it.
                    Dim fi As New IO.FileInfo(i_VM_Settings.IPDFileName)
                    If Not fi Is Nothing Then
                        ' Name is the last path segment; a path ending in a separator yields an
                        ' empty name.
                        Return fi.Name
                    End If
                End If
                Return i_VM_Settings.IPDFileName
            End Get
        End Property

        <Localize.LocDisplayname("Displayname_WriteGroups")>
        <Localize.LocDescription("Description_WriteGroups")>
        <Localize.LocCategory("Category_WriteOptions")>
        <Browsable(False)>
        Public Property IsWriteGroups As Boolean
            Get
                Return i_VM_Settings.IsWriteGroups
            End Get
            Set(value As Boolean)
                ' Written to both objects in the same order as the other mirrored setters:
                ' i_VM_Settings first, then CSVSettings.
                i_VM_Settings.IsWriteGroups = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteGroups = value
                OnPropertyChanged("IsWriteGroups")
            End Set
        End Property

        <Localize.LocDisplayname("Displayname_AddTips")>
        <Localize.LocDescription("Description_AddTips")>
        <Localize.LocCategory("Category_WriteOptions")>
        <Browsable(False)>
        Public Property IsWriteTip As Boolean
            Get
                Return i_VM_Settings.IsWriteTip
            End Get
            Set(value As Boolean)
                ' Kept in step with CSVSettings like IsWriteGroups.
                i_VM_Settings.IsWriteTip = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteTip = value
                OnPropertyChanged("IsWriteTip")
            End Set
        End Property

        <Localize.LocDisplayname("DisplayName_InsertAtLabel")>
        <Localize.LocDescription("Description_InsertAtLabel")>
        <Localize.LocCategory("Category_WriteOptions")>
        <Browsable(False)>
        Public Property InsertAtLabel As String
            Get
                Return i_VM_Settings.InsertAtLabel
            End Get
            Set(value As String)
                ' The label text is copied unchanged into both objects; nothing checks it for
                ' empty or duplicate values.
                i_VM_Settings.InsertAtLabel = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.InsertAtLabel = value
                OnPropertyChanged("InsertAtLabel")
            End Set
        End Property

        <Localize.LocDisplayname("DisplayName_AutoAssignArms")>
        <Localize.LocDescription("Description_AutoAssignArms")>
        <Localize.LocCategory("Category_WriteOptions")>
        <Browsable(False)>
        Public Property IsAssignArmEnvironmentDuringImport As Boolean
            Get
                Return i_VM_Settings.IsAssignArmEnvironmentDuringImport
            End Get
            Set(value As Boolean)
                ' Mirrored into CSVSettings so an import reads the same flag.
                i_VM_Settings.IsAssignArmEnvironmentDuringImport = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsAssignArmEnvironmentDuringImport = value
                OnPropertyChanged("IsAssignArmEnvironmentDuringImport")
            End Set
        End Property

        <Localize.LocDisplayname("Displayname_IsSchreibenFromEventSelected")>
        <Localize.LocDescription("Description_IsSchreibenFromEventSelected")>
        <Localize.LocCategory("Category_WriteOptions")>
        <Browsable(False)>
        Public Property IsSchreibenFromEventSelected As Boolean
            Get
                Return i_VM_Settings.IsSchreibenFromEventSelected
            End Get
            Set(value As Boolean)
                ' Mirrored into CSVSettings alongside the shared settings object.
                i_VM_Settings.IsSchreibenFromEventSelected = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsSchreibenFromEventSelected = value
                OnPropertyChanged("IsSchreibenFromEventSelected")
            End Set
        End Property

        <Localize.LocDisplayname("Displayname_Suchlauf")>
        <Localize.LocDescription("Description_Suchlauf")>
        <Localize.LocCategory("Category_WriteOptions")>
        <Browsable(False)>
        <ItemsSource(GetType(EnumSuchlaufTyp))>
        Public Property Suchlauf1 As oCSVSettings.ENUM_SUCHLAUF
            Get
                ' The ItemsSource attribute supplies EnumSuchlaufTyp as the choices for this enum
                ' value.
                Return i_VM_Settings.Suchlauf1
            End Get
            Set(value As oCSVSettings.ENUM_SUCHLAUF)
                ' Both objects receive the same enum value before the change is announced.
                i_VM_Settings.Suchlauf1 = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.Suchlauf1 = value
                OnPropertyChanged("Suchlauf1")
            End Set
        End Property

        <Localize.LocDisplayname("DisplayName_SearchLikeString")>
        <Localize.LocDescription("Description_SearchLikeString")>
        <Localize.LocCategory("Category_SearchFeatures")>
        <Browsable(False)>
        Public Property SearchWithLike As String
            Get
                Return i_VM_Settings.SearchWithLike
            End Get
            Set(value As String)
                ' The text is passed through as given; no wildcard handling happens in this view
                ' model.
                i_VM_Settings.SearchWithLike = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.SearchWithLike = value
                OnPropertyChanged("SearchWithLike")
            End Set
        End Property

        <Localize.LocDisplayname("Displayname_IsXYZOutputUnconditioned")>
        <Localize.LocDescription("Description_IsXYZOutputUnconditioned")>
        <Localize.LocCategory("Category_Dimensions")>
        <Browsable(False)>
        Public Property IsXYZOutputUnconditioned As Boolean
            Get
                Return i_VM_Settings.IsXYZOutputUnconditioned
            End Get
            Set(value As Boolean)
                ' Mirrored into CSVSettings like the other write options.
                i_VM_Settings.IsXYZOutputUnconditioned = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsXYZOutputUnconditioned = value
                OnPropertyChanged("IsXYZOutputUnconditioned")
            End Set
        End Property


        <Localize.LocDisplayname("Displayname_DimensionTolerance")>
        <Localize.LocDescription("Description_DimensionTolerance")>
        <Localize.LocCategory("Category_Dimensions")>
        <Browsable(False)>
        <Bindable(True)>
        Public Property DimensionTolerance As Double
            Get
                Return i_VM_Settings.DimensionTolerance
            End Get
            Set(value As Double)
                ' Kept only in i_VM_Settings; the number is not range-checked, so zero or negative
                ' values are stored as given.
                i_VM_Settings.DimensionTolerance = value
                OnPropertyChanged("DimensionTolerance")
            End Set
        End Property


        <Localize.LocDisplayname("Displayname_DimensionAxisForSurfaceVector")>
        <Localize.LocDescription("Description_DimensionAxisForSurfaceVector")>
        <Localize.LocCategory("Category_Dimensions")>
        <Browsable(False)>
        <Bindable(True)>
        Public Property DimensionAxisForSurfaceVector As String
            Get
                Return i_VM_Settings.DimensionAxisForSurfaceVector
            End Get
            Set(value As String)
                ' Stored only in i_VM_Settings, and this setter raises no change notification.
                i_VM_Settings.DimensionAxisForSurfaceVector = value
            End Set
        End Property


        <Localize.LocDisplayname("Displayname_CreateDimensions")>
        <Localize.LocDescription("Description_CreateDimensions")>
        <Localize.LocCategory("Category_Dimensions")>
        <Browsable(False)>
        <Bindable(True)>
        Public Property CreateDimensions As Boolean
            Get
                Return i_VM_Settings.CreateDimensions
            End Get
            Set(value As Boolean)
                ' Like DimensionAxisForSurfaceVector, this writes only to i_VM_Settings.
                i_VM_Settings.CreateDimensions = value
                OnPropertyChanged("CreateDimensions")
            End Set
        End Property


        <Browsable(False)>
        <Localize.LocDisplayname("Displayname_RPSAdjustment")>
        <Localize.LocDescription("Description_RPSAdjustment")>
        <Localize.LocCategory("Category_Einstellen")>
        Public Property IsAskedForFixtureAdjustmentDuringMainAlignmentLoop As Boolean
            Get
                Return i_VM_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop
            End Get
            Set(value As Boolean)
                ' Mirrored into CSVSettings before the change is announced.
                i_VM_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
                OnPropertyChanged("IsAskedForFixtureAdjustmentDuringMainAlignmentLoop")
            End Set
        End Property

        <Browsable(False)>
        <Localize.LocDisplayname("Displayname_Einstellpunkte")>
        <Localize.LocDescription("Description_Einstellpunkte")>
        <Localize.LocCategory("Category_Einstellen")>
        <ItemsSource(GetType(EnumFixturingCase))>
        Public Property AdjustFixturingCase As oCSVSettings.ENUM_FIXTURING_CASE
            Get
                Return i_VM_Settings.AdjustFixturingCase
            End Get
            Set(value As oCSVSettings.ENUM_FIXTURING_CASE)
                ' The ItemsSource attribute offers EnumFixturingCase as the choices; the chosen
                ' value is mirrored into CSVSettings.
                i_VM_Settings.AdjustFixturingCase = value
                _VM_CSVFeatures.CSVFeatures.CSVSettings.AdjustFixturingCase = value
                OnPropertyChanged("AdjustFixturingCase")
            End Set
        End Property

        <BrowsableAttribute(False)>
        Public ReadOnly Property LastCSVDirectory As String
            Get
                ' Read-only pass-through; the directory can only be changed on the shared settings
                ' object.
                Return i_VM_Settings.LastCSVDirectory
            End Get
        End Property

        'Alle CSV-Export-Settings

        <Localize.LocDisplayname("DisplayName_IsRemoveMPCommentDuringCSVExport")>
        <Localize.LocDescription("Description_IsRemoveMPCommentDuringCSVExport")>
        <Localize.LocCategory("Category_CSVExport")>
        <Browsable(False)>
        Public Property IsRemoveMPCommentDuringCSVExport As Boolean
            Get
                ' Stored only in the shared settings object and not copied into CSVSettings.
                Return i_VM_Settings.IsRemoveMPCommentDuringCSVExport
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsRemoveMPCommentDuringCSVExport = value
                OnPropertyChanged("IsRemoveMPCommentDuringCSVExport")
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Panel variant that carries the same display-name attribute but exposes the base class's
    ''' docking properties instead of settings values; its constructor leaves the panel hidden.
    ''' </summary>
    <Localize.LocDisplayname("Displayname_ImportSettings")>
    <RefreshProperties(RefreshProperties.All)>
    Public Class ViewModel_Settings_Test
        Inherits SettingsToolViewModel

        ''' <summary>
        ''' Used only to prefix method names shown in error dialogs.
        ''' </summary>
        Const ConstClassName As String = "ViewModel_Settings_Test"

        ''' <summary>
        ''' Declared for parity with the generic view model, but the constructor never assigns it,
        ''' so it stays Nothing unless a caller sets it.
        ''' </summary>
        Public i_VM_Settings As ViewModel_Settings

        ''' <summary>
        ''' ReadOnly fields can only be set in the constructor; WorkspacePresenter decides whether
        ''' the close command does anything.
        ''' </summary>
        ReadOnly WorkspacePresenter As ViewModel_Workspace
        ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

        ''' <summary>
        ''' As in the generic view model, ByRef has no effect because the parameters are never
        ''' reassigned.
        ''' </summary>
        Public Sub New(ByRef VM_Settings As ViewModel_Settings, ByRef parent As ViewModel_CSVFeatures)

            Dim actMethodname As String = String.Format("{0} - Sub New()", ConstClassName)

            Try
                ' The same resource icon is stored in the private field, because the shadowed
                ' IconSource here has no setter.
                Dim uriSource As New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Settings.png")
                Dim bitmap = New BitmapImage(uriSource)
                _IconSource = bitmap
                ' The localized settings title with " Test" appended; it is assigned through the
                ' shadowed Title, which forwards to MyBase.Title.
                Title = parent.Localize.Title.Einstellungen & " Test"
                ContentId = ConstClassName
                ' Goes through the shadowed setter to the base minimum width used in AutoHide
                ' mode.
                AutoHideMinWidth = 300
                IsVisible = True
                CSVFeaturesPresenter = parent
                ' A Nothing parent fails earlier at the Title line, so both presenter fields then
                ' stay Nothing and the close command does nothing.
                WorkspacePresenter = parent.VM_AvalonWorkspace
                IsVisible = False
            Catch ex As Exception
                ' Errors are shown and swallowed, so a partly set-up panel is still returned.
                DialogService.ShowError(ex.Message, actMethodname)
            End Try
        End Sub

        ''' <summary>
        ''' Backing field for the close command; it is created on first read and reused afterwards.
        ''' </summary>
        Protected _Command_CloseAnchrorable As RelayCommand

        Public ReadOnly Property Command_CloseAnchrorable As RelayCommand
            Get
                ' Built on every read of the property, but used only inside the command's handler,
                ' which captures it.
                Dim actMethodName As String = String.Format("{0}- {1}", ConstClassName, "Command_CloseAnchrorable")
                ' Lazy creation means every binding shares one RelayCommand instance.
                If _Command_CloseAnchrorable Is Nothing Then
                    _Command_CloseAnchrorable = New RelayCommand(Sub()
                                                                     Try
                                                                         ' Without a workspace presenter, executing the
                                                                         ' command does nothing.
                                                                         If WorkspacePresenter IsNot Nothing Then

                                                                             If Debugger.IsAttached Then Stop

                                                                             ' Closing only hides the panel through the shadowed
                                                                             ' IsVisible; the object and its settings stay alive.
                                                                             IsVisible = False
                                                                         End If

                                                                     Catch ex As Exception

                                                                         ' Failures inside the command are reported to the
                                                                         ' user instead of reaching the command source.
                                                                         DialogService.ShowError(ex.Message, actMethodName)
                                                                     End Try

                                                                 End Sub, Function()
                                                                              ' The command can always run; a missing workspace
                                                                              ' presenter is handled inside the handler instead.
                                                                              Return True

                                                                          End Function)

                End If
                Return _Command_CloseAnchrorable
            End Get

        End Property

        ''' <summary>
        ''' Get or set the ContentId of the anchorable.
        ''' </summary>
        <Browsable(True)>
        Public Shadows Property ContentId As String
            Get
                ' Pure pass-through; Shadows replaces the base member only for calls made through
                ' this type, and Browsable(True) makes it visible in the grid.
                Return MyBase.ContentId
            End Get
            Set(value As String)
                MyBase.ContentId = value
            End Set
        End Property

        Private _IconSource As ImageSource

        ''' <summary>
        ''' Get the ImageSource.
        ''' </summary>
        <Browsable(True)>
        Public Shadows ReadOnly Property IconSource As ImageSource
            Get
                ' Returns the bitmap stored by the constructor, not MyBase.IconSource, so code
                ' holding a base-type reference reads the base value instead.
                Return _IconSource
            End Get
        End Property

        ''' <summary>
        ''' Get or set if the anchorable is active.
        ''' </summary>
        <Browsable(True)>
        Public Shadows Property IsActive As Boolean
            Get
                ' Pass-through to the base value, exposed so the grid can show it.
                Return MyBase.IsActive
            End Get
            Set(value As Boolean)
                MyBase.IsActive = value
            End Set
        End Property

        ''' <summary>
        ''' Get or set if the anchorable is selected.
        ''' </summary>
        <Browsable(True)>
        Public Shadows Property IsSelected As Boolean
            Get
                ' Pass-through to the base value, exposed so the grid can show it.
                Return MyBase.IsSelected
            End Get
            Set(value As Boolean)
                MyBase.IsSelected = value
            End Set
        End Property

        ''' <summary>
        ''' Set the Title of the anchorable.
        ''' </summary>
        <Browsable(True)>
        Public Shadows Property Title As String
            Get
                Return MyBase.Title
            End Get
            Set(value As String)
                ' Assigning through this member in the constructor still reaches the base title.
                MyBase.Title = value
            End Set
        End Property

        ''' <summary>
        ''' Set or get if the anchorable can be closed.
        ''' </summary>
        <Browsable(True)>
        Public Shadows Property CanClose As Boolean
            Get
                Return MyBase.CanClose
            End Get
            Set(value As Boolean)
                ' Of the shadowed setters declared here, this is the only one that raises a change
                ' notification itself.
                MyBase.CanClose = value
                OnPropertyChanged("CanClose")
            End Set
        End Property


        ''' <summary>
        ''' Set or get if the anchorable can be hide.
        ''' </summary>
        <Browsable(True)>
        Public Shadows Property CanHide As Boolean
            Get
                Return MyBase.CanHide
            End Get
            Set(value As Boolean)
                ' Forwards to the base value without raising a notification of its own.
                MyBase.CanHide = value

            End Set
        End Property


        ''' <summary>
        ''' Set or get if the anchorable is visible in the Views.
        ''' </summary>
        <Browsable(True)>
        Public Shadows Property IsVisible As Boolean
            Get
                Return MyBase.IsVisible
            End Get
            Set(value As Boolean)
                ' The constructor and the close command both change visibility through this
                ' pass-through.
                MyBase.IsVisible = value
            End Set
        End Property


        ''' <summary>
        ''' Get or set the minimum height of a view when docked in AutoHide mode.
        ''' </summary>
        <Browsable(True)>
        Public Shadows Property AutoHideMinHeight As Double
            Get
                Return MyBase.AutoHideMinHeight
            End Get
            Set(value As Double)
                ' Forwards the AutoHide minimum height to the base unchanged.
                MyBase.AutoHideMinHeight = value
            End Set
        End Property


        ''' <summary>
        ''' Get or set the minimum width of a view when docked in AutoHide mode.
        ''' </summary>
        <Browsable(True)>
        Public Shadows Property AutoHideMinWidth As Double
            Get
                Return MyBase.AutoHideMinWidth
            End Get
            Set(value As Double)
                ' The constructor sets this to 300 through this pass-through.
                MyBase.AutoHideMinWidth = value
            End Set
        End Property
    End Class
End Namespace
