' Drives the main window's AvalonDock layout: members locate the docking manager through the
' application's main window, find LayoutAnchorable tabs by exact ContentId, and show, hide, select
' or move them. When the window, its docking control or its layout is missing, members return
' without acting, and IsAnchorableHidden reports True. ConsolidateAnchorablesIntoOnePane and
' RestoreAnchorableOrder take a canonical id list. The first gathers visible docked tabs into one
' pane and prunes emptied containers, and the second sorts each pane's tabs by that list. Both log
' exceptions to Trace instead of throwing.
Imports AvalonDock.Layout
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Diagnostics

Namespace ViewModel.Services
''' <summary>
''' Implements <see cref="IDockingManagerService"/> by manipulating the AvalonDock layout tree.
''' All operations are best-effort; failures to resolve the docking manager cause silent no-ops.
''' </summary>
Public Class AvalonDockManagerService
    Implements IDockingManagerService

    Private Function GetDockingManager() As AvalonDock.DockingManager
        ' Returns Nothing unless the main window is an Avalon_Window whose docking control already
        ' has a Layout; the null-conditional chain keeps any missing link from throwing.
        Dim Window = TryCast(System.Windows.Application.Current?.MainWindow, Avalon_Window)

        Return If(Window?.UcXCTDockingManager?._DockingManagerName?.Layout Is Nothing, Nothing,
               Window?.UcXCTDockingManager?._DockingManagerName)
    End Function

    Private Function FindAnchorable(contentId As String) As LayoutAnchorable
        If String.IsNullOrEmpty(contentId) Then Return Nothing

        Dim DM = GetDockingManager()
        If DM Is Nothing Then Return Nothing

        ' Searches the whole layout tree with a case-sensitive ordinal match; if several tabs
        ' share an id, the first in tree order wins.
        Return DM.Layout _
            .Descendents() _
            .OfType(Of LayoutAnchorable)() _
            .FirstOrDefault(Function(x) String.Equals(x.ContentId, contentId, StringComparison.Ordinal))
    End Function

    Public Function GetAnchorableContentIds() As IEnumerable(Of String) Implements IDockingManagerService.GetAnchorableContentIds
        Dim DM = GetDockingManager()
        If DM Is Nothing Then Return Enumerable.Empty(Of String)()

        ' Null and empty ids are dropped, and ToList takes a snapshot so later layout changes
        ' don't alter the returned sequence.
        Return DM.Layout _
            .Descendents() _
            .OfType(Of LayoutAnchorable)() _
            .Select(Function(a) a.ContentId) _
            .Where(Function(Id) Not String.IsNullOrEmpty(Id)) _
            .ToList()

    End Function

    Public Sub ShowAnchorable(contentId As String) Implements IDockingManagerService.ShowAnchorable
        Dim Anchorable = FindAnchorable(contentId)
        ' Only a hidden tab is shown, so repeated calls, like repeated hides below, do nothing.
        If Anchorable IsNot Nothing AndAlso Anchorable.IsHidden Then
            Anchorable.Show()
        End If

    End Sub

    Public Sub HideAnchorable(contentId As String) Implements IDockingManagerService.HideAnchorable
        Dim Anchorable = FindAnchorable(contentId)
        If Anchorable IsNot Nothing AndAlso Anchorable.IsHidden = False Then
            Anchorable.Hide()
        End If
    End Sub

    Public Function IsAnchorableHidden(contentId As String) As Boolean Implements IDockingManagerService.IsAnchorableHidden
        Dim Anchorable = FindAnchorable(contentId)

        ' An unknown id, or no docking manager at all, reports True, the same as a closed tab.
        Return If(Anchorable Is Nothing, True, Anchorable.IsHidden)

    End Function

    Public Sub SelectAnchorable(contentId As String) Implements IDockingManagerService.SelectAnchorable

        Dim Anchorable = FindAnchorable(contentId)
        ' Hidden tabs are left alone; a visible one becomes the active content and the selected
        ' tab of its pane.
        If Anchorable IsNot Nothing AndAlso Anchorable.IsHidden = False Then
            Anchorable.IsActive = True
            Anchorable.IsSelected = True
        End If
    End Sub

    Public Sub SelectAnchorableDeferred(contentId As String) Implements IDockingManagerService.SelectAnchorableDeferred
        If String.IsNullOrEmpty(contentId) Then
            Return
        End If

        Dim App = System.Windows.Application.Current
        If App Is Nothing OrElse App.Dispatcher Is Nothing Then
            SelectAnchorable(contentId)
            Return
        End If

        ' Selection is queued at ApplicationIdle so it runs after the dispatcher's pending work;
        ' with no application or dispatcher, the selection happens immediately.
        App.Dispatcher.BeginInvoke(New Action(Sub()
                                                  SelectAnchorable(contentId)
                                              End Sub), System.Windows.Threading.DispatcherPriority.ApplicationIdle)

    End Sub

    Public Sub ConsolidateAnchorablesIntoOnePane(canonicalContentIds As IEnumerable(Of String)) Implements IDockingManagerService.ConsolidateAnchorablesIntoOnePane

        Try
            If canonicalContentIds Is Nothing Then Return

            Dim DM = GetDockingManager()
            If DM Is Nothing Then Return

            ' The set removes duplicate ids and gives fast membership tests; an empty set leaves
            ' nothing to move.
            Dim Ids = New HashSet(Of String)(canonicalContentIds, StringComparer.Ordinal)
            If Ids.Count = 0 Then Return

            ' Only visible, docked tabs are gathered, so hidden and auto-hidden ones keep their
            ' place.
            Dim Anchorables = DM.Layout _
            .Descendents() _
            .OfType(Of LayoutAnchorable)() _
            .Where(Function(a) a.IsHidden = False AndAlso a.IsAutoHidden = False AndAlso Ids.Contains(a.ContentId)) _
            .ToList()

            If Anchorables.Count = 0 Then Return

            ' Count for each LayoutAnchorablePane how many of the candidate anchorables
            ' it contains. Choose the pane with the highest count as the destination
            ' (stable order); without any, fall back to the first pane in the layout tree.
            Dim PaneGroups = Anchorables _
            .Where(Function(a) TypeOf a.Parent Is LayoutAnchorablePane) _
            .GroupBy(Function(a) DirectCast(a.Parent, LayoutAnchorablePane)) _
            .OrderByDescending(Function(g) g.Count()) _
            .ToList()

            Dim DestinationPane As LayoutAnchorablePane = Nothing
            If PaneGroups.Count > 0 Then
                ' Example: tabs A and B in pane P1 and C in P2 give counts 2 and 1, so P1 becomes
                ' the destination and only C moves.
                DestinationPane = PaneGroups(0).Key
            Else
                DestinationPane = DM.Layout.Descendents() _
                .OfType(Of LayoutAnchorablePane)() _
                .FirstOrDefault()
            End If

            If DestinationPane Is Nothing Then Return


            For Each anchorable In Anchorables
                ' Anchorables already in the destination pane stay where they are.
                Dim oldParent = TryCast(anchorable.Parent, LayoutAnchorablePane)
                If oldParent Is Nothing OrElse Object.ReferenceEquals(oldParent, DestinationPane) Then Continue For

                ' The tab is detached from its old pane first, then appended after the
                ' destination's existing tabs.
                oldParent.RemoveChild(anchorable)
                DestinationPane.Children.Add(anchorable)
            Next

            ' A LayoutAnchorablePane that is now empty must be removed, and so must an
            ' empty LayoutAnchorablePaneGroup.
            For Each pane In DM.Layout.Descendents().OfType(Of LayoutAnchorablePane)() _
                .Where(Function(p) p.ChildrenCount = 0) _
                .ToList()
                ' ToList snapshots before removal, so the tree isn't changed under the running
                ' enumeration. Panes are pruned before groups, so a group emptied by this pass is
                ' removed in the next one.
                pane.Parent?.RemoveChild(pane)
            Next

            For Each group In DM.Layout.Descendents().OfType(Of LayoutAnchorablePaneGroup)() _
                .Where(Function(g) g.ChildrenCount = 0) _
                .ToList()
                group.Parent?.RemoveChild(group)
            Next

        Catch ex As Exception
            ' Errors are swallowed after logging, so a failure partway through can leave the
            ' layout partly consolidated.
            Trace.WriteLine($"AvalonDockManagerService.ConsolidateAnchorablesIntoOnePane EXCEPTION: {ex.Message}")
        End Try

    End Sub

    Public Sub RestoreAnchorableOrder(canonicalContentIds As IList(Of String)) Implements IDockingManagerService.RestoreAnchorableOrder

        Try
            If canonicalContentIds Is Nothing OrElse canonicalContentIds.Count = 0 Then Return
            Dim DM = GetDockingManager()
            If DM Is Nothing Then Return
            ' Each pane is sorted on its own; tabs never move between panes.
            Dim AllGroups = DM.Layout.Descendents().OfType(Of LayoutAnchorablePane)().ToList()

            For Each pane In AllGroups
                ' A pane with a single tab has nothing to reorder.
                If pane.Children.Count < 2 Then Continue For
                Dim CurrentOrder = pane.Children.ToList()
                ' Example: canonical [A,B,C] and tabs [C,X,A] give keys 2, MaxValue and 0, so the
                ' desired order is A,C,X; unknown ids sort last and, since OrderBy is stable, keep
                ' their relative order.
                Dim DesiredOrder = CurrentOrder.OrderBy(Function(a)
                                                            Dim Idx = canonicalContentIds.IndexOf(a.ContentId)
                                                            Return If(Idx >= 0, Idx, Integer.MaxValue)
                                                        End Function).ToList()

                ' Comparing by reference skips panes that already match, avoiding needless removal
                ' and re-adding.
                Dim AlreadyInOrder = True
                For I As Integer = 0 To CurrentOrder.Count - 1
                    If Not Object.ReferenceEquals(CurrentOrder(I), DesiredOrder(I)) Then
                        AlreadyInOrder = False
                        Exit For
                    End If
                Next
                If AlreadyInOrder Then Continue For

                ' The selected tab is remembered by reference because rebuilding the children
                ' changes indices; an out-of-range index means nothing is restored.
                Dim SelectedIdx = pane.SelectedContentIndex
                Dim SelectedAnchorable = If(SelectedIdx >= 0 AndAlso SelectedIdx < CurrentOrder.Count,
                                        CurrentOrder(SelectedIdx),
                                        Nothing)

                For Each anchorable In CurrentOrder
                    pane.RemoveChild(anchorable)
                Next
                For Each anchorable In DesiredOrder
                    pane.Children.Add(anchorable)
                Next

                If SelectedAnchorable IsNot Nothing Then
                    ' Example: selected index 0 (C) in [C,X,A] becomes index 1 in [A,C,X].
                    Dim NewIdx = pane.Children.IndexOf(SelectedAnchorable)
                    If NewIdx >= 0 Then pane.SelectedContentIndex = NewIdx
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine($"AvalonDockManagerService.RestoreAnchorableOrder EXCEPTION: {ex.Message}")
        End Try

    End Sub

End Class
End Namespace
