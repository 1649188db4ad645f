' Exposes the WPF commands that the feature-and-operation DataGrid binds to. Each command is
' created on the first read of its property, kept in a backing field, and that same instance is
' returned afterwards. Selection changes keep SelectedIndexCollection and a 1-based selection
' order on each item up to date. Header clicks rebuild the sort descriptions of the default view
' over CollectionView_FeatureAndOperation, and the grid's Loaded event puts the saved sort arrows
' back on the columns from m_SortDescriptions. Group expansion searches the CollectionViewGroup
' tree recursively, then opens the matching Expander later through the dispatcher. The inline
' handlers and SettingsPropertyHasChanged catch exceptions and report them through
' s_dialogService.ShowError instead of letting them reach the binding.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Threading
Imports CommunityToolkit.Mvvm.Input
Imports Common.CADAccessLibrary
Imports Common.Helper.CommonConst
Imports Common.Telerik_Converter
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel.CSVToPCDConverter

Namespace ViewModel
    Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder
        Inherits Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Implements AvalonDock.Presentation.ViewModel.IAvalonPane, IDisposable

#Region "Private Fields"

#End Region ' Private Fields

#Region "Commands"

        ''' <summary>
        ''' Executing this command breaks into the debugger. Its CanExecute returns True
        ''' unconditionally.
        ''' </summary>
        Public ReadOnly Property Command_Test As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                ' The command is built once and cached in _Command_Test, so every binding gets the
                ' same instance. Every command property in this file uses the same Is Nothing
                ' check.
                If _Command_Test Is Nothing Then
                    _Command_Test = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub() Debugger.Break(), Function() True)
                End If
                Return _Command_Test
            End Get
        End Property

        ''' <summary>
        ''' Command_AusCM runs OnExecute_Command_AddFlag and is enabled by
        ''' CanExecuteCommand_Command_AddFlag. Both lambdas ignore the command parameter that the
        ''' binding supplies.
        ''' </summary>
        Public ReadOnly Property Command_AusCM As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_AusCM Is Nothing Then
                    _Command_AusCM = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(obj) OnExecute_Command_AddFlag(), Function(obj) CanExecuteCommand_Command_AddFlag())
                End If
                Return _Command_AusCM
            End Get
        End Property

        ''' <summary>
        ''' Command_EinCM runs OnExecute_Command_RemoveFlag and is enabled by
        ''' CanExecuteCommand_Command_RemoveFlag. The parameter is ignored here as well.
        ''' </summary>
        Public ReadOnly Property Command_EinCM As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_EinCM Is Nothing Then
                    _Command_EinCM = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(obj) OnExecute_Command_RemoveFlag(), Function(obj) CanExecuteCommand_Command_RemoveFlag())
                End If
                Return _Command_EinCM
            End Get
        End Property

        Public ReadOnly Property Command_UdateXYZ_EinCM As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_UdateXYZ_EinCM Is Nothing Then
                    ' Forwards to OnExecute_Command_UdateXYZ_EinCM and its CanExecute method.
                    ' Neither of them receives the command parameter.
                    _Command_UdateXYZ_EinCM = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(obj) OnExecute_Command_UdateXYZ_EinCM(), Function(obj) CanExecuteCommand_Command_UdateXYZ_EinCM())
                End If
                Return _Command_UdateXYZ_EinCM
            End Get
        End Property

        Public ReadOnly Property Command_UdateXYZ_AusCM As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_UdateXYZ_AusCM Is Nothing Then
                    ' Forwards to OnExecute_Command_UdateXYZ_AusCM and its CanExecute method,
                    ' again without the parameter.
                    _Command_UdateXYZ_AusCM = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(obj) OnExecute_Command_UdateXYZ_AusCM(), Function(obj) CanExecuteCommand_Command_UdateXYZ_AusCM())
                End If
                Return _Command_UdateXYZ_AusCM
            End Get
        End Property

        ''' <summary>Command_SelectByLikeOperator deselects after having done the SelectByLikeOperator all the selections in the DataGrid ViewModel_Features_And_Operations_In_Execution_Order.</summary>
        Public Overloads ReadOnly Property Command_SelectByLikeOperator As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_SelectByLikeOperator Is Nothing Then
                    ' The methods are bound with AddressOf rather than wrapped in lambdas. This
                    ' means OnExecute_Command_SelectByLikeOperator and
                    ' Command_SelectByLikeOperator_CanExecute receive the command parameter
                    ' themselves.
                    _Command_SelectByLikeOperator = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf OnExecute_Command_SelectByLikeOperator, AddressOf Command_SelectByLikeOperator_CanExecute)
                End If
                Return _Command_SelectByLikeOperator
            End Get
        End Property

        ''' <summary>Collapse all groups except the group containing the pressed item and expand the group in the CollectionViewSource
        ''' after the SelectByLikeOperator.</summary>
        Private Function ExpandGroupContaining(target As ViewModel_FeatureAndOperation, groups As IEnumerable) As Boolean
            ' Depth-first search over the groups of a view. The target may sit directly in a
            ' group, or in a subgroup nested inside that group's Items.
            For Each g As Object In groups
                Dim group As CollectionViewGroup = TryCast(g, CollectionViewGroup)
                ' Empty groups are skipped. While recursing, a leaf group's Items are features,
                ' not CollectionViewGroups, so that level finds nothing and returns False.
                If group IsNot Nothing AndAlso group.Items.Count <> 0 Then
                    Dim found As Boolean = False
                    For Each item As Object In group.Items
                        Dim f As ViewModel_FeatureAndOperation = TryCast(item, ViewModel_FeatureAndOperation)
                        ' Items are compared by ID rather than by reference. A different instance
                        ' carrying the same ID therefore counts as the target.
                        If f IsNot Nothing AndAlso String.Equals(f.ID, target.ID) Then
                            found = True
                            Exit For
                        End If
                    Next
                    ' The recursion runs before the current group is expanded. For groups Red
                    ' containing Open, a target in Open expands Open first and then Red. Returning
                    ' at the first match means only one branch gets expanded.
                    If found OrElse ExpandGroupContaining(target, group.Items) Then
                        ExpandGroupItemInVisualTree(group)
                        Return True
                    End If
                End If
            Next
            ' No group at this level holds the target, directly or nested, so the caller's group
            ' is not expanded on account of this branch.
            Return False
        End Function

        ''' <summary>Collapse all groups except the group containing the pressed item and expand the group in the CollectionViewSource
        ''' after the SelectByLikeOperator.</summary>
        Private Sub ExpandGroupItemInVisualTree(group As CollectionViewGroup)
            ' The lookup is posted at Background priority and BeginInvoke returns at once. The
            ' group Expanders only exist after the grid has generated its group containers, so
            ' searching immediately could find nothing.
            Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Background,
                                                       Sub()
                                                           ' Only the first DataGrid in the main window's
                                                           ' visual tree is searched.
                                                           Dim dataGrid = TryCast(Application.Current.MainWindow, Window).FindVisualChildren(Of DataGrid)().FirstOrDefault()
                                                           If dataGrid IsNot Nothing Then
                                                               ' The GroupItem of a grouped view has the
                                                               ' CollectionViewGroup as its DataContext. That is
                                                               ' why the Expander is matched by reference equality
                                                               ' with the group.
                                                               Dim expander As Expander = dataGrid.FindVisualChildren(Of Expander)().FirstOrDefault(Function(x) Object.ReferenceEquals(x.DataContext, group))
                                                               If expander IsNot Nothing Then
                                                                   ' This only expands the group. Other Expanders keep
                                                                   ' whatever state they already have.
                                                                   expander.IsExpanded = True
                                                               End If
                                                           End If
                                                       End Sub)
        End Sub

#Region "Command_CloseDocument"

        ''' <summary>
        ''' This command uses the CommunityToolkit.Mvvm RelayCommand rather than the
        ''' Common.BasisKlassen one. Executing it removes this view model from the shared
        ''' WorkspacePresenter._files list. Nothing here calls Dispose.
        ''' </summary>
        Public ReadOnly Property Command_CloseDocument As RelayCommand
            Get
                If _Command_CloseDocument Is Nothing Then
                    _Command_CloseDocument = New RelayCommand(
                    Sub() WorkspacePresenter._files.Remove(Me),
                        Function() True)
                End If
                Return _Command_CloseDocument
            End Get
        End Property

#End Region ' Command_CloseDocument

#End Region

#Region "Command: _Command_RefreshListCollectionView"

        '''  <summary> Command Command_RefreshListCollectionView:  just selected by a certain condition </summary>
        Public Overloads ReadOnly Property Command_RefreshListCollectionView As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_RefreshListCollectionView Is Nothing Then
                    ' Both delegates ignore the parameter and forward to
                    ' OnExecute_Command_RefreshListCollectionView and
                    ' CanExecuteCommand_Command_RefreshListCollectionView.
                    _Command_RefreshListCollectionView = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(obj) OnExecute_Command_RefreshListCollectionView(), Function(obj) CanExecuteCommand_Command_RefreshListCollectionView())
                End If
                Return _Command_RefreshListCollectionView
            End Get
        End Property

#End Region ' Command: _Command_RefreshListCollectionView

#Region "Command: _Command_SaveGroupExpandedStatus"

        ''' <summary>Command_SaveGroupExpandedStatus when the sorting is calculated, the ExpandCollapsedGroupsOnly property is invoked, this causes the expanded groups to collapse and the groups to which the PotentialReferencePoint belongs must be expanded. Saves the groups that are expanded </summary>
        Public ReadOnly Property Command_SaveGroupExpandedStatus As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_SaveGroupExpandedStatus Is Nothing Then
                    ' The CanExecute lambda takes no parameter and returns True, so the command is
                    ' always enabled. Executing it forwards to
                    ' OnExecute_Command_SaveGroupExpandedStatus.
                    _Command_SaveGroupExpandedStatus = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(obj) OnExecute_Command_SaveGroupExpandedStatus(), Function() True)
                End If
                Return _Command_SaveGroupExpandedStatus
            End Get
        End Property

#End Region ' Command: _Command_SaveGroupExpandedStatus

#Region "DoubleClick (currently not used because the SelectionChanged command is used as mouse double-click command is synchronized with the datagrid grouping"

        Public ReadOnly Property Command_LeftMouseDoubleClick As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_LeftMouseDoubleClick Is Nothing Then
                    ' Bound with AddressOf, so Command_LeftMouseDoubleClick_Executed and
                    ' Command_LeftMouseDoubleClick_CanExecute receive the command parameter
                    ' directly.
                    _Command_LeftMouseDoubleClick = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf Command_LeftMouseDoubleClick_Executed, AddressOf Command_LeftMouseDoubleClick_CanExecute)
                End If
                Return _Command_LeftMouseDoubleClick
            End Get
        End Property

#End Region ' Command: _2_Command_LeftMouseDoubleClick

#Region "Command: SelectionChanged"

        ''' <summary>Currently selected features/undo operations in Execution order. Even though undo operations consist of multiple features their SelectedItems property is of a distinct type.</summary>
        ''' <returns>List(Of Selected Feature / undo operation)</returns>
        Public Property SelectedIndexCollection As ObservableCollection(Of ViewModel_FeatureAndOperation)
            Get
                Return _SelectedIndexCollection
            End Get
            Set(value As ObservableCollection(Of ViewModel_FeatureAndOperation))
                ' The setter stores the reference without raising a change notification. The
                ' selection handler reads this property on every event, so it works on whichever
                ' collection was assigned last. The collection must not be Nothing when the first
                ' selection event arrives.
                _SelectedIndexCollection = value
            End Set
        End Property

        Public ReadOnly Property Command_SelectionChanged As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_SelectionChanged Is Nothing Then
                    _Command_SelectionChanged = New Common.BasisKlassen.RelayCommand.RelayCommand(
                        Sub(obj As Object)
                            ' This text becomes the caption of the error dialog if the handler
                            ' fails.
                            Dim NameOfThisFunction As String = String.Format("{0} - {1}", ConstClassName, "Command_SelectionChanged")
                            Try
                                ' The parameter must be the grid's SelectionChangedEventArgs. Any
                                ' other value makes the member access below throw, and the Catch
                                ' block reports the error.
                                Dim selectionChangedEventArgs As SelectionChangedEventArgs = TryCast(obj, SelectionChangedEventArgs)

                                Dim datagrid As Object = selectionChangedEventArgs.Source

                                ' Added items are processed before removed ones. Example: A=1 and
                                ' B=2 are selected, then clicking C alone adds C as 3. Removing A
                                ' shifts B to 1 and C to 2, and removing B then shifts C to 1.
                                For Each selectedItem As ViewModel_FeatureAndOperation In selectionChangedEventArgs.AddedItems

                                    ' if this item is selected add it also to the list of selected items, newly added values get automatically the highest IndexInSelectedItems
                                    If Not SelectedIndexCollection.Contains(selectedItem) Then
                                        SelectedIndexCollection.Add(selectedItem)
                                        ' IndexOf + 1 gives the 1-based position, which is the
                                        ' collection's length right after Add. Example: with two
                                        ' items already selected, the new item gets 3. The
                                        ' Contains check stops a re-added item from being numbered
                                        ' twice.
                                        selectedItem.IndexInSelectedItems = SelectedIndexCollection.IndexOf(selectedItem) + 1
                                    End If
                                Next

                                For Each unselectedItem As ViewModel_FeatureAndOperation In selectionChangedEventArgs.RemovedItems

                                    ' Store the current index value of the unselected item
                                    Dim unselectedIndex As Integer? = unselectedItem.IndexInSelectedItems

                                    ' Update the deselected items sequence number
                                    unselectedItem.IndexInSelectedItems = Integer.MaxValue

                                    ' The deselected item was marked with Integer.MaxValue just
                                    ' above, so it cannot be mistaken for a selected position.
                                    ' After it is removed, the remaining items close the gap.
                                    SelectedIndexCollection.Remove(unselectedItem)

                                    ' Update the Sequence number of the rest of items that are selected
                                    For Each item As ViewModel_FeatureAndOperation In SelectedIndexCollection
                                        ' Only items ranked after the removed one move down by
                                        ' one. Example: removing index 2 from 1, 2, 3 leaves 1, 2.
                                        ' If the stored index was Nothing, the nullable comparison
                                        ' is not True and nothing is renumbered.
                                        If item.IndexInSelectedItems > unselectedIndex Then
                                            item.IndexInSelectedItems -= 1
                                        End If
                                    Next
                                Next

                                Dim currentSelectedItem = SelectedItem

                            Catch ex As Exception
                                ' Any exception in the handler, including an item that cannot be
                                ' cast to ViewModel_FeatureAndOperation, is shown to the user
                                ' instead of propagating.
                                s_dialogService.ShowError(ex.Message, NameOfThisFunction)
                            End Try
                        End Sub, Function() True)
                End If
                Return _Command_SelectionChanged
            End Get
        End Property


#End Region ' Command: SelectionChanged

#Region "Commmand_Sorting"

        ''' <summary>Command_DatagridSorting for manual sorting of headers</summary>
        Public ReadOnly Property Command_Sorting As Common.BasisKlassen.RelayCommand.RelayCommand(Of System.Windows.Controls.DataGridSortingEventArgs)
            Get
                If _Command_Sorting Is Nothing Then
                    _Command_Sorting = New Common.BasisKlassen.RelayCommand.RelayCommand(Of System.Windows.Controls.DataGridSortingEventArgs)(
                        Sub(e As System.Windows.Controls.DataGridSortingEventArgs)
                            Dim nameOfThisFunction As String = String.Format("{0} - {1}", ConstClassName, "Command_Sorting")
                            Try
                                ' On this and the other early returns, e.Handled stays False. The
                                ' DataGrid then performs its own built-in sort for the click.
                                If e Is Nothing OrElse e.Column Is Nothing Then
                                    Return
                                End If

                                Dim view As ICollectionView = Nothing
                                If CollectionView_FeatureAndOperation IsNot Nothing Then
                                    ' Sorting is applied to the default view of
                                    ' CollectionView_FeatureAndOperation, the same view the grid
                                    ' displays. Without such a view the click falls through to the
                                    ' grid.
                                    view = CollectionViewSource.GetDefaultView(CollectionView_FeatureAndOperation)
                                End If
                                If view Is Nothing Then
                                    Return
                                End If

                                Dim column As DataGridColumn = e.Column
                                Dim propertyPath As String = column.SortMemberPath
                                ' A column without a SortMemberPath cannot be turned into a
                                ' SortDescription, so it is left to the DataGrid.
                                If String.IsNullOrEmpty(propertyPath) Then
                                    ' we only handle sorting that can be mapped to a property path
                                    Return
                                End If

                                ' Determine next sort direction for this column
                                Dim direction As ListSortDirection = ListSortDirection.Ascending
                                ' The direction toggles between two states. An unsorted or
                                ' descending column becomes Ascending, and an ascending column
                                ' becomes Descending. A click never returns the column to
                                ' unsorted.
                                If column.SortDirection.HasValue Then
                                    If column.SortDirection.Value = ListSortDirection.Ascending Then
                                        direction = ListSortDirection.Descending
                                    End If
                                End If

                                ' Reset existing sort descriptions on the live view and add our own.
                                ' Keep UpdateStatusSortOrder grouping if it was already active.
                                Dim sortDescriptions = view.SortDescriptions
                                ' Clearing drops the previous column's criterion, so only the
                                ' clicked column sorts the rows.
                                sortDescriptions.Clear()

                                ' Re-add grouping sort if it was active
                                Select Case VM_CSVSettings.Firma
                                    ' When the current company's group filter is BYCOLOR,
                                    ' UpdateStatusSortOrder is added first as the primary key. The
                                    ' clicked column then only orders rows within each status
                                    ' group. Example: BMW with BYCOLOR and a click on an ID header
                                    ' gives UpdateStatusSortOrder ascending, then ID ascending.
                                    ' Companies without a Case get no extra key.
                                    Case Common.CommonEnumerations.ENUM_COMPANIES.BMW
                                        If SelectedGroupFilterBMW = ENUM_FILTER_BMW.BYCOLOR Then
                                            sortDescriptions.Add(New SortDescription("UpdateStatusSortOrder", ListSortDirection.Ascending))
                                        End If

                                    Case Common.CommonEnumerations.ENUM_COMPANIES.EVLELIX
                                        If SelectedGroupFilterEvlelix = ENUM_FILTER_EVLELIX.BYCOLOR Then
                                            sortDescriptions.Add(New SortDescription("UpdateStatusSortOrder", ListSortDirection.Ascending))
                                        End If

                                    Case Common.CommonEnumerations.ENUM_COMPANIES.LANROMEX
                                        If SelectedGroupFilterLanromex = ENUM_FILTER_LANROMEX.BYCOLOR Then
                                            sortDescriptions.Add(New SortDescription("UpdateStatusSortOrder", ListSortDirection.Ascending))
                                        End If

                                    ' These three companies share the TELRILIN filter setting.
                                    Case Common.CommonEnumerations.ENUM_COMPANIES.VOLKSWAGEN, Common.CommonEnumerations.ENUM_COMPANIES.AUDI, Common.CommonEnumerations.ENUM_COMPANIES.SEAT
                                        If SelectedGroupFilterTELRILIN = ENUM_FILTER_TELRILIN.BYCOLOR Then
                                            sortDescriptions.Add(New SortDescription("UpdateStatusSortOrder", ListSortDirection.Ascending))
                                        End If

                                    Case Common.CommonEnumerations.ENUM_COMPANIES.GENERIC
                                        If SelectedGroupFilterGeneric = ENUM_FILTER_GENERIC.BYCOLOR Then
                                            sortDescriptions.Add(New SortDescription("UpdateStatusSortOrder", ListSortDirection.Ascending))
                                        End If
                                End Select

                                ' Add the new sort criteria
                                sortDescriptions.Add(New SortDescription(propertyPath, direction))

                                ' Remember direction on this particular column
                                column.SortDirection = direction

                                ' Ensure only one column shows a sort arrow – clear direction from all other columns in the same DataGrid
                                Try
                                    ' Only the clicked column should show an arrow, so the owning
                                    ' DataGrid is located to clear the arrows on its other
                                    ' columns.
                                    Dim dataGrid As DataGrid = Nothing
                                    Dim depHeader = TryCast(column.Header, DependencyObject)
                                    If depHeader IsNot Nothing Then
                                        ' Try to find the owning DataGrid via the column header's visual ancestors
                                        dataGrid = FindAncestor(Of DataGrid)(depHeader)
                                    End If

                                    ' A plain text header is not a DependencyObject, so the search
                                    ' falls back here. The fallback takes the first DataGrid of
                                    ' the first window, in Application.Current.Windows order, that
                                    ' contains one.
                                    If dataGrid Is Nothing Then
                                        ' Fallback: search visual tree of any open window for a DataGrid
                                        For Each win As Window In Application.Current.Windows.OfType(Of Window)()
                                            For Each dg As DataGrid In FindVisualChildren(Of DataGrid)(win)
                                                dataGrid = dg
                                                Exit For
                                            Next
                                            If dataGrid IsNot Nothing Then
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    ' Columns are compared by reference, so the clicked column
                                    ' keeps the direction that was just set on it.
                                    If dataGrid IsNot Nothing Then
                                        For Each col As DataGridColumn In dataGrid.Columns
                                            If Not Object.ReferenceEquals(col, column) Then
                                                col.SortDirection = Nothing
                                            End If
                                        Next
                                    End If
                                Catch
                                    ' ignore UI-related issues here; sorting logic is already applied to the view
                                End Try

                                ' Refresh the view to apply the new sorting immediately after we change SortDirection
                                view.Refresh()

                                ' Marking the event handled stops the DataGrid's built-in sort.
                                ' That sort would otherwise replace these SortDescriptions and
                                ' flip the column direction a second time.
                                e.Handled = True
                            Catch ex As Exception
                                ' Failures in the sorting logic itself are reported, unlike the UI
                                ' lookup above, which is silently ignored.
                                s_dialogService.ShowError(ex.Message, nameOfThisFunction)
                            End Try
                        End Sub,
                        Function() True)
                End If
                Return _Command_Sorting
            End Get
        End Property

        ''' <summary>
        ''' Walks up the visual tree starting from the parent, so child itself is never returned.
        ''' The result is Nothing once the root is reached. GetParent only accepts visual elements;
        ''' an exception from it lands in the caller's Try.
        ''' </summary>
        Private Function FindAncestor(Of T As DependencyObject)(child As DependencyObject) As T
            Dim current = child
            While current IsNot Nothing
                Dim parent = VisualTreeHelper.GetParent(current)
                If parent Is Nothing Then
                    Exit While
                End If
                If TypeOf parent Is T Then
                    Return CType(parent, T)
                End If
                current = parent
            End While
            Return Nothing
        End Function

#End Region ' Commmand_Sorting

#Region "Command: Initialized"

        ''' <summary>
        ''' On the grid's Loaded event, the command restores only the sort arrows on the columns.
        ''' The view's SortDescriptions are not changed here.
        ''' </summary>
        Public ReadOnly Property Command_DatagridLoaded As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_DatagridLoaded Is Nothing Then
                    _Command_DatagridLoaded = New Common.BasisKlassen.RelayCommand.RelayCommand(
                        Sub(obj As Object)

                            Dim nameOfThisFunction As String = String.Format("{0} - {1}", ConstClassName, "Command_DatagridLoaded")
                            Try
                                Dim e = TryCast(obj, RoutedEventArgs)
                                ' Anything other than RoutedEventArgs, or a source that is not a
                                ' DataGrid, leaves the columns untouched.
                                If e Is Nothing Then Return

                                Dim grid = TryCast(e.Source, DataGrid)
                                If grid Is Nothing Then Return

                                Dim savedList As List(Of SortDescription) = Nothing

                                ' The saved sort list is looked up using
                                ' CollectionView_FeatureAndOperation as the key. If there is no
                                ' entry, nothing happens.
                                If m_SortDescriptions.TryGetValue(CollectionView_FeatureAndOperation, savedList) Then
                                    For Each sd In savedList
                                        ' A saved description is matched to a column by
                                        ' SortMemberPath. Entries such as UpdateStatusSortOrder
                                        ' with no matching column are skipped, and if several
                                        ' columns share a path, only the first is marked.
                                        Dim col = grid.Columns.FirstOrDefault(Function(c) c.SortMemberPath = sd.PropertyName)
                                        If col IsNot Nothing Then
                                            col.SortDirection = sd.Direction
                                        End If
                                    Next

                                End If
                            Catch ex As Exception
                                s_dialogService.ShowError(ex.Message, nameOfThisFunction)
                            End Try
                        End Sub, Function() True)
                End If
                Return _Command_DatagridLoaded
            End Get
        End Property

#End Region ' Command: Initialized

#Region "Command_SettingsPropertyHasChanged"

        ''' <summary>This event handler function is used when the GroupByFeatureColumn property is changed, after changing the
        ''' CollectionView_FeatureAndOperation property is invoked and Grouping is updated</summary>
        Private Sub SettingsPropertyHasChanged(sender As Object, e As EventArgs)

            ' Every settings change reapplies the view's sorting and grouping through
            ' CollectionView_FeatureAndOperation_UpdateSorting. Errors are reported under this
            ' handler's name.
            Dim nameOfThisFunction As String = String.Format("{0} - {1}", ConstClassName, "SettingsPropertyHasChanged")

            Try
                CollectionView_FeatureAndOperation_UpdateSorting()

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, nameOfThisFunction)
            End Try

        End Sub

#End Region ' Command: SettingsPropertyHasChanged

#Region "IsDirty"

#End Region

    End Class

End Namespace
