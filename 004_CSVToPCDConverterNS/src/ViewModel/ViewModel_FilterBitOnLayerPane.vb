' Backs a dockable pane in which the user builds, applies, saves and reloads a filter over the
' feature-and-operation list, using conditions on VM_BitOnLayer properties. The editable filter is
' a tree of ExpressionItem statements and groups held in FilterView. GetBitOnLayerFilter walks
' that tree into a fresh LambdaExpressionBuilder Filter; the filter's text feeds ActiveFilter, and
' Command_ApplyFilter runs it as a predicate over VM_FeaturesAndOperations to rebuild the shown
' collection view. Filters persist as XML files in a BitOnLayerFilters folder under the settings
' directory, and UpdateAvailableFilterList mirrors that folder into AvailableFilterFiles.
' Selecting an entry loads its file and applies it at once, so selection changes are never just
' cosmetic.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports AvalonDock.Layout
Imports AvalonDock.Layout.Serialization
Imports AvalonDock.Properties
Imports AvalonDock.Themes

Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Common.Helper
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Helper
Imports CSVToPCDConverter_NS.CSVFeatures.ViewModel
Imports CSVToPCDConverter_NS.BitOnLayer.Resources
Imports Common.Localization.CSVConverterView
Imports Common.Localization.CSVConverterView.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.Unit
Imports System.Globalization
Imports System.Xml.Serialization
Imports CSVToPCDConverter_NS.BasisKlassen.Extensions
Imports LambdaExpressionBuilder
Imports LambdaExpressionBuilder.Common
Imports LambdaExpressionBuilder.Interfaces
Imports LambdaExpressionBuilder.Generics
Imports AvalonDock.Layout.Serialization.Interfaces
Imports Common.BasisKlassen.Messages
Imports System.Windows.Interop
Imports System.Windows.Forms
Imports CSVToPCDConverter_NS.[Property]
Imports Common.WpfCustomControlLib
Imports System.ComponentModel.DataAnnotations

Imports CommunityToolkit.Mvvm.Messaging
Imports ICSharpCode.AvalonEdit.Rendering
Imports Common.PCDCommandsMVVM.Services
Imports AvalonDock.Layout.Serialization.Classes

Namespace ViewModel
    Public Class ViewModel_FilterBitOnLayerPane
        Implements INotifyPropertyChanged, AvalonDock.Presentation.ViewModel.IAvalonPane

        ''' <summary>
        ''' Argument to Command_ApplyFilter. USER_DEFINED clears SelectedFilterValue when the
        ''' applied filter is non-empty, and Command_LoadFilter passes FROM_FILE. UNKNOWN is what
        ''' any non-enum or missing argument becomes: TryCast to [Enum] yields Nothing, and CType of
        ''' Nothing to this enum gives 0. An unknown argument is therefore handled like FROM_FILE.
        ''' </summary>
        Public Enum ENUM_FilterType
            UNKNOWN = 0
            FROM_FILE = 1
            USER_DEFINED = 2
        End Enum
        Private ReadOnly sStandardPartFileName As String 'Muss im Testkonstruktur belegt werden
#Region "Logging-Eigenschaften"
        ''' <summary>
        ''' Prefix of the caption shown in every warning box, as "ClassName - Member". For example,
        ''' an error in UpdateFilter is captioned "ViewModel_FilterBitOnLayerPane - UpdateFilter".
        ''' </summary>
        Private Const ConstClassName As String = "ViewModel_FilterBitOnLayerPane" 'Klassenname für Traceausgabe
#End Region 'Logging-Eigenschaften

        ''' <summary>
        ''' Working filter object. The two Add commands append to it and then build a new FilterView
        ''' from it. UpdateFilter afterwards replaces it with a filter rebuilt from FilterView, so
        ''' once an update has run, the FilterView tree is what the next Add builds on.
        ''' </summary>
        Private _Filter As Filter(Of ViewModel_FeatureAndOperation)

#Region "Konstruktor"
        ''' <summary>
        ''' Leaves the presenter, settings, filter folder and FilterView unset. Members that read
        ''' Localize, SettingsView, FilterBitOnLayerDirectoryInfo or FilterView therefore fail on an
        ''' instance created this way.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The order of the steps matters. The folder and presenter must be set before
        ''' UpdateAvailableFilterList, which creates the folder and reads Localize. FilterView must
        ''' exist before the first selection, which loads and applies a filter. Any exception only
        ''' shows a warning, and the object stays partly initialised.
        ''' </summary>
        Public Sub New(ByRef CSVFeaturesView As ViewModel_CSVFeatures)
            Dim sSAme As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Sub New()")
            Try
                ' The filter folder is the settings directory plus "\BitOnLayerFilters". For
                ' example, settings folder X gives X\BitOnLayerFilters. The folder is not created
                ' here; UpdateAvailableFilterList creates it when missing.
                _FilterBitOnLayerDirectoryInfo = New DirectoryInfo(CSVFeaturesView.VM_CSVSettings.DI.FullName & "\BitOnLayerFilters")
                _CSVFeaturesPresenter = CSVFeaturesView
                Me.SettingsView = CSVFeaturesView.VM_CSVSettings
                ''' <summary>
                ''' Neue Filterklasse definieren
                ''' </summary>
                _Filter = New Filter(Of ViewModel_FeatureAndOperation)

                ' At this point _Filter has no statements, so the initial FilterView is empty.
                FilterView = New ClsFilterView(_Filter, Me)
                UpdateAvailableFilterList()
                ' Entry 0 is always the filter-off item, whose FileInfo names the root path "C:\".
                ' A directory never counts as an existing file, so Command_LoadFilter loads an
                ' empty filter and applies it. That leaves IsFilterActive false, sets
                ' SelectedFilterValue to the localized "filter off" text and shows the whole list.
                ' LocalizeBitOnLayer is created only further down; this works because the empty
                ' filter gives GetLocalizeFilter no statements to localize.
                SelectedFilter = AvailableFilterFiles(0)

                _Title = MiscViewModelLocalization.GetString("DocumentContent_FilterBitOnLayerPane_Title")
                ' Pack URI that resolves the pane icon from the resources of the CSVToPCDConverter
                ' assembly.
                IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/FilterLayerbit.png"))

                _LocalizeBitOnLayer = New BitOnLayer.Resources.ClsLocalizeBitOnLayer

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
#End Region 'Konstruktor

#Region "Visibility"
        Private _IsShowColumns17To21 As Boolean = False
        Private _IsShowColumns4To6 As Boolean = False

        Property SettingsView As ViewModel_Settings


        ''' <summary>
        ''' Visibility view of IsShowColumns17To21 for direct binding. Only Visible and Collapsed
        ''' change the flag; assigning Hidden matches neither branch and leaves it unchanged.
        ''' </summary>
        Public Property VisibilityColumns17To21 As Visibility
            Get
                If IsShowColumns17To21 Then
                    Return Visibility.Visible
                Else
                    Return Visibility.Collapsed
                End If
            End Get
            Set(value As Visibility)
                If value = Visibility.Visible Then
                    IsShowColumns17To21 = True
                ElseIf value = Visibility.Collapsed Then
                    IsShowColumns17To21 = False
                End If
            End Set
        End Property
        Public Property IsShowColumns17To21 As Boolean
            Get
                Return _IsShowColumns17To21
            End Get
            Set(value As Boolean)
                _IsShowColumns17To21 = value
                ' Both names are raised so that bindings on the boolean and bindings on its
                ' Visibility view refresh together.
                OnPropertyChanged("IsShowColumns17To21")
                OnPropertyChanged("VisibilityColumns17To21")
            End Set
        End Property
        Public Property VisibilityColumns4To6 As Visibility
            Get
                ' Same pattern as the 17-to-21 pair: Visible maps to true, and everything else
                ' reads back as Collapsed.
                If IsShowColumns4To6 Then
                    Return Visibility.Visible
                Else
                    Return Visibility.Collapsed
                End If
            End Get
            Set(value As Visibility)
                If value = Visibility.Visible Then
                    IsShowColumns4To6 = True
                ElseIf value = Visibility.Collapsed Then
                    IsShowColumns4To6 = False
                End If
            End Set
        End Property
        Public Property IsShowColumns4To6 As Boolean
            Get
                Return _IsShowColumns4To6
            End Get
            Set(value As Boolean)
                _IsShowColumns4To6 = value
                OnPropertyChanged("IsShowColumns4To6")
                OnPropertyChanged("VisibilityColumns4To6")
            End Set
        End Property
#End Region 'Visibility

#Region "Filter-Eigenschaften"
        ''' <summary>
        ''' The flag itself lives in SettingsView. Setting it in either direction reselects entry 0,
        ''' the filter-off item, which loads and applies an empty filter. Toggling therefore always
        ''' clears any active filter and shows the full list again.
        ''' </summary>
        Public Property IsBitOnLayerFilterSelected As Boolean
            Get
                Return SettingsView.IsBitOnLayerFilterSelected
            End Get
            Set(value As Boolean)
                SettingsView.IsBitOnLayerFilterSelected = value
                SelectedFilter = AvailableFilterFiles(0)

                OnPropertyChanged("IsBitOnLayerFilterSelected")
            End Set
        End Property
        Private _IsFilterActive As Boolean
        ''' <summary>
        ''' Set only by Command_ApplyFilter: true when the built filter's text is non-empty. It
        ''' gates Command_SaveAppliedFilterToFile and Command_ClearAllFilter through their
        ''' CanExecute.
        ''' </summary>
        Public Property IsFilterActive As Boolean
            Get
                Return _IsFilterActive
            End Get
            Set(value As Boolean)
                _IsFilterActive = value
                OnPropertyChanged("IsFilterActive")
            End Set
        End Property
        Private _IsSelectedFilterEqualActiveFilter As Boolean
        ''' <summary>
        ''' Written only as a side effect of Command_ApplyFilter's CanExecute. It is refreshed each
        ''' time the command system queries that command, not when the filters themselves change.
        ''' </summary>
        Public Property IsSelectedFilterEqualActiveFilter As Boolean
            Get
                Return _IsSelectedFilterEqualActiveFilter
            End Get
            Set(value As Boolean)
                _IsSelectedFilterEqualActiveFilter = value
                OnPropertyChanged("IsSelectedFilterEqualActiveFilter")
            End Set
        End Property


        Private _FilterBitOnLayerDirectoryInfo As DirectoryInfo
        ''' <summary>
        ''' Folder holding the filter XML files. Loading, saving, listing and deleting all work
        ''' against it.
        ''' </summary>
        Public Property FilterBitOnLayerDirectoryInfo As DirectoryInfo
            Get
                Return _FilterBitOnLayerDirectoryInfo
            End Get
            Set(value As DirectoryInfo)
                _FilterBitOnLayerDirectoryInfo = value
                OnPropertyChanged("FilterBitOnLayerDirectoryInfo")
            End Set
        End Property


        Private _ActiveFilter As String
        ''' <summary>
        ''' Text of the built filter with every "VM_BitOnLayer." prefix removed. For example, text
        ''' containing VM_BitOnLayer.Bit0 reads Bit0 here. GetLocalizeFilter starts from this value,
        ''' so it must be set before that function is called.
        ''' </summary>
        Public Property ActiveFilter As String
            Get
                Return _ActiveFilter
            End Get
            Set(value As String)
                _ActiveFilter = value
                OnPropertyChanged("ActiveFilter")
            End Set
        End Property
        Private _ActiveLocalizedFilter As String
        ''' <summary>
        ''' Localized form of ActiveFilter, filled by UpdateFilter through GetLocalizeFilter.
        ''' </summary>
        Public Property ActiveLocalizedFilter As String
            Get
                Return _ActiveLocalizedFilter
            End Get
            Set(value As String)
                _ActiveLocalizedFilter = value
                OnPropertyChanged("ActiveLocalizedFilter")
            End Set
        End Property

        Private _FilterView As ClsFilterView
        Public Property FilterView As ClsFilterView
            Get
                Return _FilterView
            End Get
            Set(value As ClsFilterView)
                _FilterView = value
                OnPropertyChanged("FilterView")
            End Set
        End Property


        ''' <summary>
        ''' Pass-through to the view held by VM_FeaturesAndOperations. Setting it replaces the view
        ''' there, which is how Command_ApplyFilter swaps in the filtered list. Both accessors fail
        ''' when there is no presenter.
        ''' </summary>
        Public Property CollectionView_FeatureAndOperation As ListCollectionView
            Get
                Return VM_FeaturesAndOperations.CollectionView_FeatureAndOperation
            End Get
            Set(value As ListCollectionView)
                VM_FeaturesAndOperations.CollectionView_FeatureAndOperation = value
                OnPropertyChanged("CollectionView_FeatureAndOperation")
            End Set
        End Property
#End Region 'Filter-Eigenschaften

#Region "Referenz auf die ggf. übergeordnete ViewModel_SPSDatenSchicht"
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CSVFeaturesPresenter As ViewModel_CSVFeatures
        Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
        End Property
        ''' <summary>
        ''' Returns Nothing when no presenter was given, so callers that dereference it depend on
        ''' the main constructor having run.
        ''' </summary>
        Public ReadOnly Property VM_FeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder
            Get
                If CSVFeaturesPresenter IsNot Nothing Then
                    Return CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
                Else
                    Return Nothing
                End If
            End Get

        End Property
        Private _LocalizeBitOnLayer As ClsLocalizeBitOnLayer
        ''' <summary>
        ''' Localize-Objekt zur Sprachumschaltung zur Laufzeit
        ''' </summary>
        Public ReadOnly Property LocalizeBitOnLayer As ClsLocalizeBitOnLayer
            Get
                Return _LocalizeBitOnLayer
            End Get

        End Property
        ''' <summary>
        ''' Dereferences the presenter without a check; all localized dialog and message texts in
        ''' this class come through here.
        ''' </summary>
        Public ReadOnly Property Localize As LocalizeCSV
            Get
                Return CSVFeaturesPresenter.Localize
            End Get
        End Property
#End Region 'Referenz auf die ggf. übergeordnete ViewModel_SPSDatenSchicht


#Region "Commands für Filter"
        Private _AvailableFilterFiles As ObservableCollection(Of ClsSelectedFilterView)
        ''' <summary>
        ''' After UpdateAvailableFilterList, index 0 holds the filter-off item and every other entry
        ''' stands for one file in the filter folder. Code that reads AvailableFilterFiles(0) relies
        ''' on that first slot.
        ''' </summary>
        Public Property AvailableFilterFiles As ObservableCollection(Of ClsSelectedFilterView)
            Get
                Return _AvailableFilterFiles
            End Get
            Set(value As ObservableCollection(Of ClsSelectedFilterView))
                _AvailableFilterFiles = value
                OnPropertyChanged("AvailableFilterFiles")
            End Set
        End Property
        Private _SelectedFilter As ClsSelectedFilterView
        ''' <summary>
        ''' Assigning a selection does real work. When the entry has a FileInfo, the setter runs
        ''' Command_LoadFilter, which replaces FilterView and applies the filter, all before
        ''' PropertyChanged is raised. Assigning Nothing only clears the selection. Because
        ''' _SelectedFilter is stored first, SelectedFilter.FileInfo here is the new value's file.
        ''' </summary>
        Public Property SelectedFilter As ClsSelectedFilterView
            Get
                Return _SelectedFilter
            End Get
            Set(value As ClsSelectedFilterView)
                _SelectedFilter = value
                If value IsNot Nothing Then
                    If value.FileInfo IsNot Nothing Then
                        Command_LoadFilter.Execute(SelectedFilter.FileInfo)
                    End If
                End If
                OnPropertyChanged("SelectedFilter")
            End Set
        End Property
        Private _SelectedFilterValue As String
        ''' <summary>
        ''' Text shown for the current filter choice. It becomes the localized "filter off" text
        ''' when an empty filter is applied, is cleared for a user-defined filter, and becomes the
        ''' file's display name after a load from a dialog or a save.
        ''' </summary>
        Public Property SelectedFilterValue As String
            Get
                Return _SelectedFilterValue
            End Get
            Set(value As String)
                _SelectedFilterValue = value
                OnPropertyChanged("SelectedFilterValue")
            End Set
        End Property
        Private _SelectedFilterIndex As Integer
        Public Property SelectedFilterIndex As Integer
            Get
                Return _SelectedFilterIndex
            End Get
            Set(value As Integer)
                _SelectedFilterIndex = value
                OnPropertyChanged("SelectedFilterIndex")
            End Set
        End Property

        ''' <summary>
        ''' CommandBinding definition Command_AddFilter.
        ''' </summary>
        Protected _Command_AddFilterStatementView As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_AddFilterStatementView.
        ''' </summary>
        Public ReadOnly Property Command_AddFilterStatementView As RelayCommand.RelayCommand
            Get
                ' Built lazily on first access, and the same instance is returned afterwards;
                ' every command in this region follows this pattern. Execution appends a default
                ' condition to _Filter, builds a new FilterView from _Filter, and then calls
                ' UpdateFilter. UpdateFilter rebuilds _Filter from that view, renumbers the
                ' statements and refreshes the filter texts.
                If _Command_AddFilterStatementView Is Nothing Then
                    _Command_AddFilterStatementView = New RelayCommand.RelayCommand(
                        Sub(obj)
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_AddFilterStatementView")

                            Try
                                ' Default condition for a new statement: VM_BitOnLayer.Bit0 equals
                                ' True. The user then edits it in the view.
                                _Filter.By(Of Boolean)("VM_BitOnLayer.Bit0", LambdaExpressionBuilder.Common.Operation.Equals, True)

                                Dim localFilterView As ClsFilterView = New ClsFilterView(_Filter, Me)

                                FilterView = localFilterView

                                ActiveFilter = FilterView.Filter.ToString.Replace(String.Format("{0}.", "VM_BitOnLayer"), "")

                                UpdateFilter()

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function)
                End If
                Return _Command_AddFilterStatementView
            End Get
        End Property
        ''' <summary>
        ''' CommandBinding definition Command_AddFilterGroup.
        ''' </summary>
        <Browsable(False)>
        Protected _Command_AddFilterGroup As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_AddFilterGroup.
        ''' </summary>
        Public ReadOnly Property Command_AddFilterGroup As RelayCommand.RelayCommand
            Get
                If _Command_AddFilterGroup Is Nothing Then
                    _Command_AddFilterGroup = New RelayCommand.RelayCommand(
                        Sub(obj)
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_AddFilterGroup")

                            Try
                                ' StartGroup and EndGroup must come in pairs around the group's
                                ' content. Here a group is created that holds one default
                                ' Bit0-equals-True condition.
                                _Filter.StartGroup()
                                _Filter.By(Of Boolean)("VM_BitOnLayer.Bit0", LambdaExpressionBuilder.Common.Operation.Equals, True)
                                _Filter.EndGroup()

                                Dim localFilterView As ClsFilterView = New ClsFilterView(_Filter, Me)
                                FilterView = localFilterView

                                UpdateFilter()

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function)
                End If
                Return _Command_AddFilterGroup
            End Get
        End Property
        Private _AppliedFilter As String
        Public Property AppliedFilter As String
            Get
                Return _AppliedFilter
            End Get
            Set(value As String)
                _AppliedFilter = value
                OnPropertyChanged("AppliedFilter")
            End Set
        End Property
        ''' <summary>
        ''' CommandBinding definition Command_ApplyFilter.
        ''' </summary>
        Protected _Command_ApplyFilter As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_ApplyFilter.
        ''' </summary>
        Public ReadOnly Property Command_ApplyFilter As RelayCommand.RelayCommand
            Get
                If _Command_ApplyFilter Is Nothing Then
                    _Command_ApplyFilter = New RelayCommand.RelayCommand(
                        Sub(obj)
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_ApplyFilter")

                            Try
                                ' A bound parameter that is not an enum, or no parameter at all,
                                ' ends up as UNKNOWN (0). See ENUM_FilterType.
                                Dim myENUM_FilterType As ENUM_FilterType = CType(TryCast(obj, [Enum]), ENUM_FilterType) 'Argumentübergabe: 1: aus Datei, 2: User defined

                                'Immer Filter aus FilterView in Filter übertragen
                                'Read and apply filter

                                Dim newFilter As Filter(Of ViewModel_FeatureAndOperation) = New LambdaExpressionBuilder.Generics.Filter(Of ViewModel_FeatureAndOperation)
                                ' Builds a new filter from the FilterView tree instead of using
                                ' _Filter, so unapplied edits in the view are what gets applied.
                                ' The return value is ignored; newFilter itself is filled in
                                ' place.
                                GetBitOnLayerFilter(newFilter, FilterView)
                                Dim VM As ViewModel_FeaturesAndOperationsInExecutionOrder = Me.VM_FeaturesAndOperations

                                IsFilterActive = False
                                ' An empty filter text means no statement produced a condition. In
                                ' that case the list is reset to "filter off" and AppliedFilter is
                                ' cleared.
                                If Not String.IsNullOrEmpty(newFilter.ToString) Then
                                    'Filter ist gültig und wird weiterverwendet
                                    'und zusätzlich wird im Zustandsbalken mit einem Icon die Aktivierung angezeigt.
                                    IsFilterActive = True
                                    If myENUM_FilterType = ENUM_FilterType.USER_DEFINED Then
                                        SelectedFilterValue = String.Empty
                                    End If
                                Else
                                    SelectedFilterValue = Localize.Enumeration.ENUM_FILTER_AUS
                                    AppliedFilter = String.Empty
                                End If

                                If IsFilterActive Then
                                    ' ActiveFilter has to be set before the next line, because
                                    ' GetLocalizeFilter, called without a starting string,
                                    ' localizes the current ActiveFilter. AppliedFilter therefore
                                    ' holds the localized text of exactly this filter.
                                    ActiveFilter = newFilter.ToString.Replace(String.Format("{0}.", "VM_BitOnLayer"), "")
                                    AppliedFilter = GetLocalizeFilter(newFilter, FilterView)
                                End If

                                ' The filter is converted to a predicate and run over the whole
                                ' feature list, and the matches are copied into a new collection.
                                ' An empty filter also goes through this path, so the displayed
                                ' list is rebuilt on every apply.
                                Dim temp As IList(Of ViewModel_FeatureAndOperation) = VM.Where(CType(newFilter, Func(Of ViewModel_FeatureAndOperation, Boolean))).ToList()
                                Dim output As ObservableCollection(Of ViewModel_FeatureAndOperation) = New ObservableCollection(Of ViewModel_FeatureAndOperation)(temp)

                                ' The expanded state must be captured before the view is replaced.
                                ' It is restored only after the new view has been filtered and
                                ' sorted, so the user's expanded groups survive the swap.
                                VM_FeaturesAndOperations.CollectionView_FeatureAndOperation_StoreExpandedStatus()
                                CollectionView_FeatureAndOperation = New ListCollectionView(output)
                                VM_FeaturesAndOperations.Get_FilteredCollectionView()
                                VM_FeaturesAndOperations.CollectionView_FeatureAndOperation_UpdateSorting()
                                VM_FeaturesAndOperations.CollectionView_FeatureAndOperation_RestoreExpandedStatus()

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub, Function() As Boolean

                                     ' Disables the command only when AppliedFilter and
                                     ' ActiveFilter are both non-empty and identical (ordinal
                                     ' comparison). For example, two equal texts "Bit0 Equals
                                     ' True" disable it, while any difference or an empty side
                                     ' enables it. The flag IsSelectedFilterEqualActiveFilter is
                                     ' updated as a side effect.
                                     IsSelectedFilterEqualActiveFilter = False
                                     If Not String.IsNullOrEmpty(AppliedFilter) AndAlso Not String.IsNullOrEmpty(ActiveFilter) AndAlso String.Equals(AppliedFilter, ActiveFilter) Then
                                         IsSelectedFilterEqualActiveFilter = True
                                         Return False
                                     Else
                                         Return True
                                     End If

                                 End Function)

                End If
                Return _Command_ApplyFilter
            End Get
        End Property

        ''' <summary>
        ''' CommandBinding definition Command_ApplyUserDefinedFilter.
        ''' </summary>
        Protected _Command_ApplyUserDefinedFilter As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_ApplyUserDefinedFilter.
        ''' </summary>
        Public ReadOnly Property Command_ApplyUserDefinedFilter As RelayCommand.RelayCommand
            Get
                If _Command_ApplyUserDefinedFilter Is Nothing Then
                    _Command_ApplyUserDefinedFilter = New RelayCommand.RelayCommand(
                        Sub(obj)
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_ApplyUserDefinedFilter")

                            Try
                                ' Delegates to Command_ApplyFilter with USER_DEFINED, and its
                                ' CanExecute asks that command with the same argument, so both
                                ' buttons enable and disable together.
                                Command_ApplyFilter.Execute(ENUM_FilterType.USER_DEFINED) 'Argumentübergabe: 1: aus Datei, 2: User defined

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() As Boolean
                            Return Command_ApplyFilter.CanExecute(ENUM_FilterType.USER_DEFINED)
                        End Function)
                End If
                Return _Command_ApplyUserDefinedFilter
            End Get
        End Property
        ''' <summary>
        ''' CommandBinding definition Command_DeleteGroupOrStatementView.
        ''' </summary>
        Protected _Command_DeleteGroupOrStatementView As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_DeleteGroupOrStatementView.
        ''' </summary>
        Public ReadOnly Property Command_DeleteGroupOrStatementView As RelayCommand.RelayCommand
            Get
                If _Command_DeleteGroupOrStatementView Is Nothing Then
                    _Command_DeleteGroupOrStatementView = New RelayCommand.RelayCommand(
                        Sub(obj)
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_DeleteGroupOrStatementView")

                            Try
                                'Aktuelles Filter-Statement löschen
                                If obj IsNot Nothing Then
                                    ' The parameter is expected to be an ExpressionItem, either a
                                    ' statement or a group. It is removed from its own parent
                                    ' collection, so removing a group takes its children with it.
                                    ' UpdateFilter runs even when nothing was removed.
                                    Dim MyObject As ExpressionItem = TryCast(obj, ExpressionItem)
                                    If MyObject IsNot Nothing Then
                                        MyObject.ParentFilterView.Remove(MyObject)
                                    End If
                                End If
                                UpdateFilter()

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function)
                End If
                Return _Command_DeleteGroupOrStatementView
            End Get
        End Property

        ''' <summary>
        ''' CommandBinding definition Command_LoadAndApplyFilterFromFile.
        ''' </summary>
        Private _Command_LoadAndApplyFilterFromFile As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_LoadAndApplyFilterFromFile.
        ''' </summary>
        Public ReadOnly Property Command_LoadAndApplyFilterFromFile As RelayCommand.RelayCommand
            Get
                If _Command_LoadAndApplyFilterFromFile Is Nothing Then
                    _Command_LoadAndApplyFilterFromFile = New RelayCommand.RelayCommand(
                        Sub()

                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_LoadAndApplyFilterFromFile")

                            Try
                                Trace.WriteLine(sSAme)
                                My.Settings.Save()
                                ' Open the OpenFileDialog

                                Dim dialog = New OpenFileDialog()
                                ' The dialog opens in the filter folder. With RestoreDirectory
                                ' false, the process's current directory may follow where the user
                                ' navigated.
                                dialog.InitialDirectory = FilterBitOnLayerDirectoryInfo.FullName
                                dialog.CheckFileExists = True
                                dialog.CheckPathExists = True
                                dialog.DefaultExt = "xml"
                                dialog.Filter = Localize.Filter.XmlFilterFiles
                                dialog.Title = Localize.Title.OpenFilterDatei
                                dialog.FilterIndex = 1
                                dialog.DereferenceLinks = True
                                dialog.RestoreDirectory = False 'Hier einstellen, ob sich der Suchpfad übernommen wird
                                dialog.ShowReadOnly = False
                                dialog.ValidateNames = True
                                Dim result = dialog.ShowDialog ' DialogResult.OK or DialogResult.Cancel
                                If result = Windows.Forms.DialogResult.OK Then
                                    Dim selectedFilterView As ClsSelectedFilterView = New ClsSelectedFilterView(Me, New IO.FileInfo(dialog.FileName), String.Empty)
                                    ' The load has to come first, because it replaces FilterView.
                                    ' Setting the name before the load would set it on the
                                    ' discarded view. A file picked outside the filter folder is
                                    ' applied but does not become an entry of
                                    ' AvailableFilterFiles.
                                    Command_LoadFilter.Execute(selectedFilterView.FileInfo)
                                    SelectedFilterValue = selectedFilterView.DisplayName
                                    FilterView.Name = selectedFilterView.FileInfo.Name
                                End If
                                dialog = Nothing

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                        End Sub,
                        Function()
                            ' Enabled only while the filter folder exists.
                            ' UpdateAvailableFilterList creates the folder, so this normally holds
                            ' after construction.
                            If FilterBitOnLayerDirectoryInfo IsNot Nothing Then
                                Return FilterBitOnLayerDirectoryInfo.Exists
                            Else
                                Return False
                            End If
                        End Function)
                End If
                Return _Command_LoadAndApplyFilterFromFile
            End Get
        End Property
        ''' <summary>
        ''' CommandBinding definition Command_SaveAppliedFilterToFile.
        ''' </summary>
        <Browsable(False)>
        Protected _Command_SaveAppliedFilterToFile As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_SaveAppliedFilterToFile.
        ''' </summary>
        Public ReadOnly Property Command_SaveAppliedFilterToFile As RelayCommand.RelayCommand
            Get
                If _Command_SaveAppliedFilterToFile Is Nothing Then
                    _Command_SaveAppliedFilterToFile = New RelayCommand.RelayCommand(
                        Sub()
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_SaveAppliedFilterToFile")

                            Try
                                ' Creates the filter folder if needed, so the dialog's initial
                                ' directory and the later list refresh both have a folder to work
                                ' with.
                                If _FilterBitOnLayerDirectoryInfo.Exists = False Then
                                    _FilterBitOnLayerDirectoryInfo.Create()
                                End If

                                ' The flag stays true for the whole save and is reset in Finally
                                ' on every path, including cancel and errors.
                                FilterView.IsSaveAsOperationInProgress = True
                                ' An empty FilterView is rejected through a thrown exception. The
                                ' Catch turns it into the localized warning, which contains the
                                ' folder path.
                                If FilterView.Count = 0 Then
                                    Throw New Exception(String.Format(CultureInfo.CurrentCulture, Localize.Message.Message_DefineFilterFirst, _FilterBitOnLayerDirectoryInfo.FullName))
                                End If

                                ' Open the SaveFileDialog
                                Dim dialog = New SaveFileDialog()
                                dialog.InitialDirectory = _FilterBitOnLayerDirectoryInfo.FullName
                                dialog.DefaultExt = "xml"
                                dialog.AddExtension = True
                                ' The suggested file name is the filter text without
                                ' "VM_BitOnLayer." prefixes. AddExtension appends ".xml" when the
                                ' user does not type an extension.
                                dialog.FileName = FilterView.Filter.ToString.Replace("VM_BitOnLayer.", String.Empty)
                                dialog.Title = Localize.Title.OpenFilterDatei
                                dialog.Filter = Localize.Filter.XmlFilterFiles

                                Dim result = dialog.ShowDialog ' DialogResult.OK or DialogResult.Cancel

                                If result = Windows.Forms.DialogResult.OK Then

                                    Dim newFilter As Filter(Of ViewModel_FeatureAndOperation) = New LambdaExpressionBuilder.Generics.Filter(Of ViewModel_FeatureAndOperation)
                                    ' Rebuilds the filter from FilterView, the same way
                                    ' Command_ApplyFilter does. The file holds the conditions
                                    ' currently in the view, which may differ from what was last
                                    ' applied.
                                    newFilter = GetBitOnLayerFilter(newFilter, FilterView)

                                    For Each statement As IFilterStatementOrGroup In newFilter.Statements
                                        Dim myfilterStatement As IFilterStatement = TryCast(statement, IFilterStatement)
                                        If myfilterStatement IsNot Nothing Then
                                            Dim myType As Type = myfilterStatement.Value.GetType
                                        End If
                                    Next

                                    ' FilterXmlSerializerTests writes the filter as XML to the
                                    ' chosen path. Command_LoadFilter reads files back through the
                                    ' same class, so the two must stay compatible.
                                    Dim myFilterXmlSerializerTests As FilterXmlSerializerTests = New FilterXmlSerializerTests With {
                                            ._filter = newFilter
                                        }
                                    myFilterXmlSerializerTests.SerializeFilterIntoXmlIntoFile(dialog.FileName)

                                    ' Refreshes the list so the new file gets an entry, then
                                    ' selects a new ClsSelectedFilterView for it. As with any
                                    ' selection, that loads and applies the saved file.
                                    ' Command_SaveFilter instead selects the entry taken from the
                                    ' list itself.
                                    UpdateAvailableFilterList()
                                    Dim myFileinfo As IO.FileInfo = New FileInfo(dialog.FileName)
                                    FilterView.Name = myFileinfo.Name
                                    SelectedFilter = New ClsSelectedFilterView(Me, myFileinfo, "")
                                    SelectedFilterValue = SelectedFilter.DisplayName
                                End If
                                dialog = Nothing

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Finally
                                FilterView.IsSaveAsOperationInProgress = False
                            End Try
                        End Sub,
                        Function()
                            ' Saving the applied filter is offered only while a non-empty filter
                            ' is active.
                            Return IsFilterActive
                        End Function)
                End If
                Return _Command_SaveAppliedFilterToFile
            End Get
        End Property
        ''' <summary>
        ''' CommandBinding definition Command_SaveFilter.
        ''' </summary>
        <Browsable(False)>
        Protected _Command_SaveFilter As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_SaveFilter.
        ''' </summary>
        Public ReadOnly Property Command_SaveFilter As RelayCommand.RelayCommand
            Get
                ' Saves without a file dialog to "<filter folder>\<FilterView.Name>.xml". The name
                ' must be non-empty and free of invalid file-name characters; otherwise a
                ' localized warning is thrown and shown. For example, the name Layer3 writes
                ' Layer3.xml into the filter folder and overwrites any existing file of that name.
                If _Command_SaveFilter Is Nothing Then
                    _Command_SaveFilter = New RelayCommand.RelayCommand(
                        Sub()

                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_SaveFilter")

                            Try
                                If _FilterBitOnLayerDirectoryInfo.Exists = False Then
                                    _FilterBitOnLayerDirectoryInfo.Create()
                                End If

                                FilterView.IsSaveAsOperationInProgress = True
                                If FilterView.Count = 0 Then
                                    Throw New Exception(String.Format(CultureInfo.CurrentCulture, Localize.Message.Message_DefineFilterFirst, _FilterBitOnLayerDirectoryInfo.FullName))
                                End If

                                CustomMessageBox.Show("Save As Dialog öffnen")
                                Dim myFileInfo As FileInfo

                                If String.IsNullOrEmpty(FilterView.Name) Then
                                    FilterView.Name = String.Empty
                                    FilterView.IsSaveAsOperationInProgress = False
                                    Throw New Exception(String.Format(CultureInfo.CurrentCulture, Localize.Message.Message_EnterFilterName, _FilterBitOnLayerDirectoryInfo.FullName))
                                End If

                                ' The name is checked before it is joined into a path, so
                                ' separators or other invalid characters cannot produce a path
                                ' outside the filter folder.
                                If Global.Common.Helper.Validiere.Filename.HasInvalidFileNameChars(FilterView.Name) Then
                                    Throw New Exception(String.Format(CultureInfo.CurrentCulture, Localize.Message.Message_EnterValidFilterName, _FilterBitOnLayerDirectoryInfo.FullName))
                                End If

                                myFileInfo = New System.IO.FileInfo(_FilterBitOnLayerDirectoryInfo.FullName & "\" & FilterView.Name & ".xml")

                                Dim newFilter As Filter(Of ViewModel_FeatureAndOperation) = New LambdaExpressionBuilder.Generics.Filter(Of ViewModel_FeatureAndOperation)
                                ' Built from FilterView just like the Save As variant, so the
                                ' saved conditions are those in the view.
                                newFilter = GetBitOnLayerFilter(newFilter, FilterView)

                                For Each statement As IFilterStatementOrGroup In newFilter.Statements
                                    Dim myfilterStatement As IFilterStatement = TryCast(statement, IFilterStatement)
                                    If myfilterStatement IsNot Nothing Then
                                        Dim myType As Type = myfilterStatement.Value.GetType
                                    End If
                                Next

                                Dim myFilterXmlSerializerTests As FilterXmlSerializerTests = New FilterXmlSerializerTests With {
                                        ._filter = newFilter
                                    }
                                myFilterXmlSerializerTests.SerializeFilterIntoXmlIntoFile(myFileInfo.FullName)

                                UpdateAvailableFilterList()

                                ' The file was just written and the list refreshed, so exactly one
                                ' entry with this full path (ordinal comparison) is expected.
                                ' Single throws if none or several match, and that error is shown
                                ' by the Catch. Selecting the entry loads and applies the saved
                                ' filter.
                                Dim selectedFilterView = AvailableFilterFiles.Where(Function(FileInfoItem) String.Equals(FileInfoItem.FileInfo.FullName, myFileInfo.FullName)). _
                                Select(Function(FileInfoItem) FileInfoItem).Single()


                                If selectedFilterView IsNot Nothing Then
                                    SelectedFilter = selectedFilterView
                                End If

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Finally
                                FilterView.IsSaveAsOperationInProgress = False
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function)
                End If
                Return _Command_SaveFilter
            End Get
        End Property
        ''' <summary>
        ''' CommandBinding definition Command_LoadFilter.
        ''' </summary>
        <Browsable(False)>
        Protected _Command_LoadFilter As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_LoadFilter.
        ''' </summary>
        Public ReadOnly Property Command_LoadFilter As RelayCommand.RelayCommand
            Get
                If _Command_LoadFilter Is Nothing Then
                    _Command_LoadFilter = New RelayCommand.RelayCommand(
                        Sub(obj)
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_LoadFilter")

                            Try
                                ' Only an IO.FileInfo parameter does anything; any other argument
                                ' is ignored without a message.
                                Dim myFileInfo As FileInfo = TryCast(obj, IO.FileInfo)
                                If myFileInfo IsNot Nothing Then
                                    'Filter einladen - wird in FilterView gespeichert.

                                    Dim Filter As Filter(Of ViewModel_FeatureAndOperation) = New LambdaExpressionBuilder.Generics.Filter(Of ViewModel_FeatureAndOperation)
                                    ' A missing file, including the filter-off item's root path,
                                    ' leaves the filter empty, so loading it clears the filter.
                                    If myFileInfo.Exists Then
                                        Dim FilterXmlSerializerTests As FilterXmlSerializerTests = New FilterXmlSerializerTests
                                        Filter = FilterXmlSerializerTests.DeserializeXmlIntoFilterObjectFromFile(myFileInfo.FullName)
                                    End If

                                    ' The order matters. FilterView is replaced first so that
                                    ' Command_ApplyFilter builds from the loaded conditions.
                                    ' UpdateFilter then rebuilds _Filter from the same view,
                                    ' numbers the statements, hides the trailing connectors and
                                    ' sets ActiveLocalizedFilter.
                                    FilterView = New ClsFilterView(Filter, Me)

                                    Command_ApplyFilter.Execute(ENUM_FilterType.FROM_FILE)
                                    UpdateFilter()

                                End If

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function()

                            Return True
                        End Function)
                End If
                Return _Command_LoadFilter
            End Get
        End Property
        ''' <summary>
        ''' CommandBinding definition Command_RemoveAllFiltersInFilterFolder.
        ''' </summary>
        <Browsable(False)>
        Protected _Command_RemoveAllFiltersInFilterFolder As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_RemoveAllFiltersInFilterFolder.
        ''' </summary>
        Public ReadOnly Property Command_RemoveAllFiltersInFilterFolder As RelayCommand.RelayCommand
            Get
                If _Command_RemoveAllFiltersInFilterFolder Is Nothing Then
                    _Command_RemoveAllFiltersInFilterFolder = New RelayCommand.RelayCommand(
                        Sub()
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_RemoveAllFiltersInFilterFolder")
                            Try
                                ' Without a folder there is nothing to delete, and the method
                                ' returns before asking the user.
                                If FilterBitOnLayerDirectoryInfo.Exists = False Then
                                    Exit Sub
                                End If

                                Dim LocalLocalize As LocalizeCSV = CSVFeaturesPresenter.Localize

                                Dim messages As SentMessagboxMessage
                                messages = New SentMessagboxMessage(LocalLocalize.MessageBoxLocalize.DeleteExistingFilter.Message,
                                                                    LocalLocalize.MessageBoxLocalize.DeleteExistingFilter.Caption,
                                                                    MessageBoxButton.YesNo,
                                                                    MessageBoxImage.Information)
                                'Warning: CommunityToolkit is used
                                WeakReferenceMessenger.Default.Send(Of SentMessagboxMessage)(messages)

                                If messages.MessageBoxResult <> MessageBoxResult.Yes Then
                                    Exit Sub
                                End If

                                ' Deletes every file in the folder, whatever its extension, not
                                ' just XML filter files.
                                For Each filterFile As FileInfo In FilterBitOnLayerDirectoryInfo.GetFiles()
                                    filterFile.Delete()
                                Next
                                ' The refresh drops the entries of the deleted files and keeps the
                                ' filter-off item. The filter currently in FilterView and the
                                ' applied list are left as they are.
                                UpdateAvailableFilterList()
                                SelectedFilterValue = String.Empty
                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Finally
                                FilterView.IsSaveAsOperationInProgress = False
                            End Try
                        End Sub,
                        Function()

                            Return True
                        End Function)
                End If
                Return _Command_RemoveAllFiltersInFilterFolder
            End Get
        End Property

        Private _Command_ShowHideColumns As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_ShowHideColumns.
        ''' </summary>
        Public ReadOnly Property Command_ShowHideColumns As RelayCommand.RelayCommand
            Get
                If _Command_ShowHideColumns Is Nothing Then
                    _Command_ShowHideColumns = New RelayCommand.RelayCommand(
                        Sub(obj As Object)
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_ShowHideColumns")

                        End Sub,
                        Function(obj As Object)
                            Return True
                        End Function)
                End If
                Return _Command_ShowHideColumns
            End Get
        End Property
        Protected _Command_SelectionChanged As RelayCommand.RelayCommand(Of SelectionChangedEventArgs)
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_SelectionChanged.
        ''' </summary>
        Public ReadOnly Property Command_SelectionChanged As RelayCommand.RelayCommand(Of SelectionChangedEventArgs)
            Get
                If _Command_SelectionChanged Is Nothing Then
                    _Command_SelectionChanged = New RelayCommand.RelayCommand(Of SelectionChangedEventArgs)(
                        Sub(e As SelectionChangedEventArgs)
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_SelectionChanged")
                            Try

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function(e As SelectionChangedEventArgs)
                            Return True
                        End Function
                    )
                End If
                Return _Command_SelectionChanged
            End Get
        End Property


        Protected _Command_PreviewMouseDown As RelayCommand.RelayCommand(Of System.Windows.Input.MouseButtonEventArgs)
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_PreviewMouseDown.
        ''' </summary>
        Public ReadOnly Property Command_PreviewMouseDown As RelayCommand.RelayCommand(Of System.Windows.Input.MouseButtonEventArgs)
            Get
                If _Command_PreviewMouseDown Is Nothing Then
                    _Command_PreviewMouseDown = New RelayCommand.RelayCommand(Of System.Windows.Input.MouseButtonEventArgs)(
                        Sub(e As System.Windows.Input.MouseButtonEventArgs)
                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_PreviewMouseDown")
                            Try
                                ' Re-reads the filter folder on each mouse press on the bound
                                ' element, so files added or removed on disk since the last
                                ' refresh show up in AvailableFilterFiles.
                                UpdateAvailableFilterList()
                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function(e As System.Windows.Input.MouseButtonEventArgs)
                            Return True
                        End Function
                    )
                End If
                Return _Command_PreviewMouseDown
            End Get
        End Property

        ''' <summary>
        ''' CommandBinding definition Command_ClearAllFilter.
        ''' </summary>
        Protected _Command_ClearAllFilter As RelayCommand.RelayCommand
        ''' <summary>
        ''' Zugriff auf CommandBinding: Command_ClearAllFilter.
        ''' </summary>
        Public ReadOnly Property Command_ClearAllFilter As RelayCommand.RelayCommand
            Get
                If _Command_ClearAllFilter Is Nothing Then
                    _Command_ClearAllFilter = New RelayCommand.RelayCommand(
                        Sub()

                            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "Command_ClearAllFilter")

                            Try
                                ' Empties _Filter and installs a FilterView built from a separate
                                ' empty filter, then clears both filter texts. Selecting entry 0
                                ' loads and applies an empty filter, which sets IsFilterActive to
                                ' false and shows the full list again.
                                _Filter.Statements.Clear()
                                Dim m_FilterView As ClsFilterView = New ClsFilterView(New Filter(Of ViewModel_FeatureAndOperation), Me)
                                FilterView = m_FilterView
                                AppliedFilter = String.Empty
                                ActiveFilter = String.Empty

                                SelectedFilter = AvailableFilterFiles(0)

                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function()

                            ' Clearing is offered only while a non-empty filter is active.
                            Return IsFilterActive
                        End Function)
                End If
                Return _Command_ClearAllFilter
            End Get
        End Property

#End Region 'Commands für Filter

        ''' <summary>
        ''' Returns an Object: True after a full refresh, or False after an error has been shown.
        ''' Existing entries keep their positions; vanished files are removed and new files are
        ''' appended in name order. For example, [off, a.xml, c.xml] with a, b and c on disk becomes
        ''' [off, a.xml, c.xml, b.xml].
        ''' </summary>
        Public Function UpdateAvailableFilterList() As Object
            Dim ReturnValue As Object = False
            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "UpdateAvailableFilterList")
            Try
                If AvailableFilterFiles Is Nothing Then
                    ' Assigned through the backing field, so no PropertyChanged is raised for the
                    ' new collection.
                    _AvailableFilterFiles = New ObservableCollection(Of ClsSelectedFilterView)
                End If

                If FilterBitOnLayerDirectoryInfo.Exists = False Then
                    FilterBitOnLayerDirectoryInfo.Create()
                End If

                ' The filter-off item is identified by its FileInfo full path "C:\". It is built
                ' on every call but inserted at index 0 only when the list has no entry with that
                ' path.
                Dim PermenentFilterListLeer As ClsSelectedFilterView = New ClsSelectedFilterView(Me, New IO.FileInfo("C:\"), Localize.Enumeration.ENUM_FILTER_AUS)

                ' SingleOrDefault would throw if two entries shared a full path. The insert-once
                ' checks here and in the loop below keep each path unique.
                If AvailableFilterFiles.Where(Function(x) String.Equals(x.FileInfo.FullName, "C:\")).SingleOrDefault() Is Nothing Then
                    AvailableFilterFiles.Insert(0, PermenentFilterListLeer)
                End If


                Dim filesSorted As List(Of System.IO.FileInfo) = (From item As FileInfo In _FilterBitOnLayerDirectoryInfo.GetFiles _
                                                                    Order By item.Name).ToList()

                '1. Wenn einezele Datei aus Filterverzeichnis gelöscht wurde, wird auch gleich der Listeneintrag gelöscht
                'Dann müssen zwingend die AvailableFilterFiles, welsche nicht auf der Fileinfoliste aufgeführt sind, gelöscht werden.
                Dim FileToDeleteDatei As List(Of ClsSelectedFilterView) = AvailableFilterFiles.Where(Function(x) filesSorted.Any(
                                                                                                           Function(y) String.Equals(y.FullName, x.FileInfo.FullName)) = False AndAlso
                                                                                                           Not String.Equals(x.FileInfo.FullName, "C:\")).ToList
                For Each item As ClsSelectedFilterView In FileToDeleteDatei
                    AvailableFilterFiles.Remove(item)
                Next

                'Available Filedinfolist aktualisieren
                For Each filterFile As FileInfo In filesSorted
                    ' Adds an entry only for files that do not have one yet. Repeated refreshes
                    ' therefore never duplicate entries, and the existing entry objects stay in
                    ' place.
                    If AvailableFilterFiles.Where(Function(x) String.Equals(x.FileInfo.FullName, filterFile.FullName)).SingleOrDefault() Is Nothing Then
                        AvailableFilterFiles.Add(New ClsSelectedFilterView(Me, filterFile, String.Empty))
                    End If
                Next

                '3. Wenn neue Datein vorhanden Dateiverzeichis hinugefügt wird

                ReturnValue = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Rebuilds _Filter and ActiveFilter from FilterView, numbers the statements and sets each
        ''' item's connector visibility, then stores the localized text. Returns False when there is
        ''' no FilterView or when an error was shown; in either case the state may be only partly
        ''' updated.
        ''' </summary>
        Public Function UpdateFilter() As Boolean
            Dim ReturnValue As Boolean = False
            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "UpdateFilter")
            Try
                If FilterView Is Nothing Then
                    ReturnValue = False
                    Exit Try
                End If

                Dim filter As Filter(Of ViewModel_FeatureAndOperation) = New LambdaExpressionBuilder.Generics.Filter(Of ViewModel_FeatureAndOperation)
                Dim myfilter As String = GetBitOnLayerFilter(filter, FilterView).ToString

                _Filter = filter

                ' If GetBitOnLayerFilter failed, it returned Nothing, so the ToString above throws
                ' and this assignment is skipped.
                ActiveFilter = myfilter.Replace(String.Format("{0}.", "VM_BitOnLayer"), "")

                ' The counter is passed ByRef, so numbering continues through nested groups. For
                ' example, [S, G(S, S), S] numbers the statements 1, 2, 3 and 4; the group itself
                ' gets no number.
                Dim x As Integer = 0
                For Each item As ExpressionItem In FilterView
                    BrowseConnectorVisiibiltyRecursive(item, x)
                Next

                ActiveLocalizedFilter = GetLocalizeFilter(filter, FilterView)
                ReturnValue = True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Filter-String in localize filterstring umsetzen
        ''' </summary>
        ''' <param name="ExpressionItemsCollection"></param>
        ''' <returns></returns>
        Private Function GetLocalizeFilter(ByRef Filter As Filter(Of ViewModel_FeatureAndOperation),
                                           ByVal ExpressionItemsCollection As ObservableCollection(Of ExpressionItem),
                                           Optional LocalizedString As String = Nothing) As String
            ' Without LocalizedString, the text starts from ActiveFilter; recursive calls for
            ' groups pass in the text produced so far. Each statement replaces its property,
            ' connector and operation IDs with their resource strings, falling back to the ID
            ' itself when a resource is missing. True and False are then replaced with the
            ' localized boolean texts.
            Dim ReturnValue As String
            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "GetLocalizeFilter")

            If LocalizedString Is Nothing Then
                ReturnValue = If(ActiveFilter, String.Empty)
            Else
                ReturnValue = LocalizedString
            End If

            For Each item As ExpressionItem In ExpressionItemsCollection

                Dim FilterStatementView As ClsFilterStatementView = TryCast(item, ClsFilterStatementView)
                If FilterStatementView IsNot Nothing AndAlso FilterStatementView.OperationValues IsNot Nothing Then
                    Dim myType As Type = FilterStatementView.OperationValues.GetType
                    Dim PropertyValue As String = String.Format("{0}.{1}", "VM_BitOnLayer", FilterStatementView.SelectedPropertyID)

                    '' Localize PropertyName:
                    Dim PropertyId As String = BitOnLayer.Resources.BitOnLayerResource.ResourceManager.GetString(FilterStatementView.SelectedPropertyID)
                    If PropertyId Is Nothing Then
                        PropertyId = FilterStatementView.SelectedPropertyID
                    End If
                    '' Localize ConnectorID:
                    Dim ConnectorID As String = BitOnLayer.Resources.Connectors.ResourceManager.GetString(FilterStatementView.SelectedConnectorID)
                    If ConnectorID Is Nothing Then
                        ConnectorID = FilterStatementView.SelectedConnectorID
                    End If

                    '' Localize OperationID:
                    Dim OperationID As String = BitOnLayer.Resources.Operations.ResourceManager.GetString(FilterStatementView.SelectedOperationID)
                    If OperationID Is Nothing Then
                        OperationID = FilterStatementView.SelectedOperationID
                    End If

                    '' Localizes BoolValueTrue and BoolValueFalse:
                    Dim BoolValueTrue As Object = LocalizeBitOnLayer.BoolValueTrue
                    If BoolValueTrue Is Nothing Then
                        BoolValueTrue = True
                    End If

                    Dim BoolValueFalse As Object = LocalizeBitOnLayer.BoolValueFalse
                    If BoolValueFalse Is Nothing Then
                        BoolValueFalse = False
                    End If

                    ' ***4. Schritt: LocalizedString schreiben
                    ' Whole words only, so that "Bit1" leaves "Bit10" and "Equals" leaves "NotEquals"
                    ' of another statement unchanged.
                    ReturnValue = Text.RegularExpressions.Regex.Replace(ReturnValue, "\b" & FilterStatementView.SelectedPropertyID & "\b", Function(m) PropertyId)
                    ' Connectors are matched and replaced in upper case. For example, a connector
                    ' ID And matches "AND" in the text and is replaced by its localized text, also
                    ' upper-cased.
                    ReturnValue = Text.RegularExpressions.Regex.Replace(ReturnValue, "\b" & FilterStatementView.SelectedConnectorID.ToUpper & "\b", Function(m) ConnectorID.ToUpper)
                    ReturnValue = Text.RegularExpressions.Regex.Replace(ReturnValue, "\b" & FilterStatementView.SelectedOperationID & "\b", Function(m) OperationID)
                    ' Unlike the replacements above, this is a plain substring replacement over
                    ' the whole text. CStr(True) gives "True", so every occurrence of "True" and
                    ' "False" is replaced, not just whole words.
                    ReturnValue = ReturnValue.Replace(CStr(True), CStr(BoolValueTrue)).
                        Replace(CStr(False), CStr(BoolValueFalse))


                End If

                Dim FilterGroupView As ClsFilterGroupView = TryCast(item, ClsFilterGroupView)
                If FilterGroupView IsNot Nothing Then
                    ' The group's children continue from the accumulated text, so replacements
                    ' from the earlier statements and from the nested ones add up in one string.
                    ReturnValue = GetLocalizeFilter(Filter, FilterGroupView.ChildrenFilterView, ReturnValue)
                End If
            Next
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Shows the connector after each item except the last one in its own parent collection,
        ''' and gives statements a running 1-based index that continues through groups. Errors are
        ''' reported per item, and the remaining items are still processed.
        ''' </summary>
        Private Sub BrowseConnectorVisiibiltyRecursive(ByVal item As ExpressionItem, ByRef _ExpressionCounter As Integer)

            Try
                ' Uses the item's position in its parent collection, so ParentFilterView must be
                ' set for every item in the tree.
                Dim index As Integer = item.ParentFilterView.IndexOf(item)

                Dim ExpressionStatementViewModel As ClsFilterStatementView = TryCast(item, ClsFilterStatementView)
                If ExpressionStatementViewModel IsNot Nothing Then
                    ExpressionStatementViewModel.ConnectorVisibility = Visibility.Visible
                    _ExpressionCounter += 1
                    ExpressionStatementViewModel.IndexInExpressionList = _ExpressionCounter
                    If index + 1 = item.ParentFilterView.Count Then
                        ExpressionStatementViewModel.ConnectorVisibility = Visibility.Collapsed
                    End If
                End If

                Dim ExpressionGroupViewModel As ClsFilterGroupView = TryCast(item, ClsFilterGroupView)
                If ExpressionGroupViewModel IsNot Nothing Then
                    ExpressionGroupViewModel.ConnectorVisibility = Visibility.Visible

                    ' The last child of any collection, top level or group, has no following item
                    ' to connect to, so its connector is collapsed.
                    If index + 1 = item.ParentFilterView.Count Then
                        ExpressionGroupViewModel.ConnectorVisibility = Visibility.Collapsed
                    End If

                    For Each item_ As ExpressionItem In ExpressionGroupViewModel.ChildrenFilterView
                        BrowseConnectorVisiibiltyRecursive(item_, _ExpressionCounter)
                    Next
                End If

            Catch ex As Exception
                Dim sSAme As String = String.Format("{0} - {1}()", ConstClassName, "BrowseConnectorVisiibiltyRecursive")
                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Filter anwenden
        ''' </summary>
        ''' <returns></returns>
        Private Function ApplyBitOnLayerFilter(ByVal item As Object) As Boolean
            Dim ReturnValue As Boolean = False
            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "ApplyBitOnLayerFilter")
            Try
                Dim Tag As ViewModel_FeatureAndOperation = TryCast(item, ViewModel_FeatureAndOperation)
                If Tag IsNot Nothing AndAlso Tag.VM_BitOnLayer IsNot Nothing Then
                    For Each item In FilterView.Filter.Statements
                        Dim statement As IFilterStatement = TryCast(item, IFilterStatement)
                        If statement IsNot Nothing Then
                            If String.Equals(statement.PropertyId, "Bit0") Then

                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Appends to the given Filter object in place. Each statement with a value produces one By
        ''' call on "VM_BitOnLayer.&lt;PropertyID&gt;", and each group is wrapped in StartGroup and
        ''' EndGroup, with its children added to the same filter by recursion. Statements whose
        ''' OperationValues is Nothing are skipped. Returns the filter, or Nothing when the
        ''' collection is Nothing or an error was shown.
        ''' </summary>
        Private Function GetBitOnLayerFilter(ByRef Filter As Filter(Of ViewModel_FeatureAndOperation),
                                             ByVal ExpressionItemsCollection As ObservableCollection(Of ExpressionItem)) As Filter(Of ViewModel_FeatureAndOperation)
            Dim ReturnValue As Filter(Of ViewModel_FeatureAndOperation) = Nothing
            Dim sSAme As String = String.Format("{0} - {1}", ConstClassName, "GetBitOnLayerFilter")
            Try
                If ExpressionItemsCollection Is Nothing Then
                    ReturnValue = Nothing
                    Exit Try
                End If

                For Each item As ExpressionItem In ExpressionItemsCollection

                    Dim FilterStatementView As ClsFilterStatementView = TryCast(item, ClsFilterStatementView)
                    If FilterStatementView IsNot Nothing AndAlso FilterStatementView.OperationValues IsNot Nothing Then
                        Dim PropertyName As Object = FilterStatementView.OperationValues
                        Dim myType As Type = PropertyName.GetType
                        Dim PropertyValue As String = String.Format("{0}.{1}", "VM_BitOnLayer", FilterStatementView.SelectedPropertyID)

                        ' The By overload is chosen by the exact runtime type of the value. For
                        ' example, the Integer 5 on property X becomes By(Of
                        ' Integer)("VM_BitOnLayer.X", operation, 5, connector, match type). Types
                        ' not listed here, such as Long or Double, reach the final Else and raise
                        ' an error.
                        If myType Is GetType(Integer) Then
                            Filter.By(Of Integer)(PropertyValue, FilterStatementView.SelectedOperation, CInt(PropertyName), FilterStatementView.Connector, FilterStatementView.MatchType)

                        ElseIf myType Is GetType(List(Of Integer)) Then
                            'Hier kommt nur selten einmal vor: bei Trigger und dann gibt es nur die Operationen IsIn, IsNotIn, IsNUll, IsNoyNull
                            Dim PropertyNameStringList As List(Of Integer) = TryCast(PropertyName, List(Of Integer))
                            Filter.By(Of List(Of Integer))(PropertyValue, FilterStatementView.SelectedOperation, PropertyNameStringList, FilterStatementView.Connector, FilterStatementView.MatchType)

                        ElseIf myType Is GetType(String) Then
                            Filter.By(Of String)(PropertyValue, FilterStatementView.SelectedOperation, CStr(PropertyName), FilterStatementView.Connector, FilterStatementView.MatchType)

                        ElseIf myType Is GetType(List(Of String)) Then
                            'Hier kommt nur selten einmal vor:
                            Dim PropertyNameList As List(Of String) = TryCast(PropertyName, List(Of String))
                            Filter.By(Of List(Of String))(PropertyValue, FilterStatementView.SelectedOperation, PropertyNameList, FilterStatementView.Connector, FilterStatementView.MatchType)

                        ElseIf myType Is GetType(Date) Then
                            Throw New Exception("Not yet supported " & myType.ToString)

                        ElseIf myType Is GetType(Boolean) Then
                            ' Unlike the other branches, the Boolean branch takes its connector
                            ' and match type from SelectedConnector and SelectedMatchTypeItem.
                            Filter.By(Of Boolean)(PropertyValue, FilterStatementView.SelectedOperation, CBool(PropertyName), FilterStatementView.SelectedConnector, FilterStatementView.SelectedMatchTypeItem)
                        ElseIf myType.IsEnum Then
                            Debugger.Break()
                            Throw New Exception("Not yet supported Type: " & myType.ToString)
                        Else
                            Throw New Exception("Not yet supported Type: " & myType.ToString)
                        End If

                        ' Every statement and group view ends up referring to the one shared
                        ' Filter being built, not to a per-item filter.
                        FilterStatementView.Filter = Filter
                    End If

                    Dim FilterGroupView As ClsFilterGroupView = TryCast(item, ClsFilterGroupView)
                    If FilterGroupView IsNot Nothing Then
                        ' The recursive call's return value is ignored. If a child fails, its
                        ' error is shown inside that call, and EndGroup still closes the group
                        ' here, so the pair stays balanced.
                        Filter.StartGroup()
                        GetBitOnLayerFilter(Filter, FilterGroupView.ChildrenFilterView)

                        Filter.EndGroup()
                        FilterGroupView.Filter = Filter
                    End If
                Next
                ReturnValue = Filter
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sSAme, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue
        End Function

#Region "INotifyPropertyChanged-Implementierung"
        Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Raised synchronously on the calling thread. Several setters call it twice so that
        ''' dependent properties refresh as well.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
#End Region

#Region "IAvalonPane Interface"
        Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId

        ''' <summary>
        ''' Set once in the constructor, from the FilterLayerbit image in the assembly resources.
        ''' </summary>
        Public Property IconSource As System.Windows.Media.ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelected As Boolean
        Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged("IsSelected")
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsActive As Boolean
        Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged("IsActive")
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Title As String
        Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged("Title")
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = True
        ''' <summary>
        ''' A new pane can be closed by the docking host unless this is set to false.
        ''' </summary>
        Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged("CanClose")
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False
        ''' <summary>
        ''' Starts hidden; the docking host or a binding has to set it to true to show the pane.
        ''' </summary>
        Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged("IsVisible")
            End Set
        End Property
#End Region 'IAvalonPane Interface
    End Class 'ViewModel_FilterBitOnLayerPane
End Namespace 'CSVToPCDConverter_NS
