' Properties of a view model that wraps either an operation (`_IOPR`) or a single CSV feature
' (`_CSVFeature`). When both are set, the operation wins through `FeatureOrOperation`. Most
' properties either read through to that wrapped object, read through to the inner feature view
' model `VM`, or keep a local backing field. Setters usually copy the new value down to every
' wrapped object present and then raise change notifications, which the overridden
' `OnPropertyChanged` can suppress. Operation type strings decide the calculated or VA/VB/VC
' classification, and `Option Compare Text` makes all `=` and `Select Case` string tests here
' case-insensitive.
Option Compare Text
Option Explicit On
Option Strict On

Imports ComponentModel
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Common
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Interfaces
Imports Common.CommonEnumerations
Imports Common.Helper.UIBehaviours
Imports Common.Helper.UIBehaviours.ExpanderBehaviors
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.SerializableCommentClasses.Interfaces
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.Presentation
Imports Common.Presentation.StatusBarViewModel
Imports Common.Resources
Imports Common.Converter

Imports Common.PCDConnect
Imports Common.PCDConnect.View
Imports Common.PCDConnect.ViewModel
Imports CSVConverter.Viewmodel
Imports CSVConverter.Viewmodel.Base
Imports CSVToPCDConverter_NS.View_CSVToPCDConverter_Alignment
Imports GongSolutions.Wpf.DragDrop
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.Data.Common
Imports Common.MeasuredFeatures.Interfaces

Namespace ViewModel
Partial Public Class ViewModel_FeatureAndOperation
    Inherits ViewModelBase_Feature
    Implements IViewModel_CSVFeature
    Implements Interface_AlignmentStatus
    Implements IMappenItem
    Implements GongSolutions.Wpf.DragDrop.IDropTarget
    Implements IHasIsExpanded

#Region "Properties"

    Public Property IsNebenRPS As Boolean
        Get
            ' Reads from whichever object `FeatureOrOperation` picks (the operation first, then
            ' the feature), so one of them must be set before this is used.
            Return FeatureOrOperation.IsNebenRPS
        End Get
        Set(value As Boolean)
            FeatureOrOperation.IsNebenRPS = value
            OnPropertyChanged("IsNebenRPS")
        End Set
    End Property


    ''' <summary>
    ''' Same read-through as `IsNebenRPS`, but for the flag that marks the item inside the WKS
    ''' alignment loop.
    ''' </summary>
    Public Property IsNebenRPSInWKSAlignmentLoop As Boolean
        Get
            Return FeatureOrOperation.IsNebenRPSInWKSAlignmentLoop
        End Get
        Set(value As Boolean)
            FeatureOrOperation.IsNebenRPSInWKSAlignmentLoop = value
            OnPropertyChanged("IsNebenRPSInWKSAlignmentLoop")
        End Set
    End Property


    ''' <summary>
    ''' Holds the status view model for the setting point; `IsVectorPointAlreadyPresentInPP` resets
    ''' its PO vector point flag when the vector point is removed.
    ''' </summary>
    Public Property StatusEinstellpunktView As ViewModel_StatusEinstellpunkt
        Get
            Return _StatusEinstellpunktView
        End Get
        Set(value As ViewModel_StatusEinstellpunkt)
            _StatusEinstellpunktView = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property StatusAlignmentFeatureView As ViewModel_StatusAlignmentFeature Implements IViewModel_CSVFeature.StatusAlignmentFeatureView
        Get
            Return _StatusAlignmentFeatureView
        End Get
        Set(value As ViewModel_StatusAlignmentFeature)
            _StatusAlignmentFeatureView = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' returns the selection status from the associated ViewModel_StatusAlignmentFeature, if it is not Nothing
    ''' </summary>
    Public Property IsSelectedToCreateAnAlignment As Boolean
        Get
            ' The attached alignment status view, when present, is the source of truth. The local
            ' field is only a fallback for when no status view is attached.
            If StatusAlignmentFeatureView IsNot Nothing Then
                Return StatusAlignmentFeatureView.IsSelectedToCreateAnAlignment
            Else
                Return _IsSelectedToCreateAnAlignment
            End If
        End Get
        Set(value As Boolean)
            ' The setter writes both the local field and the status view, so the value survives if
            ' the status view is later detached.
            _IsSelectedToCreateAnAlignment = value
            If StatusAlignmentFeatureView IsNot Nothing Then
                StatusAlignmentFeatureView.IsSelectedToCreateAnAlignment = value
            End If
            OnPropertyChanged()
        End Set
    End Property


    Public Property AusrichtKommentarAufPOPunkt As String
        Get
            Return _AusrichtKommentarAufPOPunkt
        End Get
        Set(value As String)
            _AusrichtKommentarAufPOPunkt = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property AusrichtKommentarAufT1 As String
        Get
            Return _AusrichtKommentarAufT1
        End Get
        Set(value As String)
            _AusrichtKommentarAufT1 = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Returns the ARMASSIGNMENT.LEFT_ARM, e.g. but IIF to get the right value!
    ''' </summary>
    Public Property ArmAssignment As ENUM_ARMASSIGNMENT
        Get
            ' Stays at the enum's default value when neither a feature nor an operation is
            ' attached. The feature is checked before the operation, which is the reverse of
            ' `FeatureOrOperation`.
            Dim _Assignement As ENUM_ARMASSIGNMENT
            If Me.CSVFeature IsNot Nothing Then
                _Assignement = Me.CSVFeature.ArmAssignment
            ElseIf Me._IOPR IsNot Nothing Then
                _Assignement = Me._IOPR.ArmAssignment
            End If


            Return _Assignement
        End Get

        Set(value As ENUM_ARMASSIGNMENT)
            ' Writes to every object that carries an arm assignment: the feature, the operation,
            ' each feature in the operation's execution order, and the feature of each operation
            ' pair. This keeps a whole operation on one arm.
            If Me.CSVFeature IsNot Nothing Then
                Me.CSVFeature.ArmAssignment = value
            End If
            If Me._IOPR IsNot Nothing Then
                Me._IOPR.ArmAssignment = value
                For Each Feature In Me._IOPR.FeatureInExecutionOrder
                    Feature.ArmAssignment = value
                Next
                For Each oPair In Me._IOPR.Pairs
                    oPair.CSVFeature.ArmAssignment = value
                Next
            End If
            OnPropertyChanged()
        End Set
    End Property

    Public ReadOnly Property IsVAorVBorVC As Boolean
        Get
            Dim _IsVAorVBorVC As Boolean = False
            ' CADCOM settings always give False, whatever the operation type. Otherwise only an
            ' attached operation with one of the listed types gives True, and a plain feature with
            ' no operation stays False.
            If Me.VM_CSVFeatures.VM_CSVSettings.Firma = ENUM_COMPANIES.CADCOM Then
                _IsVAorVBorVC = False
            ElseIf _IOPR IsNot Nothing Then
                Select Case Me._IOPR.OperationType
                    ' Both case groups give the same result. Under `Option Compare Text`, "dist"
                    ' matches "DIST" as well.
                    Case "SYM", "SPT"
                        _IsVAorVBorVC = True
                    Case "DIST", "DIST-C", "PLN", "TELRILIN_DIST_PT_PLN", "ABS", "FRM"
                        _IsVAorVBorVC = True
                End Select
            End If
            Return _IsVAorVBorVC
        End Get
    End Property

    Public ReadOnly Property IsCalucatedFeature As Boolean
        Get
            ' Example: an operation of type "FRM" is True through `IsVAorVBorVC`. A plain feature
            ' is True only when its `Filter_TELRILIN_Messprinzip` is "ZZ" or "VE".
            Dim _IsCalucatedFeature As Boolean = False

            ' An item counts as calculated if it is VA, VB or VC, or if Filter_TELRILIN_Messprinzip is
            ' "ZZ" or "VE".
            If Me.IsVAorVBorVC Then
                _IsCalucatedFeature = True
            Else
                Select Case Filter_TELRILIN_Messprinzip
                    Case "ZZ", "VE"
                        _IsCalucatedFeature = True
                End Select
            End If
            Return _IsCalucatedFeature
        End Get
    End Property


    Public ReadOnly Property IsVA As Boolean
        Get
            Dim _IsVA As Boolean = False
            ' True only for an operation of type "DIST", and never under CADCOM settings.
            If Me.VM_CSVFeatures.VM_CSVSettings.Firma = ENUM_COMPANIES.CADCOM Then
                _IsVA = False
            ElseIf _IOPR IsNot Nothing Then
                Select Case Me._IOPR.OperationType
                    Case "DIST"
                        _IsVA = True
                End Select
            End If
            Return _IsVA
        End Get
    End Property

    Public ReadOnly Property IsVC As Boolean
        Get
            Dim _IsVC As Boolean = False
            ' This test checks only the operation type ("SYM"), with no company check, and is
            ' False when no operation is attached.
            If _IOPR IsNot Nothing Then
                Select Case Me._IOPR.OperationType
                    Case "SYM"
                        _IsVC = True
                End Select
            End If
            Return _IsVC
        End Get
    End Property

    Public ReadOnly Property IsVAorVB As Boolean
        Get
            Dim _IsVAorVB As Boolean = False
            ' This test checks only the operation type, with no company check: "DIST", "DIST-C" or
            ' "FRM" give True.
            If _IOPR IsNot Nothing Then
                Select Case Me._IOPR.OperationType
                    Case "DIST", "DIST-C", "FRM"
                        _IsVAorVB = True
                End Select
            End If
            Return _IsVAorVB
        End Get
    End Property

    Public ReadOnly Property PCDFeatureType As String
        Get
            Dim _PCDFeatureType As String = Nothing
            ' An attached operation takes precedence over the feature. The result is Nothing when
            ' neither is set.
            If _IOPR IsNot Nothing Then
                'Kein Feature in Settings verfügbar, PointType = FreeFormPoint
                If Me._IOPR.OperationType = "TELRILIN_EDGE" Then
                    ' A "TELRILIN_EDGE" operation that carries a feature reports that feature's
                    ' strategy name instead of the bare operation type.
                    If Me._IOPR.CSVFeature Is Nothing Then
                        _PCDFeatureType = Me._IOPR.OperationType
                    Else
                        _PCDFeatureType = Me._IOPR.CSVFeature.MST.StrategyName
                    End If
                Else
                    ' For operations other than "TELRILIN_EDGE", the operation type string itself is
                    ' used as the feature type.
                    _PCDFeatureType = Me._IOPR.OperationType
                End If
            ElseIf _CSVFeature IsNot Nothing Then
                ' A plain feature reports the name of its `PCDFeatureType` enum value.
                _PCDFeatureType = _CSVFeature.PCDFeatureType.ToString
            End If
            Return _PCDFeatureType
        End Get
    End Property

    Public ReadOnly Property PCDFeatureTypeToString As String
        Get
            Dim _PCDFeatureTypeToString As String
            ' Only the first listed fragment found is removed, because the loop exits after one
            ' replacement. Example: "AUTO_CIRCLE" becomes "CIRCLE", but "CONTACT_X_FEATURE"
            ' becomes "X_FEATURE" and keeps "_FEATURE"; the order of this array therefore matters.
            Dim _StringsToReplace() As String = {"AUTO_", "CONTACT_", "LASER_", "_FEATURE"}
            _PCDFeatureTypeToString = Me.PCDFeatureType
            For Each _String In _StringsToReplace
                If _PCDFeatureTypeToString.Contains(_String) Then
                    _PCDFeatureTypeToString = _PCDFeatureTypeToString.Replace(_String, String.Empty)
                    Exit For
                End If
            Next _String


            Return _PCDFeatureTypeToString
        End Get
    End Property

    Public ReadOnly Property CSVFeatures As ClsCSVFeatures
        Get
            Dim _CSVFeatures As ClsCSVFeatures
            ' The collection is reached differently for each kind of wrapped object: an operation
            ' exposes it directly, while a feature exposes it as its `Parent`. The result is
            ' Nothing when nothing is wrapped.
            Dim _OPRView As CSV_OPR = TryCast(FeatureOrOperation, CSV_OPR)
            Dim _FeatureView As ClsCSVFeature = TryCast(FeatureOrOperation, ClsCSVFeature)
            If _OPRView IsNot Nothing Then
                _CSVFeatures = _OPRView.CSVFeatures
            ElseIf _FeatureView IsNot Nothing Then
                _CSVFeatures = _FeatureView.Parent
            Else
                _CSVFeatures = Nothing

            End If

            Return _CSVFeatures
        End Get
    End Property

    Public ReadOnly Property CSVFullFilename As String Implements IViewModel_CSVFeature.CSVFullFilename
        Get
            ' Read straight through to the inner view model `VM`, so `VM` must be set.
            Return VM.CSVFullFilename
        End Get
    End Property

    Public Property CSVInputLine As String Implements IViewModel_CSVFeature.CSVInputLine
        Get
            Return VM.CSVInputLine
        End Get
        Set(value As String)
            VM.CSVInputLine = value
        End Set
    End Property

    Public ReadOnly Property VM_CSVFeatures() As ViewModel_CSVFeatures Implements IViewModel_CSVFeature.VM_CSVFeatures
        Get
            ' The `VM_ESF` presenter is preferred. Otherwise the collection comes from the
            ' execution-order view model, which must then be set.
            If Me.VM_ESF IsNot Nothing Then
                Return Me.VM_ESF.CSVFeaturesPresenter
            Else
                Return VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures
            End If

        End Get
    End Property

    Public ReadOnly Property VM_Settings As ViewModel_Settings
        Get
            ' Reached through `VM_CSVFeatures`, so it inherits that property's lookup order and
            ' requirements.
            Return Me.VM_CSVFeatures.VM_CSVSettings
        End Get
    End Property


    Public ReadOnly Property VM_StatusBar As ClsStatusBarPresenter
        Get

            ' Walks from the feature collection up to the main window to reach the shared status
            ' bar presenter.
            Return Me.VM_CSVFeatures.VM_MainWindow.VM_StatusBar
        End Get
    End Property

    Public Property VM_PCD As ViewModel_PCDConnect
        Get
            ' Returns the PCD connection held by the execution-order view model, or Nothing when
            ' no execution-order view model is attached.
            If VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                Return VM_FeaturesAndOperationsInExecutionOrder.VM_PCD

            Else
                Return Nothing
            End If
        End Get
        Set(value As ViewModel_PCDConnect)
            OnPropertyChanged()
        End Set
    End Property

    Public ReadOnly Property IsMatchCadSupported As Boolean
        Get
            Dim _IsMatchCadSupported As Boolean = False


            Return _IsMatchCadSupported
        End Get
    End Property

    Public ReadOnly Property IsMeasureableWithNormteil As Boolean
        Get
            ' False whenever `VM` is not a `ViewModel_CSVFeature`, for example when it wraps an
            ' operation.
            If VM_CSVFeature IsNot Nothing Then
                Return VM_CSVFeature.IsMeasureableWithNormteil
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsMeasureableFromMSTParameters As Boolean
        Get
            ' Reads the field-backed `CSVFeature` directly, so a feature must be assigned.
            Return CSVFeature.IsMeasureableFromMSTParameters
        End Get
    End Property

    Public ReadOnly Property IsFeatureSupported As Boolean
        Get
            ' A feature view model answers from its feature and an operation view model answers
            ' from its `OPR`, in that order.
            If VM_CSVFeature IsNot Nothing Then
                Return VM_CSVFeature.CSVFeature.IsFeatureSupported
            ElseIf VM_Operation IsNot Nothing Then
                Return VM_Operation.OPR.IsFeatureSupported
            Else
                Stop
                Return True
            End If

        End Get

    End Property

    ''' <summary>
    ''' Ist von Relevanz, wenn das Feature als Laser-Feature gemessen werden soll!
    ''' </summary>
    Public Property IsMeasuredAsLaserFeature As Boolean Implements IViewModel_CSVFeature.IsMeasuredAsLaserFeature
        Get
            ' The value lives on the inner view model, so it is shared with every other view that
            ' uses the same `VM`.
            Return VM.IsMeasuredAsLaserFeature
        End Get

        Set(value As Boolean)
            VM.IsMeasuredAsLaserFeature = value
            OnPropertyChanged("IsMeasuredAsLaserFeature")
        End Set
    End Property

    Public Property IsSymmetrical() As Boolean Implements IViewModel_CSVFeature.IsSymmetrical
        Get
            ' Read from the local field, but every set is also pushed to `VM` so both sides agree.
            Return _IsSymmetrical
        End Get
        Set(ByVal value As Boolean)
            _IsSymmetrical = value
            VM.IsSymmetrical = value
            OnPropertyChanged()
        End Set
    End Property


    Public ReadOnly Property IsInDebugConfiguration As Boolean
        Get
            ' Fixed when the code is compiled: True only in builds that define the `DEBUG`
            ' constant.
            Dim _IsInDebugConfiguration = False
#If DEBUG Then
            _IsInDebugConfiguration = True
#End If

            Return _IsInDebugConfiguration
        End Get
    End Property


    Public Property Filter_TELRILIN_Messprinzip As String
        Get
            ' Read by `IsCalucatedFeature`, where "ZZ" or "VE" mark a feature as calculated.
            Return _Filter_TELRILIN_Messprinzip
        End Get
        Set(ByVal value As String)
            _Filter_TELRILIN_Messprinzip = value
        End Set
    End Property

    Protected Overrides Sub OnPropertyChanged(e As System.ComponentModel.PropertyChangedEventArgs)
        ' While `SuppressNotifications` is set, a change event that reaches this override is
        ' dropped, not queued, so bindings must be refreshed once suppression ends.
        If SuppressNotifications Then Return
        MyBase.OnPropertyChanged(e)
    End Sub

    Public Property FilterOff() As String
        Get
            Return _FilterOff
        End Get
        Set(ByVal value As String)
            _FilterOff = value
        End Set
    End Property

    Public Property IndexInList() As Integer
        Get
            Return _IndexInList
        End Get
        Set(ByVal value As Integer)
            ' Raises a notification on every set, even when the value is unchanged.
            _IndexInList = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property IndexInMarkedItems As Integer?
        Get
            Return _IndexInMarkedItems
        End Get
        Set(value As Integer?)
            ' Mirrors the marked-items index into the wrapped feature item.
            _IndexInMarkedItems = value
            ICSVFeatureItem.IndexInMarkedItems = value.Value
            OnPropertyChanged()

        End Set
    End Property


    Public Overrides Property ID As String
        'ID wird im ICSVFeature verwendet, um die Vectore, Einstellpunkte, etc.zu finden!!!
        Get
            ' When a feature or operation is wrapped, its ID wins and is upper-cased. Example:
            ' setting "df5" stores "df5" on the wrapped object and in `_ID`, and this getter then
            ' returns "DF5".
            If FeatureOrOperation IsNot Nothing Then
                Return FeatureOrOperation.ID.ToUpper
            End If
            Return _ID
        End Get
        Set(ByVal Value As String)
            ' Writes both the wrapped object and `_ID`, so the value still holds if the wrapped
            ' object is later removed.
            If FeatureOrOperation IsNot Nothing Then
                FeatureOrOperation.ID = Value
            End If
            _ID = Value
            OnPropertyChanged()

        End Set
    End Property

    ''' <summary>
    ''' Verweist auf die VM
    ''' </summary>
    Public Property IDInAttachPP() As String Implements IViewModel_CSVFeature.IDInAttachPP
        Get
            ' Stored on the inner view model, which must be set.
            Return VM.IDInAttachPP
        End Get
        Set(ByVal value As String)
            VM.IDInAttachPP = value
            OnPropertyChanged("IDInAttachPP")
        End Set
    End Property


    Public Property ID_InVectorBestFit() As String
        Get
            ' Holds the ID used for this item in the vector best fit.
            Return _ID_InVectorBestFit
        End Get
        Set(value As String)
            _ID_InVectorBestFit = value
            OnPropertyChanged()
        End Set
    End Property


    Public Property ICSVFeatureItem As ICSVFeature
        Get
            ' Plain storage with no change notification; the setter of `IndexInMarkedItems` writes
            ' into it.
            Return _ICSVFeatureItem
        End Get
        Set(value As ICSVFeature)
            _ICSVFeatureItem = value
        End Set
    End Property

    Public Property CSVFeature As ClsCSVFeature
        Get
            Return _CSVFeature
        End Get
        Set(value As ClsCSVFeature)
            _CSVFeature = value
        End Set
    End Property

    Public Property OPR As CSV_OPR
        Get
            Return _OPR
        End Get
        Set(value As CSV_OPR)
            _OPR = value
        End Set
    End Property

    Public Overrides ReadOnly Property FeatureOrOperation As ICSVFeature
        Get
            ' The operation takes precedence over the single feature. Nothing is returned when
            ' neither is set, and callers such as `IsNebenRPS` rely on a non-Nothing result.
            Dim _Feature As ICSVFeature = Nothing

            If _IOPR IsNot Nothing Then
                _Feature = _IOPR
            ElseIf _CSVFeature IsNot Nothing Then
                _Feature = _CSVFeature
            End If

            Return _Feature
        End Get

    End Property

    Public Property CSVFeaturePOPunkt As ClsCSVFeature
        Get
            Return _CSVFeaturePOPunkt
        End Get
        Set(value As ClsCSVFeature)
            _CSVFeaturePOPunkt = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ViewModel of the CSVFeature
    ''' </summary>
    Public Property VM As IViewModel_CSVFeature
        Get
            ' Many properties here (`CSVInputLine`, `FileInfoPP`, `IsDeletionCandidate`,
            ' `VM_SectionCutPlane`, ...) delegate to this object.
            Return _VM
        End Get
        Set(value As IViewModel_CSVFeature)
            ' Detaches this instance's change-event handler from the previous view model before it
            ' is replaced, so the old one no longer calls back into this object.
            If _VM IsNot Nothing Then
                RemoveHandler _VM.IsChangeOnICSVFeaturePresenterEvent, AddressOf OnIsChangeFeatureEvent
            End If
            _VM = value
            OnPropertyChanged()
        End Set
    End Property


    Public ReadOnly Property VM_CSV() As ViewModel_CSVFeature
        Get
            ' Resolves the inner view model to a feature view model. It is either the view model
            ' itself or, for an operation, the operation's embedded feature view model; otherwise
            ' it is Nothing.
            If TryCast(VM, ViewModel_CSVFeature) IsNot Nothing Then
                Return TryCast(VM, ViewModel_CSVFeature)
            ElseIf TryCast(VM, ViewModel_CSV_OPR) IsNot Nothing Then
                Return TryCast(VM, ViewModel_CSV_OPR).VM_CSVFeature
            Else
                Return TryCast(VM, ViewModel_CSVFeature)
            End If
        End Get
    End Property

    Public ReadOnly Property VM_CSVFeature() As ViewModel_CSVFeature
        Get
            ' Unlike `VM_CSV`, this does not look inside an operation view model and returns
            ' Nothing for one.
            Return TryCast(VM, ViewModel_CSVFeature)
        End Get
    End Property

    Public ReadOnly Property VM_Operation() As ViewModel_CSV_OPR
        Get
            Return TryCast(VM, ViewModel_CSV_OPR)
        End Get
    End Property

    Public Property VM_FeaturesAndOperationsInExecutionOrder() As ViewModel_FeaturesAndOperationsInExecutionOrder
        Get
            Return _VM_FeaturesAndOperationsInExecutionOrder
        End Get
        Set(ByVal value As ViewModel_FeaturesAndOperationsInExecutionOrder)
            ' This link is used by `VM_CSVFeatures` (when no `VM_ESF` is set), `VM_PCD` and the PO
            ' vector point list.
            _VM_FeaturesAndOperationsInExecutionOrder = value
        End Set
    End Property

    Public Property VM_CSVFeatureList() As ObservableCollection(Of ViewModel_CSVFeature)
        Get
            Return _VM_CSVFeatureList
        End Get
        Set(ByVal value As ObservableCollection(Of ViewModel_CSVFeature))
            _VM_CSVFeatureList = value
            OnPropertyChanged()
        End Set
    End Property


    Public Property FeatureLabel() As ClsFeatureLabel
        Get
            Return _FeatureLabel
        End Get
        Set(ByVal value As ClsFeatureLabel)
            _FeatureLabel = value
        End Set
    End Property

    Public Property ListCSVFeatureInAlignmentView As List(Of ViewModel_CSVFeature)
        Get
            Return _ListCSVFeatureInAlignmentView
        End Get
        Set(ByVal value As List(Of ViewModel_CSVFeature))
            _ListCSVFeatureInAlignmentView = value
        End Set
    End Property


    Public Property ReferencedFeatAndOpr As List(Of ViewModel_FeatureAndOperation)
        Get
            Return _ReferencedFeatAndOpr
        End Get
        Set(ByVal value As List(Of ViewModel_FeatureAndOperation))
            _ReferencedFeatAndOpr = value
        End Set
    End Property

    Public Property SchreibeVonView() As ClsSchreibeInsMessprogramm
        Get
            Return _SchreibeVonView
        End Get
        Set(ByVal value As ClsSchreibeInsMessprogramm)
            _SchreibeVonView = value
        End Set
    End Property


    Public Property WrappedCmd As ClsCommandWrapper
        Get
            ' The operation's command is preferred. The feature's command is used only when the
            ' operation is absent or has no command.
            If _IOPR IsNot Nothing AndAlso _IOPR.WrappedCmd IsNot Nothing Then

                Return _IOPR.WrappedCmd

            ElseIf _CSVFeature IsNot Nothing AndAlso _CSVFeature.WrappedCmd IsNot Nothing Then

                Return _CSVFeature.WrappedCmd
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As ClsCommandWrapper)
            ' Writes to both the operation and the feature when both exist, so either path in the
            ' getter sees the new command.
            If _IOPR IsNot Nothing Then
                _IOPR.WrappedCmd = value
            End If
            If _CSVFeature IsNot Nothing Then
                _CSVFeature.WrappedCmd = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ist erforderlich, wenn man ein Feature per Capture neu gemessen wird. Es kann sein, daß es schon einmal
    ''' als Feature in der PP vorhanden ist, nun aber per Geometrie abgerufen wird. 
    ''' </summary>
    Public Property POPunktWrapped() As ClsCommandWrapper
        Get
            Return _POPunktWrapped
        End Get
        Set(ByVal value As ClsCommandWrapper)
            _POPunktWrapped = value
            ' Raises `EventPOPointWasAdded` on every set, including when Nothing is assigned.
            RaiseEvent EventPOPointWasAdded(Me, New EventArgs)
            OnPropertyChanged()
        End Set
    End Property

    Public Property FeatureCommandWrapped As ClsCommandWrapper
        Get
            ' Fallback order: the explicitly set command, then the PO point command, then
            ' `WrappedCmd`. The result is Nothing only when all three are empty.
            If _FeatureCommandWrapped IsNot Nothing Then
                Return _FeatureCommandWrapped
            ElseIf POPunktWrapped IsNot Nothing Then
                Return POPunktWrapped
            ElseIf WrappedCmd IsNot Nothing Then
                Return WrappedCmd
            Else
                Return Nothing
            End If
        End Get
        Set(value As ClsCommandWrapper)
            _FeatureCommandWrapped = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property UidPOVektorPunkt As ClsUID
        Get
            Return _uidPOVektorPunkt
        End Get
        Set(Value As ClsUID)
            ' A non-Nothing value also becomes `UidPCDCmd`. Assigning Nothing clears only this
            ' field and leaves `UidPCDCmd` as it was.
            _uidPOVektorPunkt = Value
            If Value IsNot Nothing Then
                UidPCDCmd = Value

                If WrappedCmd Is Nothing Then
                    WrappedCmd = New ClsCommandWrapper(Value.FindCommandFromUid, Nothing)
                End If
            End If
        End Set
    End Property

    Public Overrides Property UidPCDCmd As ClsUID
        Get
            Return _uidPCDCmd
        End Get
        Set(Value As ClsUID)
            _uidPCDCmd = Value
            If Value IsNot Nothing Then


                ' Builds a command wrapper from the UID only when none exists yet, so an existing
                ' wrapper is kept.
                If WrappedCmd Is Nothing Then
                    WrappedCmd = New ClsCommandWrapper(Value.FindCommandFromUid, Nothing)
                End If

                ' If FPKTCMT uid is changed. might be because of a removal of commands that are modified
                ' we have to clear the Mappen item
                UpdateMappenUid(Value)
            Else
                ' A Nothing UID is passed on as a fresh empty `ClsUID`, so `UpdateMappenUid`
                ' always receives an object.
                Dim _NewEmptyUID As New ClsUID
                UpdateMappenUid(_NewEmptyUID)
            End If

            OnPropertyChanged()
        End Set

    End Property

    Public Property MappenCase As ENUM_MAPPEN
        Get
            Return _MappenCase
        End Get
        Set(Value As ENUM_MAPPEN)
            _MappenCase = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property IsMarkedForMapping As Boolean
        Get
            Return _IsMarkedForMapping
        End Get
        Set(value As Boolean)
            ' The mapped-and-marked counter changes only for fully mapped items and is not
            ' compared with the old value. Setting True twice therefore counts twice, so callers
            ' must set this only on a real change.
            _IsMarkedForMapping = value
            If IsMappedFully Then
                If value Then VM_CSVFeatures.VM_Mappen.Counter_MappedAndMarked += 1 Else VM_CSVFeatures.VM_Mappen.Counter_MappedAndMarked -= 1
            End If
            OnPropertyChanged()
        End Set
    End Property

    'Selected via Marking or by Selection of a PCDCmdHeader in a SubroutineLine
    Public Property IsSelectedForMapping As Boolean
        Get
            Return _IsSelectedForMapping
        End Get
        Set(value As Boolean)
            _IsSelectedForMapping = value
            OnPropertyChanged()
        End Set
    End Property


    Public Property IsMappedFully As Boolean
        Get
            Return _IsMappedFully
        End Get
        Set(value As Boolean)
            ' This flag gates the counter update in `IsMarkedForMapping`.
            _IsMappedFully = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property IsAlreadyUsedForMapping As Boolean
        Get
            Return _IsAlreadyUsedForMapping
        End Get
        Set(value As Boolean)
            _IsAlreadyUsedForMapping = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property IsToolkitFeature As Boolean
        Get
            Return _IsToolkitFeature
        End Get
        Set(value As Boolean)
            _IsToolkitFeature = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property IsMarkedForXYZUpdate As Boolean
        Get
            Return _IsMarkedForXYZUpdate
        End Get
        Set(ByVal value As Boolean)
            _IsMarkedForXYZUpdate = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property IPEUidMappen As ClsIPEMappenItem Implements IViewModel_CSVFeature.IPEUidMappen
        Get
            Return _IPEUidMappen
        End Get
        Set(value As ClsIPEMappenItem)
            ' Also pushed to the feature view model found through `VM_CSV`, which for an operation
            ' is its embedded feature view model.
            _IPEUidMappen = value
            If VM_CSV IsNot Nothing Then
                VM_CSV.IPEUidMappen = value
            End If
            OnPropertyChanged()
        End Set
    End Property

    Public Property VM_MappedFeature As ViewModel_FeatureToMap
        Get
            Return _VM_MappedFeature
        End Get
        Set(value As ViewModel_FeatureToMap)
            _VM_MappedFeature = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property VM_FeatureToMap As ViewModel_CSVFeature
        Get
            Return _VM_FeatureToMap
        End Get
        Set(value As ViewModel_CSVFeature)
            _VM_FeatureToMap = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property IndexSelectedMappedFeature As Integer
        Get
            Return _IndexSelectedMappedFeature
        End Get
        Set(value As Integer)
            _IndexSelectedMappedFeature = value

            ' -1 means no mapped feature is selected and shows the remove image; any other index
            ' shows the mapping image.
            If value = -1 Then
                Image = New BitmapImage(GlobalImageSourceUriClass.remove)
            Else
                Image = New BitmapImage(GlobalImageSourceUriClass.mappen)
            End If
            OnPropertyChanged()
        End Set
    End Property
    Public Property VM_SectionCutPlane() As ViewModel_CSVFeature Implements IViewModel_CSVFeature.VM_SectionCutPlane
        Get
            ' Stored on the inner view model, which must be set.
            Return VM.VM_SectionCutPlane
        End Get
        Set(ByVal value As ViewModel_CSVFeature)
            VM.VM_SectionCutPlane = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property SectionCutPlaneID() As String
        Get
            ' The ID of a linked section cut plane view model overrides the stored ID. The
            ' setter's value shows only while no such view model is linked.
            If VM_SectionCutPlane IsNot Nothing Then
                Return VM_SectionCutPlane.ID
            Else
                Return _SectionCutPlaneID
            End If
        End Get
        Set(ByVal value As String)
            _SectionCutPlaneID = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Bestimmt, ob die GUILine nach oben gerückt wird und in die Gruppe OHNE GUILine gesetzt wird
    ''' </summary>
    Public Overrides Property IsVectorPointAlreadyPresentInPP() As Boolean
        Get
            Return _IsVectorPointAlreadyPresentInPP
        End Get
        Set(value As Boolean)
            ' Runs only on a real change, which keeps `Me` from being added to
            ' `PO_VectorPointList` twice.
            If value <> IsVectorPointAlreadyPresentInPP Then
                _IsVectorPointAlreadyPresentInPP = value

                If value Then
                    VM_FeaturesAndOperationsInExecutionOrder.PO_VectorPointList.Add(Me)

                    'Wegen RAB. Wenn ein Vektorpunkt bereits geschrieben wurde, ist es immer kein Einstellpunkt!
                    IsAlreadyPresentInPP = False

                Else

                    ' Clearing the flag also clears the vector point UID and the part program file
                    ' info, and takes this item out of the shared list.
                    UidPOVektorPunkt = Nothing
                    FileInfoPP = Nothing
                    VM_FeaturesAndOperationsInExecutionOrder.PO_VectorPointList.Remove(Me)

                    If StatusEinstellpunktView IsNot Nothing Then
                        StatusEinstellpunktView.IsWrittenToPPAsPOVektorpunkt = False
                    End If

                End If
                ' The new state is copied down to the wrapped feature and operation, so the model
                ' objects match the view model.
                If _CSVFeature IsNot Nothing Then _CSVFeature.IsVectorPointAlreadyPresentInPP = value

                If _IOPR IsNot Nothing Then _IOPR.IsVectorPointAlreadyPresentInPP = value


                ' Also raises a notification for the execution-order view model and for
                ' "UpdateStatus", so filtered views and status displays re-evaluate this item.
                OnPropertyChanged("VM_FeaturesAndOperationsInExecutionOrder") 'Status wird evt. per Filter aktualisiert
                OnPropertyChanged()
                OnPropertyChanged("UpdateStatus")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Wird das Feature in PP nicht mehr benötigt, dann kann es in der PP gelöscht werden!
    ''' 
    ''' Ist nicht mehr als Pair vorhanden
    ''' z.B. siehe FixtureTop_RLV8.CSV, DF5, DF6, ...
    ''' |telrilin_dist_pt_pln;-96.000,-320.000,430.488,-810,0,0.587813,-0.80904,0; id:DF5;fr:G510_ICS_A1_band_03_MAIN_feature; lo:PLN-T203-B00-DF5;
    ''' |telrilin_dist_pt_pln;-96.000,320.000,430.488,-810,0,0.587813,-0.80904,0; id:DF6;fr:G510_ICS_A1_band_04;        lo:PLN-T203-B008-DF6;
    ''' |telrilin_dist_ln_pln;0.000,-320.000,0.000,0,1,0,-810,0,0.587796,0,-0.809042,0.000000; id:S1;fr:DF5; fr:DF6;        lo:PLN-POT-S1-T203-B00-DF5-DF6;
    ''' 
    ''' </summary>
    Public Property IsDeletionCandidate As Boolean Implements IViewModel_CSVFeature.IsDeletionCandidate
        Get
            Return VM.IsDeletionCandidate
        End Get
        Set(value As Boolean)
            ' Stored on the inner view model. The extra "UpdateStatus" notification makes status
            ' displays refresh.
            VM.IsDeletionCandidate = value
            OnPropertyChanged("UpdateStatus")
            OnPropertyChanged()
        End Set
    End Property

    Public Overrides Property FileInfoPP As FileInfo Implements IViewModel_CSVFeature.FileInfoPP
        Get
            Return VM.FileInfoPP
        End Get
        Set(value As FileInfo)


            VM.FileInfoPP = value
            If value IsNot Nothing Then
                ' The measurement program view is matched by full file name. `Option Compare Text`
                ' makes this case-insensitive, and the result is Nothing when no program matches.
                Dim _MessprogrammView = Me.VM_CSVFeatures.VM_PCD.MessprogrammeView.Where(Function(MP) MP.MessProgramFullName = value.FullName).FirstOrDefault

                'Here we create the FileInfo object including the Messprogram, T1, PO, Einsetzen into PA and Cones!
                VM_FileInfo_MeasurementRoutine = New ViewModel_FileInfo(value, VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder, _MessprogrammView)
            End If
            OnPropertyChanged()
        End Set
    End Property

    Public Property VM_FileInfo_ImportCSV As ViewModel_FileInfo
        Get
            Return _VM_FileInfo_ImportCSV
        End Get
        Set(value As ViewModel_FileInfo)
            _VM_FileInfo_ImportCSV = value
            ' Holds the file info for the imported CSV.
            OnPropertyChanged("VM_FileInfo_ImportCSV")
        End Set
    End Property

    Public Property VM_FileInfo_MeasurementRoutine As ViewModel_FileInfo
        Get
            Return _VM_FileInfo_MeasurementRoutine
        End Get
        Set(value As ViewModel_FileInfo)
            _VM_FileInfo_MeasurementRoutine = value
            OnPropertyChanged("VM_FileInfo_MeasurementRoutine")
        End Set
    End Property

    Public Overrides Property IndexInPP() As Integer?
        Get
            Return _IndexInPP
        End Get
        Set(value As Integer?)
            ' Nullable: Nothing means no index in the part program has been assigned.
            _IndexInPP = value
            OnPropertyChanged()
        End Set
    End Property




#End Region 'Properties

End Class
End Namespace
