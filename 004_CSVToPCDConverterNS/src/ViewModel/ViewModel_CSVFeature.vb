' Wraps one ClsCSVFeature in a WPF view model that exposes its values, child view models, change
' flags and commands to the UI. Every runtime constructor first calls InitializeView, then builds
' a ViewModel_CSV_MST over the feature's MST; the constructors differ only in which context they
' keep (localization, an OPR view model, or the owning collection) and in the extra view models
' they create. The parameterless constructor fills in sample data only when running in the
' designer. Property-change notifications pass through OnPropertyChanged, which the Friend
' SuppressNotifications flag can silence. The window service and the execution-order view model
' are Shared, so one value serves every instance.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports Common.BasisKlassen.Klassen
Imports CSVConverter.Viewmodel.Base
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.WpfCustomControlLib.SearchBox
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel

    Partial Public Class ViewModel_CSVFeature
        Inherits ViewModelBase_Feature
        Implements ISearchableFeature
        Implements IViewModel_CSVFeature
        Implements IViewModel_FeatureProperties
        Implements Common.BasisKlassen.Interfaces.Interface_AlignmentStatus

#Region "Declarations"
        ''' <summary>
        ''' Composite format that right-aligns a number in a 10-character field with two decimals;
        ''' for example 1493.022 becomes "   1493.02", which is 7 characters padded with 3 leading
        ''' spaces.
        ''' </summary>
        Private Const FORMAT_COOR As String = "{0,10:0.00}"
        ''' <summary>
        ''' Custom numeric format with exactly three decimals, so 1.5 formats as "1.500"; the
        ''' design-time constructor also assigns this string directly as the sample Y value.
        ''' </summary>
        Private Const FORMAT_ As String = "0.000"

        ''' <summary>
        ''' Shared, so every ViewModel_CSVFeature instance reads and writes the same reference.
        ''' </summary>
        Private Shared i_VM_FeaturesAndOperationsInExecutionOrder As _
            ViewModel_FeaturesAndOperationsInExecutionOrder

        Private Const ConstClassName As String = "ViewModel_CSVFeature"

        ' Design-time detection flag
        Public Property IsDesignMode As Boolean = False

#End Region

        ''' <summary>
        ''' IsChangeOnICSVFeaturePresenterEvent is raised when a property of a New CSV Feature from e.g. a local PP is changed or
        ''' a Feature is changed or e.g. a new Feature is created or Items from an other Feature are copied
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Event IsChangeOnICSVFeaturePresenterEvent As EventHandler(Of IsChangeCSVFeaturePresenterEventArgs) _
            Implements IViewModel_CSVFeature.IsChangeOnICSVFeaturePresenterEvent
        Private PropertyStates As New Dictionary(Of String, Boolean)
        Private isInternalChange As Boolean = False

        ''' <summary>
        ''' While True, OnPropertyChanged drops every notification instead of passing it to the base
        ''' class; it is Friend so other code in the assembly can turn it on and off around bulk
        ''' updates.
        ''' </summary>
        Friend SuppressNotifications As Boolean = False

        Private _ShowDebugControls As Boolean
        Private _FeatureAndOprViewInAlignment As ViewModel_FeatureAndOperation
        Private _IPEMappenPCD As Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem
        Private _VM_OPR As ViewModel_CSV_OPR
        Private _NorralorAttributesView As ViewModel_NorralorAttributes

        ''' <summary>
        ''' Shared default of WpfWindowService, used by all instances until SetWindowService
        ''' replaces it.
        ''' </summary>
        Private Shared s_windowService As IWindowService = New WpfWindowService()

        ''' <summary>
        ''' Replaces the shared window service for every instance at once; Nothing is rejected with
        ''' ArgumentNullException, so this path can never leave the field empty.
        ''' </summary>
        Public Shared Sub SetWindowService(windowService As IWindowService)
            ArgumentNullException.ThrowIfNull(windowService, NameOf(windowService))
            s_windowService = windowService
        End Sub

        ''' <summary>
        ''' Computed on every read from CSVSettings.Firma, with no backing field; only the three
        ''' TELRILIN companies get Visible, every other company gets Collapsed.
        ''' </summary>
        Public ReadOnly Property IsVisibleForTELRILINOnly As Visibility
            Get
                Select Case CSVFeature.CSVSettings.Firma
                    Case Common.CommonEnumerations.ENUM_COMPANIES.TELRILIN_BRA,
                         Common.CommonEnumerations.ENUM_COMPANIES.TELRILIN_MEX,
                         Common.CommonEnumerations.ENUM_COMPANIES.TELRILIN_PTA
                        ' In VB, assigning to the property's own name inside Get sets the value
                        ' that Get returns; no state is stored.
                        IsVisibleForTELRILINOnly = Visibility.Visible
                    Case Else
                        IsVisibleForTELRILINOnly = Visibility.Collapsed
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Gate for all notifications from this view model: when SuppressNotifications is True the
        ''' event is dropped rather than queued, so bindings keep their old values until another
        ''' notification is raised.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As System.ComponentModel.PropertyChangedEventArgs)

            If Not SuppressNotifications Then
                MyBase.OnPropertyChanged(e)
            End If
        End Sub

        ''' <summary>
        ''' Designer-only constructor: outside design mode it runs just the base constructor,
        ''' leaving CSVFeature and every child view model unset.
        ''' </summary>
        Sub New()
            MyBase.New(Nothing, False)

            ' Design-time detection
            If DesignerProperties.GetIsInDesignMode(New DependencyObject()) Then

                _VM_CSVFeatures = New ViewModel_CSVFeatures()

                'Setup a CSVFeature
                CSVFeature = New ClsCSVFeature
                CSVFeature.CSVFeatureName = "NLFKA0149_O_AA"
                CSVFeature.RoleName = "z.B. TELRILIN_MID_TNG_PT"
                ' Settings must be read before the culture is set below and before the Firma
                ' switch, because both read CSVFeature.CSVSettings.
                Dim readerSettings = New CSVConverter.DataAccessFromXMLFile.XMLSettingsReader()
                CSVFeature.CSVSettings = readerSettings.GetSettings()
                Common.Localization.CSVKonverter.Resources.ResourceCSVConverter.Culture = CSVFeature.CSVSettings.SelectedCulture

                Me.Localize = New Common.Localization.CSVConverterView.ViewModel.LocalizeCSV

                CSVFeature.TXT = New Common.ProcessINSFile.ProcessINSFile.CSV_TXT
                CSVFeature.TXT.Items.Add("Kommentarzeile 1")
                CSVFeature.TXT.Items.Add("Kommentarzeile 2")
                CSVFeature.TXT.Items.Add("Kommentarzeile 3")

                ' Sample values are stored as strings; the I/J/K triple has length 1, since
                ' 0.1563267² + 0.9877053² ≈ 0.024438 + 0.975562 = 1.000000, and I1/J1/K1 repeat
                ' the same values.
                CSVFeature.X = "1493.022"
                CSVFeature.Y = FORMAT_
                CSVFeature.Z = "1169.239"
                CSVFeature.I = "-0.1563267"
                CSVFeature.J = "0.0000000"
                CSVFeature.K = "0.9877053"
                CSVFeature.I1 = "-0.1563267"
                CSVFeature.J1 = "0.0000000"
                CSVFeature.K1 = "0.9877053"


                ' Builds a sample MST holding a single parameter pair, which later feeds
                ' ViewModel_CSV_MST in the TELRILIN case.
                CSVFeature.MST = New oCSV_MST
                CSVFeature.MST.MSTName = "MST55"
                Dim param1 = New oParamPair
                param1.ParamName = "TELRILIN_STANDARDPART"
                param1.ParamValue = "1021"
                CSVFeature.MST.ParamPairs.Add(param1)

                CSVFeature.TG = New Common.ProcessINSFile.ProcessINSFile.CSV_TG
                Dim Tol1 = New Common.ProcessINSFile.ProcessINSFile.CSV_TOL
                Tol1.Name = "TOL100_X"
                Tol1.Type = "10"
                Tol1.AxisLetter = "X"
                Tol1.Lower = "-0.100"
                Tol1.Upper = "0.100"
                Tol1.OutputFlag = "1"
                ' The same CSV_TOL object is set as CSVFeature.TOL and added to TG.TolItems, so a
                ' change made through either reference shows in both.
                CSVFeature.TOL = Tol1
                CSVFeature.TG.TolItems.Add(item:=CSVFeature.TOL)
                CSVFeature.OutputFlags.Is_TolItem_1_ERuleDimension = True

                CSVFeature.Thick = "1.000"
                CSVFeature.Layer = "32"
                CSVFeature.Var1 = "15.000"
                CSVFeature.Var2 = "40.000"

                ' Continental and SelroTia get no extra sample data; only Lanromex, BMW and the
                ' TELRILIN companies do.
                Select Case CSVFeature.CSVSettings.Firma
                    Case Common.CommonEnumerations.ENUM_COMPANIES.Continental

                    Case Common.CommonEnumerations.ENUM_COMPANIES.SelroTia

                    Case Common.CommonEnumerations.ENUM_COMPANIES.Lanromex

                        CSVFeature.TXTName = "3|3|3"
                        CSVFeature.MSTName = "||"
                        CSVFeature.FlangeRadius = "JX61-A044B52-A-01"
                        CSVFeature.FlangeHeight = "BRKT I/PNL MTNG UPR"

                    Case Common.CommonEnumerations.ENUM_COMPANIES.BMW
                        Me.VM_BMWIppProperties = New ViewModel_BMWIppProperties
                    Case Common.CommonEnumerations.ENUM_COMPANIES.TELRILIN_BRA,
                         Common.CommonEnumerations.ENUM_COMPANIES.TELRILIN_MEX,
                         Common.CommonEnumerations.ENUM_COMPANIES.TELRILIN_PTA
                        ' At design time VM_CSV_MST is replaced only for TELRILIN; the other
                        ' companies keep the instance from the field initializer.
                        Me.VM_CSV_MST = New ViewModel_CSV_MST(CSVFeature.MST, Me)
                End Select

            End If
        End Sub

        ''' <summary>
        ''' Used when a localization object is supplied; Localize is written to the backing field,
        ''' not through a property, and may stay Nothing because it is Optional.
        ''' </summary>
        Sub New(ByRef CSVFeature As ClsCSVFeature,
                Optional ByVal Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV = Nothing)
            ' Like the constructors at 199 and 237, passes False as the second base argument; only
            ' the constructor at 222 passes True.
            MyBase.New(Nothing, False)
            Const ConstProcName As String = "ConstClassName - Sub New(0)"
            Try

                'Initialize the View
                Call InitializeView(CSVFeature)
                Me._Localize = Localize

                ' Reads Me._CSVFeature, so it depends on InitializeView having set that field; if
                ' it has not, the resulting exception is caught below.
                Me._VM_CSV_MST = New ViewModel_CSV_MST(Me._CSVFeature.MST, Me)

                ' Lanromex attributes are created only for Lanromex; BMW properties are passed on for
                ' every company.
                If CSVFeature.CSVSettings.Firma = Common.CommonEnumerations.ENUM_COMPANIES.Lanromex Then
                    Me._VM_LanromexAttributes = New ViewModel_LanromexAttributes(CSVFeature)
                End If

                ' Runs for every company, unlike the Lanromex view model above.
                Call Me.Initialize_BMWIppProperties(CSVFeature)

            Catch ex As Exception
                ' Any exception is shown in a message box and then swallowed, so the constructor
                ' returns an object that may be only partly initialized.
                CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' For features created under an OPR view model: OPR_VM must not be Nothing, because its
        ''' VM_FeatureAndOperation is read straight away; the OPR view model itself is kept in
        ''' _VM_OPR.
        ''' </summary>
        Sub New(ByRef CSVFeature As ClsCSVFeature, OPR_VM As ViewModel_CSV_OPR)
            MyBase.New(Nothing, False)

            Const ConstProcName As String = "ConstClassName - Sub New(1)"
            Try

                'Initialize the View
                Call InitializeView(CSVFeature)

                Me._VM_FeatOrOPR = OPR_VM.VM_FeatureAndOperation
                Me._VM_OPR = OPR_VM

                Me._VM_CSV_MST = New ViewModel_CSV_MST(Me._CSVFeature.MST, Me)

                ' Called only after _VM_OPR, _VM_FeatOrOPR and the MST view model are in place, so
                ' the update can rely on them.
                UpdateViewForIsXYZOutputUnconditioned()

                ' The status view is created last and only in this constructor; the other runtime
                ' constructors leave StatusView unset.
                Me.StatusView = New CSVFeatureStatusView(CSVFeature)

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, Windows.MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' The only constructor that passes True as the second base argument; apart from that it
        ''' just initializes the view and the MST view model.
        ''' </summary>
        Sub New(ByRef CSVFeature As ClsCSVFeature)
            MyBase.New(Nothing, True)

            Const ConstProcName As String = "ConstClassName - Sub New(2)"
            Try

                'Initialize the View
                Call InitializeView(CSVFeature)

                Me._VM_CSV_MST = New ViewModel_CSV_MST(Me._CSVFeature.MST, Me)

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, Windows.MessageBoxImage.Exclamation)
            End Try
        End Sub
        ''' <summary>
        ''' Keeps the owning collection view model in _VM_CSVFeatures; the design-time constructor
        ''' creates a fresh one instead.
        ''' </summary>
        Sub New(ByRef CSVFeature As ClsCSVFeature, ByRef LocVM_CSVFeatures As ViewModel_CSVFeatures)
            MyBase.New(Nothing, False)

            Const ConstProcName As String = "ConstClassName - Sub New(3)"
            Try

                'Initialize the View
                Call InitializeView(CSVFeature)

                Me._VM_CSVFeatures = LocVM_CSVFeatures

                Me._VM_CSV_MST = New ViewModel_CSV_MST(Me._CSVFeature.MST, Me)

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstProcName, MessageBoxButton.OK, Windows.MessageBoxImage.Exclamation)
            End Try

        End Sub

        Private _Errors As New Dictionary(Of String, String)

        Protected _StatusView As CSVFeatureStatusView
        Protected _VM_CSVFeatures As ViewModel_CSVFeatures
        ''' <summary>
        ''' DebuggerBrowsable(Never) hides the fields marked with it from debugger variable windows;
        ''' it does not change runtime behaviour.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_SectionCutPlane As ViewModel_CSVFeature
        Private _SectionCutPlaneIsReferencedByList As List(Of ViewModel_FeatureAndOperation)
        Private _LCVSectionCutPlaneIsReferencedBy As System.Windows.Data.ListCollectionView
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_RmeasFeature As ViewModel_CSVFeature
        Private _Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
        Protected _FileInfoPP As FileInfo
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_FeatOrOPR As ViewModel_FeatureAndOperation
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_CSVFeature_RMEAS As ViewModel_CSVFeature
        ''' <summary>
        ''' Unlike the other child view models, this one is created eagerly by its field initializer
        ''' for every instance.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_AttachPPs As New ViewModel_AttachPPs
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_StandardPart As ViewModel_StandardPart
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_Funktionsmass As ViewModel_Funktionsmass
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_FunktionsmassMTA As ViewModel_FunktionsmassMTA
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _VM_LanromexAttributes As ViewModel_LanromexAttributes
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _VM_BMWIppProperties As ViewModel_BMWIppProperties
        Private _CSVFeature As ClsCSVFeature
        Private _ImageSource As BitmapSource
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_ReferencedFeatOrOPR As New List(Of ViewModel_FeatureAndOperation)
        Private _StatusAlignmentFeatureView As ViewModel_StatusAlignmentFeature
        Private _IsAln_X As Boolean
        Private _IsAln_Y As Boolean
        Private _IsAln_Z As Boolean
        ''' <summary>
        ''' Nullable, so it can hold Nothing in addition to True and False.
        ''' </summary>
        Private _IsFeatureVektorGleichDurchzugsVektor As Boolean?
        Private _IsNormteilTypNotSupported As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsPresentInAttachedPP As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelectableByUser As Boolean = False
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelectedItem As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsToolkitInPP As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IDFullName As String
        ''' <summary>
        ''' Explicitly starts as Nothing rather than an empty string.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _ToolKitID As String = Nothing
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsDuplicateFeature As Boolean
        Protected _IsChangeOnFeature_XYZ As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsChangeOn_IJKFeature As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsChangeOn_Tolerance As Boolean = False
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsChangeOn_KField As Boolean = False
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsChangeOn_KField_Reason As New List(Of String)
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsChangeOn_FidesLines_MissingFidesLines As Boolean = False
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_BMWIppChanges As ViewModel_BMWIppChanges
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsChangeOn_BMWIpp_MissingFeatureLabel As Boolean = False
        Private _IsChangeOn_MSTParamValue As Boolean
        ''' <summary>
        ''' Starts as IsUndefined until some code assigns a specific change case.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _ChangeCase As ENUM_CHANGE_CASE = ENUM_CHANGE_CASE.IsUndefined
        ''' <summary>
        ''' The only command in this list typed as AsyncRelayCommand; the other commands are plain
        ''' RelayCommand.
        ''' </summary>
        Protected _Command_AssignMesspunktFromPP As Common.BasisKlassen.RelayCommand.AsyncRelayCommand
        Private _Command_AssignStandardPart As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_WriteCSVFeatureToPCD As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_SetExecutionBlock As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_WriteTieflochbohrungFromButton As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_WriteMessbareTieflochbohrungFromButton As Common.BasisKlassen.RelayCommand.RelayCommand
    End Class

End Namespace
