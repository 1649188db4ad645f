Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Media.Imaging
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses

Namespace ViewModel

    ''' <summary>
    ''' Row view model of an operation (CSV_OPR): the operation's own CSV feature (VM_CSVFeature) and
    ''' the features it refers to, VM_Feature1 to VM_Feature12 in the operation's execution order. The
    ''' change status of the operation is gathered from those features.
    ''' </summary>
    Public Class ViewModel_CSV_OPR
        Inherits ViewModelBase_Feature
        Implements IViewModel_CSVFeature

        ''' <summary>
        ''' This is the operation model. IsChangeFeature, CSVInputLine, the operation type and the
        ''' file names read and write straight through to it.
        ''' </summary>
        Private ReadOnly _OPR As CSV_OPR
        ''' <summary>
        ''' This is the feature list the operation belongs to, taken from the ESF view or from the
        ''' execution-order list, and exposed as VM_CSVFeatures.
        ''' </summary>
        Private ReadOnly _VM_CSVFeatures As ViewModel_CSVFeatures

#Region "Constructors"

        ''' <summary>Operation shown in the ESF view (alignment features).</summary>
        Public Sub New(OPR As CSV_OPR, ESFsView As ViewModel_ESF)
            ' Operation rows have no tree parent and no lazily loaded children.
            MyBase.New(Nothing, False)
            _OPR = OPR
            _VM_CSVFeatures = ESFsView.CSVFeaturesPresenter
            ' In the ESF case each referenced feature view is built with the ESF view as its
            ' context, and VM_Parent and VM_FeatureAndOperation stay Nothing.
            Initialize(Function(feature) New ViewModel_CSVFeature(feature, Nothing, ESFsView))
        End Sub

        ''' <summary>Operation shown in the list of features and operations in execution order.</summary>
        Public Sub New(OPR As CSV_OPR, Parent As ViewModel_FeaturesAndOperationsInExecutionOrder, FeatureAndOperation As ViewModel_FeatureAndOperation)
            MyBase.New(Nothing, False)
            _OPR = OPR
            _VM_CSVFeatures = Parent.VM_CSVFeatures
            ' Both properties point to the same row of the execution-order list.
            VM_Parent = FeatureAndOperation
            VM_FeatureAndOperation = FeatureAndOperation
            Initialize(Function(feature) New ViewModel_CSVFeature(feature, Parent))
        End Sub

        ''' <summary>
        ''' Both constructors share this routine; the delegate decides how each referenced feature
        ''' view is constructed. The flags below are written to the backing fields, so their setters
        ''' and notifications are bypassed during construction.
        ''' </summary>
        Private Sub Initialize(CreateFeatureView As Func(Of ClsCSVFeature, ViewModel_CSVFeature))
            ID = _OPR.ID
            _IsSymmetrical = _OPR.IsSymmetrical
            _IsIncompletlyDefined = _OPR.IsIncompletelyDefined
            _IsMeasuredAsLaserFeature = _OPR.IsMeasuredAsLaserFeature
            If _OPR.PCDFeatureBitmapSourceUri IsNot Nothing Then Image = New BitmapImage(_OPR.PCDFeatureBitmapSourceUri)
            ' The operation's own feature is always built with this operation as its parent,
            ' whichever constructor ran.
            If _OPR.CSVFeature IsNot Nothing Then VM_CSVFeature = New ViewModel_CSVFeature(_OPR.CSVFeature, Me)
            Dim features = _OPR.FeatureInExecutionOrder
            ' At most 12 features are kept. With 15 features Math.Min gives 12, indices 0 to 11
            ' fill VM_Feature1 to VM_Feature12, and the rest are dropped. A Nothing entry leaves
            ' its slot empty, so {A, Nothing, C} sets VM_Feature1 to A and VM_Feature3 to C, and
            ' VM_Feature2 stays Nothing.
            For i = 0 To Math.Min(features.Count, 12) - 1
                If features(i) IsNot Nothing Then SetFeature(i + 1, CreateFeatureView(features(i)))
            Next
        End Sub

#End Region

#Region "Operation"

        Public ReadOnly Property OPR As CSV_OPR
            Get
                Return _OPR
            End Get
        End Property

        Public Overrides ReadOnly Property FeatureOrOperation As ICSVFeature
            Get
                Return _OPR
            End Get
        End Property

        ''' <summary>View model of the operation's own CSV feature; Nothing when it has none.</summary>
        Public Property VM_CSVFeature As ViewModel_CSVFeature
        Public Property VM_Parent As ViewModel_FeatureAndOperation
        Public Property VM_FeatureAndOperation As ViewModel_FeatureAndOperation
        Public Property VM_DIST As ViewModel_OPRDist

        ''' <summary>
        ''' The twelve slots are filled only by SetFeature during construction. They are plain auto
        ''' properties and raise no change notification.
        ''' </summary>
        Public Property VM_Feature1 As ViewModel_CSVFeature
        Public Property VM_Feature2 As ViewModel_CSVFeature
        Public Property VM_Feature3 As ViewModel_CSVFeature
        Public Property VM_Feature4 As ViewModel_CSVFeature
        Public Property VM_Feature5 As ViewModel_CSVFeature
        Public Property VM_Feature6 As ViewModel_CSVFeature
        Public Property VM_Feature7 As ViewModel_CSVFeature
        Public Property VM_Feature8 As ViewModel_CSVFeature
        Public Property VM_Feature9 As ViewModel_CSVFeature
        Public Property VM_Feature10 As ViewModel_CSVFeature
        Public Property VM_Feature11 As ViewModel_CSVFeature
        Public Property VM_Feature12 As ViewModel_CSVFeature

        Private Sub SetFeature(number As Integer, feature As ViewModel_CSVFeature)
            ' Numbers outside 1 to 12 match no case and are silently ignored.
            Select Case number
                Case 1 : VM_Feature1 = feature
                Case 2 : VM_Feature2 = feature
                Case 3 : VM_Feature3 = feature
                Case 4 : VM_Feature4 = feature
                Case 5 : VM_Feature5 = feature
                Case 6 : VM_Feature6 = feature
                Case 7 : VM_Feature7 = feature
                Case 8 : VM_Feature8 = feature
                Case 9 : VM_Feature9 = feature
                Case 10 : VM_Feature10 = feature
                Case 11 : VM_Feature11 = feature
                Case 12 : VM_Feature12 = feature
            End Select
        End Sub

        ''' <summary>The referenced features that are set, VM_Feature1 first; a new list on every call.</summary>
        Public ReadOnly Property VM_CSVFeaturesList As ObservableCollection(Of ViewModel_CSVFeature)
            Get
                ' Empty slots are skipped, so a feature's position in this list is not its slot
                ' number: with slots 1 and 3 set, the list has two entries. Each read builds a new
                ' collection, and changing that collection does not change the slots.
                Return New ObservableCollection(Of ViewModel_CSVFeature)(
                    {VM_Feature1, VM_Feature2, VM_Feature3, VM_Feature4, VM_Feature5, VM_Feature6,
                     VM_Feature7, VM_Feature8, VM_Feature9, VM_Feature10, VM_Feature11, VM_Feature12}.Where(Function(f) f IsNot Nothing))
            End Get
        End Property

        ''' <summary>The first referenced feature with this role; Nothing when there is none.</summary>
        Public Function Find_VM_CSVFeature_ByRoleName(RoleName As String) As ViewModel_CSVFeature
            ' String.Equals compares ordinally and is case-sensitive. A Nothing RoleName matches a
            ' feature whose RoleName is also Nothing.
            Return VM_CSVFeaturesList.FirstOrDefault(Function(f) String.Equals(f.RoleName, RoleName))
        End Function

        ''' <summary>The referenced features as VW features, for reading and updating a contour point.</summary>
        Public Function Create_VWContourPointFromOPR() As VWFeatures
            ' The features are converted in list order, each with an empty string as second
            ' argument.
            Dim result As New VWFeatures
            For Each feature In VM_CSVFeaturesList
                result.Add(ClsVWFeature.CreateFromCSVFeature(feature.CSVFeature, ""))
            Next
            Return result
        End Function

        ''' <summary>Flips the vectors of the referenced features and of the operation's own feature.</summary>
        Public Function FlipVector() As Boolean
            Dim isSuccess As Boolean = True
            For Each feature In AllFeatureViews()
                ' The feature's call comes first, so every feature is flipped even after one
                ' fails; with the operands swapped, AndAlso would skip the rest after the first
                ' failure. The result is True only if all succeed, and also when there are no
                ' features.
                isSuccess = feature.FlipVector() AndAlso isSuccess
            Next
            Return isSuccess
        End Function

        Public Function ResetToUnflippedVector() As Boolean
            Dim isSuccess As Boolean = True
            ' This uses the same pattern as FlipVector, so every feature is reset and any single
            ' failure makes the result False.
            For Each feature In AllFeatureViews()
                isSuccess = feature.ResetToUnflippedVector() AndAlso isSuccess
            Next
            Return isSuccess
        End Function

        ''' <summary>
        ''' The operation's own feature is appended after the referenced ones.
        ''' </summary>
        Private Function AllFeatureViews() As List(Of ViewModel_CSVFeature)
            Dim result = VM_CSVFeaturesList.ToList()
            If VM_CSVFeature IsNot Nothing Then result.Add(VM_CSVFeature)
            Return result
        End Function

#End Region

#Region "IViewModel_CSVFeature"

        ''' <summary>
        ''' This event is raised only from the IsChangeFeature setter, and only when the mark is
        ''' switched on.
        ''' </summary>
        Public Event IsChangeOnICSVFeaturePresenterEvent As EventHandler(Of IsChangeCSVFeaturePresenterEventArgs) Implements IViewModel_CSVFeature.IsChangeOnICSVFeaturePresenterEvent

        Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures Implements IViewModel_CSVFeature.VM_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
        End Property

        ''' <summary>
        ''' These are plain auto properties and raise no change notification.
        ''' </summary>
        Public Property StatusAlignmentFeatureView As ViewModel_StatusAlignmentFeature Implements IViewModel_CSVFeature.StatusAlignmentFeatureView
        Public Property VM_SectionCutPlane As ViewModel_CSVFeature Implements IViewModel_CSVFeature.VM_SectionCutPlane
        Public Property IDInAttachPP As String Implements IViewModel_CSVFeature.IDInAttachPP
        Public Property IPEUidMappen As IPP_DMS.ClsIPEMappenItem Implements IViewModel_CSVFeature.IPEUidMappen

        ''' <summary>
        ''' The change mark is the operation's. Switching it on clears IsIncompletlyDefined and raises
        ''' IsChangeOnICSVFeaturePresenterEvent.
        ''' </summary>
        Public Property IsChangeFeature As Boolean Implements IViewModel_CSVFeature.IsChangeFeature
            Get
                Return _OPR.IsChangeFeature
            End Get
            Set(value As Boolean)
                ' Nothing happens unless the value changes. Switching the mark off raises only
                ' PropertyChanged and leaves IsIncompletlyDefined as it was.
                If _OPR.IsChangeFeature = value Then Return
                _OPR.IsChangeFeature = value
                If value Then
                    ' The flag is cleared before the event is raised, so handlers already see the
                    ' operation as completely defined.
                    IsIncompletlyDefined = False
                    RaiseEvent IsChangeOnICSVFeaturePresenterEvent(Me, New IsChangeCSVFeaturePresenterEventArgs(Me))
                End If
                OnPropertyChanged(NameOf(IsChangeFeature))
            End Set
        End Property

        ''' <summary>
        ''' These overrides only bind the base properties to the interface; storage and notification
        ''' stay in ViewModelBase_Feature.
        ''' </summary>
        Public Overrides Property IsAlreadyPresentInPP As Boolean Implements IViewModel_CSVFeature.IsAlreadyPresentInPP
            Get
                Return MyBase.IsAlreadyPresentInPP
            End Get
            Set(value As Boolean)
                MyBase.IsAlreadyPresentInPP = value
            End Set
        End Property

        Public Overrides Property IsAlreadyPresentPartially As Boolean Implements IViewModel_CSVFeature.IsAlreadyPresentPartially
            Get
                Return MyBase.IsAlreadyPresentPartially
            End Get
            Set(value As Boolean)
                MyBase.IsAlreadyPresentPartially = value
            End Set
        End Property

        Public Overrides Property FileInfoPP As FileInfo Implements IViewModel_CSVFeature.FileInfoPP
            Get
                Return MyBase.FileInfoPP
            End Get
            Set(value As FileInfo)
                MyBase.FileInfoPP = value
            End Set
        End Property

        Private _IsSymmetrical As Boolean
        Public Property IsSymmetrical As Boolean Implements IViewModel_CSVFeature.IsSymmetrical
            Get
                Return _IsSymmetrical
            End Get
            Set(value As Boolean)
                _IsSymmetrical = value
                OnPropertyChanged(NameOf(IsSymmetrical))
            End Set
        End Property

        Private _IsIncompletlyDefined As Boolean
        Public Property IsIncompletlyDefined As Boolean Implements IViewModel_CSVFeature.IsIncompletlyDefined
            Get
                Return _IsIncompletlyDefined
            End Get
            Set(value As Boolean)
                _IsIncompletlyDefined = value
                OnPropertyChanged(NameOf(IsIncompletlyDefined))
            End Set
        End Property

        Private _IsMarkedToReplaceWithATKFeature As Boolean
        Public Property IsMarkedToReplaceWithATKFeature As Boolean Implements IViewModel_CSVFeature.IsMarkedToReplaceWithATKFeature
            Get
                Return _IsMarkedToReplaceWithATKFeature
            End Get
            Set(value As Boolean)
                _IsMarkedToReplaceWithATKFeature = value
                OnPropertyChanged(NameOf(IsMarkedToReplaceWithATKFeature))
            End Set
        End Property

        Private _IsFoundInPPButNotPresentInCSVList As Boolean
        Public Property IsFoundInPPButNotPresentInCSVList As Boolean Implements IViewModel_CSVFeature.IsFoundInPPButNotPresentInCSVList
            Get
                Return _IsFoundInPPButNotPresentInCSVList
            End Get
            Set(value As Boolean)
                _IsFoundInPPButNotPresentInCSVList = value
                OnPropertyChanged(NameOf(IsFoundInPPButNotPresentInCSVList))
            End Set
        End Property

        Private _IsChangeOn_XYZFeature As Boolean
        Public Property IsChangeOn_XYZFeature As Boolean Implements IViewModel_CSVFeature.IsChangeOn_XYZFeature
            Get
                Return _IsChangeOn_XYZFeature
            End Get
            Set(value As Boolean)
                _IsChangeOn_XYZFeature = value
                OnPropertyChanged(NameOf(IsChangeOn_XYZFeature))
            End Set
        End Property

        Private _IsChangeOn_IJKFeature As Boolean
        Public Property IsChangeOn_IJKFeature As Boolean Implements IViewModel_CSVFeature.IsChangeOn_IJKFeature
            Get
                Return _IsChangeOn_IJKFeature
            End Get
            Set(value As Boolean)
                _IsChangeOn_IJKFeature = value
                OnPropertyChanged(NameOf(IsChangeOn_IJKFeature))
            End Set
        End Property

        Private _IsChangeOn_FidesLines_MissingFidesLines As Boolean
        Public Property IsChangeOn_FidesLines_MissingFidesLines As Boolean Implements IViewModel_CSVFeature.IsChangeOn_FidesLines_MissingFidesLines
            Get
                Return _IsChangeOn_FidesLines_MissingFidesLines
            End Get
            Set(value As Boolean)
                _IsChangeOn_FidesLines_MissingFidesLines = value
                OnPropertyChanged(NameOf(IsChangeOn_FidesLines_MissingFidesLines))
            End Set
        End Property

        Private _IsChangeOn_BMWIpp_MissingFeatureLabel As Boolean
        Public Property IsChangeOn_BMWIpp_MissingFeatureLabel As Boolean Implements IViewModel_CSVFeature.IsChangeOn_BMWIpp_MissingFeatureLabel
            Get
                Return _IsChangeOn_BMWIpp_MissingFeatureLabel
            End Get
            Set(value As Boolean)
                _IsChangeOn_BMWIpp_MissingFeatureLabel = value
                OnPropertyChanged(NameOf(IsChangeOn_BMWIpp_MissingFeatureLabel))
            End Set
        End Property

        Private _IsChangeOn_Tolerance As Boolean
        Public Property IsChangeOn_Tolerance As Boolean Implements IViewModel_CSVFeature.IsChangeOn_Tolerance
            Get
                Return _IsChangeOn_Tolerance
            End Get
            Set(value As Boolean)
                _IsChangeOn_Tolerance = value
                OnPropertyChanged(NameOf(IsChangeOn_Tolerance))
            End Set
        End Property

        Private _IsChangeOn_KField As Boolean
        Public Property IsChangeOn_KField As Boolean Implements IViewModel_CSVFeature.IsChangeOn_KField
            Get
                Return _IsChangeOn_KField
            End Get
            Set(value As Boolean)
                _IsChangeOn_KField = value
                OnPropertyChanged(NameOf(IsChangeOn_KField))
            End Set
        End Property

        Private _IsDeletionCandidate As Boolean
        Public Property IsDeletionCandidate As Boolean Implements IViewModel_CSVFeature.IsDeletionCandidate
            Get
                Return _IsDeletionCandidate
            End Get
            Set(value As Boolean)
                _IsDeletionCandidate = value
                OnPropertyChanged(NameOf(IsDeletionCandidate))
            End Set
        End Property

        Private _IsMeasuredAsLaserFeature As Boolean
        Public Property IsMeasuredAsLaserFeature As Boolean Implements IViewModel_CSVFeature.IsMeasuredAsLaserFeature
            Get
                Return _IsMeasuredAsLaserFeature
            End Get
            Set(value As Boolean)
                _IsMeasuredAsLaserFeature = value
                OnPropertyChanged(NameOf(IsMeasuredAsLaserFeature))
            End Set
        End Property

        Private _SetID As String
        Public Property SetID As String Implements IViewModel_CSVFeature.SetID
            Get
                Return _SetID
            End Get
            Set(value As String)
                _SetID = value
                OnPropertyChanged(NameOf(SetID))
            End Set
        End Property

        ''' <summary>The operation type, e.g. "DIST" or "SYM".</summary>
        Public ReadOnly Property FeatureType As String Implements IViewModel_CSVFeature.FeatureType
            Get
                ' The type comes from the operation model, not from its own feature.
                Return _OPR.OperationType
            End Get
        End Property

        Public ReadOnly Property CSVFileName As String Implements IViewModel_CSVFeature.CSVFileName
            Get
                Return _OPR.CSVFileName
            End Get
        End Property

        Public ReadOnly Property CSVFullFilename As String Implements IViewModel_CSVFeature.CSVFullFilename
            Get
                Return _OPR.CSVFullFileName
            End Get
        End Property

        Public Property CSVInputLine As String Implements IViewModel_CSVFeature.CSVInputLine
            Get
                Return _OPR.CSVInputLine
            End Get
            Set(value As String)
                ' The value is written into the model, so the operation's CSVInputLine changes
                ' with it.
                _OPR.CSVInputLine = value
                OnPropertyChanged(NameOf(CSVInputLine))
            End Set
        End Property

        ' The following come from the operation's own feature; without one they are empty.

        Public ReadOnly Property IsCADUpdateSupported As Boolean Implements IViewModel_CSVFeature.IsCADUpdateSupported
            Get
                ' Without an own feature, CAD update counts as not supported.
                Return VM_CSVFeature IsNot Nothing AndAlso VM_CSVFeature.IsCADUpdateSupported
            End Get
        End Property

        Public ReadOnly Property ID_TELRILIN_MEASURE_REF As String Implements IViewModel_CSVFeature.ID_TELRILIN_MEASURE_REF
            Get
                ' These read-throughs return an empty string rather than Nothing, both when there
                ' is no own feature and when its value is Nothing.
                Return If(VM_CSVFeature?.ID_TELRILIN_MEASURE_REF, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Alignment_ID As String Implements IViewModel_CSVFeature.Alignment_ID
            Get
                Return If(VM_CSVFeature?.Alignment_ID, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Layer As String Implements IViewModel_CSVFeature.Layer
            Get
                Return If(VM_CSVFeature?.Layer, String.Empty)
            End Get
        End Property

        Public Function Write_ToCSVFile(SW As StreamWriter) As Boolean Implements IViewModel_CSVFeature.Write_ToCSVFile
            ' Without an own feature there is nothing to write, and that counts as success.
            Return VM_CSVFeature Is Nothing OrElse VM_CSVFeature.Write_ToCSVFile(SW)
        End Function

        ''' <summary>Clears the change marks of the operation and of the referenced features.</summary>
        Public Function ResetChangeStatus() As Boolean Implements IViewModel_CSVFeature.ResetChangeStatus
            ' Only the referenced features are reset; the operation's own feature keeps its change
            ' marks. The returned result reflects only those features.
            Dim isSuccess As Boolean = True
            For Each feature In VM_CSVFeaturesList
                isSuccess = feature.ResetChangeStatus() AndAlso isSuccess
            Next
            ' The operation's mark is cleared through its setter, which changes the model but
            ' raises no event, since the event fires only on True.
            IsChangeFeature = False
            IsChangeOn_XYZFeature = False
            IsChangeOn_IJKFeature = False
            IsChangeOn_FidesLines_MissingFidesLines = False
            IsChangeOn_BMWIpp_MissingFeatureLabel = False
            IsChangeOn_Tolerance = False
            IsChangeOn_KField = False
            ' The partial-presence flag is cleared as well, while IsAlreadyPresentInPP keeps its
            ' value.
            IsAlreadyPresentPartially = False
            Return isSuccess
        End Function

        ''' <summary>
        ''' The operation is changed when one of its features or its own feature is. A change marks it
        ''' and the row for writing; without a change both are unmarked, and the row's change mark is left
        ''' as it was.
        ''' </summary>
        Public Function UpdateChangeStatus(ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation) As Boolean Implements IViewModel_CSVFeature.UpdateChangeStatus
            ' The own feature counts too, and an operation without features has no change. With
            ' three features of which one is changed, the operation and the row both become
            ' changed and marked for writing. With none changed, both are unmarked for writing but
            ' the row's change mark stays.
            Dim hasChange As Boolean = AllFeatureViews().Any(Function(f) f.IsChangeFeature)
            ' Setting True here raises IsChangeOnICSVFeaturePresenterEvent and clears
            ' IsIncompletlyDefined when the operation was not already marked.
            IsChangeFeature = hasChange
            IsMarkedForWriteIt = hasChange
            ' VM_FeatOrOPR may be Nothing; then only the operation itself is updated.
            If VM_FeatOrOPR IsNot Nothing Then
                If hasChange Then VM_FeatOrOPR.IsChangeFeature = True
                VM_FeatOrOPR.IsMarkedForWriteIt = hasChange
            End If
            Return True
        End Function

        ''' <summary>Swaps the layer of the operation's own feature and takes over its symmetry.</summary>
        Public Function UpdateLayerInViewModel() As Boolean Implements IViewModel_CSVFeature.UpdateLayerInViewModel
            ' Without an own feature the result is False, and neither the layer nor the symmetry
            ' changes.
            If VM_CSVFeature Is Nothing Then Return False
            Dim isSuccess = VM_CSVFeature.UpdateLayerInViewModel()
            ' The symmetry is read after the update call, so the operation takes the own feature's
            ' value as it stands after the layer swap.
            IsSymmetrical = VM_CSVFeature.IsSymmetrical
            ' Layer has no setter and is read from the own feature, so its change is announced
            ' here.
            OnPropertyChanged(NameOf(Layer))
            Return isSuccess
        End Function

        ''' <summary>Marks the operation and its features that have a command in Cmds as present.</summary>
        Public Function UpdateViewWithFeatureStatusInPartProgram(Cmds As PCDLRN.Commands) As Boolean Implements IViewModel_CSVFeature.UpdateViewWithFeatureStatusInPartProgram
            If Cmds Is Nothing Then Return False
            ' The command is looked up by the operation's ID. The flag is only ever set here,
            ' never cleared, so an operation not found keeps its earlier value.
            If Cmds.Item(ID) IsNot Nothing Then IsAlreadyPresentInPP = True
            For Each feature In AllFeatureViews()
                feature.UpdateViewWithFeatureStatusInPartProgram(Cmds)
            Next
            ' The results of the feature updates are ignored; the method returns True whenever
            ' Cmds is given.
            Return True
        End Function

#End Region

    End Class

End Namespace
