' Presents the converter's import and export options as a settings tool panel whose properties a
' property grid shows. The attributes give each property its category, caption and description
' through localization keys. Every property except Name reads from the shared ViewModel_Settings
' held in i_VM_Settings. Most setters also copy the new value into the parent
' ViewModel_CSVFeatures' CSVFeatures.CSVSettings so both stay in step, then raise PropertyChanged.
' Setting DimensionTolerance also pushes the value into the tolerance items of every loaded
' feature through UpdateTolItem. The settings object and the parent must both be set in the
' constructor first, since the members that use them do not check for Nothing.
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVConverter.ViewModel
Imports Common.CommonEnumerations
Imports WindowDialogServices
Imports System.ComponentModel
Imports System.Windows.Media.Imaging
Imports Common.Localization.CSVConverterView
Imports Common.Localization.CSVConverterView.Localize
Imports CSVConverter.Common
Imports IppDMSServiceLibrary

Namespace ViewModel

    ''' <summary>
    ''' RefreshProperties.All is the component-model hint that a grid should re-read every property
    ''' after any one changes, so derived values such as IPDFileNameShort stay current on screen.
    ''' </summary>
    <LocDisplayname("Displayname_ImportSettings")>
    <RefreshProperties(RefreshProperties.All)>
    Public Class ViewModel_Settings_GM
        Inherits SettingsToolViewModel

#Region "Fields"
        ''' <summary>
        ''' Shared settings store behind every property except Name. It is public, so code elsewhere
        ''' can read or swap it, and swapping it changes what all the getters below return.
        ''' </summary>
        Public i_VM_Settings As ViewModel_Settings
        ''' <summary>
        ''' Used only to build the member names passed to DialogService.ShowError, so an error
        ''' dialog shows which class and member failed.
        ''' </summary>
        Private Const ConstClassName = "ViewModel_Settings_GM"

        ''' <summary>
        ''' Backing value for Name alone; it lives only in this instance and is never written to
        ''' i_VM_Settings or to the parent's CSVSettings.
        ''' </summary>
        Private _Name As String

        ''' <summary>
        ''' Parent view model. Its CSVFeatures.CSVSettings receives the mirrored values, and its
        ''' feature list is walked when DimensionTolerance changes. The attribute hides it from
        ''' debugger variable windows.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_CSVFeatures As ViewModel_CSVFeatures
#End Region

#Region "Con/Destructor"
        ''' <summary>
        ''' Stores the settings store and the parent, then sets the docking id, icon and localized
        ''' title. ContentId is the fixed class name, so every instance reports the same id. Both
        ''' arguments are only read, never reassigned, so passing them ByRef changes nothing for the
        ''' caller.
        ''' </summary>
        Public Sub New(ByRef VM_Settings As ViewModel_Settings, ByRef parent As ViewModel_CSVFeatures)
            Dim METHOD_NAME As String = $"{ConstClassName} - Sub New()"
            Try
                _VM_CSVFeatures = parent
                i_VM_Settings = VM_Settings
                ContentId = ConstClassName

                Dim bitmap_Icon = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Settings.png"))
                IconSource = bitmap_Icon

                ' The title is read from the parent argument itself, so a Nothing parent fails
                ' here after the fields above are already assigned.
                Title = parent.Localize.Title.Einstellungen

            Catch ex As Exception
                ' Errors are shown, not rethrown. Construction always returns an instance,
                ' possibly without icon or title, and the caller gets no exception to react to.
                DialogService.ShowError(ex.Message, METHOD_NAME)
            End Try
        End Sub

#End Region

#Region "Properties"
        <Browsable(False)>
        Public ReadOnly Property Localize() As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                ' Goes through VM_CSVFeatures, so it needs the parent set in the constructor.
                ' Browsable(False) keeps this and the other helper properties in this region out
                ' of the grid.
                Return VM_CSVFeatures.Localize
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other properties, Name is not tied to any settings store; setting it raises
        ''' no notification.
        ''' </summary>
        <Browsable(False)>
        Public Property Name As String
            Get
                Return Me._Name
            End Get
            Set(value As String)
                Me._Name = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property CSVSettings As Common.ProcessINSFile.ProcessINSFile.oCSVSettings
            Get
                Return i_VM_Settings.CSVSettings
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return Me._VM_CSVFeatures
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LastCSVDirectory As String
            Get
                Return i_VM_Settings.LastCSVDirectory
            End Get
        End Property

#End Region

#Region "Import"
        ''' <summary>
        ''' Shown in the grid with the company list of ENUM_COMPANIES.
        ''' </summary>
        <LocCategory("Displayname_Company")>
        <LocDisplayname("Displayname_Company")>
        <LocDescription("Description_Company")>
        Public Property Firma() As Common.CommonEnumerations.ENUM_COMPANIES
            Get
                Return i_VM_Settings.Firma
            End Get
            Set(value As Common.CommonEnumerations.ENUM_COMPANIES)
                ' The parent's CSVSettings is written before the store, the reverse of Bereich. If
                ' this assignment throws, neither the store nor any listener sees the change.
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Firma = value
                i_VM_Settings.Firma = value
                OnPropertyChanged("Firma")
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid and stored only in i_VM_Settings. Code that reads the option from
        ''' the parent's CSVSettings does not see a change made here.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Standardpart")>
        <LocDisplayname("Displayname_IsLoadStandardpartFromVWMPFolder")>
        <LocDescription("Description_IsLoadStandardpartFromVWMPFolder")>
        Public Property IsStandardpartFromToolkitFolder() As Boolean
            Get
                Return i_VM_Settings.IsStandardpartFromToolkitFolder
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsStandardpartFromToolkitFolder = value
                OnPropertyChanged("IsStandardpartFromToolkitFolder")
            End Set
        End Property

        ''' <summary>
        ''' Like IsAttachedPPVisible, IsZeigeRMEASDialog and IsRemoveMPCommentDuringCSVExport, this
        ''' setter updates only i_VM_Settings and raises PropertyChanged; nothing is copied to the
        ''' parent.
        ''' </summary>
        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsAutoLoadCSV")>
        <LocDescription("Description_IsAutoLoadCSV")>
        Public Property IsAutoLoadCSV() As Boolean
            Get
                Return i_VM_Settings.IsAutoLoadCSV
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsAutoLoadCSV = value
                OnPropertyChanged("IsAutoLoadCSV")
            End Set
        End Property

        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsAttachedPPVisible")>
        <LocDescription("Description_IsAttachedPPVisible")>
        <Browsable(False)>
        Public Property IsAttachedPPVisible() As Boolean
            Get
                Return i_VM_Settings.IsAttachedPPVisible
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsAttachedPPVisible = value
                OnPropertyChanged("IsAttachedPPVisible")
            End Set
        End Property

        ''' <summary>
        ''' Its localization keys speak of auto-creating RMEAS features, while the stored member is
        ''' IsZeigeRMEASDialog. Both refer to the same value in i_VM_Settings. It is hidden yet
        ''' explicitly marked writable.
        ''' </summary>
        <LocCategory("Category_Others")>
        <LocDisplayname("Displayname_IsAutoCreateRMEASFeatures")>
        <LocDescription("Description_IsAutoCreateRMEASFeatures")>
        <Browsable(False)>
        <[ReadOnly](False)>
        Public Property IsZeigeRMEASDialog() As Boolean
            Get
                Return i_VM_Settings.IsZeigeRMEASDialog
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsZeigeRMEASDialog = value
                OnPropertyChanged("IsZeigeRMEASDialog")
            End Set
        End Property

        ''' <summary>
        ''' The ItemsSource attribute gives the grid EnumBereich as the list of choices for this
        ''' enum value.
        ''' </summary>
        <LocCategory("Category_Bereich")>
        <LocDisplayname("Displayname_StampingCarBody")>
        <LocDescription("Description_StampingCarBody")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSource(GetType(EnumBereich))>
        <Browsable(False)>
        Public Property Bereich() As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_BEREICH
            Get
                Return i_VM_Settings.Bereich
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_BEREICH)
                ' Here the store is written before the parent's CSVSettings, so a failure in the
                ' second assignment leaves the two out of step.
                i_VM_Settings.Bereich = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Bereich = value
                OnPropertyChanged("Bereich")
            End Set
        End Property

        ''' <summary>
        ''' Holds the full path and stays hidden. The grid shows IPDFileNameShort instead, which is
        ''' why the setter notifies that property as well.
        ''' </summary>
        <Browsable(False)>
        <[ReadOnly](True)>
        Public Overridable Property IPDFileName() As String
            Get
                Return i_VM_Settings.IPDFileName
            End Get

            Set(value As String)
                i_VM_Settings.IPDFileName = value
                ' IPDFileNameShort has no setter of its own. This notification is what makes the
                ' grid re-read the displayed name after the path changes.
                OnPropertyChanged("IPDFileNameShort")
                OnPropertyChanged("IPDFileName")
            End Set
        End Property

        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_IPDFile")>
        <LocDescription("Description_IPDFile")>
        <Browsable(True)>
        <[ReadOnly](True)>
        Public Overridable ReadOnly Property IPDFileNameShort() As String

            Get
                ' Shows only the file name part of the stored path: C:\Parts\door.ipd gives
                ' door.ipd. Nothing or an empty string skips FileInfo and is returned unchanged.
                If Not String.IsNullOrEmpty(i_VM_Settings.IPDFileName) Then
                    Dim fi As IO.FileInfo = New IO.FileInfo(i_VM_Settings.IPDFileName)
                    If fi IsNot Nothing Then Return fi.Name
                End If

                Return i_VM_Settings.IPDFileName
            End Get

        End Property

        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_WriteGroups")>
        <LocDescription("Description_WriteGroups")>
        <Browsable(False)>
        Public Property IsWriteGroups() As Boolean
            Get
                Return i_VM_Settings.IsWriteGroups
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsWriteGroups = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteGroups = value
                OnPropertyChanged("IsWriteGroups")
            End Set
        End Property

        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_AddTips")>
        <LocDescription("Description_AddTips")>
        Public Property IsWriteTip() As Boolean
            Get
                Return i_VM_Settings.IsWriteTip
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsWriteTip = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsWriteTip = value
                OnPropertyChanged("IsWriteTip")
            End Set
        End Property

        ''' <summary>
        ''' Stored only in i_VM_Settings, while its dimension counterpart DimensionsInsertAtLabel is
        ''' also mirrored into the parent's CSVSettings.
        ''' </summary>
        <LocCategory("Category_Elemente")>
        <LocDisplayname("DisplayName_InsertAtLabel")>
        <LocDescription("Description_InsertAtLabel")>
        Public Property InsertAtLabel() As String
            Get
                Return i_VM_Settings.InsertAtLabel
            End Get
            Set(value As String)
                i_VM_Settings.InsertAtLabel = value
                OnPropertyChanged("InsertAtLabel")
            End Set
        End Property

        <LocCategory("Category_Elemente")>
        <LocDisplayname("DisplayName_AutoAssignArms")>
        <LocDescription("Description_AutoAssignArms")>
        <Browsable(False)>
        Public Property IsAssignArmEnvironmentDuringImport() As Boolean
            Get
                Return i_VM_Settings.IsAssignArmEnvironmentDuringImport
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsAssignArmEnvironmentDuringImport = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsAssignArmEnvironmentDuringImport = value
                OnPropertyChanged("IsAssignArmEnvironmentDuringImport")
            End Set
        End Property

        <Browsable(False)>
        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_IsSchreibenFromEventSelected")>
        <LocDescription("Description_IsSchreibenFromEventSelected")>
        Public Property IsSchreibenFromEventSelected() As Boolean
            Get
                Return Me.i_VM_Settings.IsSchreibenFromEventSelected
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsSchreibenFromEventSelected = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsSchreibenFromEventSelected = value
                OnPropertyChanged("IsSchreibenFromEventSelected")
            End Set
        End Property

        ''' <summary>
        ''' Hidden, with EnumSuchlaufTyp as its choice list; a value set from code still reaches
        ''' both stores.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_Suchlauf")>
        <LocDescription("Description_Suchlauf")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSource(GetType(EnumSuchlaufTyp))>
        Public Property Suchlauf1() As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_SUCHLAUF
            Get
                Return i_VM_Settings.Suchlauf1
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_SUCHLAUF)
                i_VM_Settings.Suchlauf1 = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Suchlauf1 = value
                OnPropertyChanged("Suchlauf1")
            End Set
        End Property

        ''' <summary>
        ''' Uses the same choice list and the same localization keys as DimensionWriteAt below. The
        ''' two are stored separately, so features and dimensions can use different insert modes.
        ''' </summary>
        <Browsable(True)>
        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_InsertAtMode")>
        <LocDescription("Description_InsertAtMode")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSource(GetType(EnumInsertAtModeSource))>
        Public Property InsertAtMode() As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE
            Get
                Return i_VM_Settings.InsertAtMode
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE)
                i_VM_Settings.InsertAtMode = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.InsertAtMode = value
                OnPropertyChanged("InsertAtMode")
            End Set
        End Property

        ''' <summary>
        ''' The text is passed to both stores exactly as given; no pattern checking happens here.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_SearchFeatures")>
        <LocDisplayname("DisplayName_SearchLikeString")>
        <LocDescription("Description_SearchLikeString")>
        Public Property SearchWithLike() As String
            Get
                Return i_VM_Settings.SearchWithLike
            End Get
            Set(value As String)
                i_VM_Settings.SearchWithLike = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.SearchWithLike = value
                OnPropertyChanged("SearchWithLike")
            End Set
        End Property

        <Browsable(False)>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_IsXYZOutputUnconditioned")>
        <LocDescription("Description_IsXYZOutputUnconditioned")>
        Public Property IsXYZOutputUnconditioned() As Boolean
            Get
                Return i_VM_Settings.IsXYZOutputUnconditioned
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsXYZOutputUnconditioned = value

                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsXYZOutputUnconditioned = value
                OnPropertyChanged("IsXYZOutputUnconditioned")
            End Set
        End Property

        ''' <summary>
        ''' Besides storing the value, the setter rewrites the default-derived bounds of every
        ''' tolerance item already loaded, so a change in the grid reaches existing features at
        ''' once.
        ''' </summary>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_DimensionTolerance")>
        <LocDescription("Description_DimensionTolerance")>
        <Bindable(True)>
        Public Property DimensionTolerance() As Double
            Get
                Return i_VM_Settings.DimensionTolerance
            End Get
            Set(value As Double)
                ' Stored before the loop, so the new default is kept even if walking the feature
                ' list throws.
                i_VM_Settings.DimensionTolerance = value

                ' Walks the features in the parent's execution order. Each ViewModel_CSVFeature
                ' has five tolerance slots, all passed on in turn.
                For Each Fea As ViewModel_FeatureAndOperation In Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
                    For Each F As ViewModel_CSVFeature In Fea.VM_CSVFeatureList
                        ' The Boolean result is not examined; a slot that fails is reported inside
                        ' UpdateTolItem, and the loop goes on with the next slot.
                        UpdateTolItem(F.TolItem_1, value)
                        UpdateTolItem(F.TolItem_2, value)
                        UpdateTolItem(F.TolItem_3, value)
                        UpdateTolItem(F.TolItem_4, value)
                        UpdateTolItem(F.TolItem_5, value)
                    Next
                Next
                OnPropertyChanged("DimensionTolerance")
            End Set
        End Property

        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_DimensionAxisForSurfaceVector")>
        <LocDescription("Description_DimensionAxisForSurfaceVector")>
        <Bindable(True)>
        <Browsable(False)>
        Public Property DimensionAxisForSurfaceVector() As String
            Get
                Return i_VM_Settings.DimensionAxisForSurfaceVector
            End Get
            Set(value As String)
                ' Stored only in i_VM_Settings, with no change notification and no copy to the
                ' parent's CSVSettings.
                i_VM_Settings.DimensionAxisForSurfaceVector = value
            End Set
        End Property

        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_CreateDimensions")>
        <LocDescription("Description_CreateDimensions")>
        <Bindable(True)>
        Public Property CreateDimensions() As Boolean
            Get
                Return i_VM_Settings.CreateDimensions
            End Get
            Set(value As Boolean)
                ' Like DimensionAxisForSurfaceVector, this writes only to i_VM_Settings.
                i_VM_Settings.CreateDimensions = value
                OnPropertyChanged("CreateDimensions")
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid, but still mirrored to the parent's CSVSettings whenever it is set
        ''' from code.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_OutputCase")>
        <LocDescription("Description_OutputCase")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSource(GetType(OuputCaseSource))>
        Public Property OuputCase() As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_OUTPUT
            Get
                Return i_VM_Settings.OuputCase
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_OUTPUT)
                i_VM_Settings.OuputCase = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.OuputCase = value
                OnPropertyChanged("OuputCase")
            End Set
        End Property

        ''' <summary>
        ''' Shares the InsertAtMode caption and description keys, so the grid shows the same
        ''' wording, under the dimensions category.
        ''' </summary>
        <LocCategory("Category_Dimensions")>
        <LocDisplayname("Displayname_InsertAtMode")>
        <LocDescription("Description_InsertAtMode")>
        <Common.WpfCustomControlLib.SimplePropertyGrid.ItemsSource(GetType(EnumInsertAtModeSource))>
        Public Property DimensionWriteAt() As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE
            Get
                Return i_VM_Settings.DimensionWriteAt
            End Get
            Set(value As Common.ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_INSERTATMODE)
                i_VM_Settings.DimensionWriteAt = value
                ' The parent's member is named DimensionWriteAtMode while the store's is
                ' DimensionWriteAt; both receive the same value.
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.DimensionWriteAtMode = value
                OnPropertyChanged("DimensionWriteAt")
            End Set
        End Property

        <LocCategory("Category_Dimensions")>
        <LocDisplayname("DisplayName_InsertAtLabel")>
        <LocDescription("Description_InsertAtLabel")>
        Public Property DimensionsInsertAtLabel() As String
            Get
                Return i_VM_Settings.DimensionsInsertAtLabel
            End Get
            Set(value As String)
                i_VM_Settings.DimensionsInsertAtLabel = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.DimensionsInsertAtLabel = value
                OnPropertyChanged("DimensionsInsertAtLabel")
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid; set from code, it is kept in both stores like the other mirrored
        ''' options.
        ''' </summary>
        <Browsable(False)>
        <LocCategory("Category_Einstellen")>
        <LocDisplayname("Displayname_RPSAdjustment")>
        <LocDescription("Description_RPSAdjustment")>
        Public Property IsAskedForFixtureAdjustmentDuringMainAlignmentLoop() As Boolean
            Get
                Return i_VM_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.IsAskedForFixtureAdjustmentDuringMainAlignmentLoop = value
                OnPropertyChanged("IsAskedForFixtureAdjustmentDuringMainAlignmentLoop")
            End Set
        End Property


        <Browsable(False)>
        <LocCategory("Category_CSVExport")>
        <LocDisplayname("DisplayName_IsRemoveMPCommentDuringCSVExport")>
        <LocDescription("Description_IsRemoveMPCommentDuringCSVExport")>
        Public Property IsRemoveMPCommentDuringCSVExport() As Boolean
            Get
                Return i_VM_Settings.IsRemoveMPCommentDuringCSVExport
            End Get
            Set(value As Boolean)
                i_VM_Settings.IsRemoveMPCommentDuringCSVExport = value
                OnPropertyChanged("IsRemoveMPCommentDuringCSVExport")
            End Set
        End Property

        ''' <summary>
        ''' Threshold_XYZ, Threshold_IJK, Threshold_TOL and Threshold_VAR are kept as text and
        ''' copied to both stores without parsing. Any number format is left to the code that reads
        ''' them. Threshold_Mappen is the only threshold typed as Double.
        ''' </summary>
        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_XYZ")>
        <LocDescription("Description_Threshold_XYZ")>
        Public Property Threshold_XYZ() As String
            Get
                Return i_VM_Settings.Threshold_XYZ
            End Get
            Set(value As String)
                i_VM_Settings.Threshold_XYZ = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_XYZ = value
                OnPropertyChanged("Threshold_XYZ")
            End Set
        End Property

        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_IJK")>
        <LocDescription("Description_Threshold_IJK")>
        Public Property Threshold_IJK() As String
            Get
                Return i_VM_Settings.Threshold_IJK
            End Get
            Set(value As String)
                i_VM_Settings.Threshold_IJK = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_IJK = value
                OnPropertyChanged("Threshold_IJK")
            End Set
        End Property

        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_TOL")>
        <LocDescription("Description_Threshold_TOL")>
        Public Property Threshold_TOL() As String
            Get
                Return i_VM_Settings.Threshold_TOL
            End Get
            Set(value As String)
                i_VM_Settings.Threshold_TOL = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_TOL = value
                OnPropertyChanged("Threshold_TOL")
            End Set
        End Property

        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_VAR")>
        <LocDescription("Description_Threshold_VAR")>
        Public Property Threshold_VAR() As String
            Get
                Return i_VM_Settings.Threshold_VAR
            End Get
            Set(value As String)
                i_VM_Settings.Threshold_VAR = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_VAR = value
                OnPropertyChanged("Threshold_VAR")
            End Set
        End Property


        <LocCategory("Category_Änderungsmanager")>
        <LocDisplayname("Displayname_Threshold_Mappen")>
        <LocDescription("Description_Threshold_Mappen")>
        Public Property Threshold_Mappen() As Double
            Get
                Return i_VM_Settings.Threshold_Mappen
            End Get
            Set(value As Double)
                i_VM_Settings.Threshold_Mappen = value
                Me._VM_CSVFeatures.CSVFeatures.CSVSettings.Threshold_Mappen = value
                OnPropertyChanged("Threshold_Mappen")
            End Set
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' Resets the bounds of one tolerance item that are flagged as taken from the default
        ''' tolerance and leaves hand-set bounds alone. Returns True unless an exception occurs.
        ''' </summary>
        Private Function UpdateTolItem(ByRef Tol As Common.ProcessINSFile.ProcessINSFile.CSV_TOL, dValue As Double) As Boolean
            Dim METHOD_NAME As String = $"{ConstClassName} - {NameOf(UpdateTolItem)}"
            ' Starts as False, so an exception caught below leaves False as the result.
            UpdateTolItem = False
            Try

                ' A Nothing slot counts as success: nothing changes and True is returned.
                If Tol IsNot Nothing Then
                    ' Each bound is checked on its own, so an item can have a default lower bound
                    ' and a hand-set upper bound, or the reverse.
                    If Tol.IsLowerFromDefaultTolerance Then
                        ' The lower bound is the negated tolerance and the upper bound the
                        ' tolerance itself, as three-decimal text: 0.25 gives -0.250 and 0.250.
                        ' ToString uses the current culture, so a culture with a comma decimal
                        ' separator writes -0,250.
                        Tol.Lower = (-dValue).ToString("F3")
                    End If
                    If Tol.IsUpperFromDefaultTolerance Then
                        Tol.Upper = dValue.ToString("F3")
                    End If
                End If

                ' Reached only when both checks ran without throwing.
                UpdateTolItem = True
            Catch ex As Exception
                ' Errors are shown for each item and not rethrown, so one bad item does not stop
                ' the DimensionTolerance loop.
                DialogService.ShowError(ex.Message, METHOD_NAME)
            End Try
        End Function
#End Region

#Region "Converter"

#End Region

    End Class

End Namespace
