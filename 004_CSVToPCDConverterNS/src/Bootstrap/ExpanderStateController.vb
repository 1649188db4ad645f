' Provides event handlers for Expanders whose DataContext is a CollectionViewGroup, as in grouped
' list or grid views. The two right-click handlers look at the group's first item. Depending on
' its view-model type, they store the clicked group in SelectedCollectionViewGroup on the related
' view models. The Loaded and Expanded/Collapsed handlers share the ExpanderState dictionary:
' expanding or collapsing records IsExpanded under the group's name, and loading restores it. This
' lets a group keep its state when its Expander is recreated. Group names come from GetGroupName,
' so both dictionaries are keyed by the same string.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports CSVToPCDConverter_NS.ViewModel

Namespace Bootstrap
    Public NotInheritable Class ExpanderStateController
        ''' <summary>
        ''' Group name to last known IsExpanded. It is public and settable, so states can be
        ''' supplied before any expander loads. Otherwise it is created on the first expand or
        ''' collapse.
        ''' </summary>
        Property ExpanderState As Dictionary(Of String, Boolean)
        ''' <summary>
        ''' Group name to the first Expander loaded for that name.
        ''' </summary>
        Property ExpanderDictionary As Dictionary(Of String, Expander)
        Public Sub HandleExpanderRightButtonDown(sender As Object, e As MouseButtonEventArgs)
            Dim expander As Expander = TryCast(sender, Expander)
            If expander IsNot Nothing Then
                Dim group As CollectionViewGroup = TryCast(expander.DataContext, CollectionViewGroup)
                If group IsNot Nothing Then
                    ' Reading Items(0) requires the group to hold at least one item. The first
                    ' item's type alone decides which view models are updated.
                    Dim vm As ViewModel_AvailableESFTactileAndOptical = TryCast(group.Items(0), ViewModel_AvailableESFTactileAndOptical)
                    If vm IsNot Nothing Then
                        ' Assumes VM_AvailableESFsTactileAndOptical is set whenever the item is of
                        ' this type.
                        vm.VM_AvailableESFsTactileAndOptical.SelectedCollectionViewGroup = group
                    End If
                    Dim vMFeatureandoperation As ViewModel_FeatureAndOperation = TryCast(group.Items(0), ViewModel_FeatureAndOperation)
                    If vMFeatureandoperation IsNot Nothing Then
                        Dim vmCSVFeatures As ViewModel_CSVFeatures = vMFeatureandoperation.VM_CSVFeatures
                        If vmCSVFeatures IsNot Nothing Then
                            Dim vm_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder = vMFeatureandoperation.VM_FeaturesAndOperationsInExecutionOrder
                            If vm_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                                ' The same group object is handed to every related view model, so
                                ' they all refer to one selection.
                                vm_FeaturesAndOperationsInExecutionOrder.SelectedCollectionViewGroup = group
                            End If
                            If vmCSVFeatures.VM_ESFs IsNot Nothing AndAlso vmCSVFeatures.VM_ESFs.ESFMatchCADView IsNot Nothing Then
                                vmCSVFeatures.VM_ESFs.ESFMatchCADView.SelectedCollectionViewGroup = group
                            End If
                            ' The ESF view model itself is updated only while it is selected. The
                            ' column handler below omits this step entirely.
                            If vmCSVFeatures.VM_ESFs IsNot Nothing AndAlso vmCSVFeatures.VM_ESFs.IsSelected Then
                                vmCSVFeatures.VM_ESFs.SelectedCollectionViewGroup = group
                            End If
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Same as the expander handler except that VM_ESFs.SelectedCollectionViewGroup is never
        ''' set here.
        ''' </summary>
        Public Sub HandleDatagridColumnRightButtonDown(sender As Object, e As MouseButtonEventArgs)
            Dim expander As Expander = TryCast(sender, Expander)
            If expander IsNot Nothing Then
                Dim group As CollectionViewGroup = TryCast(expander.DataContext, CollectionViewGroup)
                If group IsNot Nothing Then
                    Dim vm As ViewModel_AvailableESFTactileAndOptical = TryCast(group.Items(0), ViewModel_AvailableESFTactileAndOptical)
                    If vm IsNot Nothing Then
                        vm.VM_AvailableESFsTactileAndOptical.SelectedCollectionViewGroup = group
                    End If
                    Dim vMFeatureandoperation As ViewModel_FeatureAndOperation = TryCast(group.Items(0), ViewModel_FeatureAndOperation)
                    If vMFeatureandoperation IsNot Nothing Then
                        Dim vmCSVFeatures As ViewModel_CSVFeatures = vMFeatureandoperation.VM_CSVFeatures
                        If vmCSVFeatures IsNot Nothing Then
                            Dim vm_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder = vMFeatureandoperation.VM_FeaturesAndOperationsInExecutionOrder
                            If vm_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                                vm_FeaturesAndOperationsInExecutionOrder.SelectedCollectionViewGroup = group
                            End If
                            If vmCSVFeatures.VM_ESFs IsNot Nothing AndAlso vmCSVFeatures.VM_ESFs.ESFMatchCADView IsNot Nothing Then
                                vmCSVFeatures.VM_ESFs.ESFMatchCADView.SelectedCollectionViewGroup = group
                            End If
                        End If
                    End If
                End If
            End If
        End Sub
        Public Sub HandleExpanderLoaded(sender As Object, e As RoutedEventArgs)
            Dim expander As Expander = TryCast(sender, Expander)
            If expander IsNot Nothing Then
                ' Created lazily, so loading works even if no dictionary was assigned.
                If Me.ExpanderDictionary Is Nothing Then
                    Me.ExpanderDictionary = New Dictionary(Of String, Expander)
                End If
                Dim group As CollectionViewGroup = TryCast(expander.DataContext, CollectionViewGroup)
                If group IsNot Nothing Then
                    Dim GroupName As String = GetGroupName(group)
                    ' TryAdd keeps the first Expander stored for a name; a later Loaded with the
                    ' same name does not replace it.
                    Me.ExpanderDictionary.TryAdd(GroupName, expander)
                    ' Without a state dictionary there is nothing to restore, so the Expander
                    ' keeps its template default.
                    If Me.ExpanderState IsNot Nothing Then
                        Dim wasExpanded As Boolean = False
                        ' Restore saved state if available
                        If Me.ExpanderState.TryGetValue(GroupName, wasExpanded) Then
                            ' The value is assigned only when it differs, because assigning a
                            ' changed IsExpanded raises Expanded or Collapsed.
                            If Not expander.IsExpanded = wasExpanded Then
                                expander.IsExpanded = wasExpanded
                            End If
                        End If
                    End If
                End If
            End If
        End Sub
        Public Sub HandleExpanderExpandedOrCollapsed(sender As Object, e As RoutedEventArgs)
            Dim expander As Expander = TryCast(sender, Expander)
            If expander IsNot Nothing Then
                Dim group As CollectionViewGroup = TryCast(expander.DataContext, CollectionViewGroup)
                If group IsNot Nothing Then
                    If Me.ExpanderState Is Nothing Then
                        Me.ExpanderState = New Dictionary(Of String, Boolean)
                    End If
                    Dim GroupName As String = GetGroupName(group)
                    Dim isExpandedOld As Boolean = False
                    ' Either branch leaves the current IsExpanded stored under the group name; the
                    ' previous value is read but not used.
                    If Me.ExpanderState.TryGetValue(GroupName, isExpandedOld) Then
                        Me.ExpanderState(GroupName) = expander.IsExpanded
                    Else

                        Me.ExpanderState.Add(GroupName, expander.IsExpanded)
                    End If

                End If
            End If
        End Sub
        ''' <summary>
        ''' Builds a key by walking up the group chain through the non-public Parent property and
        ''' prepending each group's Name, with no separator. Example: for B under A under a
        ''' parentless group P with a non-null Name, the calls go GetGroupName(B) → GetGroupName(A,
        ''' "B") → GetGroupName(P, "AB"), returning "AB". P's own name is not included, and a group
        ''' with no parent returns Nothing.
        ''' </summary>
        Public Function GetGroupName(ByVal group As CollectionViewGroup, Optional name As String = Nothing) As String
            If group Is Nothing Then
                Return String.Empty
            End If

            Dim nonPublicInstance = System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic
            ' If the Parent property is missing or returns a non-group, parent is Nothing and the
            ' walk stops at this level.
            Dim parent = TryCast(group.[GetType]().GetProperty("Parent", nonPublicInstance)?.GetValue(group, Nothing), CollectionViewGroup)

            ' A Nothing Name anywhere in the chain makes the whole result an empty string,
            ' discarding the names gathered so far.
            If group.Name Is Nothing Then
                Return String.Empty
            End If

            Return If(parent Is Nothing, name, GetGroupName(parent, group.Name.ToString() & name))
        End Function
    End Class
End Namespace
