' Builds and drives a docked pane that lists parsed CSV features and operations as rows, each tied
' to its wrapped PCDLRN command, to an optional "SET_<ID>" assignment command and to a nearby
' section cut plane. The feature constructor fills the rows and sets those links. It then exposes
' CollectionView_FeatureAndOperation, a grouped and sorted view over the rows. The group filter,
' drag-and-drop between groups, the add-set dialog and the symmetry swap write the chosen set or
' symmetry value back to both the row and the PCDLRN side, through toolkit data or an assignment's
' right side. CSVFeaturesPresenter, WritePCDCommands and wAssignCmdsList are shared state, and the
' first two must be set before InitializeViewModel runs. Select Case on strings here, such as the
' type names in Find_VM_FeatOrOPR_ByID and the "True"/"False" test in UpdateSymmetryValue, ignores
' case.
Option Compare Text

Imports AvalonDock.Layout
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary
Imports Common.CommonEnumerations
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Math.WAI.Structures
Imports Common.Math.WAI
Imports Common.MTObservableCollection
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports GongSolutions.Wpf.DragDrop
Imports GongSolutions.Wpf.DragDrop.Utilities
Imports System.Runtime.CompilerServices

Namespace ViewModel
''' <summary>
''' Every view in this class is a ListCollectionView over Me, so adding, removing or regrouping rows
''' here is what bound views display. Rows added with Add pass through the InsertItem override, and
''' removals pass through the RemoveItem override; both keep HasItems in step with Count.
''' </summary>
<System.ComponentModel.BrowsableAttribute(True)>
Public Class ViewModel_ESF
    Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Implements AvalonDock.Presentation.ViewModel.IAvalonPane
    Implements GongSolutions.Wpf.DragDrop.IDropTarget


    ''' <summary>
    ''' Handles into the PCDLRN automation model, passed to InitializePCD during initialization.
    ''' SwapSymmetry and Get_DialogFromDoubleClick both return without doing anything while i_Cmds
    ''' is Nothing.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private i_Cmd As PCDLRN.Command

#Region "Lists"
    ''' <summary>Liste mit PCDLRN WAITING AssignCmd</summary>
    Private wAssignCmdsList As List(Of Common.PCDWrapper.ClsCommandWrapper)
#End Region

#Region "PCDWrapper READONLY"
    ''' <summary>Instanz zu den Methoden <b>WritePCDCommands...</b></summary>
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands

#End Region

#Region "Constructor - New"
    ''' <summary>New</summary>
    Public Sub New()
        ' Builds an empty collection only. CSVFeaturesPresenter, WritePCDCommands, wAssignCmdsList
        ' and every collection view stay Nothing, so members that dereference them, such as
        ' SettingsView, IsActive or SelectedFeatAndOPR, throw until they are set.
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Creates a pane with no rows from an existing presenter. The order of the steps below
    ''' matters, because each step reads what the previous one set.
    ''' </summary>
    Public Sub New(ByRef _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        MyBase.New()

        Try

            ' Must come first: the workspace, WritePCDCommands and InitializeViewModel all read
            ' the presenter. A Nothing argument makes the next line throw, and the catch below
            ' shows it.
            Me.CSVFeaturesPresenter = _CSVFeaturesPresenter

            ' Written to the field, so no WorkspaceView notification is raised.
            ' Command_CloseDocument and Command_ShowSectionCutPlanes later edit this workspace's
            ' _files through it.
            _WorkspaceView = Me.CSVFeaturesPresenter.VM_AvalonWorkspace

            ' Has to exist before InitializeViewModel, which calls InitializePCD on it. Without it
            ' that call throws, the message box appears and InitializeViewModel returns False.
            WritePCDCommands = New ClsWritePCDCommands(Me.CSVFeaturesPresenter)

            'Initialize ViewModel
            Call Me.InitializeViewModel()

            'Initialize CollectionView
            Me._CollectionView_FeatureAndOperation = New ListCollectionView(CType(Me, IList))
            ' Replaces the view InitializeViewModel just built. The new one groups only by SetID,
            ' has no sort descriptions and no live grouping, and is stored in the field, so no
            ' CollectionView_FeatureAndOperation notification goes out.
            Dim GroupDescription As New PropertyGroupDescription("SetID")
            Me._CollectionView_FeatureAndOperation.GroupDescriptions.Add(GroupDescription)
            ' Writing the field skips the IsSortedList setter, so IsUnsortedList keeps its default
            ' False and no notification is raised.
            _IsSortedList = True

        Catch ex As Exception
            ' Any exception skips the remaining steps. InitializeViewModel shows and swallows its
            ' own errors, so failures reaching this catch come from the presenter access or from
            ' the view setup.
            CustomMessageBox.Show(ex.Message, "ViewModel_ESF - Sub New()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Turns the parsed entries into rows in input order, then links them to PCDLRN assignment
    ''' commands and section cut planes, and finally applies the saved group filter. A Nothing list
    ''' throws in the For Each, and the final catch then skips every later step, leaving
    ''' SectionCutPlanesESFView and LCVSectionCutPlanesESF Nothing.
    ''' </summary>
    Public Sub New(ByVal ListOfICSVFeature As Common.ProcessINSFile.ProcessINSFile.ICSVFeatures, ByRef _VM_CSVFeatures As ViewModel_CSVFeatures)
        MyBase.New()

        Dim MethodName As String = String.Format("{0} - Sub New()", NameOf(ViewModel_ESF))

        Try

            Me.CSVFeaturesPresenter = _VM_CSVFeatures
            _WorkspaceView = Me.CSVFeaturesPresenter.VM_AvalonWorkspace

            _VM_CSVFeatureCollectionForCSVExport = New Collection(Of ViewModel_CSVFeature)
            WritePCDCommands = New ClsWritePCDCommands(Me.CSVFeaturesPresenter)

            Call Me.InitializeViewModel()

            ' Keeps only the wrapped commands whose Type, read as an integer, equals 195. This
            ' list is searched for "SET_<ID>" left sides here, in Drop and in Command_AddNewSet.
            ' Only this constructor assigns it, so instances built by the other constructors leave
            ' it Nothing.
            wAssignCmdsList = Me.CSVFeaturesPresenter.WrappedCommands.Where(Function(x) CInt(x.Type) = 195).ToList

            ' Counts every input entry, matched or not, starting at 1. It is handed to each row
            ' and is also the fallback for IndexInPP.
            Dim Ordinal As Integer = 0

            Dim ViewModel_FeatureAndOperation As ViewModel_FeatureAndOperation

            For Each CSVFeature_or_CSVOperations As Common.ProcessINSFile.ProcessINSFile.ICSVFeature In ListOfICSVFeature

                ' Reset on each pass so the checks after both casts see only a row built for the
                ' current entry, never the one from the previous entry.
                ViewModel_FeatureAndOperation = Nothing

                Ordinal += 1

                ' An entry is tested both as CSV_OPR and as ClsCSVFeature, and each cast that
                ' succeeds adds its own row. An entry matching neither adds no row but has still
                ' used up one Ordinal.
                Dim CSVOperation As CSV_OPR = TryCast(CSVFeature_or_CSVOperations, CSV_OPR)

                If CSVOperation IsNot Nothing Then

                    ViewModel_FeatureAndOperation = New ViewModel_FeatureAndOperation(CSVOperation, Me, Ordinal)
                    ' Symmetry is copied from the parsed entry before the row is added, so the row
                    ' already carries its IsSymmetrical value when the views see it.
                    ViewModel_FeatureAndOperation.IsSymmetrical = CSVOperation.IsSymmetrical

                    Me.Add(ViewModel_FeatureAndOperation)

                End If

                Dim ClsCSVFeature As ClsCSVFeature = TryCast(CSVFeature_or_CSVOperations, Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature)

                If ClsCSVFeature IsNot Nothing Then

                    ViewModel_FeatureAndOperation = New ViewModel_FeatureAndOperation(ClsCSVFeature, Me, Ordinal)
                    ViewModel_FeatureAndOperation.IsSymmetrical = ClsCSVFeature.IsSymmetrical

                    Me.Add(ViewModel_FeatureAndOperation)

                    ' The standard part link is made only when the entry names a part and both the
                    ' standard parts document and its list of existing parts are loaded. An ID
                    ' that FindByID does not find leaves the row without a standard part.
                    Dim TELRILIN_STANDARDPART As String = ClsCSVFeature.GetTELRILIN_STANDARDPART
                    If (Not String.IsNullOrEmpty(TELRILIN_STANDARDPART)) AndAlso (Me.CSVFeaturesPresenter.VM_StandardParts_LayoutDocument IsNot Nothing) AndAlso (Me.CSVFeaturesPresenter.VM_StandardParts_LayoutDocument.VM_VorhandeneNormteile IsNot Nothing) Then
                        Dim VM_StandardPart As ViewModel_StandardPart = Me.CSVFeaturesPresenter.VM_StandardParts_LayoutDocument.VM_VorhandeneNormteile.FindByID(TELRILIN_STANDARDPART)
                        If VM_StandardPart IsNot Nothing Then

                            ' Only rows whose VM is a ViewModel_CSVFeature receive the standard
                            ' part. For other VM types the TryCast gives Nothing and the link is
                            ' skipped.
                            Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(ViewModel_FeatureAndOperation.VM, ViewModel_CSVFeature)
                            If Not VM_CSVFeature Is Nothing Then VM_CSVFeature.VM_StandardPart = VM_StandardPart

                        End If
                    End If
                End If

                If ViewModel_FeatureAndOperation IsNot Nothing Then
                    If ViewModel_FeatureAndOperation.WrappedCmd IsNot Nothing Then

                        ' IndexInPP is taken from the wrapped command. If that command reports
                        ' Integer.MaxValue, Ordinal is used instead, so the fifth input entry in
                        ' that case gets IndexInPP 5. Rows without a wrapped command keep
                        ' IndexInPP as the row constructor set it.
                        ViewModel_FeatureAndOperation.IndexInPP = New Integer?(ViewModel_FeatureAndOperation.WrappedCmd.IndexInPP)

                        If ViewModel_FeatureAndOperation.IndexInPP = Integer.MaxValue Then
                            ViewModel_FeatureAndOperation.IndexInPP = Ordinal
                        End If
                    End If

                    ' String.Equals compares ordinally and case-sensitively, regardless of Option
                    ' Compare Text. If two assignment commands share the same left side
                    ' "SET_<ID>", the first one is used.
                    Dim FoundSetCmd As Common.PCDWrapper.ClsCommandWrapper = wAssignCmdsList.Where(Function(x) String.Equals(x.WFlowControl.AssignmentCommand.LeftSideOfExpression, "SET_" & ViewModel_FeatureAndOperation.ID)).FirstOrDefault
                    ' Only the double quotes are stripped from the right side, so a right side of
                    ' ESF_AS written in quotes becomes ESF_AS. Without a matching assignment, the
                    ' row's SetID stays as the row constructor left it.
                    If FoundSetCmd IsNot Nothing Then
                        Dim SetID As String = FoundSetCmd.WFlowControl.GetRightSideOfExpression

                        ViewModel_FeatureAndOperation.SetID = SetID.Replace("""", "")
                    End If
                End If

            Next

            ' Rows with a section cut plane are collected after all rows exist. The first of them
            ' in input order is selected, and nothing is selected when there are none.
            Dim SectionCutPlanes As List(Of ViewModel_FeatureAndOperation) = Me.Where(Function(x) x.VM_SectionCutPlane IsNot Nothing).ToList

            If SectionCutPlanes.Count > 0 Then
                SectionCutPlanes.First.IsSelected = True
            End If

            ' Each row is compared with every plane row except one sharing its ID. Later plane
            ' rows overwrite earlier matches, so a point 0.05 from plane A and 0.02 from plane B
            ' gets whichever plane comes later in the list, not the nearer one. Rows attached here
            ' do not join SectionCutPlanes, because that list was fixed before this loop.
            For Each VM_FeatureAndOperation_Source As ViewModel_FeatureAndOperation In Me
                'Update SectionCutPlaneID
                For Each VM_FeatureAndOperation_Target As ViewModel_FeatureAndOperation In SectionCutPlanes
                    If Not String.Equals(VM_FeatureAndOperation_Source.ID, VM_FeatureAndOperation_Target.ID) Then

                        Dim SectionCutPlane As ClsCSVFeature = VM_FeatureAndOperation_Target.VM_SectionCutPlane.CSVFeature
                        Dim Plane As New Common.Math.WAI.Plane(SectionCutPlane.Point, SectionCutPlane.Vector, "")

                        ' The plane is built from the plane row's point and vector, and any
                        ' distance below 0.1 in absolute value counts as lying on it. If a row's
                        ' CSVFeature is Nothing this line throws, and the catch at the end skips
                        ' the group filter and section cut plane setup below.
                        Dim DistancePointToPlane As Double = Point3.DistancePointPlane(VM_FeatureAndOperation_Source.CSVFeature.Point, Plane)
                        If Math.Abs(DistancePointToPlane) < 0.1 Then
                            VM_FeatureAndOperation_Source.VM_SectionCutPlane = VM_FeatureAndOperation_Target.VM_SectionCutPlane
                        End If

                    End If
                Next
            Next

            _IsSortedList = True

            ' Going through the property re-applies the grouping stored in the settings to
            ' CollectionView_FeatureAndOperation, replacing the default applied by
            ' InitializeViewModel, and writes the same value back to the settings.
            Me.SelectedGroupFilterExportESF = Me.SettingsView.SelectedGroupFilterExportESF
            ' Both receive the SectionCutPlanes list built above. The pane is added to the
            ' workspace only when Command_ShowSectionCutPlanes runs.
            LCVSectionCutPlanesESF = New ListCollectionView(SectionCutPlanes)
            Me.SectionCutPlanesESFView = New SectionCutPlanesESFView(Me, SectionCutPlanes)

        Catch ex As Exception
            ' MethodName is built before the Try, so the message box can name the constructor even
            ' when the first statement inside it fails.
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region


#Region "CollectionViewSource & SectionCutPlanesESFView, ESFMatchCADView"
    ''' <summary>
    ''' Set only by the feature constructor. Command_ShowSectionCutPlanes adds it to the workspace,
    ''' and Command_CloseDocument removes it together with this pane. Replacing it raises no change
    ''' notification.
    ''' </summary>
    Private _SectionCutPlanesESFView As SectionCutPlanesESFView
    Property SectionCutPlanesESFView As SectionCutPlanesESFView
        Get
            Return _SectionCutPlanesESFView
        End Get
        Set(value As SectionCutPlanesESFView)
            _SectionCutPlanesESFView = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' View over the section cut plane rows, built by the feature constructor. Its setter raises no
    ''' change notification, so a binding does not see later replacements.
    ''' </summary>
    Private _LCVSectionCutPlanesESF As ListCollectionView
    Property LCVSectionCutPlanesESF As ListCollectionView
        Get
            Return _LCVSectionCutPlanesESF
        End Get
        Set(value As ListCollectionView)
            _LCVSectionCutPlanesESF = value
        End Set
    End Property

    ''' <summary>
    ''' Selection logic in this class, such as SelectedFeatAndOPR and SwapSymmetry, reads each row's
    ''' IsSelected rather than SelectedIndex or SelectedItem.
    ''' </summary>
    Protected _SelectedIndex As Integer
    Public Property SelectedIndex As Integer
        Get
            Return Me._SelectedIndex
        End Get
        Set(value As Integer)
            Me._SelectedIndex = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("SelectedIndex"))
        End Set
    End Property

    Protected _SelectedItem As ViewModel_FeatureAndOperation
    Public Property SelectedItem As ViewModel_FeatureAndOperation
        Get
            Return Me._SelectedItem
        End Get
        Set(value As ViewModel_FeatureAndOperation)
            Me._SelectedItem = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("SelectedItem"))
        End Set
    End Property

    ''' <summary>
    ''' Settings, localization, the standard parts document, the workspace and the attached part
    ''' programs are all reached through this presenter, so the constructors assign it before
    ''' anything else.
    ''' </summary>
    Protected _CSVFeaturesPresenter As ViewModel_CSVFeatures
    Public Property CSVFeaturesPresenter() As ViewModel_CSVFeatures
        Get
            Return Me._CSVFeaturesPresenter
        End Get
        Set(ByVal value As ViewModel_CSVFeatures)
            Me._CSVFeaturesPresenter = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("CSVFeaturesPresenter"))
        End Set
    End Property

    Protected _ESFMatchCADView As ViewModel_ESFMatchCAD
    Public Property ESFMatchCADView() As ViewModel_ESFMatchCAD
        Get
            Return Me._ESFMatchCADView
        End Get
        Set(ByVal value As ViewModel_ESFMatchCAD)
            Me._ESFMatchCADView = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("ESFMatchCADView"))
        End Set
    End Property

    ''' <summary>
    ''' Reads through CSVFeaturesPresenter on every access, so it throws while the presenter is
    ''' Nothing, as it is after the parameterless constructor.
    ''' </summary>
    Public ReadOnly Property SettingsView As ViewModel_Settings
        Get
            Return Me.CSVFeaturesPresenter.VM_CSVSettings
        End Get
    End Property

#Region "Collections"
    ''' <summary>Collection of VM_CSVFeature for CSVFeaturesExport.csv</summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_CSVFeatureCollectionForCSVExport As Collection(Of ViewModel_CSVFeature)
    ''' <summary>
    ''' Only the feature constructor creates this collection. With the other constructors it stays
    ''' Nothing until it is assigned from outside.
    ''' </summary>
    Public Property VM_CSVFeatureCollectionForCSVExport As System.Collections.ObjectModel.Collection(Of ViewModel_CSVFeature)
        Get
            Return Me._VM_CSVFeatureCollectionForCSVExport
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of ViewModel_CSVFeature))
            Me._VM_CSVFeatureCollectionForCSVExport = value
        End Set
    End Property

#End Region

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _WorkspaceView As ViewModel_Workspace
    Public Property WorkspaceView() As ViewModel_Workspace
        Get
            Return Me._WorkspaceView
        End Get
        Set(ByVal value As ViewModel_Workspace)
            Me._WorkspaceView = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("WorkspaceView"))
        End Set
    End Property


#Region "Export Csv"

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_CSVFileHeader As ViewModel_CSVFileHeader
    Public Property VM_CSVFileHeader() As ViewModel_CSVFileHeader
        Get
            Return Me._VM_CSVFileHeader
        End Get
        Set(ByVal value As ViewModel_CSVFileHeader)
            Me._VM_CSVFileHeader = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("VM_CSVFileHeader"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CSVFileFullname As String
    Public Property CSVFileFullname() As String
        Get
            Return Me._CSVFileFullname
        End Get
        Set(ByVal value As String)
            Me._CSVFileFullname = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("CSVFileFullname"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CSVFilename As String
    Public Property CSVFilename() As String
        Get
            Return Me._CSVFilename
        End Get
        Set(ByVal value As String)
            Me._CSVFilename = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("CSVFilename"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_FileInfo_ExportCSV As ViewModel_FileInfo
    Public Property VM_FileInfo_ExportCSV() As ViewModel_FileInfo
        Get
            Return Me._VM_FileInfo_ExportCSV
        End Get
        Set(ByVal value As ViewModel_FileInfo)
            Me._VM_FileInfo_ExportCSV = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("VM_FileInfo_ExportCSV"))
        End Set
    End Property
#End Region


#Region "ObservableCollections"
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CollectionView_FeatureAndOperation As ListCollectionView
    ''' <summary>
    ''' The main grouped view over Me. The group filter, the set commands and SwapSymmetry all
    ''' rewrite or refresh this single view, so its sort and group descriptions reflect whichever of
    ''' them ran last.
    ''' </summary>
    Public Property CollectionView_FeatureAndOperation() As ListCollectionView
        Get
            Return Me._CollectionView_FeatureAndOperation
        End Get
        Set(ByVal value As ListCollectionView)
            Me._CollectionView_FeatureAndOperation = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("CollectionView_FeatureAndOperation"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CollectionView_MarkedFeatures As ListCollectionView
    ''' <summary>
    ''' Built in InitializeViewModel and filtered through IsMarkedForWriteIt, so it lists only rows
    ''' marked for writing.
    ''' </summary>
    Public Property CollectionView_MarkedFeatures() As ListCollectionView
        Get
            Return Me._CollectionView_MarkedFeatures
        End Get
        Set(ByVal value As ListCollectionView)
            Me._CollectionView_MarkedFeatures = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("CollectionView_MarkedFeatures"))
        End Set
    End Property
#End Region


    ''' <summary>List of CSVOperation.SetID</summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Sets As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Starts as an empty list rather than Nothing. The setter notifies when the list is replaced,
    ''' but adding to or removing from the list itself raises nothing.
    ''' </summary>
    Public Property Sets As List(Of String)
        Get
            Return Me._Sets
        End Get
        Set(ByVal value As List(Of String))
            Me._Sets = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("Sets"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSortedList As Boolean
    ''' <summary>
    ''' Keeps IsUnsortedList as the opposite value: setting True stores False there, setting False
    ''' stores True, and each property raises its own notification.
    ''' </summary>
    Public Property IsSortedList() As Boolean
        Get
            Return Me._IsSortedList
        End Get
        Set(ByVal value As Boolean)
            Me._IsSortedList = value

            If value Then
                Me.IsUnsortedList = False
            Else
                Me.IsUnsortedList = True
            End If

            Me.OnPropertyChanged(New PropertyChangedEventArgs("IsSortedList"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsUnsortedList As Boolean
    Public Property IsUnsortedList() As Boolean
        Get
            Return Me._IsUnsortedList
        End Get
        Set(ByVal value As Boolean)
            Me._IsUnsortedList = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("IsUnsortedList"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _HasItems As Boolean
    ''' <summary>
    ''' Kept in step with Count by the InsertItem and RemoveItem overrides.
    ''' </summary>
    Public Property HasItems() As Boolean
        Get
            Return Me._HasItems
        End Get
        Set(ByVal value As Boolean)
            Me._HasItems = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("HasItems"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _MarkedItems As New MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Public Property MarkedItems() As MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Get
            Return Me._MarkedItems
        End Get
        Set(ByVal value As MTObservableCollection(Of ViewModel_FeatureAndOperation))
            Me._MarkedItems = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("MarkedItems"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _HasMarkedItems As Boolean
    Public Property HasMarkedItems() As Boolean
        Get
            Return Me._HasMarkedItems
        End Get
        Set(ByVal value As Boolean)
            Me._HasMarkedItems = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("HasMarkedItems"))
        End Set
    End Property


#Region "Property SelectedFeatAndOPR"
    ''' <summary>
    ''' Rebuilt on every read from the rows of the main view, in the view's sort order, keeping
    ''' those whose IsSelected is True. It throws while CollectionView_FeatureAndOperation is
    ''' Nothing. Each read returns a new list, so changing that list does not change the selection.
    ''' </summary>
    Public ReadOnly Property SelectedFeatAndOPR() As List(Of ViewModel_FeatureAndOperation)
        Get
            Return Me.CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).Where(Function(x) x.IsSelected).ToList
        End Get
    End Property

#End Region

    Public ReadOnly Property Localize As LocalizeCSV
        Get
            Return Me.CSVFeaturesPresenter.Localize
        End Get
    End Property


    ''' <summary>
    ''' Starts at SETS, which InitializeViewModel uses for the first grouping before the feature
    ''' constructor loads the saved setting.
    ''' </summary>
    <Browsable(False)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _SelectedGroupFilterExportESF As ENUM_FILTER_EXPORT_ESF = ENUM_FILTER_EXPORT_ESF.SETS
    ''' <summary>Gets or sets the grouping filter of the view and persists it in the settings</summary>
    Public Property SelectedGroupFilterExportESF As ENUM_FILTER_EXPORT_ESF
        Get
            Return Me._SelectedGroupFilterExportESF
        End Get
        Set(ByVal value As ENUM_FILTER_EXPORT_ESF)
            ' The field is stored first because the grouping call below reads the value back
            ' through the property getter.
            Me._SelectedGroupFilterExportESF = value

            ' CType between two enum types converts the underlying number. The members of
            ' ENUM_FILTER_EXPORT_ESF and ENUM_FILTER_TELRILIN must keep matching values, or the wrong
            ' grouping is applied.
            Get_GroupedCollectionViewFromSelectedGroupFilterTELRILIN(CType(Me.SelectedGroupFilterExportESF, ENUM_FILTER_TELRILIN))

            'persist setting
            SettingsView.SelectedGroupFilterExportESF = value

            Me.OnPropertyChanged(New PropertyChangedEventArgs("SelectedGroupFilterExportESF"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _SelectedCollectionViewGroup As CollectionViewGroup
    ''' <summary>CollectionViewGroup.Group is SETID</summary>
    Public Property SelectedCollectionViewGroup() As CollectionViewGroup
        Get
            Return Me._SelectedCollectionViewGroup
        End Get
        Set(ByVal value As CollectionViewGroup)
            Me._SelectedCollectionViewGroup = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("SelectedCollectionViewGroup"))
        End Set
    End Property

    Public ReadOnly Property DatagridSettingsView As DatagridSettingsView
        Get
            Return Me.CSVFeaturesPresenter.DatagridSettingsView
        End Get
    End Property

    ''' <summary>
    ''' Linear search in collection order that matches either a feature row or an operation row that
    ''' refers to the ID. ID is passed ByRef but never written.
    ''' </summary>
    Public Function Find_VM_FeatOrOPR_ByID(ByRef ID As String) As ViewModel_FeatureAndOperation

        Dim VM_FeatOrOPR As ViewModel_FeatureAndOperation = Nothing

        Try
            For Each VM_FeatureAndOperation As ViewModel_FeatureAndOperation In Me

                ' Dispatches on the runtime type name of the row's VM. Rows whose VM has any other
                ' type name are skipped, and a row whose VM is Nothing throws here.
                Select Case VM_FeatureAndOperation.VM.GetType().Name
                    Case "ViewModel_CSVFeature"
                        Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM_FeatureAndOperation.VM, ViewModel_CSVFeature)
                        If VM_CSVFeature Is Nothing Then Continue For

                        If String.Equals(VM_CSVFeature.ID, ID) Then
                            VM_FeatOrOPR = VM_FeatureAndOperation
                            Exit For
                        End If

                    ' An operation row matches on its own ID first, then on its main feature and
                    ' then on Feature1 through Feature7. Searching for a feature that an earlier
                    ' operation uses as Feature2 returns that operation row, even when a later row
                    ' is the feature itself.
                    Case "ViewModel_CSV_OPR"
                        If String.Equals(VM_FeatureAndOperation.ID, ID) Then
                            VM_FeatOrOPR = VM_FeatureAndOperation

                            Exit For

                        End If

                        Dim VM_CSV_OPR As ViewModel_CSV_OPR = CType(VM_FeatureAndOperation.VM, ViewModel_CSV_OPR)
                        If VM_CSV_OPR IsNot Nothing Then
                            If VM_CSV_OPR.VM_CSVFeature IsNot Nothing AndAlso String.Equals(VM_CSV_OPR.VM_CSVFeature.ID, ID) Then
                                VM_FeatOrOPR = VM_FeatureAndOperation

                                Exit For

                            End If
                            If VM_CSV_OPR.VM_Feature1 IsNot Nothing AndAlso String.Equals(VM_CSV_OPR.VM_Feature1.ID, ID) Then
                                VM_FeatOrOPR = VM_FeatureAndOperation

                                Exit For

                            End If
                            If VM_CSV_OPR.VM_Feature2 IsNot Nothing AndAlso String.Equals(VM_CSV_OPR.VM_Feature2.ID, ID) Then
                                VM_FeatOrOPR = VM_FeatureAndOperation

                                Exit For

                            End If
                            If VM_CSV_OPR.VM_Feature3 IsNot Nothing AndAlso String.Equals(VM_CSV_OPR.VM_Feature3.ID, ID) Then
                                VM_FeatOrOPR = VM_FeatureAndOperation

                                Exit For

                            End If
                            If VM_CSV_OPR.VM_Feature4 IsNot Nothing AndAlso String.Equals(VM_CSV_OPR.VM_Feature4.ID, ID) Then
                                VM_FeatOrOPR = VM_FeatureAndOperation

                                Exit For

                            End If
                            If VM_CSV_OPR.VM_Feature5 IsNot Nothing AndAlso String.Equals(VM_CSV_OPR.VM_Feature5.ID, ID) Then
                                VM_FeatOrOPR = VM_FeatureAndOperation

                                Exit For

                            End If
                            If VM_CSV_OPR.VM_Feature6 IsNot Nothing AndAlso String.Equals(VM_CSV_OPR.VM_Feature6.ID, ID) Then
                                VM_FeatOrOPR = VM_FeatureAndOperation

                                Exit For

                            End If
                            If VM_CSV_OPR.VM_Feature7 IsNot Nothing AndAlso String.Equals(VM_CSV_OPR.VM_Feature7.ID, ID) Then
                                VM_FeatOrOPR = VM_FeatureAndOperation

                                Exit For
                            End If
                        End If
                End Select
            Next

        Catch ex As Exception
            ' An exception leads here, and the function returns Nothing: every match exits the
            ' loop right after being stored, so nothing has been found when the loop fails.
            CustomMessageBox.Show(ex.Message, "ViewModel_FeaturesAndOperationsInExecutionOrder - FindOPRByID()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return VM_FeatOrOPR

    End Function


    ''' <summary>
    ''' Compares only each row's own ID, with String.Equals, and returns the first match in
    ''' collection order or Nothing. A row whose ID is Nothing matches an sID of Nothing.
    ''' </summary>
    Public Function Find_ByID(sID As String) As ViewModel_FeatureAndOperation
        Dim Target As ViewModel_FeatureAndOperation = Nothing

        Try
            For Each de As ViewModel_FeatureAndOperation In Me
                If String.Equals(de.ID, sID) Then
                    Target = de
                    Exit For
                End If
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_ESF - Find_ByID()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try


        Return Target
    End Function


    ''' <summary>
    ''' Shared, so callers can search any collection of feature view models. A Nothing collection
    ''' makes the For Each throw, the message box appears and Nothing is returned.
    ''' </summary>
    Public Shared Function FindByID_VMCSVFeature(ByVal sSearchID As String, ByVal CollectionOfVM_CSVFeature As Collection(Of ViewModel_CSVFeature)) As ViewModel_CSVFeature

        Dim VM_CSVFeature As ViewModel_CSVFeature = Nothing

        Try
            For Each de As ViewModel_CSVFeature In CollectionOfVM_CSVFeature
                If String.Equals(sSearchID, de.ID) Then
                    VM_CSVFeature = de
                    Exit For
                End If
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_ESF - FindByID_VMCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return VM_CSVFeature
    End Function


    ''' <summary>
    ''' Runs for every Add and Insert. Once the base has stored the item, Count is at least 1, so
    ''' HasItems becomes True. A failing base insert goes to the catch and leaves HasItems
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ViewModel_FeatureAndOperation)
        Try

            MyBase.InsertItem(index, item)

            If Me.Count > 0 Then
                Me.HasItems = True
            Else
                Me.HasItems = False
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_ESF - InsertItem()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' HasItems turns False only when the last row goes, so removing the only row leaves Count 0
    ''' and HasItems False. An out-of-range index throws on the Items read before the base call, and
    ''' the catch shows it instead of passing it to the caller.
    ''' </summary>
    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        Try

            Dim sItem As ViewModel_FeatureAndOperation = MyBase.Items(index)

            MyBase.RemoveItem(index)

            If Me.Count > 0 Then
                Me.HasItems = True
            Else
                Me.HasItems = False
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_ESF - RemoveItem()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shared helper used as the filter of CollectionView_MarkedFeatures. It throws when given
    ''' Nothing.
    ''' </summary>
    Public Shared Function IsMarkedForWriteIt(de As ViewModel_FeatureAndOperation) As Boolean
        Return de.IsMarkedForWriteIt
    End Function


#Region "Initializer"

    ''' <summary>
    ''' Sets up the title, the PCDLRN link, the CSV header, both collection views and the icon, in
    ''' that order. It returns True only when every step succeeds, and the constructors ignore the
    ''' result. It reads CSVFeaturesPresenter and WritePCDCommands, so both must be set before it is
    ''' called.
    ''' </summary>
    Private Function InitializeViewModel() As Boolean

        Dim blnDone As Boolean = False

        Dim MethodName As String = String.Format("{0} - {1}", NameOf(ViewModel_ESF), NameOf(InitializeViewModel))

        Try
            ' Written to the field, so no Title notification is raised. The default "Prüfplan"
            ' remains only if this lookup throws.
            Me._Title = MiscViewModelLocalization.GetString("DocumentContent_Prüfplan_Title")

            Me.WritePCDCommands.InitializePCD(Me.i_PCD, Me.i_Pp, Me.i_Cmds, Me.CSVFeaturesPresenter)

            _VM_CSVFileHeader = New ViewModel_CSVFileHeader(Me.CSVFeaturesPresenter)

            ' Rows whose IsMarkedForWriteIt is not True are hidden from this view.
            _CollectionView_MarkedFeatures = New ListCollectionView(CType(Me, IList)) With {
                .Filter = Function(x) IsMarkedForWriteIt(x)
            }

            ' Set through the property, so the notification is raised. The grouping call below
            ' needs this view to exist; against a Nothing view it changes nothing.
            Me.CollectionView_FeatureAndOperation = New ListCollectionView(CType(Me, IList)) With {
                .IsLiveGrouping = True
            }

            ' At this point the field still holds its default SETS. The feature constructor later
            ' re-applies the value saved in the settings.
            Get_GroupedCollectionViewFromSelectedGroupFilterTELRILIN(CType(Me.SelectedGroupFilterExportESF, ENUM_FILTER_TELRILIN))

            ' The pack URI points into the CSVToPCDConverter assembly. If creating the image
            ' throws, the message box appears and the method returns False, but every step above
            ' is already done.
            Dim BmpImage As New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Car.png"))
            Me.IconSource = BmpImage

            blnDone = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return blnDone
    End Function


    ''' <summary>
    ''' Clears both the sort and the group descriptions, then rebuilds them for the chosen filter.
    ''' The group key is always sorted first, so rows of one group stay together: under LAYER, rows
    ''' with SectionCutPlaneID P1 come before rows with P2 and are ordered by ID inside each group.
    ''' It returns True even when the view is Nothing, and False only after an exception.
    ''' </summary>
    Private Function Get_GroupedCollectionViewFromSelectedGroupFilterTELRILIN(Value As ENUM_FILTER_TELRILIN) As Boolean

        Dim MethodName As String = String.Format("{0} - {1}", NameOf(ViewModel_ESF), NameOf(Get_GroupedCollectionViewFromSelectedGroupFilterTELRILIN))

        Get_GroupedCollectionViewFromSelectedGroupFilterTELRILIN = False

        Try

            If Me.CollectionView_FeatureAndOperation IsNot Nothing Then

                Me.CollectionView_FeatureAndOperation.GroupDescriptions.Clear()
                Me.CollectionView_FeatureAndOperation.SortDescriptions.Clear()

                Dim GroupDescription As PropertyGroupDescription

                ' A value other than these three leaves the view ungrouped and unsorted, and the
                ' function still returns True.
                Select Case Value

                    Case ENUM_FILTER_TELRILIN.AUS
                        Me.CollectionView_FeatureAndOperation.SortDescriptions.Add(New SortDescription("SetID", System.ComponentModel.ListSortDirection.Ascending))
                        Me.CollectionView_FeatureAndOperation.SortDescriptions.Add(New SortDescription("ID", System.ComponentModel.ListSortDirection.Ascending))

                        GroupDescription = New PropertyGroupDescription("SetID")

                        Me.CollectionView_FeatureAndOperation.GroupDescriptions.Add(GroupDescription)

                    Case ENUM_FILTER_TELRILIN.SETS
                        Me.CollectionView_FeatureAndOperation.SortDescriptions.Add(New SortDescription("File_ID", System.ComponentModel.ListSortDirection.Ascending))
                        Me.CollectionView_FeatureAndOperation.SortDescriptions.Add(New SortDescription("ID", System.ComponentModel.ListSortDirection.Ascending))

                        GroupDescription = New PropertyGroupDescription("IsSymmetrical")

                        Me.CollectionView_FeatureAndOperation.GroupDescriptions.Add(GroupDescription)

                    Case ENUM_FILTER_TELRILIN.LAYER

                        Me.CollectionView_FeatureAndOperation.SortDescriptions.Add(New SortDescription("SectionCutPlaneID", System.ComponentModel.ListSortDirection.Ascending))
                        Me.CollectionView_FeatureAndOperation.SortDescriptions.Add(New SortDescription("ID", System.ComponentModel.ListSortDirection.Ascending))

                        GroupDescription = New PropertyGroupDescription("SectionCutPlaneID")

                        Me.CollectionView_FeatureAndOperation.GroupDescriptions.Add(GroupDescription)

                End Select

            End If

            Get_GroupedCollectionViewFromSelectedGroupFilterTELRILIN = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Function

    ''' <summary>
    ''' Applies to one row the group name it was dropped on under the SYMMETRICAL filter. sValue is
    ''' expected to be "True" or "False". The plane step uses CBool, which throws for other text and
    ''' makes the function return False. The Select Case further down silently ignores other text.
    ''' </summary>
    Private Function UpdateSymmetryValue(ByVal FeatureAndOperationView As ViewModel_FeatureAndOperation, ByVal sValue As String) As Boolean

        Dim blnDone As Boolean = False

        Try

            ' For a contour point, the row of its section cut plane, found by ID in the main view,
            ' gets the same value, even when the contour point has no wrapped command.
            ' SingleOrDefault throws when two rows share that ID.
            If FeatureAndOperationView.IsVWContourpoint Then

                Dim VM_CSV_OPR As ViewModel_CSV_OPR = TryCast(FeatureAndOperationView.VM, ViewModel_CSV_OPR)

                If VM_CSV_OPR IsNot Nothing Then
                    If VM_CSV_OPR.VM_SectionCutPlane IsNot Nothing Then

                        'Find SCP
                        Dim VM_FeatureAndOperation As ViewModel_FeatureAndOperation = Me.CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).Where(Function(x) String.Equals(x.ID, VM_CSV_OPR.VM_SectionCutPlane.ID)).SingleOrDefault

                        If VM_FeatureAndOperation IsNot Nothing Then
                            VM_FeatureAndOperation.IsSymmetrical = CBool(sValue)
                        End If
                    End If
                End If
            End If


            ' Rows without a wrapped command change only through the plane step above. For a row
            ' with one, the layer and the command's "Symmetrical" toolkit data are rewritten even
            ' when sValue matched neither case and IsSymmetrical kept its old value.
            If FeatureAndOperationView.WrappedCmd IsNot Nothing Then

                'Parse for True or False value
                Select Case sValue
                    ' Under Option Compare Text these cases ignore case, so "true" also sets True.
                    Case "True"
                        FeatureAndOperationView.IsSymmetrical = True
                    Case "False"
                        FeatureAndOperationView.IsSymmetrical = False
                End Select

                'Update Layer in ViewModel
                FeatureAndOperationView.UpdateLayerInViewModel()

                'Update Layer in WrappedCmd
                FeatureAndOperationView.WrappedCmd.PutToolkitData(CType(FeatureAndOperationView.IsSymmetrical, Object), "Symmetrical")

            End If

            blnDone = True

        Catch ex As Exception

            Dim mt As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", NameOf(ViewModel_ESF), NameOf(UpdateSymmetryValue))

            CustomMessageBox.Show(ex.Message, mt, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return blnDone

    End Function


#End Region


#Region "Commands"


#Region "Command_GroupSelected"
    Protected _Command_GroupSelected As RelayCommand
    ''' <summary>
    ''' Created on first read and reused afterwards. Executing it opens the add-new-set dialog
    ''' through Command_AddNewSet, and it can always execute.
    ''' </summary>
    Public ReadOnly Property Command_GroupSelected As RelayCommand
        Get
            If _Command_GroupSelected Is Nothing Then
                _Command_GroupSelected = New RelayCommand(AddressOf Command_AddNewSet, Function() True)
            End If
            Return _Command_GroupSelected
        End Get
    End Property
#End Region

#Region "Command_RemoveAllSETIDs"
    Private _Command_RemoveAllSets As RelayCommand
    Public ReadOnly Property Command_RemoveAllSets As RelayCommand
        Get
            If _Command_RemoveAllSets Is Nothing Then
                _Command_RemoveAllSets = New RelayCommand(AddressOf Execute_Command_RemoveAllSets, Function() True)
            End If
            Return _Command_RemoveAllSets
        End Get
    End Property

    ''' <summary>
    ''' Only the group descriptions are replaced, so the sort descriptions of the current filter
    ''' stay in force. The result groups by SetID, with IsSortedList True and IsUnsortedList False.
    ''' SelectedGroupFilterExportESF and the saved setting are left unchanged.
    ''' </summary>
    Private Sub Execute_Command_RemoveAllSets()

        Me.CollectionView_FeatureAndOperation.GroupDescriptions.Clear()
        Dim GroupDescription As New PropertyGroupDescription("SetID")
        Me.CollectionView_FeatureAndOperation.GroupDescriptions.Add(GroupDescription)
        Me.IsSortedList = True

    End Sub
#End Region

#Region "Command_CreateSets"
    Private _Command_CreateSets As RelayCommand
    Public ReadOnly Property Command_CreateSets As RelayCommand
        Get
            If _Command_CreateSets Is Nothing Then
                _Command_CreateSets = New RelayCommand(AddressOf Execute_Command_CreateSets, Function() True)
            End If
            Return _Command_CreateSets
        End Get
    End Property

    ''' <summary>
    ''' Performs exactly the same steps as Execute_Command_RemoveAllSets.
    ''' </summary>
    Private Sub Execute_Command_CreateSets()
        Me.CollectionView_FeatureAndOperation.GroupDescriptions.Clear()

        Dim GroupDescription As New PropertyGroupDescription("SetID")
        Me.CollectionView_FeatureAndOperation.GroupDescriptions.Add(GroupDescription)

        Me.IsSortedList = True
    End Sub
#End Region

#Region "Command_SwapSymmetry_Click"
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Command_SwapSymmetry As RelayCommand
    Public ReadOnly Property Command_SwapSymmetry As RelayCommand
        Get
            If _Command_SwapSymmetry Is Nothing Then
                _Command_SwapSymmetry = New RelayCommand(AddressOf SwapSymmetry, Function() True)
            End If
            Return _Command_SwapSymmetry
        End Get
    End Property
#End Region


#Region "Command_MarkGroup_Click"
    <Browsable(False)>
    Protected _Command_MarkGroup As RelayCommand
    ''' <summary>
    ''' The parameter must be the CollectionViewGroup of a group header. MethodName is recomputed on
    ''' each read, but the lambdas keep the value from the read that created the command.
    ''' </summary>
    Public ReadOnly Property Command_MarkGroup As RelayCommand
        Get
            Dim MethodName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", NameOf(ViewModel_ESF), NameOf(Command_MarkGroup))

            If _Command_MarkGroup Is Nothing Then
                _Command_MarkGroup = New RelayCommand(Sub(Parameter As Object)

                                                          Try

                                                              ' A missing or non-group parameter throws inside the
                                                              ' Try, so the user sees the message box rather than
                                                              ' an unhandled exception.
                                                              If Parameter Is Nothing Then : Throw New ArgumentNullException("Parameter") : End If
                                                              Dim SelectedGroup As CollectionViewGroup = TryCast(Parameter, CollectionViewGroup)
                                                              If SelectedGroup Is Nothing Then : Throw New ArgumentNullException("SelectedGroup") : End If

                                                              For Each VM_FeatureAndOperation As ViewModel_FeatureAndOperation In SelectedGroup.Items
                                                                  VM_FeatureAndOperation.IsMarkedForWriteIt = True
                                                              Next

                                                          Catch ex As Exception
                                                              CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
                                                          End Try

                                                      End Sub, Function(Parameter As Object)

                                                                   Try

                                                                       If Parameter Is Nothing Then : Return False : End If
                                                                       Dim SelectedGroup As CollectionViewGroup = TryCast(Parameter, CollectionViewGroup)
                                                                       If SelectedGroup Is Nothing Then : Exit Try : End If

                                                                       ' Enabled only while the group holds at least one
                                                                       ' unmarked row: with three rows and one unmarked it
                                                                       ' is enabled, and with all three marked it is not. A
                                                                       ' non-group parameter leaves the Try and ends at
                                                                       ' Return False.
                                                                       If SelectedGroup.Items.Where(Function(x As ViewModel_FeatureAndOperation) x.IsMarkedForWriteIt = False).ToList.Count > 0 Then : Return True : End If

                                                                   Catch ex As Exception
                                                                       CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
                                                                   End Try

                                                                   Return False

                                                               End Function)
            End If
            Return _Command_MarkGroup
        End Get
    End Property
#End Region

#Region "Command_UnmarkGroup_Click"
    <Browsable(False)>
    Protected _Command_UnmarkGroup As RelayCommand
    ''' <summary>
    ''' Mirror of Command_MarkGroup: it clears IsMarkedForWriteIt for every row in the group and is
    ''' enabled only while at least one row in the group is marked.
    ''' </summary>
    Public ReadOnly Property Command_UnmarkGroup As RelayCommand
        Get
            Dim MethodName As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", NameOf(ViewModel_ESF), NameOf(Command_UnmarkGroup))

            If _Command_UnmarkGroup Is Nothing Then
                _Command_UnmarkGroup = New RelayCommand(Sub(Parameter As Object)

                                                            Try

                                                                If Parameter Is Nothing Then : Throw New ArgumentNullException("Parameter") : End If
                                                                Dim SelectedGroup As CollectionViewGroup = TryCast(Parameter, CollectionViewGroup)
                                                                If SelectedGroup Is Nothing Then : Throw New ArgumentNullException("SelectedGroup") : End If

                                                                For Each VM_FeatureAndOperation As ViewModel_FeatureAndOperation In SelectedGroup.Items
                                                                    VM_FeatureAndOperation.IsMarkedForWriteIt = False
                                                                Next

                                                            Catch ex As Exception
                                                                CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
                                                            End Try

                                                        End Sub, Function(Parameter As Object)

                                                                     Try

                                                                         If Parameter Is Nothing Then : Return False : End If
                                                                         Dim SelectedGroup As CollectionViewGroup = TryCast(Parameter, CollectionViewGroup)
                                                                         If SelectedGroup Is Nothing Then : Exit Try : End If

                                                                         If SelectedGroup.Items.Where(Function(x As ViewModel_FeatureAndOperation) x.IsMarkedForWriteIt = True).ToList.Count > 0 Then : Return True : End If

                                                                     Catch ex As Exception
                                                                         CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
                                                                     End Try

                                                                     Return False

                                                                 End Function)
            End If
            Return _Command_UnmarkGroup
        End Get
    End Property
#End Region

#Region "Command_CloseDocument_Click"
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Command_CloseDocument As RelayCommand
    Public ReadOnly Property Command_CloseDocument As RelayCommand
        Get

            Dim MethodName As String = String.Format("{0}- {1}", NameOf(ViewModel_ESF), NameOf(Command_CloseDocument))

            If _Command_CloseDocument Is Nothing Then
                ' Removes this pane and its own section cut planes pane, if that one is open.
                _Command_CloseDocument = New RelayCommand(Sub()
                                                              Try

                                                                  ' With WorkspaceView Nothing, nothing is removed and
                                                                  ' no message appears.
                                                                  If Me.WorkspaceView IsNot Nothing Then
                                                                      Me.WorkspaceView._files.Remove(Me)
                                                                      Dim sCol As Object = Me.SectionCutPlanesESFView

                                                                      If sCol IsNot Nothing Then
                                                                          Me.WorkspaceView._files.Remove(sCol)
                                                                      End If
                                                                  End If

                                                              Catch ex As Exception
                                                                  CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
                                                              End Try
                                                          End Sub, Function() True)
            End If
            Return _Command_CloseDocument
        End Get
    End Property
#End Region


#Region "CommandMouseDoubleClick"
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CommandMouseDoubleClick As RelayCommand
    Public ReadOnly Property CommandMouseDoubleClick() As RelayCommand
        Get
            If _CommandMouseDoubleClick Is Nothing Then
                _CommandMouseDoubleClick = New RelayCommand(AddressOf Get_DialogFromDoubleClick, Function() True)
            End If
            Return _CommandMouseDoubleClick
        End Get
    End Property
#End Region

#Region "Command_ShowSectionCutPlanes_Click"
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Command_ShowSectionCutPlanes As RelayCommand
    Public ReadOnly Property Command_ShowSectionCutPlanes As RelayCommand
        Get

            Dim MethodName As String = String.Format("{0}- {1}", NameOf(ViewModel_ESF), NameOf(Command_ShowSectionCutPlanes))

            If _Command_ShowSectionCutPlanes Is Nothing Then
                ' Selecting comes first, so an already open pane is also marked selected; the
                ' Contains check only decides whether to add it. A Nothing SectionCutPlanesESFView
                ' throws on that first line, and only the message box appears.
                _Command_ShowSectionCutPlanes = New RelayCommand(Sub()

                                                                     Try

                                                                         ' Adds the instance only when it is not already in
                                                                         ' _files. For instances built without features,
                                                                         ' SectionCutPlanesESFView is Nothing.
                                                                         Me.SectionCutPlanesESFView.IsSelected = True
                                                                         If Not Me.WorkspaceView._files.Contains(Me.SectionCutPlanesESFView) Then
                                                                             Me.WorkspaceView._files.Add(Me.SectionCutPlanesESFView)
                                                                         End If

                                                                     Catch ex As Exception
                                                                         CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
                                                                     End Try

                                                                 End Sub, Function() True)
            End If
            Return _Command_ShowSectionCutPlanes
        End Get
    End Property
#End Region

#End Region

#Region "Implements GongSolutions"

    ''' <summary>
    ''' The default handler sets the usual effects first, and this method then narrows them. A
    ''' position outside any group gets no effect.
    ''' </summary>
    Private Sub DragOver(dropInfo As IDropInfo) Implements IDropTarget.DragOver

        GongSolutions.Wpf.DragDrop.DragDrop.DefaultDropHandler.DragOver(dropInfo)

        Dim VM_FeioOP As ViewModel_FeatureAndOperation = TryCast(dropInfo.Data, ViewModel_FeatureAndOperation)
        ' Only a single dragged row is checked. When several rows are dragged, Data is a
        ' collection, the TryCast gives Nothing and a plane among them is not refused here.
        If VM_FeioOP IsNot Nothing Then

            If VM_FeioOP.IsVWPlane Then
                dropInfo.EffectText = "Can't drag a single section cut plane"
                dropInfo.Effects = DragDropEffects.None
            End If

        End If

        If dropInfo.TargetGroup Is Nothing Then
            dropInfo.Effects = DragDropEffects.None
        End If


    End Sub


    ''' <summary>WPF dragdrop</summary>
    Private Sub Drop(dropInfo As IDropInfo) Implements IDropTarget.Drop

        ' The default handler runs first. The code after it writes the target group's name into
        ' the dropped rows and into PCDLRN, depending on the active group filter.
        Try
            Dim VM_FeatureAndOperation As ViewModel_FeatureAndOperation

            GongSolutions.Wpf.DragDrop.DragDrop.DefaultDropHandler.Drop(dropInfo)

            ' sGroupIDTo is the target group's Name as text, that is, the value of the grouping
            ' property for that group. It stays empty for a group whose Name is Nothing.
            Dim sGroupIDTo As String = String.Empty
            If dropInfo.TargetGroup.Name IsNot Nothing Then
                sGroupIDTo = dropInfo.TargetGroup.Name.ToString()
            End If

            If dropInfo.TargetGroup Is Nothing Then
                dropInfo.Effects = DragDropEffects.None
            End If


            ' Only SETS and SYMMETRICAL are handled. Under any other filter the drop changes
            ' nothing beyond what the default handler did.
            Select Case Me.SelectedGroupFilterExportESF
                Case ENUM_FILTER_EXPORT_ESF.SETS

                    ' Several dragged rows arrive as a list. Each plane row takes the group name
                    ' as SetID, and each row with a wrapped command gets it both as SetID and as
                    ' "Set" toolkit data. Unlike the single-row path, these rows' SET_ assignments
                    ' are not rewritten. An element that is not a ViewModel_FeatureAndOperation
                    ' fails the conversion and ends the drop in the catch.
                    Dim ListOfVMFeatureAndOperation As IEnumerable(Of Object) = TryCast(dropInfo.Data, IEnumerable(Of Object))
                    If ListOfVMFeatureAndOperation IsNot Nothing Then
                        For Each VM_FeatureAndOperation In ListOfVMFeatureAndOperation

                            If VM_FeatureAndOperation.IsVWPlane Then
                                VM_FeatureAndOperation.SetID = sGroupIDTo
                            End If

                            If VM_FeatureAndOperation.WrappedCmd IsNot Nothing Then
                                VM_FeatureAndOperation.WrappedCmd.PutToolkitData(CObj(sGroupIDTo), "Set")
                                VM_FeatureAndOperation.SetID = sGroupIDTo
                            End If

                        Next
                    End If


                    ' A single dragged row gets the same updates. In addition, when a SET_<ID>
                    ' assignment exists, its right side becomes the group name wrapped in double
                    ' quotes, so group ESF_XY is written as ESF_XY in quotes.
                    VM_FeatureAndOperation = TryCast(dropInfo.Data, ViewModel_FeatureAndOperation)
                    If VM_FeatureAndOperation IsNot Nothing Then

                        If VM_FeatureAndOperation.IsVWPlane Then
                            VM_FeatureAndOperation.SetID = sGroupIDTo
                        End If

                        If VM_FeatureAndOperation.WrappedCmd IsNot Nothing Then
                            VM_FeatureAndOperation.WrappedCmd.PutToolkitData(CObj(sGroupIDTo), "Set")
                            VM_FeatureAndOperation.SetID = sGroupIDTo
                        End If

                        'Aendern von SET_FA_Asymmetric = "ESF_AS" in SET_FA_Asymmetric = "ESF_XY"
                        Dim FoundSetCmd As Common.PCDWrapper.ClsCommandWrapper = wAssignCmdsList.Where(Function(x) String.Equals(x.WFlowControl.AssignmentCommand.LeftSideOfExpression, "SET_" & VM_FeatureAndOperation.ID)).FirstOrDefault
                        If FoundSetCmd IsNot Nothing Then
                            Dim sAssignedValue As String = String.Format("""{0}""", sGroupIDTo)
                            FoundSetCmd.WFlowControl.SetRightSideOfAssignment(sAssignedValue)

                            VM_FeatureAndOperation.SetID = sGroupIDTo

                            ' Pauses execution only while a debugger is attached; otherwise this
                            ' line has no effect.
                            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                        End If

                    End If

                Case ENUM_FILTER_EXPORT_ESF.SYMMETRICAL
                    '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                    ' Fall Drag&Drop von links nach rechts und Symmetry wird in UpdateSymmetryValue() aktualisiert
                    '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<

                    Dim lst As IEnumerable(Of Object) = TryCast(dropInfo.Data, IEnumerable(Of Object))
                    ' Each dropped row, whether part of a list or dropped alone, passes the group
                    ' name to UpdateSymmetryValue, and the return value is ignored.
                    If lst IsNot Nothing Then
                        For Each VM_FeatureAndOperation In lst
                            UpdateSymmetryValue(VM_FeatureAndOperation, sGroupIDTo)
                        Next
                    End If

                    VM_FeatureAndOperation = TryCast(dropInfo.Data, ViewModel_FeatureAndOperation)
                    If VM_FeatureAndOperation IsNot Nothing Then
                        UpdateSymmetryValue(VM_FeatureAndOperation, sGroupIDTo)
                    End If


            End Select


        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_ESF - IDropTarget_Drop()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Empty bodies that satisfy IDropTarget; all drag feedback comes from DragOver.
    ''' </summary>
    Public Sub DragEnter(dropInfo As IDropInfo) Implements IDropTarget.DragEnter
    End Sub

    Public Sub DragLeave(dropInfo As IDropInfo) Implements IDropTarget.DragLeave
    End Sub

    Public Sub DropHint(dropHintInfo As IDropHintInfo) Implements IDropTarget.DropHint
    End Sub

#End Region

#Region "Implements IViewModel"

    ''' <summary>
    ''' Auto-implemented, so setting them raises no change notification. IconSource is assigned
    ''' once, in InitializeViewModel.
    ''' </summary>
    Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId
    Public Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSelected As Boolean
    Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
        Get
            Return Me._IsSelected
        End Get
        Set(value As Boolean)
            Me._IsSelected = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("IsSelected"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsActive As Boolean
    ''' <summary>
    ''' Every read also sets the presenter's IsVWMPInActive to the opposite of the stored value, so
    ''' the presenter flag changes when IsActive is read, not when it is set. Reading it throws
    ''' while CSVFeaturesPresenter is Nothing.
    ''' </summary>
    Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
        Get
            If Me._IsActive Then
                CSVFeaturesPresenter.IsVWMPInActive = False
            Else
                CSVFeaturesPresenter.IsVWMPInActive = True
            End If

            Return Me._IsActive
        End Get
        Set(value As Boolean)
            Me._IsActive = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("IsActive"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Title As String = "Prüfplan"
    ''' <summary>
    ''' The default "Prüfplan" is overwritten with the localized title in InitializeViewModel.
    ''' </summary>
    Public Property Title() As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
        Get
            Return Me._Title
        End Get
        Set(ByVal value As String)
            Me._Title = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("Title"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CanClose As Boolean = True
    Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
        Get
            Return Me._CanClose
        End Get
        Set(ByVal value As Boolean)
            Me._CanClose = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("CanClose"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsVisible As Boolean = False
    Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
        Get
            Return Me._IsVisible
        End Get
        Set(value As Boolean)
            Me._IsVisible = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("IsVisible"))
        End Set
    End Property
#End Region

#Region "Command_AddNewSet"

    ''' <summary>
    ''' The parameter is ignored; this only lets Command_AddNewSet be called with one argument.
    ''' </summary>
    Private Sub Execute_Command_AddNewSet(ByVal Parameter As Object)
        Call Command_AddNewSet()
    End Sub


    ''' <summary>Hiermit wird ein SetID einem neuen Set hinzugefügt</summary>
    Private Sub Command_AddNewSet()

        ' The dialog is modal. Nothing changes unless it returns True, so cancelling or closing it
        ' leaves every row untouched.
        Dim WindowView As Window_AddNewSet = New Window_AddNewSet(Me.WorkspaceView)

        WindowView.ShowDialog()

        If WindowView.DialogResult IsNot Nothing Then
            If WindowView.DialogResult.Value Then

                'Selektierte Einträge zuweisen
                For Each VM_FeatureAndOperation As ViewModel_FeatureAndOperation In Me.SelectedFeatAndOPR

                    ' Every selected row in the main view takes the dialog's SetID: plane rows
                    ' directly, rows with a wrapped command also in the "Set" toolkit data, and
                    ' rows with a SET_<ID> assignment also in that assignment, written in quotes.
                    ' A selected row that has none of these keeps its SetID.
                    If VM_FeatureAndOperation.IsVWPlane Then
                        VM_FeatureAndOperation.SetID = WindowView.SetID
                    End If

                    Dim WrappedCmd As Common.PCDWrapper.ClsCommandWrapper = VM_FeatureAndOperation.WrappedCmd
                    If WrappedCmd IsNot Nothing Then
                        VM_FeatureAndOperation.SetID = WindowView.SetID
                        WrappedCmd.PutToolkitData(CObj(WindowView.SetID), "Set")
                    End If

                    'Aendern von SET_FA_Asymmetric = "ESF_AS" in SET_FA_Asymmetric = "ESF_XY"
                    Dim FoundSetCmd As Common.PCDWrapper.ClsCommandWrapper = wAssignCmdsList.Where(Function(x) String.Equals(x.WFlowControl.AssignmentCommand.LeftSideOfExpression, "SET_" & VM_FeatureAndOperation.ID)).FirstOrDefault
                    If FoundSetCmd IsNot Nothing Then
                        Dim sAssignedValue As String = String.Format("""{0}""", WindowView.SetID)
                        FoundSetCmd.WFlowControl.SetRightSideOfAssignment(sAssignedValue)

                        VM_FeatureAndOperation.SetID = WindowView.SetID

                        If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                    End If

                Next

            End If
        End If


    End Sub

#End Region

#Region "Command_SwapSymmetry"

    ''' <summary>Hiermit wird Set = "SymSet..." als Symmetrisch bzw. Asymmetrisch markiert</summary>
    Private Sub Execute_Command_SwapSymmetry(ByVal Parameter As Object)
        ' The parameter is ignored; this only lets SwapSymmetry be called with one argument.
        Call SwapSymmetry()
    End Sub

    ''' <summary>
    ''' Toggles IsSymmetrical for each selected row whose PCDLRN command, looked up in i_Cmds by the
    ''' row's ID, has Type 32000 when read as an integer; other selected rows stay as they are. The
    ''' command's "Symmetrical" toolkit data and the row's layer are updated along with the row.
    ''' </summary>
    Private Sub SwapSymmetry()

        Dim bIsSymmetrical As Boolean

        For Each VM_FeatureAndOperation As ViewModel_FeatureAndOperation In Me.SelectedFeatAndOPR
            bIsSymmetrical = Not VM_FeatureAndOperation.IsSymmetrical

            ' When i_Cmds is Nothing, the method returns on the first selected row, before any
            ' change and before the refresh. With no selected rows the loop does not run and only
            ' the refresh happens.
            If i_Cmds Is Nothing Then Exit Sub

            Dim PCDLRN_Command As PCDLRN.Command = i_Cmds.Item(VM_FeatureAndOperation.ID)

            If PCDLRN_Command IsNot Nothing Then
                If CInt(PCDLRN_Command.Type) = 32000 Then
                    PCDLRN_Command.PutToolkitData(CType(bIsSymmetrical, Object), "Symmetrical")

                    VM_FeatureAndOperation.IsSymmetrical = bIsSymmetrical

                    'Update Layer in ViewModel
                    VM_FeatureAndOperation.UpdateLayerInViewModel()

                    ' A contour point passes its new value on to its section cut plane row. Order
                    ' matters when that plane row is selected too: if it is handled later in the
                    ' loop, it is toggled again from the value it was just given, so the plane
                    ' ends up opposite to the contour point.
                    If VM_FeatureAndOperation.IsVWContourpoint Then
                        Dim VM_CSV_OPR As ViewModel_CSV_OPR = TryCast(VM_FeatureAndOperation.VM, ViewModel_CSV_OPR)

                        If VM_CSV_OPR IsNot Nothing Then

                            If VM_CSV_OPR.VM_SectionCutPlane IsNot Nothing Then

                                Dim VM_SectionCutPlaneFeatureAndOperationView As ViewModel_FeatureAndOperation = Me.CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).Where(Function(x) String.Equals(x.ID, VM_CSV_OPR.VM_SectionCutPlane.ID)).SingleOrDefault
                                If VM_SectionCutPlaneFeatureAndOperationView IsNot Nothing Then
                                    VM_SectionCutPlaneFeatureAndOperationView.IsSymmetrical = bIsSymmetrical

                                End If
                            End If
                        End If

                    End If

                End If
            End If
        Next

        ' Refresh re-sorts and regroups the main view, so when the view is grouped by
        ' IsSymmetrical, rows move into their new group.
        CollectionView_FeatureAndOperation.Refresh()

    End Sub
#End Region


#Region "Command_MouseDoubleClick"

    ''' <summary>
    ''' CType converts the parameter outside any Try, so a value that is neither a row nor Nothing
    ''' throws InvalidCastException here.
    ''' </summary>
    Private Sub Execute_CommandMouseDoubleClick(ByVal Parameter As Object)
        Call Get_DialogFromDoubleClick(CType(Parameter, ViewModel_FeatureAndOperation))
    End Sub

    ''' <summary>
    ''' Opens the PCDLRN dialog of the command whose ID matches the row's, searched among the part
    ''' programs attached in the presenter's VM_Funktionsmasse. Nothing happens when i_Cmds or the
    ''' row is Nothing, or when no command is found.
    ''' </summary>
    Private Sub Get_DialogFromDoubleClick(ByVal FeatAndOprPresenter As ViewModel_FeatureAndOperation)

        Dim ModulName As String = String.Format("{0} - {1}", "ViewModel_Einstellpunkte", "CommandMouseDoubleClick")

        Try
            If i_Cmds Is Nothing Then Exit Sub
            If FeatAndOprPresenter Is Nothing Then Exit Sub

            Dim Cmd As PCDLRN.Command = ClsGiveMe.FeatureCmdFromAnyAttachedPP(Me.CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs, FeatAndOprPresenter.ID, Me.i_PCD)
            If Cmd IsNot Nothing Then
                Cmd.Dialog()
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ModulName, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try


    End Sub

#End Region


End Class

End Namespace
