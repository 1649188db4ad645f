' Part of the stand-in for AvalonDock (docking windows for WPF), which no registry here serves: the
' layout model. A LayoutRoot holds a LayoutPanel; panels and anchorable pane groups arrange their
' children side by side (Orientation, DockWidth/DockHeight); a LayoutDocumentPane holds documents and
' a LayoutAnchorablePane holds tool panes (LayoutAnchorable), each with the selected one
' (SelectedContentIndex). The elements are content elements joined into the logical tree of their
' DockingManager, so bindings on them see the manager's DataContext. The DockingManager shows the
' model; changes to it reach the screen.

Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Runtime.CompilerServices
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace AvalonDock.Layout

    Public Interface ILayoutElement
        ''' <summary>The container holding the element, Nothing for the root or an element not placed yet.</summary>
        ReadOnly Property Parent As ILayoutContainer
    End Interface

    Public Interface ILayoutContainer
        Inherits ILayoutElement
        ReadOnly Property Children As IEnumerable(Of ILayoutElement)
        ReadOnly Property ChildrenCount As Integer
        Sub RemoveChild(element As ILayoutElement)
    End Interface

    ''' <summary>Decides where the docking manager puts the documents and tool panes it creates for its sources.</summary>
    Public Interface ILayoutUpdateStrategy
        ''' <summary>Returns True when it has placed the anchorable itself.</summary>
        Function BeforeInsertAnchorable(layout As LayoutRoot, anchorableToShow As LayoutAnchorable, destinationContainer As ILayoutContainer) As Boolean
        Sub AfterInsertAnchorable(layout As LayoutRoot, anchorableShown As LayoutAnchorable)
        ''' <summary>Returns True when it has placed the document itself.</summary>
        Function BeforeInsertDocument(layout As LayoutRoot, anchorableToShow As LayoutDocument, destinationContainer As ILayoutContainer) As Boolean
        Sub AfterInsertDocument(layout As LayoutRoot, anchorableShown As LayoutDocument)
    End Interface

    Public Module LayoutElementExtensions

        ''' <summary>All elements below the element, depth first.</summary>
        <Extension>
        Public Iterator Function Descendents(element As ILayoutElement) As IEnumerable(Of ILayoutElement)
            Dim container = TryCast(element, ILayoutContainer)
            If container Is Nothing Then Return
            For Each child In container.Children.ToList()
                Yield child
                For Each d In child.Descendents()
                    Yield d
                Next
            Next
        End Function

        ''' <summary>The nearest container of type T above the element, or Nothing.</summary>
        <Extension>
        Public Function FindParent(Of T)(element As ILayoutElement) As T
            Dim p = element?.Parent
            While p IsNot Nothing
                If TypeOf p Is T Then Return DirectCast(CObj(p), T)
                p = p.Parent
            End While
            Return Nothing
        End Function

    End Module

    Public MustInherit Class LayoutElement
        Inherits FrameworkContentElement
        Implements ILayoutElement

        Private _parent As ILayoutContainer

        Public Shadows ReadOnly Property Parent As ILayoutContainer Implements ILayoutElement.Parent
            Get
                Return _parent
            End Get
        End Property

        Friend Sub SetParent(parent As ILayoutContainer)
            _parent = parent
        End Sub

        ''' <summary>The root the element belongs to, Nothing while it is not placed.</summary>
        Public ReadOnly Property Root As LayoutRoot
            Get
                Dim e As ILayoutElement = Me
                While e IsNot Nothing AndAlso Not TypeOf e Is LayoutRoot
                    e = e.Parent
                End While
                Return DirectCast(e, LayoutRoot)
            End Get
        End Property

        Friend Sub NotifyChanged(structural As Boolean)
            Root?.RaiseChanged(Me, structural)
        End Sub

        Friend Sub AddChildToTree(child As LayoutElement)
            AddLogicalChild(child)
        End Sub

        Friend Sub RemoveChildFromTree(child As LayoutElement)
            RemoveLogicalChild(child)
        End Sub

    End Class

    ''' <summary>A container placed in a panel, with its size there.</summary>
    Public MustInherit Class LayoutGroupBase
        Inherits LayoutElement

        ''' <summary>Width in a horizontal panel (pixels or a star share).</summary>
        Public Property DockWidth As New GridLength(1, GridUnitType.Star)
        ''' <summary>Height in a vertical panel (pixels or a star share).</summary>
        Public Property DockHeight As New GridLength(1, GridUnitType.Star)

    End Class

    ''' <summary>A container of elements of type T.</summary>
    <ContentProperty("Children")>
    Public MustInherit Class LayoutGroup(Of T As LayoutElement)
        Inherits LayoutGroupBase
        Implements ILayoutContainer

        Public Sub New()
            AddHandler Children.CollectionChanged, AddressOf OnChildrenChanged
        End Sub

        Public ReadOnly Property Children As New ObservableCollection(Of T)

        Private ReadOnly Property ContainerChildren As IEnumerable(Of ILayoutElement) Implements ILayoutContainer.Children
            Get
                Return Children.Cast(Of ILayoutElement)()
            End Get
        End Property

        Public ReadOnly Property ChildrenCount As Integer Implements ILayoutContainer.ChildrenCount
            Get
                Return Children.Count
            End Get
        End Property

        Public Sub RemoveChild(element As ILayoutElement) Implements ILayoutContainer.RemoveChild
            Dim child = TryCast(element, T)
            If child IsNot Nothing Then Children.Remove(child)
        End Sub

        Protected Overrides ReadOnly Property LogicalChildren As IEnumerator
            Get
                Return Children.ToList().GetEnumerator()
            End Get
        End Property

        Private Sub OnChildrenChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.OldItems IsNot Nothing Then
                For Each child As T In e.OldItems
                    If child.Parent Is Me AndAlso Not Children.Contains(child) Then
                        child.SetParent(Nothing)
                        RemoveChildFromTree(child)
                    End If
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each child As T In e.NewItems
                    If child.Parent IsNot Nothing AndAlso child.Parent IsNot Me Then child.Parent.RemoveChild(child)
                    If child.Parent Is Nothing Then
                        child.SetParent(Me)
                        AddChildToTree(child)
                    End If
                Next
            End If
            OnChildrenChanged()
            NotifyChanged(True)
        End Sub

        Protected Overridable Sub OnChildrenChanged()
        End Sub

    End Class

    ''' <summary>Arranges its children side by side.</summary>
    Public Class LayoutPanel
        Inherits LayoutGroup(Of LayoutElement)

        Public Property Orientation As Orientation = Orientation.Horizontal
    End Class

    ''' <summary>Arranges anchorable panes side by side.</summary>
    Public Class LayoutAnchorablePaneGroup
        Inherits LayoutGroup(Of LayoutAnchorablePane)

        Public Property Orientation As Orientation = Orientation.Horizontal
    End Class

    ''' <summary>A pane whose contents are shown as tabs, one of them selected.</summary>
    Public MustInherit Class LayoutPane(Of T As LayoutContent)
        Inherits LayoutGroup(Of T)

        Private _selectedIndex As Integer = -1
        Private _syncing As Boolean

        ''' <summary>Index in Children of the selected content, -1 for none.</summary>
        Public Property SelectedContentIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= Children.Count Then value = -1
                _selectedIndex = value
                _syncing = True
                Try
                    For i = 0 To Children.Count - 1
                        Children(i).IsSelected = (i = value)
                    Next
                Finally
                    _syncing = False
                End Try
                NotifyChanged(False)
            End Set
        End Property

        Friend Sub OnContentSelected(content As LayoutContent, selected As Boolean)
            If _syncing Then Return
            Dim index = Children.IndexOf(TryCast(content, T))
            If selected Then
                SelectedContentIndex = index
            ElseIf index = _selectedIndex Then
                _selectedIndex = -1
                NotifyChanged(False)
            End If
        End Sub

        Protected Overrides Sub OnChildrenChanged()
            ' Keeps the same content selected; without it, the first shown one.
            Dim selected = Children.FirstOrDefault(Function(c) c.IsSelected AndAlso c.IsShown)
            If selected Is Nothing Then selected = Children.FirstOrDefault(Function(c) c.IsShown)
            SelectedContentIndex = If(selected Is Nothing, -1, Children.IndexOf(selected))
        End Sub

    End Class

    Public Class LayoutDocumentPane
        Inherits LayoutPane(Of LayoutContent)
    End Class

    Public Class LayoutAnchorablePane
        Inherits LayoutPane(Of LayoutAnchorable)
    End Class

    ''' <summary>
    ''' A layout part in a window of its own. This stand-in docks every pane in the manager's window,
    ''' so no element of a layout has a floating window above it.
    ''' </summary>
    Public MustInherit Class LayoutFloatingWindow
        Inherits LayoutGroup(Of LayoutElement)
    End Class

    ''' <summary>The top of a layout; its content is the RootPanel.</summary>
    <ContentProperty("RootPanel")>
    Public Class LayoutRoot
        Inherits LayoutElement
        Implements ILayoutContainer

        Private _rootPanel As LayoutPanel

        ''' <summary>Raised for each change: structural (elements added, removed, shown, hidden) or not (selection, activation).</summary>
        Friend Event Changed(element As LayoutElement, structural As Boolean)

        Public Property RootPanel As LayoutPanel
            Get
                Return _rootPanel
            End Get
            Set(value As LayoutPanel)
                If _rootPanel Is value Then Return
                If _rootPanel IsNot Nothing Then
                    _rootPanel.SetParent(Nothing)
                    RemoveChildFromTree(_rootPanel)
                End If
                _rootPanel = value
                If value IsNot Nothing Then
                    value.Parent?.RemoveChild(value)
                    value.SetParent(Me)
                    AddChildToTree(value)
                End If
                RaiseChanged(Me, True)
            End Set
        End Property

        Private ReadOnly Property ContainerChildren As IEnumerable(Of ILayoutElement) Implements ILayoutContainer.Children
            Get
                Return If(_rootPanel Is Nothing, Enumerable.Empty(Of ILayoutElement)(), {CType(_rootPanel, ILayoutElement)})
            End Get
        End Property

        Public ReadOnly Property ChildrenCount As Integer Implements ILayoutContainer.ChildrenCount
            Get
                Return If(_rootPanel Is Nothing, 0, 1)
            End Get
        End Property

        Public Sub RemoveChild(element As ILayoutElement) Implements ILayoutContainer.RemoveChild
            If element Is _rootPanel Then RootPanel = Nothing
        End Sub

        Protected Overrides ReadOnly Property LogicalChildren As IEnumerator
            Get
                Return ContainerChildren.ToList().GetEnumerator()
            End Get
        End Property

        Friend Sub RaiseChanged(element As LayoutElement, structural As Boolean)
            RaiseEvent Changed(element, structural)
        End Sub

    End Class

    ''' <summary>A document or tool pane: its Content with Title, icon and state.</summary>
    <ContentProperty("Content")>
    Public MustInherit Class LayoutContent
        Inherits LayoutElement

        Public Shared ReadOnly TitleProperty As DependencyProperty = Register("Title", GetType(String), Nothing, False)
        Public Shared ReadOnly ContentProperty As DependencyProperty = Register("Content", GetType(Object), Nothing, True)
        Public Shared ReadOnly ContentIdProperty As DependencyProperty = Register("ContentId", GetType(String), Nothing, False)
        Public Shared ReadOnly IconSourceProperty As DependencyProperty = Register("IconSource", GetType(ImageSource), Nothing, False)
        Public Shared ReadOnly IsSelectedProperty As DependencyProperty = Register("IsSelected", GetType(Boolean), False, False)
        Public Shared ReadOnly IsActiveProperty As DependencyProperty = Register("IsActive", GetType(Boolean), False, False)
        Public Shared ReadOnly CanCloseProperty As DependencyProperty = Register("CanClose", GetType(Boolean), True, False)

        Protected Shared Function Register(name As String, type As Type, defaultValue As Object, structural As Boolean) As DependencyProperty
            Return DependencyProperty.Register(name, type, GetType(LayoutContent),
                New FrameworkPropertyMetadata(defaultValue, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                              Sub(d, e) DirectCast(d, LayoutContent).OnContentPropertyChanged(e, structural)))
        End Function

        ''' <summary>Set by the DockingManager: the element that shows the content.</summary>
        Friend Host As Controls.LayoutItem
        ''' <summary>True when the DockingManager made the content for an item of its sources.</summary>
        Friend FromSource As Boolean

        Public Property Title As String
            Get
                Return CStr(GetValue(TitleProperty))
            End Get
            Set(value As String)
                SetCurrentValue(TitleProperty, value)
            End Set
        End Property

        Public Property Content As Object
            Get
                Return GetValue(ContentProperty)
            End Get
            Set(value As Object)
                SetCurrentValue(ContentProperty, value)
            End Set
        End Property

        Public Property ContentId As String
            Get
                Return CStr(GetValue(ContentIdProperty))
            End Get
            Set(value As String)
                SetCurrentValue(ContentIdProperty, value)
            End Set
        End Property

        Public Property IconSource As ImageSource
            Get
                Return DirectCast(GetValue(IconSourceProperty), ImageSource)
            End Get
            Set(value As ImageSource)
                SetCurrentValue(IconSourceProperty, value)
            End Set
        End Property

        ''' <summary>True for the content its pane shows in front.</summary>
        Public Property IsSelected As Boolean
            Get
                Return CBool(GetValue(IsSelectedProperty))
            End Get
            Set(value As Boolean)
                SetCurrentValue(IsSelectedProperty, value)
            End Set
        End Property

        ''' <summary>True for the one content of the layout that has the focus (the manager's ActiveContent).</summary>
        Public Property IsActive As Boolean
            Get
                Return CBool(GetValue(IsActiveProperty))
            End Get
            Set(value As Boolean)
                SetCurrentValue(IsActiveProperty, value)
            End Set
        End Property

        Public Property CanClose As Boolean
            Get
                Return CBool(GetValue(CanCloseProperty))
            End Get
            Set(value As Boolean)
                SetCurrentValue(CanCloseProperty, value)
            End Set
        End Property

        ''' <summary>False while the content is hidden.</summary>
        Friend Overridable ReadOnly Property IsShown As Boolean
            Get
                Return True
            End Get
        End Property

        Private Sub OnContentPropertyChanged(e As DependencyPropertyChangedEventArgs, structural As Boolean)
            If e.Property Is IsSelectedProperty Then
                Dim pane = TryCast(Parent, LayoutPane(Of LayoutContent))
                If pane IsNot Nothing Then
                    pane.OnContentSelected(Me, CBool(e.NewValue))
                Else
                    TryCast(Parent, LayoutAnchorablePane)?.OnContentSelected(Me, CBool(e.NewValue))
                End If
            End If
            Host?.SyncFromModel(e.Property)
            NotifyChanged(structural)
        End Sub

    End Class

    Public Class LayoutDocument
        Inherits LayoutContent
    End Class

    ''' <summary>A tool pane; it can be hidden and shown again in its pane.</summary>
    Public Class LayoutAnchorable
        Inherits LayoutContent

        Public Shared ReadOnly CanHideProperty As DependencyProperty =
            DependencyProperty.Register("CanHide", GetType(Boolean), GetType(LayoutAnchorable),
                New FrameworkPropertyMetadata(True, Sub(d, e) DirectCast(d, LayoutAnchorable).Host?.SyncFromModel(e.Property)))

        Private _isHidden As Boolean

        Public Property CanHide As Boolean
            Get
                Return CBool(GetValue(CanHideProperty))
            End Get
            Set(value As Boolean)
                SetCurrentValue(CanHideProperty, value)
            End Set
        End Property

        Public ReadOnly Property IsHidden As Boolean
            Get
                Return _isHidden
            End Get
        End Property

        ''' <summary>Always False: this stand-in has no auto-hide side bars, every shown pane stays docked.</summary>
        Public ReadOnly Property IsAutoHidden As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Smallest size of the pane when it slides out of an auto-hide side bar.</summary>
        Public Property AutoHideMinWidth As Double = 100
        Public Property AutoHideMinHeight As Double = 100

        Friend Overrides ReadOnly Property IsShown As Boolean
            Get
                Return Not _isHidden
            End Get
        End Property

        Public Sub Hide()
            If _isHidden Then Return
            _isHidden = True
            IsActive = False
            IsSelected = False
            ' Another shown pane of the same pane group comes to the front.
            Dim pane = TryCast(Parent, LayoutAnchorablePane)
            If pane IsNot Nothing AndAlso pane.SelectedContentIndex < 0 Then
                Dim other = pane.Children.FirstOrDefault(Function(c) c.IsShown)
                If other IsNot Nothing Then other.IsSelected = True
            End If
            Host?.SyncHidden()
            NotifyChanged(True)
        End Sub

        Public Sub Show()
            If Not _isHidden Then Return
            _isHidden = False
            IsSelected = True
            Host?.SyncHidden()
            NotifyChanged(True)
        End Sub

        Friend Sub SetHiddenFromLayout(hidden As Boolean)
            _isHidden = hidden
        End Sub

    End Class

End Namespace
