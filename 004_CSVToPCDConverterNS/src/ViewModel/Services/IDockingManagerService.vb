' Declares operations on dockable panels addressed by string content IDs, covering visibility,
' selection now or deferred, and merging or reordering against a canonical ID list the caller
' passes in.
Option Strict On
Option Explicit On
Option Infer Off

Namespace ViewModel.Services

    ''' <summary>
    ''' AvalonDock-Operationen kapseln.
    ''' </summary>
    Public Interface IDockingManagerService

        Function GetAnchorableContentIds() As IEnumerable(Of String)

        Sub ShowAnchorable(ByVal contentId As String)

        Sub HideAnchorable(ByVal contentId As String)

        Function IsAnchorableHidden(ByVal contentId As String) As Boolean

        Sub SelectAnchorable(ByVal contentId As String)

        Sub SelectAnchorableDeferred(ByVal contentId As String)

        Sub ConsolidateAnchorablesIntoOnePane(ByVal canonicalContentIds As IEnumerable(Of String))

        ''' <summary>
        ''' Takes an IList rather than an IEnumerable because the order of the IDs is what gets
        ''' restored.
        ''' </summary>
        Sub RestoreAnchorableOrder(ByVal canonicalContentIds As IList(Of String))

    End Interface

End Namespace
