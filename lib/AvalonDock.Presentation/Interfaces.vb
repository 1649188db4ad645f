Imports System.ComponentModel
Imports System.Windows.Media

' The maker's MVVM layer over AvalonDock: the contracts of the docked panes and of the layout's owner.
' Its own assembly, so that panes of other libraries can implement these contracts too.

Namespace AvalonDock.Presentation.ViewModel

    ''' <summary>
    ''' What AvalonDock binds on every docked view model: its identity in the layout file (ContentId),
    ''' icon and the selection, activation and visibility state.
    ''' </summary>
    Public Interface IBaseViewModel
        Inherits INotifyPropertyChanged
        Property ContentId As String
        Property IconSource As ImageSource
        Property IsSelected As Boolean
        Property IsActive As Boolean
        Property IsVisible As Boolean
    End Interface

    ''' <summary>A pane: a docked view model with a title that the user may be allowed to close.</summary>
    Public Interface IAvalonPane
        Inherits IBaseViewModel
        Property Title As String
        Property CanClose As Boolean
    End Interface

    ''' <summary>An anchorable (tool) pane, which can also be hidden and docked in AutoHide mode.</summary>
    Public Interface IAvalonAnchorable
        Inherits IAvalonPane
        Property CanHide As Boolean
        Property AutoHideMinWidth As Double
        Property AutoHideMinHeight As Double
    End Interface

End Namespace

Namespace AvalonDock.Presentation.Interfaces

    ''' <summary>The owner of the layout: where the layout file lives and whether it is busy.</summary>
    Public Interface ILayoutViewModelParent
        ReadOnly Property DirAppData As String
        Property IsBusy As Boolean
        ReadOnly Property LayoutContextKey As String
    End Interface

    ''' <summary>Gives the view model for a ContentId read from a layout file; Nothing when there is none.</summary>
    Public Interface IViewModelResolver
        Function ContentViewModelFromID(content_id As String) As AvalonBase.BaseViewModel
    End Interface

End Namespace
