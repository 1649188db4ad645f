' Acts as the view model for a dockable pane in which features found only in the part program are
' paired with features found only in the CSV list. The constructor takes a ViewModel_CSVFeatures
' presenter and builds three filtered ListCollectionViews over the presenter's single feature
' collection, so every view shows the same item objects, each under a different flag-based
' predicate. The Find_ methods search the CSV-only view for a partner of a given part-program
' feature: by a regex on the ID, by a distance threshold, or by plain nearest centre.
' MapFeaturesFromBackgroundworker resets the used-for-mapping flags and hands the actual mapping
' to ClsAutoMappenFeatures on a BackgroundWorker. Mark and unmark commands toggle
' IsMarkedForMapping on a whole view or on the current selection, and the remaining properties
' serve the AvalonDock pane.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Common.BasisKlassen.RelayCommand
Imports Common.Math.WAI
Imports Common.MTObservableCollection
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVConverter.ViewModel
Imports PCDLRN
Imports CSVToPCDConverter_NS.ClsCSVConverter

Namespace ViewModel
''' <summary>
''' This class contains properties bound to the third working pane of the software.
''' </summary>


Public Class ViewModel_MappenClass


    Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable


    ''' <summary>
    ''' Both fields are filled at the start of each background mapping run from the views of
    ''' CSVFeaturesPresenter.VM_Mappen, not from the views of this instance directly.
    ''' </summary>
    Private VM_FeaturesInPP As ListCollectionView
    Private VM_FeaturesMarkedAndMapped As ListCollectionView


    ''' <summary>
    ''' Taken from the presenter in the constructor; MapFeaturesFromBackgroundworker uses it to show
    ''' the status bar timer and progress before the worker starts.
    ''' </summary>
    Private VM_MainWindow As ViewModel_MainWindow


    ''' <summary>
    ''' Leaves the presenter, workspace and views as Nothing, so CONST_Threshold falls back to 1,
    ''' VM_PCD yields Nothing and Title keeps its "Settings" default.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' All state is pulled from the presenter, which must already expose VM_MainWindow, the
    ''' execution-order feature collection and the Avalon workspace.
    ''' </summary>
    Public Sub New(ByRef _ViewModel_CSVFeatures As ViewModel_CSVFeatures)

        Dim myCaption As String = $"{NameOf(ViewModel_MappenClass)} - Sub New()"
        ' Any exception is shown in a message box and swallowed, so a failure part way through
        ' leaves an object whose later fields and views are still Nothing.
        Try

            _CSVFeaturesPresenter = _ViewModel_CSVFeatures

            VM_MainWindow = Me.CSVFeaturesPresenter.VM_MainWindow

            _VM_Features = Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            _VM_Workspace = Me.CSVFeaturesPresenter.VM_AvalonWorkspace

            Title = MiscViewModelLocalization.GetString("Mappen_Title")
            IconSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Mappen.png"))


            ' All three views wrap the same source collection, so a flag change on one item can
            ' move it between views. A ListCollectionView re-runs its filter only when it is
            ' refreshed or its source collection changes, so flag edits inside items alone do not
            ' update what a view shows.
            _CollectionView_FeaturesOnlyInPP = New ListCollectionView(CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder)
            _CollectionView_FeaturesOnlyInPP.Filter = AddressOf IsFeatureOnlyPresentInPP

            _CollectionView_FeaturesOnlyInCSV = New ListCollectionView(CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder)
            _CollectionView_FeaturesOnlyInCSV.Filter = AddressOf IsFeatureOnlyPresentInCSV


            ' Keeps items that are both fully mapped and marked for writing, as decided by
            ' IsMappedFeatureMarked.
            _CollectionView_MarkedMappedFeatures = New ListCollectionView(CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder)
            _CollectionView_MarkedMappedFeatures.Filter = AddressOf IsMappedFeatureMarked

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, myCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the mapping threshold from the presenter's CSV settings, and returns 1 when no
    ''' presenter is set.
    ''' </summary>
    Private ReadOnly Property CONST_Threshold As Double
        Get
            If Me.CSVFeaturesPresenter IsNot Nothing Then Return Me.CSVFeaturesPresenter.VM_CSVSettings.Threshold_Mappen Else Return 1
        End Get
    End Property


    ''' <summary>
    ''' This is just a shortcut to the PCD object and should never be written to
    ''' </summary>
    Public ReadOnly Property VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
        Get
            ' The null-conditional makes this Nothing while VM_Workspace is unset. Setting
            ' VM_Workspace does not raise a change notification for this property.
            Return VM_Workspace?.VM_PCD
        End Get
    End Property

    ''' <summary>
    ''' Only forwards to the base insert, so items added to this collection get no extra handling.
    ''' </summary>
    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ViewModel_FeatureAndOperation)
        'call base behavior
        MyBase.InsertItem(index, item)

    End Sub

    ''' <remarks>
    ''' This property came from the logic in this
    ''' https://msdn.microsoft.com/en-us/magazine/dn237302.aspx?f=255&MSPPError=-2147217396
    ''' </remarks>
    Public Property SelectedItem As ViewModel_FeatureAndOperation
        Get
            Return _SelectedItem
        End Get
        Set(value As ViewModel_FeatureAndOperation)
            _SelectedItem = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedItem)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _SelectedItem As ViewModel_FeatureAndOperation
    ''' <summary>
    ''' Kept apart from SelectedItem so that the mapping pane can have its own current item with its
    ''' own change notification.
    ''' </summary>
    Public Property SelectedItemInMappingPane As ViewModel_FeatureAndOperation


        Get
            Return Me._SelectedItemInMappingPane
        End Get
        Set(value As ViewModel_FeatureAndOperation)
            Me._SelectedItemInMappingPane = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedItemInMappingPane)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _SelectedItemInMappingPane As ViewModel_FeatureAndOperation
    ''' <summary>
    ''' Starts as an empty collection rather than Nothing, so the mark and unmark selected commands
    ''' can loop over it before the view has assigned anything.
    ''' </summary>
    Protected _SelectedFeatAndOPR As ObservableCollection(Of ViewModel_FeatureAndOperation) = New ObservableCollection(Of ViewModel_FeatureAndOperation)


    ''' <summary>        Property Name: SelectedFeatAndOPR         </summary>
    Public Property SelectedFeatAndOPR As ObservableCollection(Of ViewModel_FeatureAndOperation)
        Get
            Return Me._SelectedFeatAndOPR
        End Get
        Set(ByVal myIEnumerable As ObservableCollection(Of ViewModel_FeatureAndOperation))
            Me._SelectedFeatAndOPR = myIEnumerable
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedFeatAndOPR)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _SelectedItems_OnlyPPFeatures As IList
    Public Property SelectedItems_OnlyPPFeatures As IList
        Get
            Return Me._SelectedItems_OnlyPPFeatures
        End Get
        Set(value As IList)
            Me._SelectedItems_OnlyPPFeatures = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedItems_OnlyPPFeatures)))
        End Set
    End Property

#Region "Workspace Properties"
    ''' <summary>
    ''' Has no null guard, unlike VM_PCD and CONST_Threshold: it needs CSVFeaturesPresenter to be
    ''' set, or reading it throws.
    ''' </summary>
    Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
        Get
            Return Me.CSVFeaturesPresenter.Localize
        End Get
    End Property

    Public Property VM_Workspace As ViewModel_Workspace
        Get
            Return _VM_Workspace
        End Get
        Set(value As ViewModel_Workspace)
            _VM_Workspace = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(VM_Workspace)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_Workspace As ViewModel_Workspace

    Public Property CSVFeaturesPresenter As ViewModel_CSVFeatures
        Get
            Return _CSVFeaturesPresenter
        End Get
        Set(value As ViewModel_CSVFeatures)
            _CSVFeaturesPresenter = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CSVFeaturesPresenter)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CSVFeaturesPresenter As ViewModel_CSVFeatures

    Public Property VM_Features As ViewModel_FeaturesAndOperationsInExecutionOrder
        Get
            Return _VM_Features
        End Get
        Set(value As ViewModel_FeaturesAndOperationsInExecutionOrder)
            _VM_Features = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(VM_Features)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_Features As ViewModel_FeaturesAndOperationsInExecutionOrder

    Public Property CollectionView_FeaturesOnlyInPP As ICollectionView
        Get
            Return _CollectionView_FeaturesOnlyInPP
        End Get
        Set(value As ICollectionView)
            _CollectionView_FeaturesOnlyInPP = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CollectionView_FeaturesOnlyInPP)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CollectionView_FeaturesOnlyInPP As ICollectionView

    Public Property CollectionView_FeaturesOnlyInCSV As ICollectionView
        Get
            Return _CollectionView_FeaturesOnlyInCSV
        End Get
        Set(value As ICollectionView)
            _CollectionView_FeaturesOnlyInCSV = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CollectionView_FeaturesOnlyInCSV)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CollectionView_FeaturesOnlyInCSV As ICollectionView

    Public Property CollectionView_MarkedMappedFeatures As ICollectionView
        Get
            Return _CollectionView_MarkedMappedFeatures
        End Get
        Set(value As ICollectionView)
            _CollectionView_MarkedMappedFeatures = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CollectionView_MarkedMappedFeatures)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CollectionView_MarkedMappedFeatures As ICollectionView

    Public Property CollectionView_FeaturesSelectedForMapping As ICollectionView
        Get
            Return _CollectionView_FeaturesSelectedForMapping
        End Get
        Set(value As ICollectionView)
            _CollectionView_FeaturesSelectedForMapping = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CollectionView_FeaturesSelectedForMapping)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CollectionView_FeaturesSelectedForMapping As ICollectionView


    ''' <summary>
    ''' Starts at 0 and raises a change notification on each set, so a bound label follows every
    ''' assignment.
    ''' </summary>
    Public Property Counter_MappedAndMarked As Integer
        Get
            Return _Counter_MappedAndMarked
        End Get
        Set(value As Integer)
            _Counter_MappedAndMarked = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Counter_MappedAndMarked)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Counter_MappedAndMarked As Integer = 0

    ''' <summary>
    ''' Returns True once the worker has been started, not when mapping finishes. It returns False
    ''' when there is no active part program, and also when anything throws, for example when VM_PCD
    ''' is Nothing.
    ''' </summary>
    Public Function MapFeaturesFromBackgroundworker() As Boolean
        Dim result As Boolean = False
        Dim myCaption As String = $"{NameOf(ViewModel_MappenClass)} - {NameOf(MapFeaturesFromBackgroundworker)}"
        Try

            Trace.WriteLine(myCaption)
            If VM_PCD.PCD IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram IsNot Nothing Then

                ' The PCD window is only ever hidden here, never shown; when IsPCDVisible is True
                ' its current visibility is left as it is.
                If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then VM_PCD.PCD.Visible = False

                VM_FeaturesInPP = CSVFeaturesPresenter.VM_Mappen.CollectionView_FeaturesOnlyInPP
                VM_FeaturesMarkedAndMapped = CSVFeaturesPresenter.VM_Mappen.CollectionView_MarkedMappedFeatures

                ''Set all selected CSV Feat not used to map.
                For Each viewmodel_FeaturesInPP As ViewModel_FeatureAndOperation In CSVFeaturesPresenter.VM_Mappen.CollectionView_FeaturesOnlyInCSV
                    ' Clears the used flag on every CSV-only feature, so each nearest-match search
                    ' in this run may pick any of them again until the mapping code marks one as
                    ' used.
                    viewmodel_FeaturesInPP.IsAlreadyUsedForMapping = False
                Next

                ' A fresh worker and a fresh ClsAutoMappenFeatures are created on each call, so
                ' the three handlers belong to this run only.
                Dim BwAsync As New System.ComponentModel.BackgroundWorker
                Dim myAutoMap As New ClsAutoMappenFeatures()

                AddHandler BwAsync.ProgressChanged, New ProgressChangedEventHandler(AddressOf myAutoMap.BwAsync_ProgressChanged_FeaturesMappen)
                AddHandler BwAsync.RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf myAutoMap.BwAsync_RunWorkerCompleted_FeaturesMappen)
                AddHandler BwAsync.DoWork, New DoWorkEventHandler(AddressOf myAutoMap.BwAsync_DoWork_FeaturesMappen)

                BwAsync.WorkerReportsProgress = True
                BwAsync.WorkerSupportsCancellation = True

                If BwAsync.IsBusy = True Then
                    BwAsync.CancelAsync()
                Else

                    With Me.VM_MainWindow.VM_StatusBar
                        .Timer.Visibility = Windows.Visibility.Visible
                        .ProgressBar.Visibility = Windows.Visibility.Visible
                        .Progress.Visibility = Windows.Visibility.Visible
                    End With

                    ' The workspace is passed as the DoWork argument, which is how the mapping
                    ' code on the worker thread reaches the features and the PCD connection.
                    BwAsync.RunWorkerAsync(VM_Workspace)
                End If

                result = True

            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, myCaption, MessageBoxButton.OK, MessageBoxImage.Warning)

            Return False
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Filter for CollectionView_FeaturesOnlyInPP. It keeps an item exactly when its
    ''' IsFoundInPPButNotPresentInCSVList flag is set.
    ''' </summary>
    Public Function IsFeatureOnlyPresentInPP(ByVal de As Object) As Boolean
        IsFeatureOnlyPresentInPP = False
        If TryCast(de, ViewModel_FeatureAndOperation).IsFoundInPPButNotPresentInCSVList Then
            IsFeatureOnlyPresentInPP = True
        End If
    End Function
    ''' <summary>
    ''' This function checks if the feature is present in the csvList but is not present in the PP --> thereby it is not present in the selected Mapping list
    ''' </summary>
    Public Function IsFeatureOnlyPresentInCSV(ByVal de As Object) As Boolean
        ' An item passes when it is neither in the part program nor flagged for deletion; for
        ' example, IsAlreadyPresentInPP False with IsDeletionCandidate True is filtered out.
        IsFeatureOnlyPresentInCSV = False

        Dim VM_FeatAndOPR As ViewModel_FeatureAndOperation = TryCast(de, ViewModel_FeatureAndOperation)

        If Not VM_FeatAndOPR.IsAlreadyPresentInPP AndAlso Not VM_FeatAndOPR.IsDeletionCandidate Then
            IsFeatureOnlyPresentInCSV = True
        End If
    End Function
    ''' <summary>
    ''' Both flags are required: an item that is fully mapped but not marked for writing stays out
    ''' of CollectionView_MarkedMappedFeatures.
    ''' </summary>
    Public Function IsMappedFeatureMarked(ByVal de As Object) As Boolean
        IsMappedFeatureMarked = False

        Dim VM_FeatAndOPR As ViewModel_FeatureAndOperation = TryCast(de, ViewModel_FeatureAndOperation)

        If VM_FeatAndOPR.IsMappedFully AndAlso VM_FeatAndOPR.IsMarkedForWriteIt Then
            IsMappedFeatureMarked = True
        End If
    End Function
    Public Function IsSelectedForMapping(ByVal de As Object) As Boolean
        IsSelectedForMapping = False
    End Function

    ''' <summary>
    ''' This functions finds all the features in the csv List - returning a ViewModel_FeaturesToMap object 
    ''' and the closest VM_FeatureToMap which is not already mapped or has been selected as a "mapped" Feature
    ''' </summary>
    ''' <param name="VM_FeaturePP">The CSV Feature we want compare against the PP Feat!</param>
    ''' <param name="IDToCompare">    The pattern which fits ONLY for PP Features - THOSE we are looking for in the CSV</param>
    Public Function Find_FeaturesInCSV_ByRegex(ByVal VM_FeaturePP As ViewModel_FeatureAndOperation, ByVal IDToCompare As String) As ViewModel_FeaturesToMap

        ' Returned even when the search throws, so the caller always gets a set, possibly empty
        ' and with no closest feature.
        Dim VM_FeaturesAndOpr As New ViewModel_FeaturesToMap

        Dim myCaption As String = $"{NameOf(ViewModel_MappenClass)} - {NameOf(Find_FeaturesInCSV_ByRegex)}"
        Try

            Dim MyThreshold As Double = -1
            Dim VM_ToReturn As ViewModel_FeatureToMap = Nothing

            ' The part-program feature's centre is the reference point for every distance measured
            ' below.
            Dim Koordinate As Point = VM_FeaturePP.FeatureOrOperation.GetCSVFeature.Center

            ' IDToCompare is used as a regular expression pattern; an invalid pattern throws here
            ' and the empty set is returned after the message box.
            Dim myMatch As Regex = New Regex(IDToCompare)

            For Each VM_FeatAndOpr As ViewModel_FeatureAndOperation In CollectionView_FeaturesOnlyInCSV

                Dim KoordinateCSV As Point = VM_FeatAndOpr.FeatureOrOperation.GetCSVFeature.Center
                Dim matchCol As MatchCollection = myMatch.Matches(VM_FeatAndOpr.ID)

                ' Exactly one match is needed. With pattern "CIR", an ID of "CIR1" passes, while
                ' "CIRCIR" (two matches) and "PLN1" (none) are skipped.
                If matchCol.Count = 1 Then
                    Dim Delta As Double
                    ' Straight-line distance between the two centres; for centres (0,0) and (3,4)
                    ' this is 5.
                    Delta = (KoordinateCSV - Koordinate).Lenght


                    ' MyThreshold starts at -1 to mean "nothing found yet", so the first matching
                    ' CSV feature not already used for mapping becomes the closest. Distances are
                    ' lengths and never negative, so -1 cannot collide with a real value.
                    If Delta < MyThreshold OrElse MyThreshold = -1 Then
                        ' Already-used features still go into the list below; they are only kept
                        ' from being chosen as closest. If B is at 1 but used and A at 5 is free,
                        ' A is returned as closest. Ties keep the earlier item, because the
                        ' comparison is strict.
                        If Not VM_FeatAndOpr.IsAlreadyUsedForMapping Then
                            MyThreshold = Delta
                            VM_ToReturn = New ViewModel_FeatureToMap(VM_FeaturePP, VM_FeatAndOpr, Delta)
                        End If
                    End If

                    ' Listed entries carry distance 0, while the closest entry is a separate
                    ' object that carries the real distance.
                    VM_FeaturesAndOpr.Add(New ViewModel_FeatureToMap(VM_FeaturePP, VM_FeatAndOpr, 0))
                End If

            Next

            If VM_ToReturn IsNot Nothing Then VM_FeaturesAndOpr.VM_ClosestFeature = VM_ToReturn


        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, myCaption, MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

        Return VM_FeaturesAndOpr

    End Function


    ''' <summary>
    ''' This method find all features in the CSVList which are lower or equals to a parameterized Threshold. 
    ''' </summary>
    Public Function Find_FeaturesInCSV_ByThreshold(ByVal VM_FeaturePP As ViewModel_FeatureAndOperation, ByVal Threshold As Double) As ViewModel_FeaturesToMap

        ' Returned even on failure, so callers must test VM_ClosestFeature for Nothing rather than
        ' the result itself.
        Dim VM_FeaturesAndOpr As New ViewModel_FeaturesToMap

        Dim myCaption As String = $"{NameOf(ViewModel_MappenClass)} - {NameOf(Find_FeaturesInCSV_ByRegex)}"
        Try

            Dim Delta As Double
            Dim MyThreshold As Double = -1
            Dim VM_ToReturn As ViewModel_FeatureToMap = Nothing
            Dim Koordinate As Point = VM_FeaturePP.FeatureOrOperation.GetCSVFeature.Center


            For Each VM_FeatAndOpr As ViewModel_FeatureAndOperation In CollectionView_FeaturesOnlyInCSV

                Dim KoordinateCSV As Point = VM_FeatAndOpr.FeatureOrOperation.GetCSVFeature.Center
                Delta = (KoordinateCSV - Koordinate).Lenght

                ' Strictly below the threshold: with Threshold 2, distances 1.5, 2 and 0.5 give a
                ' list of 1.5 and 0.5, and the feature at exactly 2 is left out.
                If Delta < Threshold Then
                    VM_FeaturesAndOpr.Add(New ViewModel_FeatureToMap(VM_FeaturePP, VM_FeatAndOpr, Delta))

                    If Delta < MyThreshold OrElse MyThreshold = -1 Then
                        If Not VM_FeatAndOpr.IsAlreadyUsedForMapping Then
                            MyThreshold = Delta
                            ' Unlike the regex search, the closest entry is the same object just
                            ' added to the list, so it carries its real distance and is a member
                            ' of the set.
                            VM_ToReturn = VM_FeaturesAndOpr.Last
                        End If
                    End If
                End If

            Next

            If VM_ToReturn IsNot Nothing Then VM_FeaturesAndOpr.VM_ClosestFeature = VM_ToReturn

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, myCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return VM_FeaturesAndOpr

    End Function


    ''' <summary>
    ''' This Function find the closest CSVFeature to a PP Feat. the closest one is returned 
    ''' </summary>
    Public Function Find_ClosestFeature_ByKoordinaten(ByRef VM_FeaturePP As ViewModel_FeatureAndOperation) As ViewModel_FeatureToMap

        Find_ClosestFeature_ByKoordinaten = Nothing
        Dim myCaption As String = $"{NameOf(ViewModel_MappenClass)} - {NameOf(Find_ClosestFeature_ByKoordinaten)}"
        Try

            ' Placeholder start value with Distance Integer.MaxValue. If the CSV-only view is
            ' empty, this placeholder is returned instead of Nothing, so callers should check its
            ' Distance.
            Dim Max As New ViewModel_FeatureToMap
            Max.Distance = Integer.MaxValue

            ' VM_FeaturePP is passed ByRef but is only read, never reassigned.
            Dim Koordinate As Point = VM_FeaturePP.FeatureOrOperation.GetCSVFeature.Center

            For Each VM_FeatAndOpr As ViewModel_FeatureAndOperation In CollectionView_FeaturesOnlyInCSV
                Dim KoordinateCSV As Point = VM_FeatAndOpr.FeatureOrOperation.GetCSVFeature.Center

                Dim Delta As Double = (KoordinateCSV - Koordinate).Lenght

                ' Uses less-or-equal, so among equal distances the last one in view order wins.
                ' For distances 3, 1, 1 the third item is returned. IsAlreadyUsedForMapping is not
                ' checked here.
                If Delta <= Max.Distance Then
                    Max = New ViewModel_FeatureToMap(VM_FeaturePP, VM_FeatAndOpr, Delta)
                End If

            Next

            ' Nothing is returned only when an exception occurs; otherwise the result is either a
            ' real match or the placeholder.
            Find_ClosestFeature_ByKoordinaten = Max

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, myCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function

#End Region

#Region "Commands"
    Protected _Command_MarkAll As RelayCommand
    Public ReadOnly Property Command_MarkAll As RelayCommand
        Get
            ' Every command is created lazily on first read and cached. Its CanExecute always
            ' returns True, so the bound buttons are never disabled.
            If _Command_MarkAll Is Nothing Then
                _Command_MarkAll = New RelayCommand(Sub() OnClickExecute_Command_MarkAll(), Function() True)
            End If
            Return _Command_MarkAll
        End Get
    End Property

    Private Sub OnClickExecute_Command_MarkAll()
        Try
            ' Walks the whole feature list, not just the view: items in the PP-only view are
            ' marked and every other item is unmarked. For example, an item that dropped out of
            ' the view keeps no stale mark.
            For Each VM_FeatAndOpr As ViewModel_FeatureAndOperation In VM_Features
                ' Contains on a filtered collection view tests membership under the current
                ' filter, not merely presence in the source collection.
                If CollectionView_FeaturesOnlyInPP.Contains(VM_FeatAndOpr) Then
                    VM_FeatAndOpr.IsMarkedForMapping = True
                Else
                    VM_FeatAndOpr.IsMarkedForMapping = False
                End If
            Next
            Trace.WriteLine(NameOf(OnClickExecute_Command_MarkAll))
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(OnClickExecute_Command_MarkAll), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Command_UnMarkAll As RelayCommand
    Public ReadOnly Property Command_UnMarkAll As RelayCommand
        Get
            If _Command_UnMarkAll Is Nothing Then
                _Command_UnMarkAll = New RelayCommand(Sub() OnClickExecute_Command_UnMarkAll(), Function() True)
            End If
            Return _Command_UnMarkAll
        End Get
    End Property

    Private Sub OnClickExecute_Command_UnMarkAll()
        Try
            ' Unlike MarkAll, only items in the PP-only view are cleared; marks on items outside
            ' the view are left untouched.
            For Each VM_FeatAndOpr As ViewModel_FeatureAndOperation In VM_Features
                If CollectionView_FeaturesOnlyInPP.Contains(VM_FeatAndOpr) Then
                    VM_FeatAndOpr.IsMarkedForMapping = False
                End If
            Next
            Trace.WriteLine(NameOf(OnClickExecute_Command_UnMarkAll))
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(OnClickExecute_Command_UnMarkAll), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Command_MarkSelected As RelayCommand
    Public ReadOnly Property Command_MarkSelected As RelayCommand
        Get
            If _Command_MarkSelected Is Nothing Then
                _Command_MarkSelected = New RelayCommand(Sub() OnClickExecute_Command_MarkSelected(), Function() True)
            End If
            Return _Command_MarkSelected
        End Get
    End Property

    Private Sub OnClickExecute_Command_MarkSelected()
        Try
            ' Acts on whatever the bound selection holds, with no check of which view the items
            ' came from.
            For Each VM_FeatAndOpr As ViewModel_FeatureAndOperation In SelectedFeatAndOPR
                VM_FeatAndOpr.IsMarkedForMapping = True
            Next
            Trace.WriteLine(NameOf(OnClickExecute_Command_MarkSelected))
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(OnClickExecute_Command_MarkSelected), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Command_UnMarkSelected As RelayCommand
    Public ReadOnly Property Command_UnMarkSelected As RelayCommand
        Get
            If _Command_UnMarkSelected Is Nothing Then
                _Command_UnMarkSelected = New RelayCommand(Sub() OnClickExecute_Command_UnMarkSelected(), Function() True)
            End If
            Return _Command_UnMarkSelected
        End Get
    End Property

    Private Sub OnClickExecute_Command_UnMarkSelected()
        Try
            ' The reverse of MarkSelected: only the selected items are cleared, and marks on other
            ' items are left untouched.
            For Each VM_FeatAndOpr As ViewModel_FeatureAndOperation In SelectedFeatAndOPR
                VM_FeatAndOpr.IsMarkedForMapping = False
            Next
            Trace.WriteLine(NameOf(OnClickExecute_Command_UnMarkSelected))
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, NameOf(OnClickExecute_Command_UnMarkSelected), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
#End Region

#Region "IAvalonAnchorable"
    ''' <summary>
    ''' ContentId, IconSource and IsActive are auto-properties and raise no change notification, so
    ''' bindings read them only once unless something else refreshes them.
    ''' </summary>
    Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.ContentId

    Public Property IconSource As System.Windows.Media.ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.IconSource

    Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.IsActive

    ''' <summary>
    ''' Raises a change notification on each set, even when the value is unchanged.
    ''' </summary>
    Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsSelected)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSelected As Boolean

    Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.Title
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Title)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Title As String = "Settings"

    Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.CanClose
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            _CanClose = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanClose)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CanClose As Boolean = True

    Public Property CanHide As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.CanHide
        Get
            Return _CanHide
        End Get
        Set(value As Boolean)
            _CanHide = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanHide)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CanHide As Boolean = False

    Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.IsVisible
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            _IsVisible = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsVisible)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsVisible As Boolean = True

    Public Property AutoHideMinHeight As Double Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.AutoHideMinHeight
        Get
            Return _AutoHideMinHeight
        End Get
        Set(value As Double)
            _AutoHideMinHeight = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(AutoHideMinHeight)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _AutoHideMinHeight As Double = 280

    Public Property AutoHideMinWidth As Double Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.AutoHideMinWidth
        Get
            Return _AutoHideMinWidth
        End Get
        Set(value As Double)
            _AutoHideMinWidth = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(AutoHideMinWidth)))
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _AutoHideMinWidth As Double = 280
#End Region

    ''' <summary>
    ''' Each member has an explicit value, so reordering the members does not change the integer
    ''' each one stands for.
    ''' </summary>
    Public Enum ENUM_AVALONTHEME As Integer
        AERO = 0
        VS2010 = 1
        METRO = 2
        EXPRESSION_DARK = 3
        EXPRESSION_LIGHT = 4
        GENERICTHEME = 5
    End Enum


End Class
End Namespace
