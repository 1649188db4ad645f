' Per-element state of one feature or operation row in the CSV-to-PCD view: flags, tooltips,
' expansion and selection state, and links to the CAD and IPP presenters, each raising change
' notification for WPF bindings. Several properties keep no value of their own and pass reads and
' writes to the inner VM when it is a ViewModel_CSVFeature, to VM_Operation's feature, or to
' CSVFeature. The three-argument constructor must run first: it takes the CSVFeature and ESF view,
' creates the inner ViewModel_CSVFeature child and registers it in the ESF export collection.
' IsChangeFeature keeps the shared ChangeItems list and HasChangeItems flag of
' VM_FeaturesAndOperationsInExecutionOrder in step with this element.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.CADAccessLibrary
Imports Common.CADAccessLibrary.ViewModel
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.Presentation
Imports Common.Presentation.UIElementHelper
Imports Common.SerializableCommentClasses
Imports Common.SerializableCommentClasses.Interfaces
Imports Common.WriteToPCD
Imports Common.WriteToPCD.ClsInsertLogHelper
Imports Common.PCDWrapper
Imports Common.PCDConnect
Imports System.Windows.Media.Imaging
Imports Common.Presentation.CoordenentenSystem
Imports Common.BasisKlassen.Interfaces
Imports Common.BasisKlassen
Imports Common.Localization.CSVConverterView.ViewModel

Namespace ViewModel
    Partial Public Class ViewModel_FeatureAndOperation
        Inherits ViewModelBase_Feature
        Implements IViewModel_CSVFeature, Interface_AlignmentStatus, IMappenItem, GongSolutions.Wpf.DragDrop.IDropTarget, Common.Helper.UIBehaviours.ExpanderBehaviors.IHasIsExpanded


        Friend SuppressNotifications As Boolean = False
        ''' <summary>
        ''' Starts at Int32.MaxValue, the same "not in the list" value that _IndexInSelectedItems
        ''' uses.
        ''' </summary>
        Private _IndexInMarkedItems As Integer? = Int32.MaxValue


        ''' <summary>
        ''' Starts empty; the three-argument constructor adds the ViewModel_CSVFeature it creates
        ''' through VM_CSVFeatureList.
        ''' </summary>
        Protected _VM_CSVFeatureList As New ObjectModel.ObservableCollection(Of ViewModel_CSVFeature)
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _MappenCase As ENUM_MAPPEN = ENUM_MAPPEN.NOT_MAPPED 'Flagged, ob Item gemappt werden konnte
        Private _IPEUidMappen As New Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem  'Wird beim Mappen gefüllt
        Protected _IndexInPP As Integer? = INDEX_Int32MaxValue 'Index des Features im PP
        ''' <summary>
        ''' Markiert zu löschende Mappengruppen Items als ischangeFeature
        ''' </summary>
        ''' <remarks>Diese Items können dann als Letztes in UpdatePP geprüft weden und löschen</remarks>
        Protected _IsChangeFeature As Boolean = False

        Protected _IsNormteilMissing As Boolean = False
        Protected _IsNormteilTypNotSupported As Boolean = False

        Protected _UpdateCase As Common.ProcessINSFile.ProcessINSFile.ENUM_UPDATE_CASE = -999
        ''' <summary>
        ''' Stays IsUndefined until ChangeCase is assigned.
        ''' </summary>
        Protected _ChangeCase As ENUM_CHANGE_CASE = ENUM_CHANGE_CASE.IsUndefined

        Private _CmdsWithRefIDToUpdateList As New List(Of ClsUid)

        ''' <summary>
        ''' IsExpanded starts collapsed while IsFeatureViewExpanded starts expanded, so the two
        ''' begin in opposite states.
        ''' </summary>
        Private _IsExpanded As Boolean = False
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Expand As Boolean = False
        Private _IsFeatureViewExpanded As Boolean = True
        Private _IsCADInfoHoleVisible As Boolean = False

        Private _IndexInSelectedItems As Integer? = Int32.MaxValue 'Index des Features im ESF.CSVFeaturesPresenter.SelectedItems

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _RMeas As String = "RMeas NONE"

#Region "Event Declarations"


#End Region

#Region "Properties"

#Region "Property belongs to this element"

        ''' <summary>
        ''' Also registers or unregisters this element in the shared ChangeItems list, so that list,
        ''' HasChangeItems and this flag must only be changed through this setter.
        ''' </summary>
        Public Property IsChangeFeature As Boolean Implements IViewModel_CSVFeature.IsChangeFeature
            Set
                ' Writing the current value again does nothing: no list change and no
                ' notification.
                If _IsChangeFeature <> value Then
                    _IsChangeFeature = value
                    ' With no execution-order presenter, only the field changes and the change
                    ' list is left untouched.
                    If VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                        Select Case value
                            Case True
                                ' The IndexOf check keeps each element at most once in
                                ' ChangeItems, even if the event handler and the UI both set it
                                ' true.
                                If VM_FeaturesAndOperationsInExecutionOrder.ChangeItems.IndexOf(Me) = -1 Then
                                    VM_FeaturesAndOperationsInExecutionOrder.ChangeItems.Add(Me)
                                    VM_FeaturesAndOperationsInExecutionOrder.HasChangeItems = True
                                End If
                            Case Else
                                ' Elements not in the list are ignored on removal, so clearing a
                                ' flag that was set while the presenter was missing is harmless.
                                If VM_FeaturesAndOperationsInExecutionOrder.ChangeItems.IndexOf(Me) > -1 Then
                                    VM_FeaturesAndOperationsInExecutionOrder.ChangeItems.Remove(Me)
                                    ' HasChangeItems is reset only when the last item leaves.
                                    ' Example: two items flagged, one cleared, count 1,
                                    ' HasChangeItems stays True; clear the second, count 0, it
                                    ' becomes False.
                                    If VM_FeaturesAndOperationsInExecutionOrder.ChangeItems.Count = 0 Then
                                        VM_FeaturesAndOperationsInExecutionOrder.HasChangeItems = False
                                    End If
                                End If
                        End Select
                    End If
                    ' UpdateStatus is raised as well because it, and UpdateStatusSortOrder through
                    ' it, read this flag.
                    OnPropertyChanged("UpdateStatus")
                    OnPropertyChanged("IsChangeFeature")
                End If
            End Set
            Get
                Return _IsChangeFeature
            End Get
        End Property

        REM  Eigenschaft IsExChangeNormteil aus dem VWMPFV abgeleitet
        Public Property IsExChangeNormteil As Boolean
            Set(value As Boolean)
                ' Only acts when VM is a ViewModel_CSVFeature; otherwise the value is dropped and
                ' no notification is raised.
                Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                If VM_CSVFeature IsNot Nothing Then
                    VM_CSVFeature.IsChangeOn_Normteil = value
                    OnPropertyChanged("IsExChangeNormteil")
                End If
            End Set
            Get
                ' Returns False whenever VM is not a ViewModel_CSVFeature, so reads stay defined
                ' for elements without that inner model.
                Dim returnVal As Boolean = False
                Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                If VM_CSVFeature IsNot Nothing Then
                    returnVal = VM_CSVFeature.IsChangeOn_Normteil
                End If
                Return returnVal
            End Get
        End Property
        Public Property IsVerified As Boolean
            Set
                _IsVerified = value
                OnPropertyChanged("IsVerified")
            End Set
            Get
                Return _IsVerified
            End Get
        End Property


        ' Eigenschaft IsIncompletlyDefined aus dem VM übernommen 21.03.2017
        Public Property IsIncompletlyDefined As Boolean Implements IViewModel_CSVFeature.IsIncompletlyDefined
            Set(value As Boolean)
                ' Stores nothing locally and reads VM without a null check, so VM must already be
                ' assigned, as the three-argument constructor does.
                VM.IsIncompletlyDefined = value
                OnPropertyChanged("IsIncompletlyDefined")
                OnPropertyChanged("UpdateStatus")
            End Set
            Get
                Return VM.IsIncompletlyDefined
            End Get
        End Property


        Public Overrides Property IsFeatureCouldNotBeWritten As Boolean
            Set(value As Boolean)
                _IsFeatureCouldNotBeWritten = value
                OnPropertyChanged("IsFeatureCouldNotBeWritten")
            End Set
            Get
                Return _IsFeatureCouldNotBeWritten
            End Get
        End Property

        Public Property IsSkippedForChangeManagement As Boolean
            Set
                _IsSkippedForChangeManagement = value
                OnPropertyChanged("IsSkippedForChangeManagement")
            End Set
            Get
                Return _IsSkippedForChangeManagement
            End Get
        End Property

        Public Property IsNotChangeManagementSupported As Boolean
            Set
                _IsNotChangeManagementSupported = value
                ' Only setting True with a Localize present replaces ToolTipAufFeatureID with the
                ' localized "not supported" text; setting False leaves the tooltip as it was.
                If value AndAlso Localize IsNot Nothing Then Me.ToolTipAufFeatureID = Me.Localize.ToolTip.ChangeManager_NotSupportedFeature
                OnPropertyChanged("IsNotChangeManagementSupported")
            End Set
            Get
                Return _IsNotChangeManagementSupported
            End Get
        End Property

        Public Property IsWrittenAs As ClsWriteMode
            Set
                ' No backing field and no change notification: the value lives on CSVFeature, so
                ' CSVFeature must be set before this is read or written.
                CSVFeature.IsWrittenAs = value
            End Set

            Get
                Return CSVFeature.IsWrittenAs
            End Get
        End Property

        Public Overloads Property IsNormteilMissing As Boolean
            Set(value As Boolean)
                ' The value is kept here and also pushed to the inner feature model and to the
                ' operation's feature model, so all three views show the same missing-part state.
                _IsNormteilMissing = value
                Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                If VM_CSVFeature IsNot Nothing Then VM_CSVFeature.IsNormteilMissing = value
                If VM_Operation IsNot Nothing AndAlso
                    VM_Operation.VM_CSVFeature IsNot Nothing AndAlso
                    VM_Operation.VM_CSVFeature IsNot Nothing Then VM_Operation.VM_CSVFeature.IsNormteilMissing = value
                OnPropertyChanged("IsNormteilMissing")
                OnPropertyChanged("UpdateStatus")
            End Set
            Get
                Return _IsNormteilMissing
            End Get
        End Property


        Public Overloads Property IsNormteilTypNotSupported As Boolean
            Set(value As Boolean)
                ' Mirrors the value into the inner ViewModel_CSVFeature only, not into
                ' VM_Operation as IsNormteilMissing does.
                _IsNormteilTypNotSupported = value
                Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                If VM_CSVFeature IsNot Nothing Then VM_CSVFeature.IsNormteilTypNotSupported = value
                OnPropertyChanged("IsNormteilTypNotSupported")
                OnPropertyChanged("UpdateStatus")
            End Set
            Get
                Return _IsNormteilTypNotSupported
            End Get
        End Property
        Public Property IsPCDAutoFeatureByUser As Boolean
            Set
                _IsPCDAutoFeatureByUser = value
                OnPropertyChanged("IsPCDAutoFeatureByUser")
            End Set
            Get
                Return _IsPCDAutoFeatureByUser
            End Get
        End Property
        Public Property IsCmdIsDCCFeature As Boolean
            Set
                _IsCmdIsDCCFeature = value
                OnPropertyChanged("IsCmdIsDCCFeature")
            End Set
            Get
                Return _IsCmdIsDCCFeature
            End Get
        End Property
        Public Property IsMarkedForCADMatch As Boolean
            Set
                _IsMarkedForCADMatch = value
                OnPropertyChanged("IsMarkedForCADMatch")
            End Set
            Get
                Return _IsMarkedForCADMatch
            End Get
        End Property
        Public Property IsESFUpdateFromCADPossible As Boolean
            Set
                _IsESFUpdateFromCADPossible = value
                OnPropertyChanged("IsESFUpdateFromCADPossible")
            End Set
            Get
                Return _IsESFUpdateFromCADPossible
            End Get
        End Property
        ''' <summary>
        ''' Das Feature ist vom Aufbau der PPCommands her für einen DMS-Update geeignet
        ''' </summary>
        Public Property IsReadyForESFMatchCADUpdate As Boolean
            Set(value As Boolean)
                _IsReadyForESFMatchCADUdate = value
                OnPropertyChanged("IsReadyForESFMatchCADUpdate")
            End Set
            Get
                Return _IsReadyForESFMatchCADUdate
            End Get
        End Property

        Public Property CADAccessView As CadAccessViewModel
            Set
                _CADAccessView = value
                OnPropertyChanged("CADAccessView")
            End Set
            Get
                Return _CADAccessView
            End Get
        End Property

        Public Property CADAccessPlungedHolesView As CadAccessPlungedHoleViewModel
            Set
                _CADAccessPlungedHolesView = value
                OnPropertyChanged("CADAccessPlungedHolesView")
            End Set
            Get
                Return _CADAccessPlungedHolesView
            End Get
        End Property

        ''' <summary>
        ''' Weist die 4 Argumente für den Kreis von zu messenden Bohrungen in Relation zum Mapped DMS-Feature der VM_BitOnLayer zu
        ''' </summary>
        Public Property VM_BitOnLayer As ViewModel_BitOnLayer
            Set(value As ViewModel_BitOnLayer)
                ' Assigns the value only; no argument of the circle is computed here.
                _VM_BitOnLayer = value
                OnPropertyChanged("VM_BitOnLayer")
            End Set
            Get
                Return _VM_BitOnLayer
            End Get
        End Property

        ''' <summary>
        ''' Reagiert auf Extern geänderte change Eigenschaft und updated auch die Changeliste
        ''' </summary>
        Private Sub OnIsChangeFeatureEvent(sender As Object, e As IsChangeCSVFeaturePresenterEventArgs)
            ' Expects e.Feature to be set whenever e is; a Nothing feature would throw on the next
            ' line.
            If e IsNot Nothing Then

                ' Goes through the property setter rather than the field, so ChangeItems and
                ' HasChangeItems follow the external change.
                Me.IsChangeFeature = e.Feature.IsChangeFeature
                Trace.WriteLine($"Event {NameOf(OnIsChangeFeatureEvent)} fired by {e.Feature.IDInAttachPP} ({e.Feature.GetType().Name})  IsChangeFeature = {Me.IsChangeFeature}")
            End If
        End Sub

        ''' <summary>
        ''' Gibt an, wie ein Feature auf Basis von DMS upgedated wurde
        ''' </summary>
        Public Overloads Property UpdateCase As Common.ProcessINSFile.ProcessINSFile.ENUM_UPDATE_CASE
            Set(value As Common.ProcessINSFile.ProcessINSFile.ENUM_UPDATE_CASE)
                ' The tooltip text is the enum member name from ToString, set only when Localize
                ' is present; otherwise the old tooltip stays.
                _UpdateCase = value
                If Me.Localize IsNot Nothing Then
                    Me.ToolTipAufCMType = value.ToString
                End If
                OnPropertyChanged("UpdateCase")
            End Set
            Get
                Return _UpdateCase
            End Get
        End Property

        ''' <summary>
        ''' Der für das Merkmal hinterlegter ChangeCase
        ''' </summary>
        Public Property ChangeCase As ENUM_CHANGE_CASE
            Set(value As ENUM_CHANGE_CASE)
                _ChangeCase = value
                OnPropertyChanged("ChangeCase")
            End Set
            Get
                Return _ChangeCase
            End Get
        End Property

        ''' <summary>
        ''' Wert für die Sortierung bei Update-Möglichkeiten
        ''' </summary>
        Public ReadOnly Property UpdateStatusSortOrder As Integer
            Get
                ' Ascending sort puts GREEN first (0), then BLUE (1), WHITE (2), ORANGE (3); RED
                ' and any other status all get 99 and tie at the end.
                Select Case Me.UpdateStatus
                    Case ENUM_UPDATECOLOR.GREEN
                        Return 0
                    Case ENUM_UPDATECOLOR.BLUE
                        Return 1
                    Case ENUM_UPDATECOLOR.WHITE
                        Return 2
                    Case ENUM_UPDATECOLOR.ORANGE
                        Return 3
                    Case ENUM_UPDATECOLOR.RED
                        Return 99
                    ' Any status not listed above sorts together with RED.
                    Case Else
                        Return 99
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Meldungstext als ToolTip bei Updates
        ''' </summary>
        Public Property ToolTipAufFeatureID As String
            Set
                _ToolTipAufFeatureID = value
                OnPropertyChanged("ToolTipAufFeatureID")
            End Set
            Get
                Return _ToolTipAufFeatureID
            End Get
        End Property

        ''' <summary>
        ''' Change Management Info als ToolTip
        ''' </summary>
        Public Property ToolTipAufCMType As String
            Set(value As String)
                _ToolTipAufCMType = value
                OnPropertyChanged("ToolTipAufCMType")
            End Set
            Get
                Return _ToolTipAufCMType
            End Get
        End Property
        ''' <summary>
        ''' PCD-Meldung als ToolTip MCL-Auswertung
        ''' </summary>
        Public Property ToolTipPCDAutoFeature As String
            Set(value As String)
                _ToolTipPCDAutoFeature = value
                OnPropertyChanged("ToolTipPCDAutoFeature")
            End Set
            Get
                Return _ToolTipPCDAutoFeature
            End Get
        End Property
        ''' <summary>
        ''' Name des Features im PCD
        ''' </summary>
        Public Property NamePCDFeature As String
            Set(value As String)
                _NamePCDFeature = value
                OnPropertyChanged("NamePCDFeature")
            End Set
            Get
                Return _NamePCDFeature
            End Get
        End Property
        ''' <summary>
        ''' Liste von UIDs  von PCDCmds  mit Uid Referneznummer, deren Ref UID aktualisiert werden soll, wenn das Feature gesetzt wird
        ''' </summary>
        Public Property CmdsWithRefIDToUpdateList As List(Of ClsUid)
            Set
                _CmdsWithRefIDToUpdateList = value
            End Set
            Get
                Return _CmdsWithRefIDToUpdateList
            End Get
        End Property


        ''' <summary>
        ''' Referenz auf die ViewModelKlasse im IppSeriellNummer
        ''' </summary>
        Public Property IppDmsFeatureView As ClsIppDMSFeaturePresenter
            Set
                _IppDmsFeatureView = value
                OnPropertyChanged("IppDmsFeatureView")
            End Set
            Get
                Return _IppDmsFeatureView
            End Get
        End Property

        Public Property IppDMSQCGroupView As ClsIppDMSQCGroupPresenter
            Set
                _IppDMSQCGroupView = value
                OnPropertyChanged("IppDMSQCGroupView")
            End Set
            Get
                Return _IppDMSQCGroupView
            End Get
        End Property

        Public Property IppDmsGroupFeatureView As ClsIppDMSGroupFeaturePresenter
            Set
                _IppDmsGroupFeatureView = value
                OnPropertyChanged("IppDmsGroupFeatureView")
            End Set
            Get
                Return _IppDmsGroupFeatureView
            End Get
        End Property

        Public Property IsExpanded As Boolean Implements Common.Helper.UIBehaviours.ExpanderBehaviors.IHasIsExpanded.IsExpanded
            Set(value As Boolean)
                If value <> _IsExpanded Then
                    _IsExpanded = value
                    OnPropertyChanged("IsExpanded")
                End If
            End Set
            Get
                Return _IsExpanded
            End Get
        End Property
        Public Property Expand As Boolean
            Set(value As Boolean)

                _Expand = value
                OnPropertyChanged("Expand")
            End Set
            Get
                Return _Expand
            End Get
        End Property


        Public Property IsFeatureViewExpanded As Boolean
            Set(value As Boolean)
                _IsFeatureViewExpanded = value
                OnPropertyChanged("IsFeatureViewExpanded")
            End Set
            Get
                Return _IsFeatureViewExpanded
            End Get
        End Property

        Public Property IsCADInfoHoleVisible As Boolean
            Set(value As Boolean)
                _IsCADInfoHoleVisible = value
                ' The hit-pattern hole display is updated only when CSVFeature, Hitpattern and
                ' VWLochMessung all exist; otherwise only the local flag changes.
                If CSVFeature IsNot Nothing AndAlso
                   CSVFeature.Hitpattern IsNot Nothing AndAlso
                   CSVFeature.Hitpattern.VWLochMessung IsNot Nothing Then

                    CSVFeature.Hitpattern.VWLochMessung.IsAnzeigenImUI = value
                End If
                OnPropertyChanged("IsCADInfoHoleVisible")
                ' CADInfoHoleVisibility is derived from this flag, so its notification is raised
                ' here too to refresh bindings.
                OnPropertyChanged("CADInfoHoleVisibility")
            End Set
            Get
                Return _IsCADInfoHoleVisible
            End Get
        End Property


        Public ReadOnly Property CADInfoHoleVisibility As Visibility
            Get
                ' Visible only when DebugSettingsPresenter exists, its ShowDebugControls is on and
                ' the hole flag is set; any other combination collapses. A later change of
                ' ShowDebugControls does not raise a notification from this class.
                If DebugSettingsPresenter IsNot Nothing Then
                    If DebugSettingsPresenter.ShowDebugControls AndAlso _IsCADInfoHoleVisible Then
                        Return Visibility.Visible
                    Else
                        Return Visibility.Collapsed
                    End If
                Else
                    Return Visibility.Collapsed
                End If
            End Get

        End Property
        Public Overrides Property IsSelected As Boolean
            Set(value As Boolean)
                ' EventIsSelectedHasChanged fires on every assignment, even of an unchanged value,
                ' and before the PropertyChanged notification.
                _IsSelected = value
                RaiseEvent EventIsSelectedHasChanged(Me, New EventArgs)
                OnPropertyChanged("IsSelected")
            End Set
            Get
                Return _IsSelected
            End Get
        End Property
        ''' <summary>
        ''' Wird vom Feature des VWMP_ESF zu gewiesen, wg. Synchronisation zwischen View ESF Features und View VWMP_ESF
        ''' </summary>
        Public Property IsVWMPFeatureInSettingsTab As Boolean
            Set(value As Boolean)
                ' On a real change IsSelected is also announced so views bound to selection
                ' re-evaluate; the property's own notification is raised every time.
                If value <> _IsVWMPFeatureInSettingsTab Then
                    _IsVWMPFeatureInSettingsTab = value
                    OnPropertyChanged("IsSelected")
                End If
                OnPropertyChanged("IsVWMPFeatureInSettingsTab")
            End Set
            Get
                Return _IsVWMPFeatureInSettingsTab
            End Get
        End Property

        ''' <summary>
        ''' Der Index der gewählten Features in CSVFeaturesPresenter.SelectedItems
        ''' </summary>
        ''' <value>Maximalwert bei nicht gewählten Einträgen</value>
        Public Property IndexInSelectedItems As Integer?
            Set(value As Integer?)
                _IndexInSelectedItems = value
                OnPropertyChanged("IndexInSelectedItems")
            End Set
            Get
                Return _IndexInSelectedItems
            End Get
        End Property

        Public Property ImageSource As BitmapSource
            Set(value As BitmapSource)
                ' The same bitmap is handed to the base class Image so both properties show one
                ' picture.
                _ImageSource = value
                MyBase.Image = value
                OnPropertyChanged("ImageSource")
            End Set
            Get
                Return _ImageSource
            End Get
        End Property


        Public Property Localize As LocalizeCSV
            Set(value As LocalizeCSV)
                _Localize = value
                OnPropertyChanged("Localize")
            End Set
            Get
                Return _Localize
            End Get
        End Property



#End Region
#Region "Property belongs to VM_CSVFeature"

        Public Property VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature
            Set
                ' The value goes to the inner ViewModel_CSVFeature when there is one and is always
                ' kept here; no change notification is raised.
                Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                If VM_CSVFeature IsNot Nothing Then VM_CSVFeature.VWFeature = value

                _VWFeature = value
            End Set
            Get
                Return _VWFeature
            End Get
        End Property

        Public ReadOnly Property T1 As String
            Get
                ' Falls back to an empty string when neither source has a third text item.
                Dim OPRVal As String = ""
                ' Uses the third TXT entry (index 2), so the list needs at least three items.
                ' Example: with 2 items this feature is skipped and _IOPR's CSVFeature is tried;
                ' with 3 items the entry at index 2 is returned.
                If _CSVFeature IsNot Nothing AndAlso
                   _CSVFeature.TXT.Items.Count > 2 Then
                    OPRVal = _CSVFeature.TXT.Items(2)
                Else
                    ' The operation's feature is consulted only when this element's own CSVFeature
                    ' is missing or too short.
                    If _IOPR IsNot Nothing AndAlso _IOPR.CSVFeature IsNot Nothing AndAlso _IOPR.CSVFeature.TXT.Items.Count > 2 Then
                        OPRVal = _IOPR.CSVFeature.TXT.Items(2)
                    End If
                End If

                Return OPRVal
            End Get
        End Property

        Public Property RMeas As String
            Set(value As String)
                _RMeas = value
                OnPropertyChanged("RMeas")
            End Set
            Get
                Return _RMeas
            End Get
        End Property
#End Region
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Leaves CSVFeature, VM_ESF, Localize and VM unset, so members that read them need the
        ''' three-argument constructor or later assignment.
        ''' </summary>
        Public Sub New()
            MyBase.New(Nothing, True)
        End Sub


        ''' <summary>
        ''' Konstruktor eines ViewModelObjektes ViewModel_FeatureAndOperation
        ''' </summary>
        Public Sub New(ByRef _CSVFeature As ClsCSVFeature, ByRef _ESFsView As ViewModel_ESF, IndexInList As Integer)
            ' The later steps depend on their order: CSVFeature first, because the
            ' ICSVFeatureItem, write/flip flags and bitmap URI are read from it.
            MyBase.New(Nothing, True)
            Dim conMethodName As String = String.Format("{0} - {1}", ConstClassName, "Sub New(1)")
            Try
                ' The ByRef arguments are only read, never reassigned, so the caller's variables
                ' are not changed.
                Me.CSVFeature = _CSVFeature
                Me.ICSVFeatureItem = Me.CSVFeature
                _IndexInList = IndexInList
                _IsMarkedForWriteIt = Me.CSVFeature.IsMarkedForWriteIt
                _IsMarkedForFlipVector = Me.CSVFeature.IsMarkedForFlipVector

                ' VM_ESF must be set before CSVFeaturesPresenter and Localize are taken from it; a
                ' Nothing ESF view throws here and is reported by the catch.
                Me.VM_ESF = _ESFsView
                Me.CSVFeaturesPresenter = VM_ESF.CSVFeaturesPresenter

                Me.ImageSource = New BitmapImage(Me.CSVFeature.PCDFeatureBitmapSourceUri)

                ' Localize must be assigned before _SectionCutPlaneID, which reads its header
                ' text.
                Me.Localize = _ESFsView.Localize
                _SectionCutPlaneID = Me.Localize.Header.Grouping_SectionCutPlaneNone
                ' The inner feature model gets this element and the ESF view, and is then linked
                ' back through VM_FeatOrOPR so both sides can reach each other.
                _VM = New ViewModel_CSVFeature(Me.CSVFeature, Me, VM_ESF)
                Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM, ViewModel_CSVFeature)
                If VM_CSVFeature IsNot Nothing Then
                    VM_CSVFeature.VM_FeatOrOPR = Me
                    ' Registering in the ESF collection makes this feature part of the CSV export
                    ' as well as this element's own list.
                    Me.VM_CSVFeatureList.Add(VM_CSVFeature)
                    VM_ESF.VM_CSVFeatureCollectionForCSVExport.Add(VM_CSVFeature)
                End If

                ' The inner model becomes this element's child, so it appears beneath it in the
                ' tree.
                Me._children.Add(Me.VM)


            Catch ex As Exception
                ' Any exception is shown to the user as a warning and then rethrown, so no
                ' partly built object reaches the caller.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, conMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                Throw
            End Try
        End Sub
#End Region



        ''' <summary>
        ''' Kapselt alle Eigenschaften aus Sicht der Automatisierungslaufzeit des PCD
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_FeaturesToMap As New ViewModel_FeaturesToMap

    End Class
End Namespace
