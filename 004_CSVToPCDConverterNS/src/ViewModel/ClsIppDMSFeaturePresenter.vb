' Presents one feature of an IppDMS plan for display and editing. It links that feature to its CSV
' feature, to the ViewModel_FeatureAndOperation that owns it and, when one is assigned, to a
' PCDLRN command. The main constructor takes its shared objects from that parent and registers
' itself and the parent in two dictionaries keyed by SystemID. It then creates one sub-presenter
' for each IPE part that is set, and collects the plan's groups and QC singles that refer to this
' SystemID into collection views. Three lighter constructors build instances from a geometric
' element, a group or a stored mapping item. The compare, update, change-status and reset methods
' pass each call to whichever sub-presenters exist, and the UID properties keep IPEMappenPCD in
' step with the assigned command.
Option Compare Text

Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Data
Imports AvalonDock.Controls
Imports Common.BasisKlassen.Messages
Imports Common.CommonEnumerations
Imports Common.Math
Imports Common.PCDInfo.PCDInfo
Imports Common.PCDWrapper
Imports Common.Presentation
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVConverter.Common.TransferPMF
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
Imports IppDMSServiceLibraryNS
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports Microsoft.VisualBasic.ApplicationServices
Imports PCDLRN


Namespace ViewModel

    Partial Public Class ClsIppDMSFeaturePresenter
        Inherits ClsIppBasePresenter
        Implements Common.SerializableCommentClasses.Interfaces.IMappenItem

        ''' <summary>
        ''' Used as the first part of every error-message title in this class, and returned by
        ''' ToString, so every instance prints the same text.
        ''' </summary>
        Private Const ConstClassName As String = "ClsIppDMSFeaturePresenter"


        ''' <summary>
        ''' The parent feature-and-operation view model. The main constructor reads most of its
        ''' shared objects from it, and IsAlreadyPresentInPP, UidPCDCmd, WrappedCmd and IPEUidMappen
        ''' are written back to it. The lighter constructors leave it Nothing, so every member that
        ''' uses it checks for Nothing first.
        ''' </summary>
        Private _FeatureAndOperationPresenter As ViewModel_FeatureAndOperation
        Public Property FeatureAndOperationPresenter() As ViewModel_FeatureAndOperation
            Get
                Return _FeatureAndOperationPresenter
            End Get
            Set(ByVal value As ViewModel_FeatureAndOperation)
                _FeatureAndOperationPresenter = value
            End Set
        End Property

        ''' <summary>
        ''' Declared ReadOnly, so it can only be assigned inside a constructor. Only the main
        ''' constructor assigns it, taking it from the parent's
        ''' VM_FeaturesAndOperationsInExecutionOrder; the other constructors leave it Nothing.
        ''' </summary>
        Private ReadOnly FeatureAndOperationsPresenter As ViewModel_FeaturesAndOperationsInExecutionOrder
        ''' <summary>
        ''' The CSV features view model, taken from the parent's VM_CSVFeatures. It is read straight
        ''' away to reach the import object.
        ''' </summary>
        Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
        Public ReadOnly Property CSVFeaturesPresenter() As ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
        End Property


        ''' <summary>
        ''' The import object, reached through CSVFeaturesPresenter.ImportIppDms. It supplies the
        ''' product structure presenter.
        ''' </summary>
        Private _ImportIppDms As ClsImportIppDms
        Public ReadOnly Property ImportIppDms() As ClsImportIppDms
            Get
                Return _ImportIppDms
            End Get
        End Property

        ''' <summary>
        ''' A view over the parent presenters of the features listed in
        ''' DependentIppFeatureInExecOrderDictionary. It stays Nothing when the feature has no such
        ''' dictionary.
        ''' </summary>
        Private _LCVReferencedFeatureAndOperationPresenter As ListCollectionView
        Public ReadOnly Property LCVReferencedFeatureAndOperationPresenter() As ListCollectionView
            Get
                Return _LCVReferencedFeatureAndOperationPresenter
            End Get
        End Property

        ''' <summary>
        ''' The setter raises PropertyChanged so that bound views pick up a replaced product
        ''' structure.
        ''' </summary>
        Private _IppDMSProductStructure As ClsIppDMSProductStructurePresenter
        Public Property IppDMSProductStructure() As ClsIppDMSProductStructurePresenter
            Get
                Return _IppDMSProductStructure
            End Get
            Set(ByVal value As ClsIppDMSProductStructurePresenter)
                _IppDMSProductStructure = value
                OnPropertyChanged("IppDMSProductStructure")
            End Set
        End Property

        ''' <summary>
        ''' Leaves every field at its default: IppDMSFeature, IPEMappenPCD and the parent are all
        ''' Nothing. Members that read them need those values to be set first.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Main constructor. The order matters: the parent comes first because the next lines read
        ''' its view models, and SystemID has to be known before the dictionary registrations and
        ''' the group and QC-single scans that match on it.
        ''' </summary>
        Public Sub New(ByRef _CSVFeature As ClsCSVFeature, _FeatureAndOperationPresenter As ViewModel_FeatureAndOperation)
            ' Used only as the title of the warning shown when the feature type is not supported,
            ' and of the message sent when construction fails.
            Dim MeThode As String = String.Format("{0} - Sub New()", ConstClassName)

            ' Any exception stops the rest of construction and is sent as a SentMessagboxMessage,
            ' so a failed instance can be left partly set up, for example with no sub-presenters
            ' or collection views.
            Try

                Me.FeatureAndOperationPresenter = _FeatureAndOperationPresenter
                Me.FeatureAndOperationsPresenter = Me.FeatureAndOperationPresenter.VM_FeaturesAndOperationsInExecutionOrder
                Me._CSVFeaturesPresenter = Me.FeatureAndOperationPresenter.VM_CSVFeatures
                Me._ImportIppDms = Me.CSVFeaturesPresenter.ImportIppDms
                Me.IppDMSProductStructure = Me.ImportIppDms.IppDMSProductStructure
                ' Localization is taken from the parent, not created here, so every presenter
                ' under the same parent uses the same instance.
                Me._Localize = Me.FeatureAndOperationPresenter.Localize

                Me.CSVFeature = _CSVFeature
                Me.IppDMSFeature = _CSVFeature.IppDmsFeature
                Me.IppDMSPlan = _CSVFeature.IppDmsPlan
                If String.IsNullOrEmpty(Me.CSVFeature.ID) Then
                    Stop
                End If
                ' The feature's uuid becomes SystemID. It is the key in both parent dictionaries
                ' and the value that groups and QC singles are matched against further down.
                Me.SystemID = _CSVFeature.IppDmsFeature.SystemID.uuid
                Me.IPEType = Me.IppDMSFeature.Type
                ' The first feature constructed under a given parent collection creates the
                ' dictionary; every later feature adds to that same instance.
                If Me.FeatureAndOperationsPresenter.DictionaryWhereKeyIsIppDMSSystemID Is Nothing Then
                    Me.FeatureAndOperationsPresenter.DictionaryWhereKeyIsIppDMSSystemID = New Dictionary(Of String, ViewModel_FeatureAndOperation)
                End If
                ' Dictionary.Add throws on a duplicate SystemID. The exception goes to the Catch
                ' block, so a second feature with the same uuid skips all of the setup that
                ' follows this line.
                Me.FeatureAndOperationsPresenter.DictionaryWhereKeyIsIppDMSSystemID.Add(Me.SystemID, Me.FeatureAndOperationPresenter)
                Dim IsIPEHighestPoint As Boolean = Me.IppDMSFeature.IsIPEHighestPoint

                ' Name and NamePCDFeature are set only when the feature has a name. Otherwise both
                ' stay Nothing, and the mapping item created next receives Nothing as its name.
                If Me.IppDMSFeature.name IsNot Nothing Then
                    Me.Name = Me.IppDMSFeature.name
                    Me.NamePCDFeature = Me.CSVFeature.CSVFeatureName
                End If

                ' The mapping item pairs SystemID with Name and is also handed to the parent's
                ' IPEUidMappen. From then on the UID properties of this class read from and write
                ' into it.
                Me.IPEMappenPCD = New Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem(Me.SystemID, Me.Name)
                Me.FeatureAndOperationPresenter.IPEUidMappen = Me.IPEMappenPCD


                ' This registration differs from the Add above: ContainsKey together with TryAdd
                ' keeps the first presenter stored for a SystemID and does not throw on a
                ' duplicate.
                If Me.FeatureAndOperationsPresenter IsNot Nothing Then
                    If Me.FeatureAndOperationsPresenter.IppDMSFeatureViewDictionary Is Nothing Then
                        Me.FeatureAndOperationsPresenter.IppDMSFeatureViewDictionary = New ConcurrentDictionary(Of String, ClsIppDMSFeaturePresenter)
                    End If
                    If Not Me.FeatureAndOperationsPresenter.IppDMSFeatureViewDictionary.ContainsKey(Me.SystemID) Then
                        Me.FeatureAndOperationsPresenter.IppDMSFeatureViewDictionary.TryAdd(Me.SystemID, Me)

                    End If
                End If

                ' Each IPE part that is not Nothing gets its own sub-presenter, built with Me so
                ' that it can read this presenter's feature and plan. When several parts are set,
                ' for example both IPEGeometric and IPEHole, each of them gets a view, and the
                ' fan-out methods below call all of them.
                If Me.IppDMSFeature.IPESingle IsNot Nothing Then
                    Me.IPESingleView = New ClsIPESinglePresenter(Me)
                End If
                If Me.IppDMSFeature.IPEGeometric IsNot Nothing Then
                    Me.IPEGeometricView = New ClsIPEGeometricPresenter(Me)
                End If

                If Me.IppDMSFeature.IPEHole IsNot Nothing Then
                    Me.IPEHoleView = New ClsIPEHolePresenter(Me)
                End If
                If Me.IppDMSFeature.IPEPoint IsNot Nothing Then
                    Me.IPEPointView = New ClsIPEPointPresenter(Me)
                End If

                If Me.IppDMSFeature.IPERectangularHole IsNot Nothing Then
                    Me.IPERectangularHoleView = New ClsIPERectangularHolePresenter(Me)
                End If
                If Me.IppDMSFeature.IPERoundHole IsNot Nothing Then
                    Me.IPERoundHoleView = New ClsIPERoundHolePresenter(Me)
                End If
                If Me.IppDMSFeature.IPEOblongHole IsNot Nothing Then
                    Me.IPEOblongHoleView = New ClsIPEOblongHolePresenter(Me)
                End If

                If Me.IppDMSFeature.IPECutPoint IsNot Nothing Then
                    Me.IPECutPointView = New ClsIPECutPointPresenter(Me)
                End If
                If Me.IppDMSFeature.IPECurvePoint IsNot Nothing Then
                    Me.IPECurvePointView = New ClsIPECurvePointPresenter(Me)
                End If

                If Me.IppDMSFeature.IPEPlane IsNot Nothing Then
                    Me.IPEPlaneView = New ClsIPEPlanePresenter(Me)
                End If

                If Me.IppDMSFeature.IPELine IsNot Nothing Then
                    Me.IPELinePresenter = New ClsIPELinePresenter(Me)
                End If

                If Me.IppDMSFeature.IPEDistance IsNot Nothing Then
                    Me.IPEDistanceView = New ClsIPEDistancePresenter(Me)
                End If

                If Me.IppDMSFeature.IPESurfacePoint IsNot Nothing Then
                    Me.IPESurfacePointPresenter = New ClsIPESurfacePointPresenter(Me)
                End If

                If Me.IppDMSFeature.IPESymmetricPoint IsNot Nothing Then
                    Me.IPESymmetricPointPointPresenter = New ClsIPESymmetricPointPresenter(Me)
                End If

                If Me.IppDMSFeature.IPEAngle IsNot Nothing Then
                    Me.IPEAnglePresenter = New ClsIPEAnglePresenter(Me)
                End If

                ' Chooses the base-type list from the runtime type name. Option Compare Text makes
                ' these Case matches case-insensitive. IPE_Geometric deliberately leaves BaseTypes
                ' untouched. An unknown name shows a warning, but construction carries on.
                Select Case Me.IPEType.Name
                    Case "IPE_Geometric"
                    Case "IPE_Hole"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPEHoleBaseTypes
                    Case "IPE_Point"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPEPointBaseTypes
                    Case "IPE_RectangularHole"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPERectangularHoleBaseTypes
                    Case "IPE_RoundHole"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPERoundHoleBaseTypes
                    Case "IPE_OblongHole"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPEOblongHoleBaseTypes
                    Case "IPE_CutPoint"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPECutPointBaseTypes
                    Case "IPE_CurvePoint"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPECurvePointBaseTypes
                    Case "IPE_Plane"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPEPlaneBaseTypes
                    Case "IPE_Line"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPELineBaseTypes
                    Case "IPE_Distance"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPEDistanceBaseTypes
                    Case "IPE_SurfacePoint"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPESurfacePointBaseTypes
                    Case "IPE_SymmetricPoint"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPESymmetricPointBaseTypes
                    Case "IPE_Angle"
                        Me.BaseTypes = ClsIPEBaseTypePresenter.IPEAngleBaseTypes
                    Case Else
                        Dim Message As String = $"Unsupportes Featuretype = {Me.IPEType.Name}"
                        Common.WpfCustomControlLib.CustomMessageBox.Show(Message, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)

                End Select

                ' Each key of DependentIppFeatureInExecOrderDictionary is looked up as a SystemID.
                ' A key that is not yet in DictionaryWhereKeyIsIppDMSSystemID is skipped without
                ' notice. Because this constructor is what adds entries, a dependency whose
                ' presenter is built after this one is absent from the list unless something else
                ' has registered it.
                If Me.IppDMSFeature.DependentIppFeatureInExecOrderDictionary IsNot Nothing Then
                    Dim FandOpList As New ObservableCollection(Of ViewModel_FeatureAndOperation)

                    For Each FeatureAndOpList As String In Me.IppDMSFeature.DependentIppFeatureInExecOrderDictionary.Keys
                        Dim FandOp As ViewModel_FeatureAndOperation = Nothing
                        If Me.FeatureAndOperationsPresenter.DictionaryWhereKeyIsIppDMSSystemID.TryGetValue(FeatureAndOpList, FandOp) Then
                            FandOpList.Add(FandOp)
                        End If
                    Next
                    Me._LCVReferencedFeatureAndOperationPresenter = New ListCollectionView(FandOpList)
                End If

                ' Keeps the parent's CSV feature view model so that change state can be reached
                ' through this presenter.
                Me.VM_IsChangeFeature = _FeatureAndOperationPresenter.VM_CSVFeature

                ' Walks every group in the plan and keeps the groups whose ID4ReferencingDict
                ' contains this SystemID. The IPEGroup property is overwritten on each non-null
                ' entry, so afterwards it holds the last group scanned, whether or not that group
                ' matched.
                For Each IPEGroupEntry As KeyValuePair(Of String, IppDMSServiceLibraryNS.IppDMSwh.IPEGroup) In Me.IppDMSPlan.IPEGroupDict
                    If IPEGroupEntry.Value IsNot Nothing Then

                        Me.IPEGroup = IPEGroupEntry.Value
                        If Me.IPEGroup.ID4ReferencingDict.ContainsKey(Me.SystemID) Then
                            Me.IPEGroupList.Add(Me.IPEGroup)
                        End If
                    End If
                Next

                ' Collects the QC singles that belong to this feature. Only the first IPE_ref of
                ' each QC single is compared, so one that names this feature only in a later
                ' reference is not collected. String.Equals compares ordinally and is
                ' case-sensitive; Option Compare Text does not affect it.
                For Each QCSingleEntry As KeyValuePair(Of String, IppDMSServiceLibraryNS.IppDmsNS.QC_Single) In Me.IppDMSPlan.QCSingleDict
                    If QCSingleEntry.Value IsNot Nothing Then
                        Dim QCSingle As IppDMSServiceLibraryNS.IppDmsNS.QC_Single = QCSingleEntry.Value
                        If String.Equals(QCSingle.IPE_ref.First.uuid, Me.SystemID) Then
                            ' Each match is wrapped together with the plan in the
                            ' IppDMSwh.QCSingle type, which the QC singles presenter and the
                            ' change-status checks work with.
                            Dim QCSingleNew As New IppDMSServiceLibraryNS.IppDMSwh.QCSingle(QCSingle, Me.IppDMSPlan)
                            Me.QCSingles.Add(QCSingleNew)
                        End If
                    End If
                Next
                ' The collection is attached to the feature, and its presenter is created, only
                ' when at least one QC single matched. Otherwise QCSinglesView stays Nothing, and
                ' every later method skips its QC step.
                If Me.QCSingles.Count > 0 Then
                    Me.IppDMSFeature.QCSingles = Me.QCSingles
                    Me._QCSinglesView = New ClsIppQCSinglesPresenter(Me.QCSingles, Me)
                End If

                ' Copies IPEGroupList into a new ObservableCollection. The view built on it shows
                ' that snapshot, so groups added to IPEGroupList afterwards do not appear in it.
                Dim IPEGroupListBoxItems As ObservableCollection(Of IppDMSServiceLibraryNS.IppDmsNS.IPE_Group)
                IPEGroupListBoxItems = New ObservableCollection(Of IppDMSServiceLibraryNS.IppDmsNS.IPE_Group)(Me.IPEGroupList)

                ' For an ObservableCollection, WPF's default view is a ListCollectionView. TryCast
                ' yields Nothing for any other kind of view, and the sort and group setup below
                ' needs a ListCollectionView.
                Me._IPEGroupsView = TryCast(CollectionViewSource.GetDefaultView(IPEGroupListBoxItems), ListCollectionView)

                If Me.IPEGroupsView Is Nothing Then Stop

                ' Sorting and grouping on the same GroupType property shows each group type as one
                ' block, with the blocks in ascending order. The string has to match a public
                ' property name on the items, or WPF cannot read it.
                Me.IPEGroupsView.SortDescriptions.Clear()
                Me.IPEGroupsView.SortDescriptions.Add(New SortDescription("GroupType", ListSortDirection.Ascending))
                Me.IPEGroupsView.GroupDescriptions.Clear()
                Me.IPEGroupsView.GroupDescriptions.Add(New PropertyGroupDescription("GroupType"))


                ' QC singles get the same snapshot treatment but no sorting or grouping, so they
                ' appear in the order in which the plan's dictionary yielded them.
                Dim QCSinglesListBoxItems As ObservableCollection(Of IppDMSServiceLibraryNS.IppDMSwh.QCSingle)
                QCSinglesListBoxItems = New ObservableCollection(Of IppDMSServiceLibraryNS.IppDMSwh.QCSingle)(Me.QCSingles)

                Me._QCSinglesListCollectionView = TryCast(CollectionViewSource.GetDefaultView(QCSinglesListBoxItems), ListCollectionView)

            Catch ex As Exception
                ' Unlike the methods further down, which show a message box directly, a
                ' construction failure is published through WeakReferenceMessenger so that a
                ' registered listener can present it.
                Dim MSG As New SentMessagboxMessage(ex.Message, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)
                WeakReferenceMessenger.Default.Send(MSG)
            End Try
        End Sub

        ''' <summary>
        ''' Lightweight constructor for a geometric element. It sets only SystemID, TypeName,
        ''' DisplayID and IPEType; IppDMSFeature, the parent and IPEMappenPCD stay Nothing, so the
        ''' IPE part properties and the UID setters cannot be used on such an instance.
        ''' </summary>
        Public Sub New(_IPEGeometric As IppDMSServiceLibraryNS.IppDmsNS.IPE_Geometric)
            Try
                Me.SystemID = _IPEGeometric.SystemID.uuid
                Me._TypeName = _IPEGeometric.GetType.Name
                ' DisplayID is the text of the element's first DisplayID entry. If reading that
                ' entry fails, IPEType stays unset and the failure is sent as a message.
                Me._DisplayID = _IPEGeometric.DisplayID(0).text
                Me.IPEType = _IPEGeometric.GetType


            Catch ex As Exception
                Dim MeThode As String = String.Format("{0} - {1}", ConstClassName, "Sub New(1)")
                Dim MSG As New SentMessagboxMessage(ex.Message, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)
                WeakReferenceMessenger.Default.Send(MSG)

            End Try
        End Sub

        ''' <summary>
        ''' Lightweight constructor for a group. It works like the geometric one, except that
        ''' DisplayID comes from the group's Description.
        ''' </summary>
        Public Sub New(_IPEGroup As IppDMSServiceLibraryNS.IppDmsNS.IPE_Group)
            Try

                Me.SystemID = _IPEGroup.SystemID.uuid
                Me._TypeName = _IPEGroup.GetType.Name
                Me._DisplayID = _IPEGroup.Description
                Me.IPEType = _IPEGroup.GetType

            Catch ex As Exception
                Dim MeThode As String = String.Format("{0} - {1}", ConstClassName, "Sub New(2)")
                Dim MSG As New SentMessagboxMessage(ex.Message, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)
                WeakReferenceMessenger.Default.Send(MSG)

            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds a presenter from a stored mapping item. With a command list, it looks up the
        ''' command by its UID halves and, when found, takes the command ID as NamePCDFeature. If the
        ''' command is not found, IsValidUidAssigned stays False and NamePCDFeature stays Nothing.
        ''' </summary>
        Public Sub New(_MappenItem As Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem, _cmds As PCDLRN.Commands)
            ' IPEMappenPCD is assigned before the command lookup. The UID setters that
            ' AssignPCDCommandAndUpdateView calls write into the mapping item, and they need it to
            ' exist.
            Try
                Me.Name = _MappenItem.IPEName
                Me.SystemID = _MappenItem.IPESystemID
                Me.IPEMappenPCD = _MappenItem

                ' find PCD Feature
                If _cmds IsNot Nothing Then
                    ' The stored UID halves are passed high first, then low, matching the
                    ' parameter order of FindByUniqueID.
                    Dim Cmd As PCDLRN.Command = _cmds.FindByUniqueID(_MappenItem.PCDUidHi, _MappenItem.PCDUidLo)
                    If Cmd IsNot Nothing Then
                        ' No parent presenter exists on this path, so the call only updates the
                        ' UID properties and the mapping item, writing back the same halves that
                        ' were just read from it.
                        Me.AssignPCDCommandAndUpdateView(Cmd)
                        Me.NamePCDFeature = Cmd.ID
                        Me.IsValidUidAssigned = True
                    End If
                Else
                    ' With no command list there is nothing to look up: the PCD name falls back to
                    ' the IPE name, and IsValidUidAssigned stays False.
                    Me.NamePCDFeature = Me.Name
                End If

            Catch ex As Exception
                Dim MeThode As String = String.Format("{0} - {1}", ConstClassName, "Sub New(3)")
                Dim MSG As New SentMessagboxMessage(ex.Message, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)
                WeakReferenceMessenger.Default.Send(MSG)

            End Try
        End Sub

        ''' <summary>
        ''' The setter raises PropertyChanged so that bound views pick up a newly assigned geometric
        ''' object presenter.
        ''' </summary>
        Private _GeometricObjectView As ClsIppDMSGeometricObjectPresenter
        Public Property GeometricObjectView() As ClsIppDMSGeometricObjectPresenter
            Get
                Return _GeometricObjectView
            End Get
            Set(ByVal value As ClsIppDMSGeometricObjectPresenter)
                _GeometricObjectView = value
                OnPropertyChanged("GeometricObjectView")
            End Set
        End Property

        ''' <summary>
        ''' Public fields rather than properties, so assigning them raises no change notification.
        ''' The main constructor sets them from the CSV feature, and the IPE part properties below
        ''' read through IppDMSFeature.
        ''' </summary>
        Public IppDMSFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature

        Public IppDMSPlan As IPlan
        Public CSVFeature As ClsCSVFeature

        ''' <summary>
        ''' Starts as an empty string, not Nothing. The setter raises PropertyChanged.
        ''' </summary>
        Private _Bereich As String = String.Empty ' XYZ, RST
        Public Property Bereich() As String
            Get
                Return _Bereich
            End Get
            Set(ByVal value As String)
                _Bereich = value
                OnPropertyChanged("Bereich")
            End Set
        End Property

        ''' <summary>
        ''' Selection flag for the bound list item. The setter raises PropertyChanged.
        ''' </summary>
        Private _IsSelected As Boolean
        Public Property IsSelected() As Boolean
            Get
                Return _IsSelected
            End Get
            Set(ByVal value As Boolean)
                _IsSelected = value
                OnPropertyChanged("IsSelected")
            End Set
        End Property

        ''' <summary>
        ''' Set True when a command UID is assigned and False when it is cleared through
        ''' UidPCDCommand. The mapping constructor also sets it directly.
        ''' </summary>
        Private _IsValidUidAssigned As Boolean
        Public Property IsValidUidAssigned() As Boolean
            Get
                Return _IsValidUidAssigned
            End Get
            Set(ByVal value As Boolean)
                _IsValidUidAssigned = value
                OnPropertyChanged("IsValidUidAssigned")
            End Set
        End Property


        ''' <summary>
        ''' When a parent exists, the getter reports the parent's flag and ignores the backing
        ''' field. The setter writes both, so a standalone instance keeps its own value and an
        ''' attached one stays in step with its parent.
        ''' </summary>
        Private _IsAlreadyPresentInPP As Boolean
        Public Property IsAlreadyPresentInPP() As Boolean
            Get
                If Me.FeatureAndOperationPresenter IsNot Nothing Then
                    Return Me.FeatureAndOperationPresenter.IsAlreadyPresentInPP
                Else
                    Return Me._IsAlreadyPresentInPP
                End If

            End Get
            Set(ByVal value As Boolean)
                _IsAlreadyPresentInPP = value

                If Me.FeatureAndOperationPresenter IsNot Nothing Then
                    Me.FeatureAndOperationPresenter.IsAlreadyPresentInPP = value
                End If
                OnPropertyChanged("IsAlreadyPresentInPP")
            End Set
        End Property

        ''' <summary>
        ''' Assigning a ClsUID copies its halves into IPEMappenPCD and marks the UID valid.
        ''' Assigning Nothing writes -1 into both halves and marks it invalid. For example, Hi 5 and
        ''' Lo 12 leave the mapping item with PCDUidHi 5 and PCDUidLo 12, and IsValidUidAssigned
        ''' True. IPEMappenPCD has to be set before this setter is used.
        ''' </summary>
        Private _UidPCDCommand As ClsUID
        Public Property UidPCDCommand() As ClsUID
            Get
                Return _UidPCDCommand
            End Get
            Set(ByVal value As ClsUID)
                _UidPCDCommand = value
                If value IsNot Nothing Then
                    Me.IPEMappenPCD.PCDUidLo = value.Lo
                    Me.IPEMappenPCD.PCDUidHi = value.Hi
                    Me.IsValidUidAssigned = True
                Else
                    Me.IPEMappenPCD.PCDUidLo = -1
                    Me.IPEMappenPCD.PCDUidHi = -1
                    Me.IsValidUidAssigned = False
                End If

                OnPropertyChanged("UidPCDCommand")
            End Set
        End Property

        ''' <summary>
        ''' The serializable link between this IPE and a PCD command. PCDUidLo and PCDUidHi read
        ''' from it and write into it whenever it is set.
        ''' </summary>
        Private _IPEMappenPCD As Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem
        Public Property IPEMappenPCD() As Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem
            Get
                Return _IPEMappenPCD
            End Get
            Set(ByVal value As Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem)
                _IPEMappenPCD = value
                OnPropertyChanged("IPEMappenPCD")
            End Set
        End Property

        Private _TouchDirection As String = String.Empty
        Public Property TouchDirection() As String
            Get
                Return _TouchDirection
            End Get
            Set(ByVal value As String)
                _TouchDirection = value
                OnPropertyChanged("TouchDirection")
            End Set
        End Property

        Private _Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
        Public ReadOnly Property Localize() As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                Return _Localize
            End Get
        End Property

        Private _QCSinglesView As ClsIppQCSinglesPresenter
        Public ReadOnly Property QCSinglesView() As ClsIppQCSinglesPresenter
            Get
                Return _QCSinglesView
            End Get
        End Property


        ''' <summary>
        ''' system wide and unique ID assigned by IPP-DMS
        ''' </summary>
        Private _SystemID As String
        ''' <summary>
        ''' Implements IMappenItem.SystemID. It raises PropertyChanged because bound lists display
        ''' it.
        ''' </summary>
        Public Property SystemID() As String Implements Common.SerializableCommentClasses.Interfaces.IMappenItem.SystemID
            Get
                Return Me._SystemID
            End Get
            Set(ByVal value As String)
                Me._SystemID = value
                OnPropertyChanged("SystemID")
            End Set
        End Property
        ''' <summary>
        ''' While IPEMappenPCD is set, the getter returns the mapping item's value and ignores the
        ''' backing field. The setter writes both. For example, if PCDUidLo is set to 7 while no
        ''' mapping item exists, the getter returns 7; after a mapping item holding -1 is assigned,
        ''' it returns -1.
        ''' </summary>
        Private _PCDUidLo As Integer
        Public Property PCDUidLo() As Integer Implements Common.SerializableCommentClasses.Interfaces.IMappenItem.PCDUidLo
            Get
                If Me.IPEMappenPCD IsNot Nothing Then
                    Return Me.IPEMappenPCD.PCDUidLo
                Else
                    Return Me._PCDUidLo
                End If

            End Get
            Set(ByVal value As Integer)
                Me._PCDUidLo = value
                If Me.IPEMappenPCD IsNot Nothing Then
                    Me.IPEMappenPCD.PCDUidLo = value
                End If
                OnPropertyChanged("PCDUidLo")
            End Set
        End Property
        ''' <summary>
        ''' Works the same way as PCDUidLo, for the high half of the command UID.
        ''' </summary>
        Private _PCDUidHi As Integer
        Public Property PCDUidHi() As Integer Implements Common.SerializableCommentClasses.Interfaces.IMappenItem.PCDUidHi
            Get

                If Me.IPEMappenPCD IsNot Nothing Then
                    Return Me.IPEMappenPCD.PCDUidHi
                Else
                    Return Me._PCDUidHi
                End If
            End Get
            Set(ByVal value As Integer)
                Me._PCDUidHi = value
                If Me.IPEMappenPCD IsNot Nothing Then
                    Me.IPEMappenPCD.PCDUidHi = value
                End If
                OnPropertyChanged("PCDUidHi")
            End Set
        End Property
        ''' <summary>
        ''' IPE.ID = IPE.displayID
        ''' </summary>
        Private _Name As String
        ''' <summary>
        ''' Implements IMappenItem.Name. The main constructor fills it from the feature's name, and
        ''' the mapping constructor from the stored IPEName.
        ''' </summary>
        Public Property Name() As String Implements Common.SerializableCommentClasses.Interfaces.IMappenItem.Name
            Get
                Return Me._Name
            End Get
            Set(ByVal value As String)
                Me._Name = value
                OnPropertyChanged("Name")
            End Set

        End Property
        Private _NamePCDFeature As String
        ''' <summary>
        ''' Name of the matching PCD feature. The main constructor sets it to the CSV feature name;
        ''' the mapping constructor sets it to the found command's ID, or to Name when no command
        ''' list is given.
        ''' </summary>
        Public Property NamePCDFeature() As String

            Get
                Return Me._NamePCDFeature
            End Get
            Set(ByVal value As String)
                Me._NamePCDFeature = value
                OnPropertyChanged("NamePCDFeature")
            End Set

        End Property

        Private _TypeName As String
        ''' <summary>
        ''' Set only by the geometric and group constructors, from the runtime type name; the main
        ''' constructor leaves it Nothing.
        ''' </summary>
        Public ReadOnly Property TypeName() As String
            Get
                Return Me._TypeName
            End Get
        End Property

        Private _DisplayID As String
        ''' <summary>
        ''' Set only by the geometric and group constructors: from the first DisplayID text or from
        ''' the group Description.
        ''' </summary>
        Public ReadOnly Property DisplayID() As String
            Get
                Return Me._DisplayID
            End Get
        End Property

        Private _IPEGroupsView As ListCollectionView
        ''' <summary>
        ''' Sorted and grouped view of the matching groups. The main constructor builds it, and it
        ''' stays Nothing on the other instances.
        ''' </summary>
        Public ReadOnly Property IPEGroupsView() As ListCollectionView
            Get
                Return _IPEGroupsView
            End Get
        End Property


        ''' <summary>
        ''' Created up front so that the main constructor can Add matching groups without a null
        ''' check. Replacing the list through the setter does not rebuild IPEGroupsView.
        ''' </summary>
        Private _IPEGroupList As List(Of IppDMSServiceLibraryNS.IppDMSwh.IPEGroup) = New List(Of IppDMSServiceLibraryNS.IppDMSwh.IPEGroup)

        Public Property IPEGroupList() As List(Of IppDMSServiceLibraryNS.IppDMSwh.IPEGroup)
            Get
                Return _IPEGroupList
            End Get
            Set(ByVal value As List(Of IppDMSServiceLibraryNS.IppDMSwh.IPEGroup))
                _IPEGroupList = value
            End Set
        End Property

        Private _QCSinglesListCollectionView As ListCollectionView
        ''' <summary>
        ''' Unsorted view over a snapshot of QCSingles. The main constructor builds it even when the
        ''' snapshot is empty.
        ''' </summary>
        Public ReadOnly Property QCSinglesListCollectionView() As ListCollectionView
            Get
                Return _QCSinglesListCollectionView
            End Get
        End Property

        ''' <summary>
        ''' Created up front so that matches can be added directly. When any QC single matched, this
        ''' same collection is also assigned to IppDMSFeature.QCSingles.
        ''' </summary>
        Private _QCSingles As QCSingles = New IppDMSServiceLibraryNS.IppDMSwh.QCSingles

        Public Property QCSingles() As IppDMSServiceLibraryNS.IppDMSwh.QCSingles
            Get
                Return _QCSingles
            End Get
            Set(ByVal value As QCSingles)
                _QCSingles = value
            End Set
        End Property

        Private _IPEGroup As IppDMSServiceLibraryNS.IppDMSwh.IPEGroup

        ''' <summary>
        ''' The main constructor's group scan overwrites it on each non-null group, so it holds the
        ''' last group visited, not necessarily a matching one.
        ''' </summary>
        Public Property IPEGroup() As IppDMSServiceLibraryNS.IppDMSwh.IPEGroup
            Get
                Return _IPEGroup
            End Get
            Set(ByVal value As IppDMSServiceLibraryNS.IppDMSwh.IPEGroup)
                _IPEGroup = value
            End Set
        End Property


        ''' <summary>
        ''' This pass-through, like the other IPE part properties, reads IppDMSFeature directly, so
        ''' it needs an instance built by the main constructor.
        ''' </summary>
        Public ReadOnly Property IPEHole() As IppDMSServiceLibraryNS.IppDmsNS.IPE_Hole
            Get
                Return Me.IppDMSFeature.IPEHole
            End Get
        End Property
        ''' <summary>
        ''' The setter raises PropertyChanged so that bound views refresh.
        ''' </summary>
        Private _PositionedPartView As ClsIppDMSPositionedPartPresenter
        Public Property PositionedPartView() As ClsIppDMSPositionedPartPresenter
            Get
                Return _PositionedPartView
            End Get
            Set(ByVal value As ClsIppDMSPositionedPartPresenter)
                _PositionedPartView = value
                OnPropertyChanged("PositionedPartView")
            End Set
        End Property

        Private _PartAssemblyPresenter As ClsIppDMSPartAssemblyPresenter
        Public Property PartAssemblyPresenter() As ClsIppDMSPartAssemblyPresenter
            Get
                Return _PartAssemblyPresenter
            End Get
            Set(ByVal value As ClsIppDMSPartAssemblyPresenter)
                _PartAssemblyPresenter = value
                OnPropertyChanged("PartAssemblyPresenter")
            End Set
        End Property

        Private _PartPresenter As ClsIppDMSPartPresenter
        Public Property PartPresenter() As ClsIppDMSPartPresenter
            Get
                Return _PartPresenter
            End Get
            Set(ByVal value As ClsIppDMSPartPresenter)
                _PartPresenter = value
                OnPropertyChanged("PartPresenter")
            End Set
        End Property


        Private _IPEHoleView As ClsIPEHolePresenter
        ''' <summary>
        ''' Unlike the part presenters above, this setter and those of the other IPE sub-presenter
        ''' properties below raise no PropertyChanged. The main constructor sets them before any
        ''' binding reads them.
        ''' </summary>
        Public Property IPEHoleView() As ClsIPEHolePresenter
            Get
                Return _IPEHoleView
            End Get
            Set(ByVal value As ClsIPEHolePresenter)
                _IPEHoleView = value
            End Set
        End Property

        Public ReadOnly Property IPEPoint() As IppDMSServiceLibraryNS.IppDmsNS.IPE_Point
            Get
                Return Me.IppDMSFeature.IPEPoint
            End Get
        End Property

        Private _IPEPointView As ClsIPEPointPresenter
        Public Property IPEPointView() As ClsIPEPointPresenter
            Get
                Return _IPEPointView
            End Get
            Set(ByVal value As ClsIPEPointPresenter)
                _IPEPointView = value
            End Set
        End Property

        Public ReadOnly Property IPERoundHole() As IppDMSServiceLibraryNS.IppDmsNS.IPE_RoundHole
            Get
                Return Me.IppDMSFeature.IPERoundHole
            End Get
        End Property

        Public ReadOnly Property IPEOblongHole() As IppDMSServiceLibraryNS.IppDmsNS.IPE_OblongHole
            Get
                Return Me.IppDMSFeature.IPEOblongHole
            End Get
        End Property

        Public ReadOnly Property IPECutPoint() As IppDMSServiceLibraryNS.IppDmsNS.IPE_CutPoint
            Get
                Return Me.IppDMSFeature.IPECutPoint
            End Get
        End Property

        Public ReadOnly Property IPECurvePoint() As IppDMSServiceLibraryNS.IppDmsNS.IPE_CurvePoint
            Get
                Return Me.IppDMSFeature.IPECurvePoint
            End Get
        End Property
        Private _IPECurvePointView As ClsIPECurvePointPresenter
        Public Property IPECurvePointView() As ClsIPECurvePointPresenter
            Get
                Return _IPECurvePointView
            End Get
            Set(ByVal value As ClsIPECurvePointPresenter)
                _IPECurvePointView = value
            End Set
        End Property

        Private _IPECutPointView As ClsIPECutPointPresenter
        Public Property IPECutPointView() As ClsIPECutPointPresenter
            Get
                Return _IPECutPointView
            End Get
            Set(ByVal value As ClsIPECutPointPresenter)
                _IPECutPointView = value
            End Set
        End Property

        Public ReadOnly Property IPEPlane() As IppDMSServiceLibraryNS.IppDmsNS.IPE_Plane
            Get
                Return Me.IppDMSFeature.IPEPlane
            End Get
        End Property
        Private _IPEPlaneView As ClsIPEPlanePresenter
        Public Property IPEPlaneView() As ClsIPEPlanePresenter
            Get
                Return _IPEPlaneView
            End Get
            Set(ByVal value As ClsIPEPlanePresenter)
                _IPEPlaneView = value
            End Set
        End Property

        Public ReadOnly Property IPELine() As IppDMSServiceLibraryNS.IppDmsNS.IPE_Line
            Get
                Return Me.IppDMSFeature.IPELine
            End Get
        End Property
        Private _IPELinePresenter As ClsIPELinePresenter
        Public Property IPELinePresenter() As ClsIPELinePresenter
            Get
                Return _IPELinePresenter
            End Get
            Set(ByVal value As ClsIPELinePresenter)
                _IPELinePresenter = value
            End Set
        End Property


        Public ReadOnly Property IPERectangularHole() As IppDMSServiceLibraryNS.IppDmsNS.IPE_RectangularHole
            Get
                Return Me.IppDMSFeature.IPERectangularHole
            End Get
        End Property
        Private _IPERectangularHoleView As ClsIPERectangularHolePresenter
        Public Property IPERectangularHoleView() As ClsIPERectangularHolePresenter
            Get
                Return _IPERectangularHoleView
            End Get
            Set(ByVal value As ClsIPERectangularHolePresenter)
                _IPERectangularHoleView = value
            End Set
        End Property

        Private _IPERoundHoleView As ClsIPERoundHolePresenter
        Public Property IPERoundHoleView() As ClsIPERoundHolePresenter
            Get
                Return _IPERoundHoleView
            End Get
            Set(ByVal value As ClsIPERoundHolePresenter)
                _IPERoundHoleView = value
            End Set
        End Property

        Private _IPEOblongHoleView As ClsIPEOblongHolePresenter
        Public Property IPEOblongHoleView() As ClsIPEOblongHolePresenter
            Get
                Return _IPEOblongHoleView
            End Get
            Set(ByVal value As ClsIPEOblongHolePresenter)
                _IPEOblongHoleView = value
            End Set
        End Property

        Private _IPEGeometricView As ClsIPEGeometricPresenter
        Public Property IPEGeometricView() As ClsIPEGeometricPresenter
            Get
                Return _IPEGeometricView
            End Get
            Set(ByVal value As ClsIPEGeometricPresenter)
                _IPEGeometricView = value
            End Set
        End Property

        Private _IPESingleView As ClsIPESinglePresenter
        Public Property IPESingleView() As ClsIPESinglePresenter
            Get
                Return _IPESingleView
            End Get
            Set(ByVal value As ClsIPESinglePresenter)
                _IPESingleView = value
            End Set
        End Property
        Public ReadOnly Property IPEGeometric() As IppDMSServiceLibraryNS.IppDmsNS.IPE_Geometric
            Get
                Return Me.IppDMSFeature.IPEGeometric
            End Get
        End Property

        Public ReadOnly Property IPESingle() As IppDMSServiceLibraryNS.IppDmsNS.IPE_Single
            Get
                Return Me.IppDMSFeature.IPESingle
            End Get
        End Property

        Public ReadOnly Property IPEDistance() As IppDMSServiceLibraryNS.IppDmsNS.IPE_Distance
            Get
                Return Me.IppDMSFeature.IPEDistance
            End Get
        End Property

        Private _IPEDistanceView As ClsIPEDistancePresenter
        Public Property IPEDistanceView() As ClsIPEDistancePresenter
            Get
                Return _IPEDistanceView
            End Get
            Set(ByVal value As ClsIPEDistancePresenter)
                _IPEDistanceView = value
            End Set
        End Property


        Private _IPESurfacePointPresenter As ClsIPESurfacePointPresenter
        Public Property IPESurfacePointPresenter() As ClsIPESurfacePointPresenter
            Get
                Return _IPESurfacePointPresenter
            End Get
            Set(ByVal value As ClsIPESurfacePointPresenter)
                _IPESurfacePointPresenter = value
            End Set
        End Property

        Private _IPESymmetricPointPointPresenter As ClsIPESymmetricPointPresenter
        Public Property IPESymmetricPointPointPresenter() As ClsIPESymmetricPointPresenter
            Get
                Return _IPESymmetricPointPointPresenter
            End Get
            Set(ByVal value As ClsIPESymmetricPointPresenter)
                _IPESymmetricPointPointPresenter = value
            End Set
        End Property


        Private _IPEAnglePresenter As ClsIPEAnglePresenter
        Public Property IPEAnglePresenter() As ClsIPEAnglePresenter
            Get
                Return _IPEAnglePresenter
            End Get
            Set(ByVal value As ClsIPEAnglePresenter)
                _IPEAnglePresenter = value
            End Set
        End Property
        Private _IPEType As Type
        ''' <summary>
        ''' The runtime Type of the feature's type in the main constructor, or of the element in the
        ''' lightweight constructors. Its Name chooses BaseTypes and is the fallback key for Image.
        ''' </summary>
        Public Property IPEType() As Type
            Get
                Return _IPEType
            End Get
            Set(ByVal value As Type)
                _IPEType = value
            End Set
        End Property

        Private _VM_IsChangeFeature As ViewModel_CSVFeature
        ''' <summary>
        ''' The parent's CSV feature view model, assigned in the main constructor.
        ''' </summary>
        Public Property VM_IsChangeFeature() As ViewModel_CSVFeature
            Get
                Return _VM_IsChangeFeature
            End Get
            Set(ByVal value As ViewModel_CSVFeature)
                _VM_IsChangeFeature = value
            End Set
        End Property
        Private _ErrorHandling As ErrorHandling
        ''' <summary>
        ''' Refreshed from the CSV features view model at the start of each
        ''' CompareWithMeasurementRoutine call, before the sub-presenters run.
        ''' </summary>
        Public Property ErrorHandling() As ErrorHandling
            Get
                Return _ErrorHandling
            End Get
            Set(ByVal value As ErrorHandling)
                _ErrorHandling = value
            End Set
        End Property

        ''' <summary>
        ''' A hole axis takes precedence over a point axis. The result is Nothing when the feature
        ''' has neither part.
        ''' </summary>
        Public ReadOnly Property MainAxis As IppDMSServiceLibraryNS.IppDmsNS.Vector3D
            Get
                If Me.IppDMSFeature.IPEHole IsNot Nothing Then
                    Return Me.IppDMSFeature.IPEHole.MainAxis
                ElseIf Me.IppDMSFeature.IPEPoint IsNot Nothing Then
                    Return Me.IppDMSFeature.IPEPoint.MainAxis
                End If
                Return Nothing
            End Get

        End Property

        ''' <summary>
        ''' The CSV feature's PCD type picture wins when there is one. Otherwise an image is looked
        ''' up by the IPE type name, and the result is Nothing when neither is available. The
        ''' converter or the lookup runs again on every read.
        ''' </summary>
        Public ReadOnly Property Image As System.Windows.Media.Imaging.BitmapSource
            Get
                Dim bmSource As System.Windows.Media.Imaging.BitmapSource = Nothing
                If Me.CSVFeature IsNot Nothing AndAlso Me.CSVFeature.PCDFeatureTypePicture IsNot Nothing Then
                    bmSource = Converter.Converter_ErrorWarningMessageTypeToImage.CreateSourceFromBitmap(Me.CSVFeature.PCDFeatureTypePicture)
                ElseIf Me.IPEType IsNot Nothing Then
                    bmSource = ClsCSVFeature.GetImageFromName(Me.IPEType.Name, Nothing)
                End If

                Return bmSource

            End Get
        End Property


        ''' <summary>
        ''' Reports whether the geometric touch direction points opposite to the hole's main axis.
        ''' Two opposite vectors sum to zero, so each component sum has to stay under 0.1 in
        ''' absolute value. Touch (0,0,1) with axis (0,0,-1) gives sums 0,0,0, which means flipped.
        ''' Touch (0,0,1) with axis (0,0,1) gives a z sum of 2, which means not flipped.
        ''' </summary>
        Public Function VerifyIFFlipped() As Boolean
            Dim Flipped As Boolean = False
            Try
                Dim TouchDirectionNeu As IppDMSServiceLibraryNS.IppDmsNS.Vector3D = Nothing
                Dim AxisDirectionAlt As IppDMSServiceLibraryNS.IppDmsNS.Vector3D = Nothing

                If Me.IPEHole IsNot Nothing Then
                    AxisDirectionAlt = Me.IPEHole.MainAxis
                End If
                ' Zur Zeit Lochgeometrie nur mit Punkt+Achse berücksichtigt

                If Me.IPEGeometric IsNot Nothing Then
                    TouchDirectionNeu = Me.IPEGeometric.TouchDirection
                End If

                ' Both vectors are needed for the comparison, so a feature that lacks either the
                ' hole or the geometric part counts as not flipped.
                If TouchDirectionNeu Is Nothing OrElse AxisDirectionAlt Is Nothing Then
                    Return False
                End If
                Dim IsXSame As Boolean
                Dim IsYSame As Boolean
                Dim IsZSame As Boolean
                If Math.Abs(TouchDirectionNeu.x + AxisDirectionAlt.x) < 0.1 Then
                    IsXSame = True
                End If
                If Math.Abs(TouchDirectionNeu.y + AxisDirectionAlt.y) < 0.1 Then
                    IsYSame = True
                End If
                If Math.Abs(TouchDirectionNeu.z + AxisDirectionAlt.z) < 0.1 Then
                    IsZSame = True
                End If
                ' The nested checks amount to requiring all three axes to be near-opposite; a
                ' single component outside the tolerance keeps Flipped False.
                If IsXSame Then
                    If IsYSame Then
                        If IsZSame Then
                            Flipped = True
                        End If
                    End If
                End If

            Catch ex As Exception
                Dim MeThode As String = String.Format("{0} - {1}", ConstClassName, "VerifyIFFlipped")
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message & System.Environment.NewLine & System.Environment.NewLine & "VerifyIFFlipped() - " & Me.Name, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return Flipped
        End Function


        ''' <summary>
        ''' Resets the change state of the hole, geometric, rectangular hole, round hole, point,
        ''' curve point and QC single views, then reports the remaining change state to the parent
        ''' presenter.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean
            Dim Success As Boolean = False
            ' The call order matters: every sub-view clears its own change flag first, so that
            ' GetChangeStatus below sees the state after the resets. Parts without a reset call
            ' here keep their state.
            Try

                If Me.IPEHoleView IsNot Nothing Then Me.IPEHoleView.ResetChangeStatus()
                If Me.IPEGeometricView IsNot Nothing Then Me.IPEGeometricView.ResetChangeStatus()
                If Me.IPERectangularHoleView IsNot Nothing Then Me.IPERectangularHoleView.ResetChangeStatus()
                If Me.IPERoundHoleView IsNot Nothing Then Me.IPERoundHoleView.ResetChangeStatus()
                If Me.IPEPointView IsNot Nothing Then Me.IPEPointView.ResetChangeStatus()
                If Me.IPECurvePointView IsNot Nothing Then Me.IPECurvePointView.ResetChangeStatus()
                If Me.QCSinglesView IsNot Nothing Then Me.QCSinglesView.ResetChangeStatus()
                If Me.FeatureAndOperationPresenter IsNot Nothing Then
                    ' The recomputation has to come after the resets.
                    Me.FeatureAndOperationPresenter.IsChangeFeature = Me.GetChangeStatus
                End If

                ' Reached only when every reset and the recomputation ran without an exception;
                ' otherwise the message box shows the feature name, and the method returns False.
                Success = True
            Catch ex As Exception
                Dim MeThode As String = String.Format("{0} - {1}", ConstClassName, "ResetChangeStatus")
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message & System.Environment.NewLine & System.Environment.NewLine & "ResetChangeStatus() - " & Me.Name, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return Success
        End Function
        ''' <summary>
        ''' Passes the measurement-routine feature to each existing sub-presenter in turn, so that
        ''' each one can compare its own part with it. QC singles are compared only when the
        ''' settings allow dimensions to be created.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(_VWFeature As ClsVWFeature, ByRef CSVFeaturesView As ViewModel_CSVFeatures) As Boolean
            Dim Success As Boolean = False
            Try
                ' Stored before any sub-presenter runs, so ErrorHandling reflects the CSV features
                ' view model passed to this call.
                Me.ErrorHandling = CSVFeaturesView.ErrorHandling
                Me.IPEGeometricView?.CompareWithMeasurementRoutine(_VWFeature)
                If Me.IPERectangularHoleView IsNot Nothing Then Me.IPERectangularHoleView.CompareWithMeasurementRoutine(_VWFeature)
                If Me.IPEHoleView IsNot Nothing Then Me.IPEHoleView.CompareWithMeasurementRoutine(_VWFeature)
                If Me.IPERoundHoleView IsNot Nothing Then Me.IPERoundHoleView.CompareWithMeasurementRoutine(_VWFeature)
                If Me.IPEPointView IsNot Nothing Then Me.IPEPointView.CompareWithMeasurementRoutine(_VWFeature)
                If Me.IPECurvePointView IsNot Nothing Then Me.IPECurvePointView.CompareWithMeasurementRoutine(_VWFeature)


                ' For three specific company settings, CreateDimensions is forced True in the
                ' parent's settings object. The change stays after this call and applies to every
                ' later feature that reads those settings.
                Select Case Me.FeatureAndOperationPresenter.VM_Settings.Firma
                    Case ENUM_COMPANIES.Zeiss_Standard,
                            ENUM_COMPANIES.Hexagon_AICON,
                            ENUM_COMPANIES.Hexagon_BavAx
                        Me.FeatureAndOperationPresenter.VM_Settings.CreateDimensions = True
                End Select
                If Me.FeatureAndOperationPresenter.VM_Settings.CreateDimensions = True Then
                    If Me.QCSinglesView IsNot Nothing Then
                        Me.QCSinglesView.CompareWithMeasurementRoutine(_VWFeature)
                    End If
                End If
            Catch ex As Exception
                Dim MeThode As String = String.Format("{0} - {1}", ConstClassName, "CompareWithMeasurementRoutine")
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message & System.Environment.NewLine & System.Environment.NewLine & "CompareWithMeasurementRoutine() - " & Me.Name, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return Success
        End Function


        ''' <summary>
        ''' Pushes this feature's data into the measurement routine through the same sub-presenters
        ''' as the compare step. QC singles are always updated when present, whatever
        ''' CreateDimensions is, and each call passes a new BackgroundWorker.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean
            Dim Success As Boolean = False
            Try
                If Me.IPEGeometricView IsNot Nothing Then Me.IPEGeometricView.UpdateMeasurementRoutine(_VWFeature)
                If Me.IPEHoleView IsNot Nothing Then Me.IPEHoleView.UpdateMeasurementRoutine(_VWFeature)
                If Me.IPERectangularHoleView IsNot Nothing Then Me.IPERectangularHoleView.UpdateMeasurementRoutine(_VWFeature)
                If Me.IPERoundHoleView IsNot Nothing Then Me.IPERoundHoleView.UpdateMeasurementRoutine(_VWFeature)
                If Me.IPEPointView IsNot Nothing Then Me.IPEPointView.UpdateMeasurementRoutine(_VWFeature)
                If Me.IPECurvePointView IsNot Nothing Then Me.IPECurvePointView.UpdateMeasurementRoutine(_VWFeature)
                If Me.QCSinglesView IsNot Nothing Then Me.QCSinglesView.UpdateMeasurementRoutine(_VWFeature, Me.FeatureAndOperationPresenter.VM_CSVFeatures, New BackgroundWorker)
                Success = True

            Catch ex As Exception
                Dim MeThode As String = String.Format("{0} - {1}", ConstClassName, "UpdateMeasurementRoutine")
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message & System.Environment.NewLine & System.Environment.NewLine & "UpdateMeasurementRoutine() - " & Me.Name, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return Success
        End Function

        ''' <summary>
        ''' Stops at the first changed part and returns True. QC singles are checked at collection
        ''' level first, then one presenter at a time. Nothing changed, or an exception, gives
        ''' False.
        ''' </summary>
        Public Function GetChangeStatus() As Boolean
            Dim IsChanged As Boolean = False
            Try
                If Me.IPEGeometricView IsNot Nothing AndAlso Me.IPEGeometricView.IsChangeFeature Then
                    Return True
                End If
                If Me.IPEHoleView IsNot Nothing AndAlso Me.IPEHoleView.IsChangeFeature Then
                    Return True
                End If
                If Me.IPERoundHoleView IsNot Nothing AndAlso Me.IPERoundHoleView.IsChangeFeature Then
                    Return True
                End If
                If Me.IPERectangularHoleView IsNot Nothing AndAlso Me.IPERectangularHoleView.IsChangeFeature Then
                    Return True
                End If
                If Me.IPEPointView IsNot Nothing AndAlso Me.IPEPointView.IsChangeFeature Then
                    Return True
                End If
                If Me.IPECurvePointView IsNot Nothing AndAlso Me.IPECurvePointView.IsChangeFeature Then
                    Return True
                End If

                If Me.QCSinglesView IsNot Nothing Then
                    If Me.QCSinglesView.QCSingles.GetChangeStatus Then
                        Return True
                    End If
                    For Each QCSingle As ClsIppQCSinglePresenter In Me.QCSinglesView.QCSinglesListCollectionViewNew
                        If QCSingle.GetChangeStatus Then
                            Return True
                        End If
                    Next
                End If


            Catch ex As Exception
                Dim MeThode As String = String.Format("{0} - {1}", ConstClassName, "GetChangeStatus")
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message & System.Environment.NewLine & System.Environment.NewLine & "GetChangeStatus() - " & Me.Name, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return IsChanged
        End Function

        ''' <summary>
        ''' Builds a ClsUID from the command. The UidPCDCommand setter already copies its halves
        ''' into IPEMappenPCD, and the next two lines write the same halves into the backing fields
        ''' as well. With a parent, its UID, its present-in-routine flag and a wrapped command are
        ''' updated too. If IPEMappenPCD is Nothing, the setter fails, a message box is shown, and
        ''' the method returns False.
        ''' </summary>
        Public Function AssignPCDCommandAndUpdateView(_Cmd As PCDLRN.Command) As Boolean
            Dim Success As Boolean = False
            Try

                Me.UidPCDCommand = New ClsUID(_Cmd)
                Me.PCDUidHi = Me.UidPCDCommand.Hi
                Me.PCDUidLo = Me.UidPCDCommand.Lo
                If Me.FeatureAndOperationPresenter IsNot Nothing Then
                    Me.FeatureAndOperationPresenter.UidPCDCmd = Me.UidPCDCommand
                    Me.FeatureAndOperationPresenter.IsAlreadyPresentInPP = True
                    Me.FeatureAndOperationPresenter.WrappedCmd = New ClsCommandWrapper(_Cmd, Nothing)
                End If

                Success = True
            Catch ex As Exception
                Dim MeThode As String = String.Format("{0} - {1}", ConstClassName, "AssignPCDCommandAndUpdateView")
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MeThode, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return Success
        End Function


        ''' <summary>
        ''' Every instance returns the class name, so a list bound without a template shows the same
        ''' text for every item.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ClsIppDMSFeaturePresenter.ConstClassName
        End Function


    End Class

End Namespace
