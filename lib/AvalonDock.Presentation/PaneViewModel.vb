' Docked panes for the AvalonDock layer: PaneViewModel adds a title and closability to
' BaseViewModel, and ToolViewModel adds hiding and AutoHide minimum sizes on top of it. Every
' setter compares the new value with the field first and raises PropertyChanged only on a change,
' so setting the same value again sends no notification to the bound view.
Imports AvalonDock.Presentation.AvalonBase

Namespace AvalonDock.Presentation.ViewModel

    ''' <summary>A docked pane (document or tool) with a title.</summary>
    Public Class PaneViewModel
        Inherits BaseViewModel
        Implements IAvalonPane

        ''' <summary>
        ''' Starts as Nothing; VB's string &lt;&gt; treats Nothing and "" as equal, so assigning ""
        ''' to a new pane raises no PropertyChanged.
        ''' </summary>
        Private _Title As String
        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                If _Title <> value Then
                    _Title = value
                    OnPropertyChanged(NameOf(Title))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Panes are closable by default; a pane that must stay open sets this to False.
        ''' </summary>
        Private _CanClose As Boolean = True
        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                If _CanClose <> value Then
                    _CanClose = value
                    OnPropertyChanged(NameOf(CanClose))
                End If
            End Set
        End Property

    End Class

    ''' <summary>An anchorable (tool) pane; AvalonDock keeps it in the layout when it is hidden.</summary>
    Public Class ToolViewModel
        Inherits PaneViewModel
        Implements IAvalonAnchorable

        ''' <summary>
        ''' Tools can be hidden by default, which keeps them in the layout instead of removing them.
        ''' </summary>
        Private _CanHide As Boolean = True
        Public Property CanHide As Boolean Implements IAvalonAnchorable.CanHide
            Get
                Return _CanHide
            End Get
            Set(value As Boolean)
                If _CanHide <> value Then
                    _CanHide = value
                    OnPropertyChanged(NameOf(CanHide))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Both AutoHide minimums start at 0.0 until a tool sets them.
        ''' </summary>
        Private _AutoHideMinWidth As Double
        Public Property AutoHideMinWidth As Double Implements IAvalonAnchorable.AutoHideMinWidth
            Get
                Return _AutoHideMinWidth
            End Get
            Set(value As Double)
                If _AutoHideMinWidth <> value Then
                    _AutoHideMinWidth = value
                    OnPropertyChanged(NameOf(AutoHideMinWidth))
                End If
            End Set
        End Property

        Private _AutoHideMinHeight As Double
        Public Property AutoHideMinHeight As Double Implements IAvalonAnchorable.AutoHideMinHeight
            Get
                Return _AutoHideMinHeight
            End Get
            Set(value As Double)
                If _AutoHideMinHeight <> value Then
                    _AutoHideMinHeight = value
                    OnPropertyChanged(NameOf(AutoHideMinHeight))
                End If
            End Set
        End Property

    End Class

End Namespace
