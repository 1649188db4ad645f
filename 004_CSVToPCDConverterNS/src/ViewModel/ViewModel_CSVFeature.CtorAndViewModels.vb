' Wraps one parsed CSV feature (ClsCSVFeature) for WPF binding. Most properties read and write the
' feature object held in _CSVFeature and raise OnPropertyChanged. Others pull shared services such
' as PCD connection, localisation, PP info and main window from the parent presenters VM_FeatOrOPR
' and VM_CSVFeatures. Three constructors build the object for a normal feature row, for an
' alignment feature under an ESF presenter, and for the Feature1/Feature2 operands of an
' operation. Each one calls InitializeView first and then builds the MST presenter from
' _CSVFeature.MST. Exceptions in a constructor are shown in a message box and swallowed, so the
' caller can receive a partly initialised object.
Imports CommonHelper
Imports Common.Common
Imports Common.ProcessThePPCommands
Imports System.ComponentModel
Imports Common.Localization
Imports Common.ProcessIPDFile
Imports CSVConverter.ViewModel.Interfaces
Imports Common.QuavoRio
Imports Common.WpfCustomControlLib.SearchBox
Imports Common.MeasuredFeatures
Imports Common.PCDmis.ProbeData
Imports System.Windows.Media.Imaging
Imports CSVConverter.Helper
Imports CSVConverter.Viewmodel.Base

Namespace ViewModel
	Partial Public Class ViewModel_CSVFeature
        Inherits ViewModelBase_Feature
        Implements ISearchableFeature
        Implements IViewModel_CSVFeature
        Implements IViewModel_FeatureProperties
        Implements Common.BasisKlassen.Interfaces.Interface_AlignmentStatus


#Region "Constant Expressions"

#End Region


#Region "Constructor(s)"
        ''' <summary>
        ''' Full constructor for a feature shown in the feature/operation list. Steps that read
        ''' VM_CSVFeatures (the debug handler, the Standardpart presenter, the Localize fallback and
        ''' the company switch) must run after _VM_CSVFeatures is assigned. If any step throws, the
        ''' steps after it are skipped.
        ''' </summary>
        Public Sub New(ByRef CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature, ByRef LocVM_FeatureAndOperation As ViewModel_FeatureAndOperation)
            Const ConstProcedureName As String = "Sub New(4)"
            Try
                ' Kept first, because every later step works on the feature through _CSVFeature,
                ' starting with _CSVFeature.MST when the MST presenter is built.
                InitializeView(CSVFeature)

                ' The StatusView setter raises a change notification, so a view that is already
                ' bound picks up the new status object.
                StatusView = New CSVFeatureStatusView(CSVFeature)

                ' Written to the field directly, so no VM_FeatOrOPR notification is raised. If
                ' LocVM_FeatureAndOperation is Nothing, the next line throws and everything after
                ' it is skipped.
                _VM_FeatOrOPR = LocVM_FeatureAndOperation
                i_VM_FeaturesAndOperationsInExecutionOrder = LocVM_FeatureAndOperation.VM_FeaturesAndOperationsInExecutionOrder

                ' The feature collection comes from the execution-order presenter, not from the
                ' parameter itself. It has to be set here because the handler, the Standardpart
                ' presenter and the Localize fallback below all depend on it.
                _VM_CSVFeatures = i_VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures
                ' The MST presenter is given Me, so it is tied to this feature view model. It
                ' replaces the parameterless instance the field was initialised with.
                _VM_CSV_MST = New ViewModel_CSV_MST(_CSVFeature.MST, Me)

                ' Only later PropertiesChangedEvent raises reach UpdatePresenter. The presenter's
                ' current ShowDebugControls value is not copied at this point, so
                ' ShowDebugControls stays False until the first event.
                AddHandler VM_CSVFeatures.DebugSettingsPresenter.PropertiesChangedEvent, AddressOf UpdatePresenter

                ' Both the Lanromex attributes and the BMW IPP properties are created only by this
                ' constructor. The other two leave them to their defaults or to the lazy getter of
                ' VM_BMWIppProperties.
                _VM_LanromexAttributes = New ViewModel_LanromexAttributes(CSVFeature)
                Initialize_BMWIppProperties(CSVFeature)

                Dim tmpString = CSVFeature.TELRILIN_ZZ

                If CSVFeature.Normteil IsNot Nothing Then
                    ' This assigns the field directly and bypasses the VM_StandardPart setter.
                    ' Normteil is therefore not replaced by a clone, and the TELRILIN_STANDARDPART
                    ' value is not rewritten. The pair is only flagged as changed.
                    _VM_StandardPart = New ViewModel_StandardPart(CSVFeature.Normteil, Nothing, VM_CSVFeatures)
                    ' When the MST has no TELRILIN_STANDARDPART parameter, the result is Nothing
                    ' and nothing is flagged.
                    Dim tmpPair = _VM_CSV_MST.FindParamPairByParamName("TELRILIN_STANDARDPART")
                    If tmpPair IsNot Nothing Then
                        tmpPair.IsChangeOn_ParamValue = True
                        tmpPair.IsChangeOn_ParamValue_Reason = "Exchange of Standardpart"
                    End If
                End If

                ' Localize falls back to VM_CSVFeatures.Localize when no explicit value is set, so
                ' the tooltip text depends on the collection assigned above.
                If Localize IsNot Nothing Then
                    IsChangeOn_KField_Reason = Localize.ToolTip.QDASKField
                End If

                ' GM builds a dedicated attribute presenter (stored in the GMAttributesPresenter
                ' auto-property). Chrysler, VW and Audi only refresh the XYZ output view. Any
                ' other company gets neither.
                If VM_CSVFeatures IsNot Nothing Then
                    Select Case VM_CSVFeatures.VM_CSVSettings.Firma
                        Case Common.CommonEnumerations.ENUM_COMPANIES.GM
                            _GMAttributesPresenter = New ClsGMAttributesPresenter(CSVFeature)
                        Case Common.CommonEnumerations.ENUM_COMPANIES.Chrysler, Common.CommonEnumerations.ENUM_COMPANIES.VW, Common.CommonEnumerations.ENUM_COMPANIES.Audi
                            UpdateViewForIsXYZOutputUnconditioned()
                    End Select
                End If

                'Default gilt immer: Feature in LtzFeatOrOPR anzeigen
                ReferencedInFeatAndOPRList.Add(VM_FeatOrOPR)

            Catch ex As Exception
                ' The exception is only reported. The constructor still completes, and fields
                ' assigned after the failing step keep their defaults.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstClassName & " - " & ConstProcedureName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try
        End Sub

        ''' <summary>
        ''' für Alignment-Feature, dort entfällt View_CSVFeatures in CSVFeature
        ''' </summary>
        ''' <param name="CSVFeature"></param>
        ''' <param name="VM_FeatureAndOperation"></param>
        ''' <param name="_VM_ESFs"></param>
        ''' <remarks></remarks>
        Public Sub New(ByRef CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature,
                       ByRef VM_FeatureAndOperation As ViewModel_FeatureAndOperation,
                       ByRef _VM_ESFs As ViewModel_ESF
                       )
            ' Unlike the first constructor, this one assigns _VM_FeatOrOPR and takes
            ' VM_CSVFeatures from the ESF presenter. It does not attach the debug handler, does
            ' not build the Lanromex, BMW or company-specific attributes, and does not add anything to
            ' ReferencedInFeatAndOPRList.
            Const ConstProcedureName As String = "Sub New(5)"
            Try
                InitializeView(CSVFeature)
                _VM_FeatOrOPR = VM_FeatureAndOperation
                ' Here VM_CSVFeatures, and through it the Localize and VM_PCD fallbacks, resolve
                ' to the ESF presenter's feature collection.
                _VM_CSVFeatures = _VM_ESFs.CSVFeaturesPresenter

                ' Same as in the full constructor: _CSVFeature is read here, so InitializeView
                ' must already have run.
                _VM_CSV_MST = New ViewModel_CSV_MST(_CSVFeature.MST, Me)

                If CSVFeature.Normteil IsNot Nothing Then
                    ' Assigned to the field, as in the full constructor, so the clone in the
                    ' VM_StandardPart setter does not happen here.
                    _VM_StandardPart = New ViewModel_StandardPart(CSVFeature.Normteil, Nothing, VM_CSVFeatures)
                    Dim tmpPair = _VM_CSV_MST.FindParamPairByParamName("TELRILIN_STANDARDPART")
                    If tmpPair IsNot Nothing Then
                        tmpPair.IsChangeOn_ParamValue = True
                        tmpPair.IsChangeOn_ParamValue_Reason = "Exchange of Standardpart"
                    End If
                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstClassName & " - " & ConstProcedureName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try
        End Sub

        ''' <summary>
        ''' Diesen Konstruktor nur aufrufen, um Featur1 und Feature2 aufzubauen. [ClsCSVOperation]
        ''' </summary>
        ''' <param name="CSVFeature"></param>
        ''' <param name="VM_FeaturesAndOperationsInExecutionOrder"></param>
        ''' <remarks></remarks>
        Public Sub New(ByRef CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature,
                       ByRef VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder
                       )
            ' Only InitializeView, the parent collections and the MST presenter are set up here. A
            ' Normteil present on the feature is not wrapped in VM_StandardPart, and the
            ' TELRILIN_STANDARDPART pair is not flagged.
            Const ConstProcedureName As String = "Sub New(6)"
            ' VM_FeatOrOPR stays Nothing with this constructor, so VM_PCD always falls back to
            ' VM_CSVFeatures.VM_PCD for operand features.
            Try
                InitializeView(CSVFeature)

                i_VM_FeaturesAndOperationsInExecutionOrder = VM_FeaturesAndOperationsInExecutionOrder
                ' A Nothing argument throws at this line, which leaves _VM_CSVFeatures and
                ' _VM_CSV_MST unset and the error shown in a message box.
                _VM_CSVFeatures = i_VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures
                _VM_CSV_MST = New ViewModel_CSV_MST(_CSVFeature.MST, Me)

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstClassName & " - " & ConstProcedureName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try
        End Sub
#End Region

#Region "Methods"


        ''' <summary>
        ''' Handler for DebugSettingsPresenter.PropertiesChangedEvent. A sender of another type, or
        ''' Nothing, is ignored, so ShowDebugControls only ever copies a DebugSettingsPresenter's
        ''' value.
        ''' </summary>
        Public Sub UpdatePresenter(sender As Object)
            Dim presenter = TryCast(sender, DebugSettingsPresenter)
            If Not presenter Is Nothing Then
                ShowDebugControls = presenter.ShowDebugControls
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Fixed when the assembly is compiled: True in a DEBUG build and False otherwise. It never
        ''' changes at run time.
        ''' </summary>
        Public Shared ReadOnly Property IsInDebugConfiguration() As Boolean
            Get
#If DEBUG Then
                Return True
#Else
                Return False
#End If
            End Get
        End Property

        ''' <summary>
        ''' Raises a notification on every set, even when the value is unchanged. UpdatePresenter
        ''' therefore triggers a refresh for every debug settings event.
        ''' </summary>
        Public Property ShowDebugControls As Boolean
            Get
                Return _ShowDebugControls
            End Get
            Set(ByVal value As Boolean)
                _ShowDebugControls = value
                OnPropertyChanged("ShowDebugControls")
            End Set
        End Property

        ''' <summary>
        ''' No change notification is raised, so a binding does not see a reassignment made after it
        ''' has been evaluated.
        ''' </summary>
        Public Property FeatureAndOprViewInAlignment As ViewModel_FeatureAndOperation
            Get
                Return _FeatureAndOprViewInAlignment
            End Get
            Set(value As ViewModel_FeatureAndOperation)
                _FeatureAndOprViewInAlignment = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by the field _IPEMappenPCD, whose name differs from the property's.
        ''' </summary>
        Public Property IPEUidMappen As Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem Implements IViewModel_CSVFeature.IPEUidMappen
            Get
                Return _IPEMappenPCD
            End Get
            Set(value As Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem)
                _IPEMappenPCD = value
                OnPropertyChanged("IPEUidMappen")
            End Set
        End Property

        Public Property VM_OPR As ViewModel_CSV_OPR
            Get
                Return _VM_OPR
            End Get
            Set(value As ViewModel_CSV_OPR)
                _VM_OPR = value
                OnPropertyChanged("VM_OPR")
            End Set
        End Property

        ''' <summary>
        ''' Stored on the feature model itself, so the value survives when the view model is rebuilt
        ''' from the same ClsCSVFeature.
        ''' </summary>
        Public Property IsSymmetrical As Boolean Implements IViewModel_CSVFeature.IsSymmetrical
            Get
                Return _CSVFeature.IsSymmetrical
            End Get
            Set(value As Boolean)
                _CSVFeature.IsSymmetrical = value
                OnPropertyChanged("IsSymmetrical")
            End Set
        End Property

        ''' <summary>
        ''' Unlike most setters here, this one raises no notification.
        ''' </summary>
        Public Property NorralorAttributesView As ViewModel_NorralorAttributes
            Get
                Return _NorralorAttributesView
            End Get
            Set(value As ViewModel_NorralorAttributes)
                _NorralorAttributesView = value
            End Set
        End Property

        Private ReadOnly Property Errors() As Dictionary(Of String, String)
            Get
                Return _Errors
            End Get
        End Property

        ''' <summary>
        ''' True as soon as the _Errors dictionary holds any entry. No notification is raised for
        ''' HasErrors or IsOk, so bindings only see the new state when re-evaluated.
        ''' </summary>
        Public ReadOnly Property HasErrors() As Boolean
            Get
                Return Errors.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' IsOk is simply the negation of HasErrors.
        ''' </summary>
        Public ReadOnly Property IsOk() As Boolean
            Get
                Return Not HasErrors
            End Get
        End Property


        ''' <summary>
        ''' An auto-property used as a backing store. Each instance starts with its own empty
        ''' collection, and only the full constructor adds VM_FeatOrOPR to it.
        ''' </summary>
        Private Property _ReferencedInFeatAndOPRList As New Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Public Property ReferencedInFeatAndOPRList As Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
            Get
                Return _ReferencedInFeatAndOPRList
            End Get
            Set(value As Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation))
                _ReferencedInFeatAndOPRList = value
            End Set
        End Property

        ''' <summary>
        ''' For each referencing entry that is an operation, clears IsNormteilMissing once both
        ''' operands exist and neither is missing a Normteil. For example, Feature1 missing = False
        ''' and Feature2 missing = True leaves the flag unchanged. This method never sets the flag
        ''' to True, and entries without VM_Operation are skipped. It returns False only when an
        ''' exception was caught.
        ''' </summary>
        Public Function Update_ReferencedInFeatAndOPRList() As Boolean
            Const ConstProcedureName As String = "Update_ReferencedInFeatAndOPRList()"
            Dim Success As Boolean = False
            Try
                Dim Count = ReferencedInFeatAndOPRList.Count
                For Each VM_FeatOrOPR As ViewModel_FeatureAndOperation In ReferencedInFeatAndOPRList
                    If VM_FeatOrOPR.VM_Operation IsNot Nothing Then
                        With VM_FeatOrOPR.VM_Operation
                            If .VM_Feature1 IsNot Nothing AndAlso .VM_Feature2 IsNot Nothing AndAlso _
                                Not .VM_Feature1.IsNormteilMissing AndAlso Not .VM_Feature2.IsNormteilMissing Then
                                VM_FeatOrOPR.IsNormteilMissing = False
                            End If
                        End With
                    End If
                Next
                Success = True

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstClassName & " - " & ConstProcedureName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try
            Return Success
        End Function

        ''' <summary>
        ''' The first constructor fills this with a status view built from the same CSV feature. The
        ''' other two constructors leave it Nothing.
        ''' </summary>
        Public Property StatusView As CSVFeatureStatusView Implements IViewModel_FeatureProperties.StatusView
            Get
                Return _StatusView
            End Get
            Set(value As CSVFeatureStatusView)
                _StatusView = value
                OnPropertyChanged("StatusView")
            End Set
        End Property

        ''' <summary>
        ''' The setter notifies bindings of VM_CSVFeatures only. Properties that derive from it,
        ''' such as Localize, VM_PCD, PPInfo and VM_MainWindow, are not re-announced.
        ''' </summary>
        Public Property VM_CSVFeatures() As ViewModel_CSVFeatures Implements IViewModel_CSVFeature.VM_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
            Set(ByVal Value As ViewModel_CSVFeatures)
                _VM_CSVFeatures = Value
                OnPropertyChanged("VM_CSVFeatures")
            End Set
        End Property

        Public Property VM_SectionCutPlane As ViewModel_CSVFeature Implements IViewModel_CSVFeature.VM_SectionCutPlane
            Get
                Return _VM_SectionCutPlane
            End Get
            Set(ByVal Value As ViewModel_CSVFeature)
                _VM_SectionCutPlane = Value
                OnPropertyChanged("VM_SectionCutPlane")
            End Set
        End Property

        Public Property SectionCutPlaneIsReferencedByList As List(Of ViewModel_FeatureAndOperation)
            Get
                Return _SectionCutPlaneIsReferencedByList
            End Get
            Set(ByVal value As List(Of ViewModel_FeatureAndOperation))
                _SectionCutPlaneIsReferencedByList = value
                OnPropertyChanged("SectionCutPlaneIsReferencedByList")
            End Set
        End Property

        Public Property LCVSectionCutPlaneIsReferencedBy As System.Windows.Data.ListCollectionView
            Get
                Return _LCVSectionCutPlaneIsReferencedBy
            End Get
            Set(ByVal value As System.Windows.Data.ListCollectionView)
                _LCVSectionCutPlaneIsReferencedBy = value
            End Set
        End Property

        Public Property VM_RmeasFeature As ViewModel_CSVFeature
            Get
                Return _VM_RmeasFeature
            End Get
            Set(value As ViewModel_CSVFeature)
                _VM_RmeasFeature = value
                OnPropertyChanged("VM_RmeasFeature")
            End Set
        End Property

        ''' <summary>
        ''' Prefers the connection of the owning feature/operation entry. It uses the collection's
        ''' connection only when VM_FeatOrOPR is Nothing. If VM_FeatOrOPR exists but has no
        ''' connection, the result is Nothing with no further fallback.
        ''' </summary>
        Public ReadOnly Property VM_PCD() As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
            Get
                Dim tmpVM As Common.PCDConnect.ViewModel.ViewModel_PCDConnect = Nothing

                If VM_FeatOrOPR IsNot Nothing Then
                    tmpVM = VM_FeatOrOPR.VM_PCD
                ElseIf VM_CSVFeatures IsNot Nothing Then
                    tmpVM = VM_CSVFeatures.VM_PCD
                End If
                Return tmpVM
            End Get
        End Property
        ''' <summary>
        ''' Has no fallback. It requires VM_CSVFeatures to be set, otherwise reading it throws a
        ''' NullReferenceException.
        ''' </summary>
        Public ReadOnly Property PPInfo() As Common.ProcessINSFile.ProcessINSFile.oPPInfo
            Get
                Return VM_CSVFeatures.PPInfo
            End Get
        End Property

        ''' <summary>
        ''' An explicitly set value wins. Setting Nothing restores the fallback to
        ''' VM_CSVFeatures.Localize, and without either the result is Nothing.
        ''' </summary>
        Public Property Localize() As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                If _Localize IsNot Nothing Then
                    Return _Localize
                ElseIf VM_CSVFeatures IsNot Nothing Then
                    Return VM_CSVFeatures.Localize
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV)
                _Localize = value
                OnPropertyChanged("Localize")
            End Set
        End Property

        ''' <summary>
        ''' Like PPInfo, this reads through VM_CSVFeatures without a check and throws when it is
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property VM_MainWindow() As ViewModel_MainWindow
            Get
                Return VM_CSVFeatures.VM_MainWindow
            End Get
        End Property

        Public Overrides Property FileInfoPP() As System.IO.FileInfo Implements IViewModel_CSVFeature.FileInfoPP
            Get
                Return _FileInfoPP
            End Get
            Set(value As System.IO.FileInfo)
                _FileInfoPP = value
                OnPropertyChanged("FileInfoPP")
            End Set
        End Property

        Public Property VM_FeatOrOPR As ViewModel_FeatureAndOperation
            Get
                Return _VM_FeatOrOPR
            End Get
            Set(value As ViewModel_FeatureAndOperation)
                _VM_FeatOrOPR = value
                OnPropertyChanged("VM_FeatOrOPR")
            End Set
        End Property

        Public Property VM_CSVFeature_RMEAS As ViewModel_CSVFeature
            Get
                Return _VM_CSVFeature_RMEAS
            End Get
            Set(value As ViewModel_CSVFeature)
                _VM_CSVFeature_RMEAS = value
                OnPropertyChanged("VM_CSVFeature_RMEAS")
            End Set
        End Property

        ''' <summary>
        ''' Starts as a parameterless instance. Every constructor replaces it with one built from
        ''' _CSVFeature.MST, unless an earlier step threw.
        ''' </summary>
        Private _VM_CSV_MST As New ViewModel_CSV_MST
        <System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.RootHidden)>
        Public Property VM_CSV_MST As ViewModel_CSV_MST
            Get
                Return _VM_CSV_MST
            End Get
            Set(ByVal value As ViewModel_CSV_MST)
                _VM_CSV_MST = value
                OnPropertyChanged("VM_CSV_MST")
            End Set
        End Property

        Public Property VM_AttachPPs As ViewModel_AttachPPs
            Get
                Return _VM_AttachPPs
            End Get
            Set(value As ViewModel_AttachPPs)
                _VM_AttachPPs = value
                OnPropertyChanged("VM_AttachPPs")
            End Set
        End Property

        Public Property VM_StandardPart As ViewModel_StandardPart
            Get
                Return _VM_StandardPart
            End Get
            Set(ByVal value As ViewModel_StandardPart)
                ' Setting Nothing, or a part without Normteil, stores the presenter but leaves
                ' _CSVFeature.Normteil and the TELRILIN_STANDARDPART value as they were.
                _VM_StandardPart = value

                If _VM_StandardPart IsNot Nothing AndAlso _VM_StandardPart.Normteil IsNot Nothing Then
                    ' The feature receives the result of Clone(), not the presenter's own Normteil
                    ' instance. The ID written to TELRILIN_STANDARDPART is then read back from that
                    ' stored object.
                    _CSVFeature.Normteil = DirectCast(_VM_StandardPart.Normteil.Clone(), Common.ProcessINSFile.ProcessINSFile.Normteil)

                    ' Goes through the VM_CSV_MST property, so it uses whichever MST presenter is
                    ' current at the time of the set.
                    Dim tmpPair = VM_CSV_MST.FindParamPairByParamName("TELRILIN_STANDARDPART")
                    If tmpPair IsNot Nothing Then
                        ' The MST parameter receives the Normteil ID, for example "NT-12" when the
                        ' cloned part's ID is "NT-12". The pair's change flag is not touched here.
                        tmpPair.ParamValue = _CSVFeature.Normteil.ID
                    End If
                End If

                ' Raised in every case, including when the value is Nothing and the feature was
                ' left unchanged.
                OnPropertyChanged("VM_StandardPart")

            End Set
        End Property


        Public Property VM_Funktionsmass As ViewModel_Funktionsmass
            Get
                Return _VM_Funktionsmass
            End Get
            Set(value As ViewModel_Funktionsmass)
                _VM_Funktionsmass = value
                OnPropertyChanged("VM_Funktionsmass")
            End Set
        End Property

        Public Property VM_FunktionsmassMTA As ViewModel_FunktionsmassMTA
            Get
                Return _VM_FunktionsmassMTA
            End Get
            Set(value As ViewModel_FunktionsmassMTA)
                _VM_FunktionsmassMTA = value
                OnPropertyChanged("VM_FunktionsmassMTA")
            End Set
        End Property
        ''' <summary>
        ''' Auto-property with no notification. Nothing in this file assigns it.
        ''' </summary>
        Public Property VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature


        Public Property VM_LanromexAttributes As ViewModel_LanromexAttributes
            Get
                Return _VM_LanromexAttributes
            End Get
            Set(value As ViewModel_LanromexAttributes)
                _VM_LanromexAttributes = value
                OnPropertyChanged("VM_LanromexAttributes")
            End Set
        End Property

        ''' <summary>
        ''' Created lazily on first read, but only when the feature was imported from BMW IPP and
        ''' the configured company is BMW. Otherwise it returns whatever is stored, possibly
        ''' Nothing. The lazy creation raises no notification, and the getter requires CSVFeature
        ''' and its CSVSettings to be set.
        ''' </summary>
        Public Property VM_BMWIppProperties As ViewModel_BMWIppProperties
            Get
                If CSVFeature.ImportType = Common.ProcessINSFile.ProcessINSFile.ENUM_IMPORT_FROM.BMWIPP AndAlso
                    CSVFeature.CSVSettings.Firma = Common.CommonEnumerations.ENUM_COMPANIES.BMW AndAlso
                    _VM_BMWIppProperties Is Nothing Then
                    _VM_BMWIppProperties = New ViewModel_BMWIppProperties(CSVFeature, Me)
                End If
                Return _VM_BMWIppProperties
            End Get
            Set(value As ViewModel_BMWIppProperties)
                _VM_BMWIppProperties = value
                OnPropertyChanged("VM_BMWIppProperties")
            End Set
        End Property

        ''' <summary>
        ''' The full constructor sets this through its backing field _GMAttributesPresenter, but
        ''' only for GM. For other companies it stays Nothing.
        ''' </summary>
        Public Property GMAttributesPresenter As ClsGMAttributesPresenter

        ''' <summary>
        ''' Replacing the feature raises no notification. The pass-through properties below (ID, X,
        ''' I, CSVInputLines, and so on) therefore keep showing old values until the view re-reads
        ''' them.
        ''' </summary>
        Public Property CSVFeature() As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set(ByVal Value As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature)
                _CSVFeature = Value
            End Set
        End Property

        Public Property ImageSource As System.Windows.Media.Imaging.BitmapSource
            Get
                Return _ImageSource
            End Get
            Set(value As System.Windows.Media.Imaging.BitmapSource)
                _ImageSource = value
                OnPropertyChanged("ImageSource")
            End Set
        End Property


        Public Property VM_ReferencedFeatOrOPR As List(Of ViewModel_FeatureAndOperation)
            Get
                Return _VM_ReferencedFeatOrOPR
            End Get
            Set(ByVal value As List(Of ViewModel_FeatureAndOperation))
                _VM_ReferencedFeatOrOPR = value
                OnPropertyChanged("VM_ReferencedFeatOrOPR")
            End Set
        End Property

        ''' <summary>
        ''' Read-only pass-throughs to the model. The grid row index and type picture are owned by
        ''' ClsCSVFeature.
        ''' </summary>
        Public ReadOnly Property RowIndexInGrid As Integer
            Get
                Return _CSVFeature.RowIndexInGrid
            End Get
        End Property
        Public ReadOnly Property PCDFeatureTypePicture As System.Drawing.Bitmap
            Get
                Return _CSVFeature.PCDFeatureTypePicture
            End Get
        End Property

        ''' <summary>
        ''' Nothing until assigned, so "not an operand" can be told apart from index 0.
        ''' </summary>
        Public Property IndexInOperandsList As Integer? = Nothing

#Region "Properties overriding Base-class methods/properties"

        ''' <summary>
        ''' Shares its storage with CSVFeatureName. Setting ID raises only "ID" and setting
        ''' CSVFeatureName raises only "CSVFeatureName", so a view bound to the other name is not
        ''' refreshed.
        ''' </summary>
        Public Overrides Property ID As String
            Get
                Return _CSVFeature.CSVFeatureName
            End Get
            Set(value As String)
                _CSVFeature.CSVFeatureName = value
                OnPropertyChanged("ID")
            End Set
        End Property

#End Region

        Public Property IDInAttachPP() As String Implements IViewModel_CSVFeature.IDInAttachPP
            Get
                Return _CSVFeature.IDInAttachPP
            End Get
            Set(ByVal Value As String)
                _CSVFeature.IDInAttachPP = Value
                OnPropertyChanged("IDInAttachPP")
            End Set
        End Property

        Public Property StatusAlignmentFeatureView As ViewModel_StatusAlignmentFeature Implements IViewModel_CSVFeature.StatusAlignmentFeatureView
            Get
                Return _StatusAlignmentFeatureView
            End Get
            Set(ByVal value As ViewModel_StatusAlignmentFeature)
                _StatusAlignmentFeatureView = value
                OnPropertyChanged("StatusAlignmentFeatureView")
            End Set
        End Property

        Public Property IsAln_X() As Boolean Implements Common.BasisKlassen.Interfaces.Interface_AlignmentStatus.IsAln_X
            Get
                Return _IsAln_X
            End Get
            Set(ByVal value As Boolean)
                _IsAln_X = value
                OnPropertyChanged("IsAln_X")
            End Set
        End Property

        Public Property IsAln_Y() As Boolean Implements Common.BasisKlassen.Interfaces.Interface_AlignmentStatus.IsAln_Y
            Get
                Return _IsAln_Y
            End Get
            Set(ByVal value As Boolean)
                _IsAln_Y = value
                OnPropertyChanged("IsAln_Y")
            End Set
        End Property

        Public Property IsAln_Z() As Boolean Implements Common.BasisKlassen.Interfaces.Interface_AlignmentStatus.IsAln_Z
            Get
                Return _IsAln_Z
            End Get
            Set(ByVal value As Boolean)

                _IsAln_Z = value
                OnPropertyChanged("IsAln_Z")
            End Set
        End Property

        ''' <summary>
        ''' Feature-Name, so wie er im CSV-File unter Feature1 geschreiben ist.
        ''' Bei Gefahrschuss-Feature wird Feature1 noch mit geänderter Featurlabel ersetzt in _MST.MST.CSV_Featurenamen!
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CSVFeatureName As String
            Get
                Return _CSVFeature.CSVFeatureName
            End Get
            Set(value As String)
                _CSVFeature.CSVFeatureName = value
                OnPropertyChanged("CSVFeatureName")
            End Set
        End Property

        Public ReadOnly Property CSVFileName As String Implements IViewModel_CSVFeature.CSVFileName
            Get
                Return _CSVFeature.CSVFileName
            End Get
        End Property

        Public ReadOnly Property CSVFullFilename As String Implements IViewModel_CSVFeature.CSVFullFilename
            Get
                Return _CSVFeature.CSVFullFileName
            End Get
        End Property

        ''' <summary>
        ''' Writes to the model without a notification, unlike CSVInputLines.
        ''' </summary>
        Public Property CSVInputLine As String Implements IViewModel_CSVFeature.CSVInputLine
            Get
                Return _CSVFeature.CSVInputLine
            End Get
            Set(value As String)
                _CSVFeature.CSVInputLine = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the first input line whose trimmed text starts with "OPR", as it stands, leading
        ''' blanks included. For example, "  OPR;A;B" is returned unchanged. The result is
        ''' String.Empty when no line matches or the list is empty.
        ''' </summary>
        Public ReadOnly Property OPRInputLine As String
            Get
                For Each line In CSVInputLines
                    If line.Trim.StartsWith("OPR") Then
                        Return line
                    End If
                Next
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' The setter replaces the model's list and notifies bindings of CSVInputLines, but not of
        ''' OPRInputLine, which is derived from it.
        ''' </summary>
        Public Property CSVInputLines() As List(Of String)
            Get
                Return _CSVFeature.CSVInputLines
            End Get
            Set(value As List(Of String))
                _CSVFeature.CSVInputLines = value
                OnPropertyChanged("CSVInputLines")
            End Set
        End Property

        Public ReadOnly Property CSVFeatureType As String
            Get
                Return _CSVFeature.CSVFeatureType
            End Get
        End Property

        Public Property RoleName() As String
            Get
                Return _CSVFeature.RoleName
            End Get
            Set(ByVal value As String)
                _CSVFeature.RoleName = value
                OnPropertyChanged("RoleName")
            End Set
        End Property

        ''' <summary>
        ''' X, Y and Z write straight to the model as strings, with no notification and no numeric
        ''' check. DX, DY and DZ convert them later.
        ''' </summary>
        Public Property X As String Implements IViewModel_FeatureProperties.X
            Get
                Return _CSVFeature.X
            End Get
            Set(ByVal value As String)
                _CSVFeature.X = value
            End Set
        End Property

        Public Property Y As String Implements IViewModel_FeatureProperties.Y
            Get
                Return _CSVFeature.Y
            End Get
            Set(ByVal value As String)
                _CSVFeature.Y = value
            End Set
        End Property

        Public Property Z As String Implements IViewModel_FeatureProperties.Z
            Get
                Return _CSVFeature.Z
            End Get
            Set(ByVal value As String)
                _CSVFeature.Z = value
            End Set
        End Property

        'ins PCDLRN.dll oder aus anderen INS-Files ins PPTools zurueckgeschriebene Relativwerte
        Public ReadOnly Property DX As String
            Get
                Return CStr(CDbl(_CSVFeature.X))
            End Get
        End Property

        Public ReadOnly Property DY As String
            Get
                Return CStr(CDbl(_CSVFeature.Y))
            End Get
        End Property

        Public ReadOnly Property DZ As String
            Get
                Return CStr(CDbl(_CSVFeature.Z))
            End Get
        End Property

        ''' <summary>
        ''' Initial aus CSV-File. Beim Flippen in FeaturesForINSorWorkingView direkt auf IJK_Flipped übertragen, nur intern in MIL- und INS-File wird mit geflippten IJK_Geflippt gearbeitet
        ''' Ausnahme: Im FeaturesOnListsView kann ich jedoch mit IJK und IJK_Geflippt arbeiten
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IJK As Common.Math.WAI.Vektor3
            Get
                ' Returns the model's vector object, not a copy made here.
                Return _CSVFeature.IJK
            End Get
        End Property

        ''' <summary>
        ''' Exposed alongside IJK so callers can reach the direction before any flip.
        ''' </summary>
        Public ReadOnly Property IJKUnflipped() As Common.Math.WAI.Vektor3
            Get
                Return _CSVFeature.IJKUnflipped
            End Get
        End Property

        ''' <summary>
        ''' I, J and K (and I1, J1) are string pass-throughs. Each setter notifies bindings of its
        ''' own name only, not of IJK or IJKUnflipped.
        ''' </summary>
        Public Property I() As String Implements IViewModel_FeatureProperties.I
            Get
                Return _CSVFeature.I
            End Get
            Set(ByVal value As String)
                _CSVFeature.I = value
                OnPropertyChanged("I")
            End Set
        End Property

        Public Property J() As String Implements IViewModel_FeatureProperties.J
            Get
                Return _CSVFeature.J
            End Get
            Set(ByVal value As String)
                _CSVFeature.J = value
                OnPropertyChanged("J")
            End Set
        End Property

        Public Property K() As String Implements IViewModel_FeatureProperties.K
            Get
                Return _CSVFeature.K
            End Get
            Set(ByVal value As String)
                _CSVFeature.K = value
                OnPropertyChanged("K")
            End Set
        End Property

        Public Property I1() As String Implements IViewModel_FeatureProperties.I1
            Get
                Return _CSVFeature.I1
            End Get
            Set(ByVal value As String)
                _CSVFeature.I1 = value
                OnPropertyChanged("I1")
            End Set
        End Property

        Public Property J1() As String Implements IViewModel_FeatureProperties.J1
            Get
                Return _CSVFeature.J1
            End Get
            Set(ByVal value As String)
                _CSVFeature.J1 = value
                OnPropertyChanged("J1")
            End Set
        End Property

#Region "Properties implementing ISearchableFeature interface"




#End Region

        ''' <summary>
        ''' Changes the model without raising notifications. The caller must then call
        ''' NotifyIsAlreadyPresentInPPChanged for bindings to see the new value.
        ''' </summary>
        Friend Sub SetIsAlreadyPresentInPPSilently(value As Boolean)
            CSVFeature.IsAlreadyPresentInPP = value
        End Sub

        ''' <summary>
        ''' Raises both names, because IsCanBeWrittenToPCD is raised together with
        ''' IsAlreadyPresentInPP whenever the flag changes.
        ''' </summary>
        Friend Sub NotifyIsAlreadyPresentInPPChanged()
            OnPropertyChanged("IsAlreadyPresentInPP")
            OnPropertyChanged("IsCanBeWrittenToPCD")
        End Sub


    End Class
End Namespace
