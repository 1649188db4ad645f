' Part of the stand-in for AvalonDock (docking windows for WPF), which no registry here serves: the
' DockingManager, built from plain WPF parts. It shows its Layout: panels become grids with splitters,
' a document pane becomes a tab control with closable tabs, a tool pane a tab control with a title
' bar whose button hides the selected tool pane. For each item of DocumentsSource / AnchorablesSource
' it makes a LayoutDocument / LayoutAnchorable (placed by the LayoutUpdateStrategy, else in the first
' pane of its kind) shown by a LayoutItem with the LayoutItemContainerStyleSelector's style and the
' LayoutItemTemplateSelector; the items follow the sources' changes. ActiveContent is the content (the
' source item) of the active tab, both ways. The Theme gives the colours.

Imports System.Collections
Imports System.Collections.Specialized
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Threading
Imports AvalonDock.Controls
Imports AvalonDock.Layout
Imports AvalonDock.Themes

Namespace AvalonDock

    <ContentProperty("Layout")>
    Public Class DockingManager
        Inherits Control

#Region "Dependency properties"

        Public Shared ReadOnly LayoutProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(Layout), GetType(LayoutRoot), GetType(DockingManager),
                New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DockingManager).OnLayoutPropertyChanged(DirectCast(e.OldValue, LayoutRoot), DirectCast(e.NewValue, LayoutRoot))))

        Public Shared ReadOnly DocumentsSourceProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(DocumentsSource), GetType(IEnumerable), GetType(DockingManager),
                New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DockingManager).OnSourcePropertyChanged(e, True)))

        Public Shared ReadOnly AnchorablesSourceProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(AnchorablesSource), GetType(IEnumerable), GetType(DockingManager),
                New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DockingManager).OnSourcePropertyChanged(e, False)))

        Public Shared ReadOnly ActiveContentProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(ActiveContent), GetType(Object), GetType(DockingManager),
                New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                              Sub(d, e) DirectCast(d, DockingManager).OnActiveContentChanged(e.NewValue)))

        Public Shared ReadOnly LayoutUpdateStrategyProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(LayoutUpdateStrategy), GetType(ILayoutUpdateStrategy), GetType(DockingManager))

        Public Shared ReadOnly LayoutItemContainerStyleSelectorProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(LayoutItemContainerStyleSelector), GetType(StyleSelector), GetType(DockingManager),
                New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DockingManager).RestyleItems()))

        Public Shared ReadOnly LayoutItemTemplateSelectorProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(LayoutItemTemplateSelector), GetType(DataTemplateSelector), GetType(DockingManager),
                New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DockingManager).RestyleItems()))

        ''' <summary>
        ''' In this stub a Theme only triggers a rebuild and supplies its Background, SplitterBrush
        ''' and AccentBrush, with system brushes when there is no Theme. The public AvalonDock
        ''' control instead merges the theme's resource dictionary into its resources to restyle its
        ''' templates.
        ''' </summary>
        Public Shared ReadOnly ThemeProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(Theme), GetType(Theme), GetType(DockingManager),
                New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, DockingManager).ScheduleRebuild()))

        Public Shared ReadOnly AllowMixedOrientationProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(AllowMixedOrientation), GetType(Boolean), GetType(DockingManager), New FrameworkPropertyMetadata(False))

        Public Property Layout As LayoutRoot
            Get
                Return DirectCast(GetValue(LayoutProperty), LayoutRoot)
            End Get
            Set(value As LayoutRoot)
                SetValue(LayoutProperty, value)
            End Set
        End Property

        ''' <summary>The documents; each item becomes a LayoutDocument.</summary>
        Public Property DocumentsSource As IEnumerable
            Get
                Return DirectCast(GetValue(DocumentsSourceProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(DocumentsSourceProperty, value)
            End Set
        End Property

        ''' <summary>The tool panes; each item becomes a LayoutAnchorable.</summary>
        Public Property AnchorablesSource As IEnumerable
            Get
                Return DirectCast(GetValue(AnchorablesSourceProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(AnchorablesSourceProperty, value)
            End Set
        End Property

        ''' <summary>The content of the active document or tool pane (for source items the item itself).</summary>
        Public Property ActiveContent As Object
            Get
                Return GetValue(ActiveContentProperty)
            End Get
            Set(value As Object)
                SetValue(ActiveContentProperty, value)
            End Set
        End Property

        Public Property LayoutUpdateStrategy As ILayoutUpdateStrategy
            Get
                Return DirectCast(GetValue(LayoutUpdateStrategyProperty), ILayoutUpdateStrategy)
            End Get
            Set(value As ILayoutUpdateStrategy)
                SetValue(LayoutUpdateStrategyProperty, value)
            End Set
        End Property

        ''' <summary>Chooses the style of the LayoutItem that shows each source item.</summary>
        Public Property LayoutItemContainerStyleSelector As StyleSelector
            Get
                Return DirectCast(GetValue(LayoutItemContainerStyleSelectorProperty), StyleSelector)
            End Get
            Set(value As StyleSelector)
                SetValue(LayoutItemContainerStyleSelectorProperty, value)
            End Set
        End Property

        ''' <summary>Chooses the data template that shows each source item.</summary>
        Public Property LayoutItemTemplateSelector As DataTemplateSelector
            Get
                Return DirectCast(GetValue(LayoutItemTemplateSelectorProperty), DataTemplateSelector)
            End Get
            Set(value As DataTemplateSelector)
                SetValue(LayoutItemTemplateSelectorProperty, value)
            End Set
        End Property

        Public Property Theme As Theme
            Get
                Return DirectCast(GetValue(ThemeProperty), Theme)
            End Get
            Set(value As Theme)
                SetValue(ThemeProperty, value)
            End Set
        End Property

        ''' <summary>Panels keep the orientation they are given, so mixed orientations are always possible here.</summary>
        Public Property AllowMixedOrientation As Boolean
            Get
                Return CBool(GetValue(AllowMixedOrientationProperty))
            End Get
            Set(value As Boolean)
                SetValue(AllowMixedOrientationProperty, value)
            End Set
        End Property

#End Region

        Private ReadOnly _host As New Border
        Private ReadOnly _tabs As New List(Of TabItem)
        Private ReadOnly _paneTabs As New Dictionary(Of LayoutElement, TabControl)
        Private _rebuildPending As Boolean
        Private _building As Boolean
        Private _activating As Boolean

        Public Sub New()
            AddVisualChild(_host)
            _host.SetBinding(Border.BorderBrushProperty, New Binding(NameOf(BorderBrush)) With {.Source = Me})
            _host.SetBinding(Border.BorderThicknessProperty, New Binding(NameOf(BorderThickness)) With {.Source = Me})
            Dim root As New LayoutRoot With {.RootPanel = New LayoutPanel()}
            root.RootPanel.Children.Add(New LayoutDocumentPane())
            Layout = root
        End Sub

#Region "Layout and sources"

        Private Sub OnLayoutPropertyChanged(oldRoot As LayoutRoot, newRoot As LayoutRoot)
            If oldRoot IsNot Nothing Then
                RemoveHandler oldRoot.Changed, AddressOf OnLayoutChanged
                RemoveLogicalChild(oldRoot)
            End If
            If newRoot IsNot Nothing Then
                AddLogicalChild(newRoot)
                AddHandler newRoot.Changed, AddressOf OnLayoutChanged
                If newRoot.RootPanel Is Nothing Then newRoot.RootPanel = New LayoutPanel()
                SyncSource(True)
                SyncSource(False)
            End If
            ScheduleRebuild()
        End Sub

        Protected Overrides ReadOnly Property LogicalChildren As IEnumerator
            Get
                Return If(Layout Is Nothing, New List(Of Object)(), New List(Of Object) From {Layout}).GetEnumerator()
            End Get
        End Property

        Private Function AllContents() As List(Of LayoutContent)
            If Layout Is Nothing Then Return New List(Of LayoutContent)
            Return Layout.Descendents().OfType(Of LayoutContent)().ToList()
        End Function

        Private Sub OnSourcePropertyChanged(e As DependencyPropertyChangedEventArgs, documents As Boolean)
            Dim oldNotifier = TryCast(e.OldValue, INotifyCollectionChanged)
            If oldNotifier IsNot Nothing Then RemoveHandler oldNotifier.CollectionChanged, If(documents, New NotifyCollectionChangedEventHandler(AddressOf OnDocumentsChanged), AddressOf OnAnchorablesChanged)
            Dim newNotifier = TryCast(e.NewValue, INotifyCollectionChanged)
            If newNotifier IsNot Nothing Then AddHandler newNotifier.CollectionChanged, If(documents, New NotifyCollectionChangedEventHandler(AddressOf OnDocumentsChanged), AddressOf OnAnchorablesChanged)
            SyncSource(documents)
        End Sub

        Private Sub OnDocumentsChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            OnSourceCollectionChanged(True)
        End Sub

        Private Sub OnAnchorablesChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            OnSourceCollectionChanged(False)
        End Sub

        Private Sub OnSourceCollectionChanged(documents As Boolean)
            ' Collections filled on another thread are followed on the manager's thread.
            If Not Dispatcher.CheckAccess() Then
                Dispatcher.BeginInvoke(New Action(Sub() SyncSource(documents)))
            Else
                SyncSource(documents)
            End If
        End Sub

        ''' <summary>Makes the layout hold exactly one content for each item of the source.</summary>
        Private Sub SyncSource(documents As Boolean)
            If Layout Is Nothing Then Return
            Dim source = If(documents, DocumentsSource, AnchorablesSource)
            Dim items = If(source Is Nothing, New List(Of Object), source.Cast(Of Object)().ToList())
            Dim contents = AllContents().Where(Function(c) (TypeOf c Is LayoutAnchorable) <> documents).ToList()

            For Each c In contents.Where(Function(x) x.FromSource AndAlso Not items.Any(Function(i) i Is x.Content)).ToList()
                RemoveContent(c)
            Next
            For Each item In items
                Dim existing = contents.FirstOrDefault(Function(c) c.Content Is item)
                If existing Is Nothing Then
                    InsertFromSource(item, documents)
                ElseIf Not existing.FromSource OrElse existing.Host Is Nothing OrElse existing.Host.Model IsNot item Then
                    ' Content of a restored layout that shows a source item.
                    existing.FromSource = True
                    CreateHost(existing, item)
                End If
            Next
        End Sub

        Private Sub InsertFromSource(item As Object, documents As Boolean)
            Dim strategy = LayoutUpdateStrategy
            If documents Then
                Dim doc As New LayoutDocument With {.Content = item}
                doc.FromSource = True
                CreateHost(doc, item)
                Dim destination = Layout.Descendents().OfType(Of LayoutDocumentPane)().FirstOrDefault()
                If strategy Is Nothing OrElse Not strategy.BeforeInsertDocument(Layout, doc, destination) Then
                    If destination Is Nothing Then
                        destination = New LayoutDocumentPane()
                        Layout.RootPanel.Children.Insert(0, destination)
                    End If
                    destination.Children.Add(doc)
                End If
                strategy?.AfterInsertDocument(Layout, doc)
            Else
                Dim anchorable As New LayoutAnchorable With {.Content = item}
                anchorable.FromSource = True
                CreateHost(anchorable, item)
                Dim destination = Layout.Descendents().OfType(Of LayoutAnchorablePane)().FirstOrDefault()
                If strategy Is Nothing OrElse Not strategy.BeforeInsertAnchorable(Layout, anchorable, destination) Then
                    If destination Is Nothing Then
                        destination = New LayoutAnchorablePane With {.DockWidth = New GridLength(250), .DockHeight = New GridLength(250)}
                        Layout.RootPanel.Children.Add(destination)
                    End If
                    destination.Children.Add(anchorable)
                End If
                strategy?.AfterInsertAnchorable(Layout, anchorable)
            End If
        End Sub

        Private Sub CreateHost(content As LayoutContent, model As Object)
            Dim host As LayoutItem
            If TypeOf content Is LayoutAnchorable Then
                host = New LayoutAnchorableItem(DirectCast(content, LayoutAnchorable), model)
            Else
                host = New LayoutDocumentItem(content, model)
            End If
            content.Host = host
            If model IsNot Nothing Then StyleItem(host)
        End Sub

        Private Sub StyleItem(host As LayoutItem)
            host.ContentTemplateSelector = LayoutItemTemplateSelector
            Dim style = LayoutItemContainerStyleSelector?.SelectStyle(host.Model, host)
            If style IsNot Nothing Then
                host.Style = style
            Else
                host.ClearValue(StyleProperty)
            End If
        End Sub

        Private Sub RestyleItems()
            For Each c In AllContents().Where(Function(x) x.Host IsNot Nothing AndAlso x.Host.Model IsNot Nothing)
                StyleItem(c.Host)
            Next
        End Sub

        Private Sub RemoveContent(c As LayoutContent)
            If c.IsActive AndAlso Object.Equals(ActiveContent, c.Content) Then SetCurrentValue(ActiveContentProperty, Nothing)
            c.IsActive = False
            c.FromSource = False
            c.Parent?.RemoveChild(c)
        End Sub

#End Region

#Region "Activation and selection"

        Private Sub OnLayoutChanged(element As LayoutElement, structural As Boolean)
            If Not Dispatcher.CheckAccess() Then
                Dispatcher.BeginInvoke(New Action(Sub() OnLayoutChanged(element, structural)))
                Return
            End If
            Dim c = TryCast(element, LayoutContent)
            If c IsNot Nothing AndAlso c.IsActive AndAlso Not _activating Then Activate(c)
            If structural Then
                ScheduleRebuild()
            Else
                UpdateSelection()
            End If
        End Sub

        ''' <summary>Makes c the one active content: selected in its pane and the manager's ActiveContent.</summary>
        Private Sub Activate(c As LayoutContent)
            _activating = True
            Try
                For Each other In AllContents()
                    If other IsNot c AndAlso other.IsActive Then other.IsActive = False
                Next
                If Not c.IsActive Then c.IsActive = True
                If Not c.IsSelected Then c.IsSelected = True
                If Not Object.Equals(ActiveContent, c.Content) Then SetCurrentValue(ActiveContentProperty, c.Content)
            Finally
                _activating = False
            End Try
        End Sub

        Private Sub OnActiveContentChanged(value As Object)
            If _activating Then Return
            If value Is Nothing Then
                For Each c In AllContents().Where(Function(x) x.IsActive)
                    c.IsActive = False
                Next
                Return
            End If
            Dim target = AllContents().FirstOrDefault(Function(c) c.Content Is value OrElse c Is value)
            If target IsNot Nothing Then Activate(target)
        End Sub

        ''' <summary>Shows the selected content of each pane in front.</summary>
        Private Sub UpdateSelection()
            Dim wasBuilding = _building
            _building = True
            Try
                For Each pair In _paneTabs
                    Dim selected = ShownChildren(pair.Key).FirstOrDefault(Function(c) c.IsSelected)
                    Dim tab = pair.Value.Items.OfType(Of TabItem)().FirstOrDefault(Function(t) t.Tag Is selected)
                    If tab IsNot Nothing AndAlso pair.Value.SelectedItem IsNot tab Then pair.Value.SelectedItem = tab
                Next
            Finally
                _building = wasBuilding
            End Try
        End Sub

        Private Sub Tabs_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
            If e.OriginalSource IsNot sender OrElse _building Then Return
            Dim c = TryCast(TryCast(DirectCast(sender, TabControl).SelectedItem, TabItem)?.Tag, LayoutContent)
            If c IsNot Nothing Then Activate(c)
        End Sub

        Private Sub Tabs_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
            If _building Then Return
            Dim c = TryCast(TryCast(DirectCast(sender, TabControl).SelectedItem, TabItem)?.Tag, LayoutContent)
            If c IsNot Nothing AndAlso Not c.IsActive Then Activate(c)
        End Sub

#End Region

#Region "Visual tree"

        Private Sub ScheduleRebuild()
            If _rebuildPending Then Return
            _rebuildPending = True
            InvalidateMeasure()
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New Action(Sub() If _rebuildPending Then Rebuild()))
        End Sub

        Private Sub Rebuild()
            _rebuildPending = False
            _building = True
            Try
                ' The hosts move to new tabs: the old tree lets go of them first.
                _host.Child = Nothing
                For Each t In _tabs
                    t.Content = Nothing
                Next
                _tabs.Clear()
                _paneTabs.Clear()
                _host.Background = If(Theme?.Background, SystemColors.ControlBrush)
                _host.Child = If(Layout?.RootPanel Is Nothing, Nothing, BuildElement(Layout.RootPanel))
            Finally
                _building = False
            End Try
        End Sub

        Private Function ShownChildren(pane As LayoutElement) As IEnumerable(Of LayoutContent)
            Return DirectCast(pane, ILayoutContainer).Children.OfType(Of LayoutContent)().Where(Function(c) c.IsShown)
        End Function

        Private Function BuildElement(element As LayoutElement) As FrameworkElement
            If TypeOf element Is LayoutDocumentPane Then Return BuildPane(element, True)
            If TypeOf element Is LayoutAnchorablePane Then Return BuildPane(element, False)
            Dim panel = TryCast(element, LayoutPanel)
            If panel IsNot Nothing Then Return BuildGroup(panel.Children.Cast(Of LayoutElement)(), panel.Orientation)
            Dim group = TryCast(element, LayoutAnchorablePaneGroup)
            If group IsNot Nothing Then Return BuildGroup(group.Children.Cast(Of LayoutElement)(), group.Orientation)
            Return Nothing
        End Function

        ''' <summary>The shown children side by side, sized by DockWidth/DockHeight, with splitters between.</summary>
        Private Function BuildGroup(children As IEnumerable(Of LayoutElement), orientation As Orientation) As FrameworkElement
            Dim parts = children.Select(Function(c) (Element:=TryCast(c, LayoutGroupBase), View:=BuildElement(c))).
                                 Where(Function(p) p.View IsNot Nothing AndAlso p.Element IsNot Nothing).ToList()
            If parts.Count = 0 Then Return Nothing
            If parts.Count = 1 Then Return parts(0).View
            Dim horizontal = orientation = Orientation.Horizontal
            Dim grid As New Grid
            Dim definitions As New List(Of DefinitionBase)
            For i = 0 To parts.Count - 1
                If i > 0 Then
                    Dim splitter As New GridSplitter With {.ResizeBehavior = GridResizeBehavior.PreviousAndNext,
                                                           .Background = If(Theme?.SplitterBrush, SystemColors.ControlDarkBrush),
                                                           .HorizontalAlignment = HorizontalAlignment.Stretch,
                                                           .VerticalAlignment = VerticalAlignment.Stretch}
                    AddDefinition(grid, horizontal, New GridLength(4), splitter)
                    AddHandler splitter.DragCompleted, Sub() StoreSizes(parts.Select(Function(p) p.Element).ToList(), definitions, horizontal)
                End If
                definitions.Add(AddDefinition(grid, horizontal, If(horizontal, parts(i).Element.DockWidth, parts(i).Element.DockHeight), parts(i).View))
            Next
            Return grid
        End Function

        Private Shared Function AddDefinition(grid As Grid, horizontal As Boolean, size As GridLength, child As UIElement) As DefinitionBase
            Dim definition As DefinitionBase
            If horizontal Then
                definition = New ColumnDefinition With {.Width = size}
                grid.ColumnDefinitions.Add(DirectCast(definition, ColumnDefinition))
                Grid.SetColumn(child, grid.ColumnDefinitions.Count - 1)
            Else
                definition = New RowDefinition With {.Height = size}
                grid.RowDefinitions.Add(DirectCast(definition, RowDefinition))
                Grid.SetRow(child, grid.RowDefinitions.Count - 1)
            End If
            grid.Children.Add(child)
            Return definition
        End Function

        ''' <summary>After a splitter was dragged, the sizes go back into the layout.</summary>
        Private Shared Sub StoreSizes(elements As List(Of LayoutGroupBase), definitions As List(Of DefinitionBase), horizontal As Boolean)
            For i = 0 To elements.Count - 1
                If horizontal Then
                    elements(i).DockWidth = DirectCast(definitions(i), ColumnDefinition).Width
                Else
                    elements(i).DockHeight = DirectCast(definitions(i), RowDefinition).Height
                End If
            Next
        End Sub

        ''' <summary>
        ''' A tab control of the shown contents; documents get a close button on their tab, tool panes
        ''' a title bar with a hide button. A tool pane with nothing shown is left out.
        ''' </summary>
        Private Function BuildPane(pane As LayoutElement, isDocumentPane As Boolean) As FrameworkElement
            Dim shown = ShownChildren(pane).ToList()
            If Not isDocumentPane AndAlso shown.Count = 0 Then Return Nothing

            Dim tabs As New TabControl With {.Padding = New Thickness(0)}
            If Not isDocumentPane Then tabs.TabStripPlacement = Dock.Bottom
            For Each c In shown
                If c.Host Is Nothing Then CreateHost(c, Nothing)
                Dim tab As New TabItem With {.Tag = c, .Header = MakeHeader(c, isDocumentPane), .Content = c.Host}
                If Not isDocumentPane AndAlso shown.Count = 1 Then tab.Visibility = Visibility.Collapsed
                _tabs.Add(tab)
                tabs.Items.Add(tab)
            Next
            Dim selected = tabs.Items.OfType(Of TabItem)().FirstOrDefault(Function(t) DirectCast(t.Tag, LayoutContent).IsSelected)
            tabs.SelectedItem = If(selected, tabs.Items.OfType(Of TabItem)().FirstOrDefault())
            AddHandler tabs.SelectionChanged, AddressOf Tabs_SelectionChanged
            AddHandler tabs.PreviewGotKeyboardFocus, AddressOf Tabs_GotKeyboardFocus
            _paneTabs(pane) = tabs
            If isDocumentPane Then Return tabs

            ' Title bar of the tool pane: the selected pane's title and a hide button.
            Dim title As New TextBlock With {.Margin = New Thickness(4, 2, 4, 2), .VerticalAlignment = VerticalAlignment.Center,
                                             .TextTrimming = TextTrimming.CharacterEllipsis}
            title.SetBinding(TextBlock.TextProperty, New Binding("SelectedItem.Tag.Title") With {.Source = tabs})
            ' Tool panes here get only a hide button. The public AvalonDock control also lets
            ' panes be dragged to dock, floated in their own windows and auto-hidden, and this
            ' stub builds none of that.
            Dim hide As New Button With {.Content = "×", .Padding = New Thickness(4, 0, 4, 0), .Margin = New Thickness(2),
                                         .Focusable = False, .ToolTip = "Hide"}
            hide.SetBinding(UIElement.IsEnabledProperty, New Binding("SelectedItem.Tag.CanHide") With {.Source = tabs})
            AddHandler hide.Click, Sub() TryCast(TryCast(tabs.SelectedItem, TabItem)?.Tag, LayoutAnchorable)?.Hide()
            Dim bar As New DockPanel With {.Background = If(Theme?.AccentBrush, SystemColors.ActiveCaptionBrush)}
            DockPanel.SetDock(hide, Dock.Right)
            bar.Children.Add(hide)
            bar.Children.Add(title)
            Dim frame As New DockPanel
            DockPanel.SetDock(bar, Dock.Top)
            frame.Children.Add(bar)
            frame.Children.Add(tabs)
            Return frame
        End Function

        Private Function MakeHeader(c As LayoutContent, isDocument As Boolean) As FrameworkElement
            Dim header As New StackPanel With {.Orientation = Orientation.Horizontal}
            Dim icon As New Image With {.Width = 16, .Height = 16, .Margin = New Thickness(0, 0, 4, 0)}
            icon.SetBinding(Image.SourceProperty, New Binding(NameOf(LayoutContent.IconSource)) With {.Source = c})
            header.Children.Add(icon)
            Dim text As New TextBlock With {.VerticalAlignment = VerticalAlignment.Center}
            text.SetBinding(TextBlock.TextProperty, New Binding(NameOf(LayoutContent.Title)) With {.Source = c})
            header.Children.Add(text)
            If isDocument Then
                Dim close As New Button With {.Content = "×", .Padding = New Thickness(3, 0, 3, 0), .Margin = New Thickness(6, 0, 0, 0),
                                              .Focusable = False, .BorderThickness = New Thickness(0), .Background = Brushes.Transparent,
                                              .ToolTip = "Close"}
                close.SetBinding(UIElement.VisibilityProperty, New Binding(NameOf(LayoutContent.CanClose)) With {.Source = c, .Converter = New BooleanToVisibilityConverter()})
                AddHandler close.Click, Sub() CloseDocument(c)
                header.Children.Add(close)
            End If
            Return header
        End Function

        ''' <summary>
        ''' Runs the item's CloseCommand when it has one, else takes the document out of the layout and
        ''' its item out of a DocumentsSource that is a list that can change, or a read-only view over one.
        ''' </summary>
        Private Sub CloseDocument(c As LayoutContent)
            ' The public AvalonDock control raises DocumentClosing, which can cancel the close,
            ' and then DocumentClosed. This stub raises no event and closes the document at once.
            If Not c.CanClose Then Return
            Dim command = c.Host?.CloseCommand
            If command IsNot Nothing Then
                If command.CanExecute(Nothing) Then command.Execute(Nothing)
            Else
                Dim item = c.Content
                Dim fromSource = c.FromSource
                RemoveContent(c)
                Dim list = TryCast(DocumentsSource, IList)
                ' A read-only view over a list (ReadOnlyObservableCollection) is changed through the list it wraps.
                If list IsNot Nothing AndAlso list.IsReadOnly Then list = TryCast(list.GetType().GetProperty("Items", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.GetValue(list), IList)
                If fromSource AndAlso list IsNot Nothing AndAlso Not list.IsReadOnly AndAlso Not list.IsFixedSize Then list.Remove(item)
            End If
        End Sub

        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return 1
            End Get
        End Property

        Protected Overrides Function GetVisualChild(index As Integer) As Visual
            Return _host
        End Function

        Protected Overrides Function MeasureOverride(constraint As Size) As Size
            If _rebuildPending Then Rebuild()
            _host.Measure(constraint)
            Return _host.DesiredSize
        End Function

        Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size
            _host.Arrange(New Rect(arrangeBounds))
            Return arrangeBounds
        End Function

#End Region

    End Class

    ''' <summary>The attached ContentId under which an element's content is docked.</summary>
    Public NotInheritable Class DockableContent

        Private Sub New()
        End Sub

        Public Shared ReadOnly ContentIdProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ContentId", GetType(String), GetType(DockableContent))

        Public Shared Function GetContentId(element As DependencyObject) As String
            Return CStr(element.GetValue(ContentIdProperty))
        End Function

        Public Shared Sub SetContentId(element As DependencyObject, value As String)
            element.SetValue(ContentIdProperty, value)
        End Sub

    End Class

End Namespace
