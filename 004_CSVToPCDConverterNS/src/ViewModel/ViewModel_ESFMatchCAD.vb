' Presents a list of feature-and-operation items as a dockable document pane where the user marks
' items and then starts matching against CAD or updating from CAD. The class is itself the item
' collection. The constructor copies the items in, creates the settings pane, subscribes to each
' item's PropertyChanged and builds three filtered ListCollectionViews over itself. Mark and
' unmark commands set IsMarkedForCADMatch on items, and the item handler then refreshes the marked
' view. The match and update commands pass the shared VM_CSVFeatures object to worker classes.
' VM_CSVFeatures must be set before VM_Workspace, the header and the views are built, and Option
' Compare Text makes string comparisons here, such as the property-name check, case-insensitive.
Option Compare Text

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Data
Imports Common.CADAccessLibrary.Enumerations
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.MTObservableCollection
Imports Common.SerializableCommentClasses
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel
    ''' <summary>
    ''' Because the class inherits MTObservableCollection, it is both the data source and the view
    ''' model, so each ListCollectionView below is built over Me. IAvalonPane supplies the title,
    ''' icon, selection, activation, visibility and closability members that the docking layout
    ''' reads and writes.
    ''' </summary>
    <BrowsableAttribute(True)>
    Public Class ViewModel_ESFMatchCAD
        Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Implements AvalonDock.Presentation.ViewModel.IAvalonPane


#Region "Commands"

        ''' <summary>
        ''' Backing field for a lazily created command: the getter builds it on first read and
        ''' returns that same instance afterwards. Every command in this region uses a CanExecute
        ''' delegate that always returns True, so the buttons are never disabled by the command
        ''' itself.
        ''' </summary>
        Protected _Command_MarkSelected As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_MarkSelected As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MarkSelected Is Nothing Then
                    ' Marks only those entries of SelectedFeatAndOPR whose
                    ' IsESFUpdateFromCADPossible is True; null entries and impossible items are
                    ' skipped, and items that were already marked stay marked. For example, with
                    ' three selected items of which one cannot be updated, exactly two get marked.
                    _Command_MarkSelected = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(Parameter As Object)
                                                                                                  Try
                                                                                                      For Each FeatOPR As ViewModel_FeatureAndOperation In SelectedFeatAndOPR
                                                                                                          If FeatOPR IsNot Nothing Then
                                                                                                              If FeatOPR.IsESFUpdateFromCADPossible = True Then
                                                                                                                  FeatOPR.IsMarkedForCADMatch = True
                                                                                                              End If

                                                                                                          End If
                                                                                                      Next FeatOPR
                                                                                                  Catch ex As Exception
                                                                                                      ' An exception stops the loop partway through; items
                                                                                                      ' handled before the failure keep their new mark and
                                                                                                      ' the rest are untouched.
                                                                                                      CustomMessageBox.Show(ex.Message, "ViewModel_ESFMatchCAD - Command_MarkSelected()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                                                                                  End Try

                                                                                              End Sub, Function(state As Object) True)
                End If

                Return _Command_MarkSelected
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Command_UnMarkSelected As Common.BasisKlassen.RelayCommand.RelayCommand
        ''' <summary>
        ''' Clears the mark on every non-null selected entry without checking
        ''' IsESFUpdateFromCADPossible, so it can also unmark items that a group command marked.
        ''' </summary>
        Public ReadOnly Property Command_UnMarkSelected As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_UnMarkSelected Is Nothing Then
                    _Command_UnMarkSelected = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(Parameter As Object)
                                                                                                    Try
                                                                                                        For Each FeatOPR As ViewModel_FeatureAndOperation In SelectedFeatAndOPR
                                                                                                            If FeatOPR IsNot Nothing Then
                                                                                                                FeatOPR.IsMarkedForCADMatch = False
                                                                                                            End If
                                                                                                        Next FeatOPR
                                                                                                    Catch ex As Exception
                                                                                                        CustomMessageBox.Show(ex.Message, "ViewModel_ESFMatchCAD - Command_UnMarkSelected()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                                                                                    End Try

                                                                                                End Sub, Function(state As Object) True)
                End If

                Return _Command_UnMarkSelected
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Command_MarkAll As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_MarkAll As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MarkAll Is Nothing Then
                    ' Works in two passes. First it clears the mark on every item of the source
                    ' collection, ignoring the filter. Then it marks only the items that the
                    ' filtered view currently yields and that can be updated. For example, with 10
                    ' items, 6 visible under the filter and 4 of those possible, exactly 4 are
                    ' marked afterwards, and hidden items lose any earlier mark.
                    _Command_MarkAll = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(Parameter As Object)
                                                                                             Try
                                                                                                 ' SourceCollection is this instance, so the typed
                                                                                                 ' loop variable reaches every item regardless of
                                                                                                 ' filter or grouping.
                                                                                                 For Each FeatAndOPR1 As ViewModel_FeatureAndOperation In ESFListCollectionView.SourceCollection
                                                                                                     FeatAndOPR1.IsMarkedForCADMatch = False
                                                                                                 Next

                                                                                                 ' Enumerating the ListCollectionView yields only
                                                                                                 ' items that pass the active Filter
                                                                                                 ' (IsMatchCADSupported or the runout-zero
                                                                                                 ' predicate), in the view's order.
                                                                                                 For Each Item As Object In ESFListCollectionView
                                                                                                     Dim FeatAndOPR As ViewModel_FeatureAndOperation = TryCast(Item, ViewModel_FeatureAndOperation)
                                                                                                     If FeatAndOPR IsNot Nothing Then
                                                                                                         If FeatAndOPR.IsESFUpdateFromCADPossible = True Then
                                                                                                             FeatAndOPR.IsMarkedForCADMatch = True
                                                                                                         End If

                                                                                                     End If
                                                                                                 Next Item
                                                                                             Catch ex As Exception
                                                                                                 CustomMessageBox.Show(ex.Message, "ViewModel_ESFMatchCAD - Command_MarkAll()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                                                                             End Try

                                                                                         End Sub, Function(state As Object) True)
                End If

                Return Me._Command_MarkAll
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Command_UnMarkAll As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_UnMarkAll As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_UnMarkAll Is Nothing Then
                    _Command_UnMarkAll = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(Parameter As Object)
                                                                                               Try
                                                                                                   ' Unlike MarkAll, this iterates only the filtered
                                                                                                   ' view, so items hidden by the active filter keep
                                                                                                   ' their mark. For example, while the runout-zero
                                                                                                   ' filter is on, marked items outside it remain
                                                                                                   ' marked and stay in MarkedESFListCollectionView.
                                                                                                   For Each Item As Object In ESFListCollectionView
                                                                                                       Dim FeatAndOPR As ViewModel_FeatureAndOperation = TryCast(Item, ViewModel_FeatureAndOperation)
                                                                                                       If FeatAndOPR IsNot Nothing Then
                                                                                                           FeatAndOPR.IsMarkedForCADMatch = False
                                                                                                       End If
                                                                                                   Next Item
                                                                                               Catch ex As Exception
                                                                                                   CustomMessageBox.Show(ex.Message, "ViewModel_ESFMatchCAD - Command_UnMarkAll()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                                                                               End Try
                                                                                           End Sub, Function(state As Object) True)
                End If

                Return _Command_UnMarkAll
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Command_MatchSelectedESFWithCAD As Common.BasisKlassen.RelayCommand.RelayCommand
        ''' <summary>
        ''' Runs MatchSelectedESFWithCAD, which differs from Command_MatchESFWithCAD only in the
        ''' True flag it passes to ClsMatchESFWithCAD.
        ''' </summary>
        Public ReadOnly Property Command_MatchSelectedESFWithCAD As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MatchSelectedESFWithCAD Is Nothing Then
                    _Command_MatchSelectedESFWithCAD = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf MatchSelectedESFWithCAD, Function(state As Object) True)
                End If

                Return _Command_MatchSelectedESFWithCAD
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Command_MatchESFWithCAD As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_MatchESFWithCAD As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MatchESFWithCAD Is Nothing Then
                    _Command_MatchESFWithCAD = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf MatchESFWithCAD, Function(state As Object) True)
                End If

                Return _Command_MatchESFWithCAD
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Command_UpdateESF As Common.BasisKlassen.RelayCommand.RelayCommand
        ''' <summary>
        ''' Runs UpdateESF, which hands VM_CSVFeatures to ClsUpdateESFFromCAD.
        ''' </summary>
        Public ReadOnly Property Command_UpdateESF As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_UpdateESF Is Nothing Then
                    _Command_UpdateESF = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf UpdateESF, Function(state As Object) True)
                End If

                Return _Command_UpdateESF
            End Get
        End Property

        <BrowsableAttribute(False)>
        Protected _Command_MarkGroup As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_MarkGroup As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_MarkGroup Is Nothing Then
                    ' Acts on the group the UI last stored in SelectedCollectionViewGroup. It
                    ' marks only items whose CADUpdateStatus is one of the two NOK_MATCHED
                    ' statuses and does not consult IsESFUpdateFromCADPossible, unlike
                    ' Command_MarkSelected. Items with other statuses keep whatever mark they had.
                    _Command_MarkGroup = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(Parameter As Object)
                                                                                               Try
                                                                                                   Dim FeatAndOPRView1 As ViewModel_FeatureAndOperation
                                                                                                   ' When no group is selected, for example while
                                                                                                   ' grouping is off, the command does nothing.
                                                                                                   If SelectedCollectionViewGroup Is Nothing Then Exit Sub
                                                                                                   ' SelectedGroupFilterESFMatchCAD adds at most one
                                                                                                   ' group description, so a group's Items are feature
                                                                                                   ' items rather than nested groups, which the CType
                                                                                                   ' below relies on; any other element makes CType
                                                                                                   ' throw and the catch reports it.
                                                                                                   For Each FeatAndOPRView In SelectedCollectionViewGroup.Items
                                                                                                       FeatAndOPRView1 = CType(FeatAndOPRView, ViewModel_FeatureAndOperation)
                                                                                                       Select Case FeatAndOPRView1.CADUpdateStatus
                                                                                                           Case ENUM_UPDATE_STATUS.NOK_MATCHED_NOT_UPDATED_NOMINAL_VALUES, ENUM_UPDATE_STATUS.NOK_MATCHED_UPDATED_NOMINAL_VALUES
                                                                                                               FeatAndOPRView1.IsMarkedForCADMatch = True
                                                                                                           Case Else
                                                                                                       End Select
                                                                                                   Next FeatAndOPRView
                                                                                               Catch ex As Exception
                                                                                                   CustomMessageBox.Show(ex.Message, "Command_MarkGroup()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                                                                               End Try

                                                                                           End Sub, Function(state As Object) True)
                End If
                Return _Command_MarkGroup
            End Get
        End Property

        <BrowsableAttribute(False)>
        Protected _Command_UnmarkGroup As Common.BasisKlassen.RelayCommand.RelayCommand
        Public ReadOnly Property Command_UnmarkGroup As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_UnmarkGroup Is Nothing Then
                    ' Clears the mark on every item of the selected group regardless of its
                    ' CADUpdateStatus, so it undoes Command_MarkGroup and also removes marks set
                    ' by other commands.
                    _Command_UnmarkGroup = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(Parameter As Object)
                                                                                                Try
                                                                                                    Dim FeatAndOPRView1 As ViewModel_FeatureAndOperation
                                                                                                    If SelectedCollectionViewGroup Is Nothing Then Exit Sub
                                                                                                    For Each FeatAndOPRView In SelectedCollectionViewGroup.Items
                                                                                                        FeatAndOPRView1 = CType(FeatAndOPRView, ViewModel_FeatureAndOperation)
                                                                                                        FeatAndOPRView1.IsMarkedForCADMatch = False
                                                                                                    Next FeatAndOPRView
                                                                                                Catch ex As Exception
                                                                                                    CustomMessageBox.Show(ex.Message, "Command_UnmarkGroup()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                                                                                End Try

                                                                                            End Sub, Function(state As Object) True)
                End If
                Return _Command_UnmarkGroup
            End Get
        End Property

        <BrowsableAttribute(False)>
        Protected _Command_CloseDocument As Common.BasisKlassen.RelayCommand.RelayCommand
        ''' <summary>
        ''' Runs CloseDocument, which removes every match document from the workspace, not only this
        ''' one.
        ''' </summary>
        Public ReadOnly Property Command_CloseDocument As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_CloseDocument Is Nothing Then
                    _Command_CloseDocument = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf CloseDocument, Function(state As Object) True)
                End If
                Return _Command_CloseDocument
            End Get
        End Property

#End Region

#Region "Properties"

        ''' <summary>
        ''' Plain auto-properties required by IAvalonPane; this class never assigns ContentId, and
        ''' IconSource is set once in InitializeViewModel.
        ''' </summary>
        Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId

        Public Property IconSource As System.Windows.Media.ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelected As Boolean
        ''' <summary>
        ''' Raises PropertyChanged on every assignment, even when the value is unchanged;
        ''' OnPropertyChanged comes from the collection base class.
        ''' </summary>
        Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsSelected)))
            End Set
            Get
                Return _IsSelected
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsActive As Boolean
        ''' <summary>
        ''' The setter only stores and notifies; the inactive flag on VM_CSVFeatures is synchronised
        ''' in the getter.
        ''' </summary>
        Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsActive)))
            End Set
            Get
                ' Each read writes the inverse of _IsActive to VM_CSVFeatures.IsVWMPInActive, so
                ' that flag changes when bindings or the docking layout read IsActive, not when it
                ' is set. Reading therefore requires VM_CSVFeatures to be assigned, which only the
                ' list constructor does.
                If _IsActive = True Then
                    VM_CSVFeatures.IsVWMPInActive = False
                Else
                    VM_CSVFeatures.IsVWMPInActive = True
                End If

                Return _IsActive
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Title As String = "Prüfplan"
        Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
            Set(value As String)
                _Title = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Title)))
            End Set
            Get
                Return _Title
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = True
        Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanClose)))
            End Set
            Get
                Return _CanClose
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False
        ''' <summary>
        ''' Starts False. The setter forwards the value to the settings pane so that it shows and
        ''' hides together with this document; the check guards the parameterless constructor, which
        ''' creates no settings pane.
        ''' </summary>
        Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
            Set(value As Boolean)
                _IsVisible = value
                If SettingsESFMatchCADView IsNot Nothing Then SettingsESFMatchCADView.IsVisible = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsVisible)))
            End Set
            Get
                Return _IsVisible
            End Get
        End Property

        ''' <summary>
        ''' Main list view: its Filter is switched by
        ''' IsShowRunoutPointReadFromESFCommandZeroFilterSelected and its grouping by
        ''' SelectedGroupFilterESFMatchCAD. Both setters dereference it, so they work only after the
        ''' list constructor has run.
        ''' </summary>
        Public Property ESFListCollectionView As ListCollectionView
        ''' <summary>
        ''' Shows only marked items through the IsMarkedForCADMatch predicate;
        ''' FeatureAndOperationViewOnPropertyChanged refreshes it whenever an item's mark changes.
        ''' </summary>
        Public Property MarkedESFListCollectionView As ListCollectionView
        ''' <summary>
        ''' Fixed runout-zero filter; nothing in this class refreshes it, so it reflects item state
        ''' as of its last refresh.
        ''' </summary>
        Public Property RunoutPointZeroESFListCollectionView As ListCollectionView
        Public Property SettingsESFMatchCADView As SettingsESFMatchCADView

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_CSVFeatures As ViewModel_CSVFeatures
        Public Property VM_CSVFeatures As ViewModel_CSVFeatures
            Set(value As ViewModel_CSVFeatures)
                _VM_CSVFeatures = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(VM_CSVFeatures)))
            End Set
            Get
                Return _VM_CSVFeatures
            End Get
        End Property

        Protected _SelectedItem As ViewModel_FeatureAndOperation
        Public Property SelectedItem As ViewModel_FeatureAndOperation
            Set(value As ViewModel_FeatureAndOperation)
                _SelectedItem = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedItem)))
            End Set
            Get
                Return _SelectedItem
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _SelectedCollectionViewGroup As CollectionViewGroup
        ''' <summary>
        ''' Set by the view when a group header is chosen; Command_MarkGroup and Command_UnmarkGroup
        ''' read it at execution time.
        ''' </summary>
        Public Property SelectedCollectionViewGroup As CollectionViewGroup
            Set(value As CollectionViewGroup)
                _SelectedCollectionViewGroup = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedCollectionViewGroup)))
            End Set
            Get
                Return _SelectedCollectionViewGroup
            End Get
        End Property

        <BrowsableAttribute(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _SelectedGroupFilterESFMatchCAD As ENUM_FILTER_ESFMATCHCAD = ENUM_FILTER_ESFMATCHCAD.AUS
        ''' <summary>
        ''' Rebuilds grouping from scratch on every assignment: it clears the existing descriptions,
        ''' then adds exactly one PropertyGroupDescription for BYCOLOR, ESFTYPE or BYSET, and adds
        ''' none for AUS. NameOf keeps the grouped property names in step with renames of the item
        ''' class.
        ''' </summary>
        Public Property SelectedGroupFilterESFMatchCAD As ENUM_FILTER_ESFMATCHCAD
            Set(value As ENUM_FILTER_ESFMATCHCAD)
                _SelectedGroupFilterESFMatchCAD = value
                ESFListCollectionView.GroupDescriptions.Clear()
                Select Case value
                    ' Grouping by CADUpdateStatus puts all items of one status into one group,
                    ' which is the value Command_MarkGroup checks per item.
                    Case ENUM_FILTER_ESFMATCHCAD.BYCOLOR
                        Dim GroupByStatus As New PropertyGroupDescription
                        GroupByStatus.PropertyName = NameOf(ViewModel_FeatureAndOperation.CADUpdateStatus)
                        ESFListCollectionView.GroupDescriptions.Add(GroupByStatus)

                    Case ENUM_FILTER_ESFMATCHCAD.ESFTYPE
                        Dim GroupByESFType As New PropertyGroupDescription
                        GroupByESFType.PropertyName = NameOf(ViewModel_FeatureAndOperation.VWMP)
                        ESFListCollectionView.GroupDescriptions.Add(GroupByESFType)

                    Case ENUM_FILTER_ESFMATCHCAD.BYSET
                        Dim GroupBySets As New PropertyGroupDescription
                        GroupBySets.PropertyName = NameOf(ViewModel_FeatureAndOperation.SetID)
                        ESFListCollectionView.GroupDescriptions.Add(GroupBySets)

                    ' AUS leaves the description list empty, so the view shows a flat list and no
                    ' group can be selected.
                    Case ENUM_FILTER_ESFMATCHCAD.AUS
                End Select
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedGroupFilterESFMatchCAD)))
            End Set
            Get
                Return _SelectedGroupFilterESFMatchCAD
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_CSVFeatureCollectionForCSVExport As Collection(Of ViewModel_CSVFeature)
        ''' <summary>
        ''' The constructor initialises this to an empty collection; the setter raises no
        ''' PropertyChanged, so bindings do not see a replacement.
        ''' </summary>
        Public Property VM_CSVFeatureCollectionForCSVExport As Collection(Of ViewModel_CSVFeature)
            Set(value As Collection(Of ViewModel_CSVFeature))
                _VM_CSVFeatureCollectionForCSVExport = value
            End Set
            Get
                Return _VM_CSVFeatureCollectionForCSVExport
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_Workspace As ViewModel_Workspace
        Public Property VM_Workspace As ViewModel_Workspace
            Set(value As ViewModel_Workspace)
                _VM_Workspace = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(VM_Workspace)))
            End Set
            Get
                Return _VM_Workspace
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_CSVFileHeader As ViewModel_CSVFileHeader
        Public Property VM_CSVFileHeader As ViewModel_CSVFileHeader
            Set(value As ViewModel_CSVFileHeader)
                _VM_CSVFileHeader = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(VM_CSVFileHeader)))
            End Set
            Get
                Return _VM_CSVFileHeader
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CSVFileFullname As String
        Public Property CSVFileFullname As String
            Set(value As String)
                _CSVFileFullname = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CSVFileFullname)))
            End Set
            Get
                Return _CSVFileFullname
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CSVFilename As String
        Public Property CSVFilename As String
            Set(value As String)
                _CSVFilename = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CSVFilename)))
            End Set
            Get
                Return _CSVFilename
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CollectionView_FeatureAndOperation As ListCollectionView
        ''' <summary>
        ''' Not assigned anywhere in this class; it stays Nothing unless set from outside.
        ''' </summary>
        Public Property CollectionView_FeatureAndOperation As ListCollectionView
            Set(value As ListCollectionView)
                _CollectionView_FeatureAndOperation = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CollectionView_FeatureAndOperation)))
            End Set
            Get
                Return _CollectionView_FeatureAndOperation
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CollectionView_MarkedFeatures As ListCollectionView
        ''' <summary>
        ''' Despite its name, InitializeViewModel gives this view the IsMatchCADSupported filter,
        ''' not the marked-item predicate used by MarkedESFListCollectionView.
        ''' </summary>
        Public Property CollectionView_MarkedFeatures As ListCollectionView
            Set(value As ListCollectionView)
                _CollectionView_MarkedFeatures = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CollectionView_MarkedFeatures)))
            End Set
            Get
                Return _CollectionView_MarkedFeatures
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Sets As New List(Of String)
        Public Property Sets As List(Of String)
            Set(value As List(Of String))
                _Sets = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Sets)))
            End Set
            Get
                Return _Sets
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSortedList As Boolean
        ''' <summary>
        ''' Keeps IsUnsortedList as the negation of this value. Writing IsUnsortedList directly does
        ''' not update IsSortedList, so the pair stays consistent only when written through this
        ''' property.
        ''' </summary>
        Public Property IsSortedList As Boolean
            Set(value As Boolean)
                _IsSortedList = value
                If value = True Then
                    IsUnsortedList = False
                Else
                    IsUnsortedList = True
                End If
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsSortedList)))
            End Set
            Get
                Return _IsSortedList
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsUnsortedList As Boolean
        Public Property IsUnsortedList As Boolean
            Set(value As Boolean)
                _IsUnsortedList = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsUnsortedList)))
            End Set
            Get
                Return _IsUnsortedList
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _HasItems As Boolean
        ''' <summary>
        ''' Plain flags that this class never computes; they do not follow changes to the collection
        ''' unless a caller sets them.
        ''' </summary>
        Public Property HasItems As Boolean
            Set(value As Boolean)
                _HasItems = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasItems)))
            End Set
            Get
                Return _HasItems
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _MarkedItems As New MTObservableCollection(Of ViewModel_FeatureAndOperation)
        ''' <summary>
        ''' A separate collection created empty; nothing in this class adds to it, and the marked
        ''' view is built over Me instead.
        ''' </summary>
        Public Property MarkedItems As MTObservableCollection(Of ViewModel_FeatureAndOperation)
            Set(value As MTObservableCollection(Of ViewModel_FeatureAndOperation))
                _MarkedItems = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(MarkedItems)))
            End Set
            Get
                Return _MarkedItems
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _HasMarkedItems As Boolean
        Public Property HasMarkedItems As Boolean
            Set(value As Boolean)
                _HasMarkedItems = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasMarkedItems)))
            End Set
            Get
                Return _HasMarkedItems
            End Get
        End Property

        Protected _SelectedFeatAndOPR As New ObservableCollection(Of ViewModel_FeatureAndOperation)
        ''' <summary>
        ''' The collection instance never changes, but its contents are filled by the view's
        ''' selection. Command_MarkSelected and Command_UnMarkSelected iterate whatever it holds at
        ''' execution time.
        ''' </summary>
        Public ReadOnly Property SelectedFeatAndOPR As ObservableCollection(Of ViewModel_FeatureAndOperation)
            Get
                Return _SelectedFeatAndOPR
            End Get
        End Property

        Protected _Localize As LocalizeCSV
        Public Property Localize As LocalizeCSV
            Set(value As LocalizeCSV)
                _Localize = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Localize)))
            End Set
            Get
                Return _Localize
            End Get
        End Property

        ''' <summary>
        ''' Filter predicate for ESFListCollectionView and CollectionView_MarkedFeatures: an item is
        ''' shown when its IsCADUpdateSupported is True. It expects each element to be a
        ''' ViewModel_FeatureAndOperation.
        ''' </summary>
        Public Function IsMatchCADSupported(ByVal de As Object) As Boolean
            Return TryCast(de, ViewModel_FeatureAndOperation).IsCADUpdateSupported
        End Function

        ''' <summary>
        ''' Filter predicate for MarkedESFListCollectionView. When the cast yields Nothing, the
        ''' property access throws, the catch shows a message box and the item is treated as
        ''' unmarked (False).
        ''' </summary>
        Public Function IsMarkedForCADMatch(ByVal de As Object) As Boolean
            Dim IsMarked As Boolean = False
            Try
                If TryCast(de, ViewModel_FeatureAndOperation).IsMarkedForCADMatch Then
                    IsMarked = True
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_ESFMatchCAD - IsMarkedForCADMatch()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            Return IsMarked
        End Function

        Protected _IsShowRunoutPointReadFromESFCommandZeroFilterSelected As Boolean
        ''' <summary>
        ''' Swaps the main view's filter between two predicates rather than combining them. When
        ''' this is on, items with a zero runout point are shown even if IsCADUpdateSupported is
        ''' False; switching it off restores the constructor's IsMatchCADSupported filter. Assigning
        ''' Filter makes the view re-evaluate all items.
        ''' </summary>
        Public Property IsShowRunoutPointReadFromESFCommandZeroFilterSelected As Boolean
            Set(value As Boolean)
                _IsShowRunoutPointReadFromESFCommandZeroFilterSelected = value
                If value Then
                    ESFListCollectionView.Filter = New Predicate(Of Object)(AddressOf IsRunoutPointReadFromESFCommandZero)
                Else
                    ESFListCollectionView.Filter = New Predicate(Of Object)(AddressOf IsMatchCADSupported)
                End If

                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsShowRunoutPointReadFromESFCommandZeroFilterSelected)))
            End Set
            Get
                Return _IsShowRunoutPointReadFromESFCommandZeroFilterSelected
            End Get
        End Property


#End Region


#Region "Constructors"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The items are added by reference, so later mark and status changes on them are shared
        ''' with whatever else holds the same objects; the list argument itself is not kept.
        ''' </summary>
        Public Sub New(ByVal _ESFList As List(Of ViewModel_FeatureAndOperation), ByRef locVM_CSVFeatures As ViewModel_CSVFeatures)
            Try
                ' Writes the backing field, so no PropertyChanged is raised. The next step and
                ' InitializeViewModel both read it through the VM_CSVFeatures property.
                _VM_CSVFeatures = locVM_CSVFeatures
                'Vor dem setzen von VM_CSVFileHeader muss _VM_CSVFeatures gesetzt sein
                _VM_Workspace = VM_CSVFeatures.VM_AvalonWorkspace
                ' Items must be added before the handler loop below, because that loop subscribes
                ' only to the items already in the collection.
                For i = 0 To _ESFList.Count - 1
                    Dim foa = _ESFList.Item(i)
                    Me.Add(foa)
                Next

                ' The settings pane is built from the shared CSV settings, pre-selected, and
                ' registered with the workspace's anchorable list. CloseDocument later only hides
                ' it and does not remove it from that list.
                SettingsESFMatchCADView = New SettingsESFMatchCADView(_VM_CSVFeatures.VM_CSVSettings)
                SettingsESFMatchCADView.IsSelected = True

                _VM_CSVFeatures.VM_AvalonWorkspace._Anchorables.Add(SettingsESFMatchCADView)
                _VM_CSVFeatureCollectionForCSVExport = New Collection(Of ViewModel_CSVFeature)
                ' Only items present now are subscribed. An item added later through Add gets no
                ' handler, so its mark changes would not refresh MarkedESFListCollectionView.
                For Each ESF As ViewModel_FeatureAndOperation In Me
                    AddHandler ESF.PropertyChanged, AddressOf FeatureAndOperationViewOnPropertyChanged
                Next

                ' Three independent views over the same collection. Each keeps its own filter and
                ' current position, and a mark change refreshes only the marked view.
                ESFListCollectionView = New ListCollectionView(Me)
                ESFListCollectionView.Filter = New Predicate(Of Object)(AddressOf IsMatchCADSupported)

                MarkedESFListCollectionView = New ListCollectionView(Me)
                MarkedESFListCollectionView.Filter = New Predicate(Of Object)(AddressOf IsMarkedForCADMatch)

                RunoutPointZeroESFListCollectionView = New ListCollectionView(Me)
                RunoutPointZeroESFListCollectionView.Filter = New Predicate(Of Object)(AddressOf IsRunoutPointReadFromESFCommandZero)

                ' Runs after the views exist and after _VM_CSVFeatures is set, because it reads
                ' VM_CSVFeatures for the header and the localization.
                InitializeViewModel()

            Catch ex As Exception
                ' Any exception skips the remaining steps. The object is still returned, with the
                ' members that were not reached left Nothing; for example, a failure creating the
                ' settings pane leaves all three views unset.
                CustomMessageBox.Show(ex.Message, "ViewModel_ESF - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub


#End Region

        ''' <summary>
        ''' Under Option Compare Text, this name comparison ignores case. Refresh re-runs
        ''' IsMarkedForCADMatch over every item, so the marked view shows current marks, with one
        ''' full refresh per change notification.
        ''' </summary>
        Private Sub FeatureAndOperationViewOnPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            If e.PropertyName = "IsMarkedForCADMatch" Then
                MarkedESFListCollectionView.Refresh()
            End If
        End Sub

#Region "Prüfplan"

        ''' <summary>
        ''' Walks CADAccessView, then CADSliceView, then R1 and R2, treating any Nothing level as
        ''' "not zero". It returns True when R1's runout point reports
        ''' IsReadFromAutomationReturnsZero; otherwise it checks R2. For example, R1 flag False and
        ''' R2 flag True gives True; R1 Nothing and R2 flag True gives True; R2 with no
        ''' RunoutPointFromFeatureView gives False.
        ''' </summary>
        Public Function IsRunoutPointReadFromESFCommandZero(ByVal de As Object) As Boolean
            Dim IsIsRunoutPointReadFromESFCommandZero As Boolean = False
            Try
                ' Runoutpunkte, die nicht aus dem ESF gelesen wurden oder diesen Befehl enthalten; aber 0 liefern.
                Dim FoAView = TryCast(de, ViewModel_FeatureAndOperation)
                If FoAView.CADAccessView IsNot Nothing Then
                    If FoAView.CADAccessView.CADSliceView IsNot Nothing Then
                        If FoAView.CADAccessView.CADSliceView.R1 IsNot Nothing Then
                            If FoAView.CADAccessView.CADSliceView.R1.RunoutPointFromFeatureView IsNot Nothing AndAlso
                                    FoAView.CADAccessView.CADSliceView.R1.RunoutPointFromFeatureView.IsReadFromAutomationReturnsZero Then
                                IsIsRunoutPointReadFromESFCommandZero = True
                                ' Exit Try leaves the block past the Catch straight to the Return,
                                ' so R2 is not examined once R1 has matched.
                                Exit Try
                            End If
                        End If
                        If FoAView.CADAccessView.CADSliceView.R2 IsNot Nothing Then
                            ' Leaves the block with the result still False when R2 carries no
                            ' runout point.
                            If FoAView.CADAccessView.CADSliceView.R2.RunoutPointFromFeatureView Is Nothing Then Exit Try
                            If FoAView.CADAccessView.CADSliceView.R2.RunoutPointFromFeatureView.IsReadFromAutomationReturnsZero Then
                                IsIsRunoutPointReadFromESFCommandZero = True
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_ESFMatchCAD - IsRunoutPointReadFromESFCommandZero()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            Return IsIsRunoutPointReadFromESFCommandZero
        End Function

#End Region


#Region "Methods"

        ''' <summary>
        ''' Returns True only when every step completes; the constructor ignores the result, and a
        ''' failure leaves the later members, such as IconSource, unset.
        ''' </summary>
        Private Function InitializeViewModel() As Boolean
            Dim blnARetVal As Boolean = False

            Try
                Title = MiscViewModelLocalization.GetString("DocumentContent_ESFMatchCAD_Title")
                ' Assigned through the properties, so each raises PropertyChanged; the header
                ' reads VM_CSVFeatures, which the constructor has already set.
                VM_CSVFileHeader = New ViewModel_CSVFileHeader(VM_CSVFeatures)
                Localize = VM_CSVFeatures.Localize
                CollectionView_MarkedFeatures = New ListCollectionView(Me)
                CollectionView_MarkedFeatures.Filter = New Predicate(Of Object)(AddressOf IsMatchCADSupported)
                Dim imageConv As New System.Windows.Media.ImageSourceConverter
                ' The pack URI resolves an image resource in the application assembly. TryCast
                ' yields Nothing if the converter returns something other than an ImageSource,
                ' which leaves the pane without an icon.
                IconSource = TryCast(imageConv.ConvertFromInvariantString("pack://application:,,,/Images/MappenCAD.png"), System.Windows.Media.ImageSource)
                blnARetVal = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_ESF - InitializePresenter()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            Return blnARetVal
        End Function

        ''' <summary>
        ''' The workers receive the shared VM_CSVFeatures rather than this instance. Which items
        ''' they process is decided inside ClsMatchESFWithCAD, with True as the only difference from
        ''' MatchESFWithCAD. Only exceptions thrown before the call returns reach this catch.
        ''' </summary>
        Private Sub MatchSelectedESFWithCAD()
            Try
                Dim BgwObj As New ClsMatchESFWithCAD(VM_CSVFeatures, True)
                BgwObj.MatchESFWithCAD_FromBackgroundWorker()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_ESFMatchCAD - Command_MatchSelectedESFWithCAD()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        Private Sub MatchESFWithCAD()

            Try
                ' Same as MatchSelectedESFWithCAD but with the flag False.
                Dim BgwObj As New ClsMatchESFWithCAD(VM_CSVFeatures, False)
                BgwObj.MatchESFWithCAD_FromBackgroundWorker()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_ESFMatchCAD - Command_MatchESFWithCAD()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

        ''' <summary>
        ''' Creates the update worker on VM_CSVFeatures and starts it with False; the outcome is
        ''' reported by that class, not by this method.
        ''' </summary>
        Private Sub UpdateESF()
            Try

                Dim BgwObj As New ClsUpdateESFFromCAD(VM_CSVFeatures)
                BgwObj.UpdateESFFromCAD_FromBackgroundWorker(False)
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_ESFMatchCAD - Command_UpdateESF()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub


#End Region

        ''' <summary>
        ''' Has no Try block, so an exception here, for example with VM_Workspace unset, propagates
        ''' to the command's caller. The settings pane is only hidden and stays in the workspace's
        ''' anchorables.
        ''' </summary>
        Private Sub CloseDocument()

            If Me.SettingsESFMatchCADView IsNot Nothing Then Me.SettingsESFMatchCADView.IsVisible = False
            Dim FilesToClose As New List(Of ViewModel_ESFMatchCAD)
            ' Collects every ViewModel_ESFMatchCAD in the workspace, not just this one. For
            ' example, with two match documents and one other file, both match documents are
            ' removed and the other file stays.
            For i = 0 To VM_Workspace.Files.Count - 1
                Dim csvfile = VM_Workspace.Files(i)
                If TypeOf csvfile Is ViewModel_ESFMatchCAD Then
                    FilesToClose.Add(CType(csvfile, ViewModel_ESFMatchCAD))
                End If
            Next

            ' Removal happens in a second loop through the _files field, so the index-based scan
            ' above finishes before any entry is removed.
            For Each VMC As ViewModel_ESFMatchCAD In FilesToClose
                VM_Workspace._files.Remove(VMC)
            Next
        End Sub


    End Class

End Namespace
