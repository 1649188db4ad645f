' Stand-in for GongSolutions.Wpf.DragDrop (drag and drop between WPF item lists), which no registry
' here serves. The attached properties DragDrop.IsDragSource, DragDrop.IsDropTarget and
' DragDrop.DropHandler make an ItemsControl (ListBox, DataGrid, TreeView, ...) a drag source or a
' drop target. While dragging over a target, its IDropTarget (the DropHandler, else
' DragDrop.DefaultDropHandler) is asked through an IDropInfo: the dragged data, the item and group
' under the mouse, the insert index, and the effect it allows. The default handler moves (or, with
' Ctrl, copies) the items from the source list into the target list.

Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports GongSolutions.Wpf.DragDrop.Utilities

<Assembly: XmlnsDefinition("urn:gong-wpf-dragdrop", "GongSolutions.Wpf.DragDrop")>
<Assembly: XmlnsPrefix("urn:gong-wpf-dragdrop", "dd")>

Namespace GongSolutions.Wpf.DragDrop.Utilities

    ''' <summary>Passed to IDropTarget.DropHint.</summary>
    Public Interface IDropHintInfo
    End Interface

End Namespace

Namespace GongSolutions.Wpf.DragDrop

    ''' <summary>
    ''' Only Data is offered here. The library's IDragInfo also exposes the source collection,
    ''' source items, visual source and drag start position, which code written against it cannot
    ''' reach in this stub.
    ''' </summary>
    Public Interface IDragInfo
        ''' <summary>The dragged item, or a List(Of Object) of the selected items when several are dragged.</summary>
        ReadOnly Property Data As Object
    End Interface

    ''' <summary>
    ''' The library's IDropInfo also exposes the target collection, target item, insert index and
    ''' insert position. This stub keeps its target list and insert index in Friend fields of
    ''' DropInfo, where a custom DropHandler cannot read them.
    ''' </summary>
    Public Interface IDropInfo
        ''' <summary>The dragged data (the IDragInfo's Data, or the IDataObject of a drag from outside).</summary>
        ReadOnly Property Data As Object
        ''' <summary>Nothing when the drag did not start in a drag source of this library.</summary>
        ReadOnly Property DragInfo As IDragInfo
        ''' <summary>The group (of a grouped view) under the mouse, or Nothing.</summary>
        ReadOnly Property TargetGroup As CollectionViewGroup
        Property Effects As DragDropEffects
        ''' <summary>Text shown next to the mouse while dragging over the target.</summary>
        Property EffectText As String
        ''' <summary>The adorner type (see DropTargetAdorners) shown over the target, or Nothing.</summary>
        Property DropTargetAdorner As Type
        ''' <summary>True leaves the WPF drag event unhandled, so an enclosing drop target gets it too.</summary>
        Property NotHandled As Boolean
    End Interface

    Public Interface IDropTarget
        Sub DragEnter(dropInfo As IDropInfo)
        Sub DragOver(dropInfo As IDropInfo)
        Sub DragLeave(dropInfo As IDropInfo)
        Sub Drop(dropInfo As IDropInfo)
        Sub DropHint(dropHintInfo As IDropHintInfo)
    End Interface

    ''' <summary>
    ''' Only Insert is offered here; the library also has DropTargetAdorners.Highlight, which this
    ''' stub lacks.
    ''' </summary>
    Public NotInheritable Class DropTargetAdorners

        Private Sub New()
        End Sub

        ''' <summary>A line where the items will be inserted.</summary>
        Public Shared ReadOnly Property Insert As Type
            Get
                Return GetType(DropTargetInsertionAdorner)
            End Get
        End Property

    End Class

    Friend NotInheritable Class DragInfo
        Implements IDragInfo

        Friend Sub New(data As Object, sourceList As IList, sourceItems As List(Of Object))
            Me.Data = data
            Me.SourceList = sourceList
            Me.SourceItems = sourceItems
        End Sub

        Public ReadOnly Property Data As Object Implements IDragInfo.Data
        Friend ReadOnly SourceList As IList
        Friend ReadOnly SourceItems As List(Of Object)

    End Class

    Friend NotInheritable Class DropInfo
        Implements IDropInfo

        Public Property Data As Object Implements IDropInfo.Data
        Public Property DragInfo As IDragInfo Implements IDropInfo.DragInfo
        Public Property TargetGroup As CollectionViewGroup Implements IDropInfo.TargetGroup
        Public Property Effects As DragDropEffects Implements IDropInfo.Effects
        Public Property EffectText As String Implements IDropInfo.EffectText
        Public Property DropTargetAdorner As Type Implements IDropInfo.DropTargetAdorner
        Public Property NotHandled As Boolean Implements IDropInfo.NotHandled

        Friend TargetList As IList
        ''' <summary>Index in TargetList at which dropped items go.</summary>
        Friend InsertIndex As Integer
        Friend IsCopy As Boolean
        ''' <summary>Where the insertion line goes, in the target element's coordinates.</summary>
        Friend InsertLine As Rect = Rect.Empty
        Friend MousePosition As Point

    End Class

    ''' <summary>Moves the dragged items from their list into the target list (copies them with Ctrl).</summary>
    Public Class DefaultDropHandler
        Implements IDropTarget

        Public Overridable Sub DragEnter(dropInfo As IDropInfo) Implements IDropTarget.DragEnter
        End Sub

        Public Overridable Sub DragLeave(dropInfo As IDropInfo) Implements IDropTarget.DragLeave
        End Sub

        Public Overridable Sub DropHint(dropHintInfo As IDropHintInfo) Implements IDropTarget.DropHint
        End Sub

        Public Overridable Sub DragOver(dropInfo As IDropInfo) Implements IDropTarget.DragOver
            If CanAccept(dropInfo) Then
                dropInfo.Effects = If(DirectCast(dropInfo, DropInfo).IsCopy, DragDropEffects.Copy, DragDropEffects.Move)
                dropInfo.DropTargetAdorner = DropTargetAdorners.Insert
            Else
                dropInfo.Effects = DragDropEffects.None
            End If
        End Sub

        Public Overridable Sub Drop(dropInfo As IDropInfo) Implements IDropTarget.Drop
            If Not CanAccept(dropInfo) Then Return
            Dim info = DirectCast(dropInfo, DropInfo)
            Dim drag = DirectCast(info.DragInfo, DragInfo)
            Dim target = info.TargetList
            Dim index = Math.Min(Math.Max(info.InsertIndex, 0), target.Count)

            If Not info.IsCopy AndAlso drag.SourceList IsNot Nothing AndAlso Not drag.SourceList.IsFixedSize AndAlso Not drag.SourceList.IsReadOnly Then
                For Each item In drag.SourceItems
                    Dim oldIndex = drag.SourceList.IndexOf(item)
                    If oldIndex < 0 Then Continue For
                    ' Moving within the same list: items taken out in front of the insert point shift it.
                    If drag.SourceList Is target AndAlso oldIndex < index Then index -= 1
                    drag.SourceList.RemoveAt(oldIndex)
                Next
            End If
            For Each item In drag.SourceItems
                target.Insert(index, item)
                index += 1
            Next
        End Sub

        ''' <summary>True when the drag came from a list of this library and every item fits the target list.</summary>
        Protected Shared Function CanAccept(dropInfo As IDropInfo) As Boolean
            Dim info = TryCast(dropInfo, DropInfo)
            Dim drag = TryCast(info?.DragInfo, DragInfo)
            If drag Is Nothing OrElse info.TargetList Is Nothing Then Return False
            If info.TargetList.IsReadOnly OrElse info.TargetList.IsFixedSize Then Return False
            Dim itemType = ItemTypeOf(info.TargetList)
            Return drag.SourceItems.Count > 0 AndAlso drag.SourceItems.All(Function(i) i IsNot Nothing AndAlso itemType.IsInstanceOfType(i))
        End Function

        Private Shared Function ItemTypeOf(list As IList) As Type
            Dim generic = list.GetType().GetInterfaces().FirstOrDefault(Function(t) t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(IList(Of)))
            Return If(generic Is Nothing, GetType(Object), generic.GetGenericArguments()(0))
        End Function

    End Class

    ''' <summary>
    ''' Only the IsDragSource, IsDropTarget and DropHandler attached properties exist here. The
    ''' library also has a DragHandler and drag adorner properties, so in this stub a drag always
    ''' carries the dragged items with no handler of its own and no drag adorner.
    ''' </summary>
    Public NotInheritable Class DragDrop

        Private Sub New()
        End Sub

        Private Const DataFormat As String = "GongSolutions.Wpf.DragDrop"

        ''' <summary>The handler of drop targets without a DropHandler of their own.</summary>
        Public Shared Property DefaultDropHandler As IDropTarget = New DefaultDropHandler()

#Region "Attached properties"

        Public Shared ReadOnly IsDragSourceProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("IsDragSource", GetType(Boolean), GetType(DragDrop),
                                                New UIPropertyMetadata(False, AddressOf OnIsDragSourceChanged))

        Public Shared Function GetIsDragSource(target As UIElement) As Boolean
            Return CBool(target.GetValue(IsDragSourceProperty))
        End Function

        Public Shared Sub SetIsDragSource(target As UIElement, value As Boolean)
            target.SetValue(IsDragSourceProperty, value)
        End Sub

        Public Shared ReadOnly IsDropTargetProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("IsDropTarget", GetType(Boolean), GetType(DragDrop),
                                                New UIPropertyMetadata(False, AddressOf OnIsDropTargetChanged))

        Public Shared Function GetIsDropTarget(target As UIElement) As Boolean
            Return CBool(target.GetValue(IsDropTargetProperty))
        End Function

        Public Shared Sub SetIsDropTarget(target As UIElement, value As Boolean)
            target.SetValue(IsDropTargetProperty, value)
        End Sub

        Public Shared ReadOnly DropHandlerProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("DropHandler", GetType(IDropTarget), GetType(DragDrop))

        Public Shared Function GetDropHandler(target As UIElement) As IDropTarget
            Return DirectCast(target.GetValue(DropHandlerProperty), IDropTarget)
        End Function

        Public Shared Sub SetDropHandler(target As UIElement, value As IDropTarget)
            target.SetValue(DropHandlerProperty, value)
        End Sub

        ' The mouse-down point and container of a drag that may start.
        Private Shared ReadOnly DragStartProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("DragStart", GetType(Tuple(Of Point, DependencyObject)), GetType(DragDrop))

        ' The adorner shown over a drop target while dragging over it.
        Private Shared ReadOnly AdornerProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("DropAdorner", GetType(DropTargetInsertionAdorner), GetType(DragDrop))

#End Region

#Region "Drag source"

        Private Shared Sub OnIsDragSourceChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim element = TryCast(d, UIElement)
            If element Is Nothing Then Return
            RemoveHandler element.PreviewMouseLeftButtonDown, AddressOf Source_PreviewMouseLeftButtonDown
            RemoveHandler element.PreviewMouseMove, AddressOf Source_PreviewMouseMove
            If CBool(e.NewValue) Then
                AddHandler element.PreviewMouseLeftButtonDown, AddressOf Source_PreviewMouseLeftButtonDown
                AddHandler element.PreviewMouseMove, AddressOf Source_PreviewMouseMove
            End If
        End Sub

        Private Shared Sub Source_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
            Dim element = DirectCast(sender, UIElement)
            Dim container = FindContainer(TryCast(e.OriginalSource, DependencyObject), element)
            ' Clicks on scroll bars and the like start no drag.
            If container Is Nothing OrElse FindAncestor(Of System.Windows.Controls.Primitives.ScrollBar)(TryCast(e.OriginalSource, DependencyObject), element) IsNot Nothing Then
                element.ClearValue(DragStartProperty)
            Else
                element.SetValue(DragStartProperty, Tuple.Create(e.GetPosition(element), container))
            End If
        End Sub

        Private Shared Sub Source_PreviewMouseMove(sender As Object, e As MouseEventArgs)
            Dim element = DirectCast(sender, UIElement)
            Dim start = TryCast(element.GetValue(DragStartProperty), Tuple(Of Point, DependencyObject))
            If start Is Nothing Then Return
            If e.LeftButton <> MouseButtonState.Pressed Then
                element.ClearValue(DragStartProperty)
                Return
            End If
            Dim delta = e.GetPosition(element) - start.Item1
            If Math.Abs(delta.X) < SystemParameters.MinimumHorizontalDragDistance AndAlso
               Math.Abs(delta.Y) < SystemParameters.MinimumVerticalDragDistance Then Return
            element.ClearValue(DragStartProperty)

            Dim owner = ItemsControl.ItemsControlFromItemContainer(start.Item2)
            Dim item = owner.ItemContainerGenerator.ItemFromContainer(start.Item2)
            If item Is Nothing OrElse item Is DependencyProperty.UnsetValue Then Return

            ' The selected items go together when the dragged one is among several selected.
            Dim items As New List(Of Object) From {item}
            Dim selected As IList = Nothing
            If TypeOf owner Is System.Windows.Controls.Primitives.MultiSelector Then
                selected = DirectCast(owner, System.Windows.Controls.Primitives.MultiSelector).SelectedItems
            ElseIf TypeOf owner Is ListBox Then
                selected = DirectCast(owner, ListBox).SelectedItems
            End If
            If selected IsNot Nothing AndAlso selected.Count > 1 AndAlso selected.Contains(item) Then
                Dim sourceOrder = ListOf(owner)
                items = selected.Cast(Of Object)().ToList()
                If sourceOrder IsNot Nothing Then items = items.OrderBy(Function(i) sourceOrder.IndexOf(i)).ToList()
            End If
            Dim data As Object = If(items.Count = 1, item, items)

            Dim info As New DragInfo(data, ListOf(owner), items)
            ' Copy and Move are always allowed here; in the library, an IDragSource's StartDrag
            ' chooses the allowed effects.
            System.Windows.DragDrop.DoDragDrop(element, New DataObject(DataFormat, info), DragDropEffects.Copy Or DragDropEffects.Move)
        End Sub

#End Region

#Region "Drop target"

        Private Shared Sub OnIsDropTargetChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim element = TryCast(d, UIElement)
            If element Is Nothing Then Return
            RemoveHandler element.DragEnter, AddressOf Target_DragEnter
            RemoveHandler element.DragOver, AddressOf Target_DragOver
            RemoveHandler element.DragLeave, AddressOf Target_DragLeave
            RemoveHandler element.Drop, AddressOf Target_Drop
            element.AllowDrop = CBool(e.NewValue)
            If CBool(e.NewValue) Then
                AddHandler element.DragEnter, AddressOf Target_DragEnter
                AddHandler element.DragOver, AddressOf Target_DragOver
                AddHandler element.DragLeave, AddressOf Target_DragLeave
                AddHandler element.Drop, AddressOf Target_Drop
            End If
        End Sub

        Private Shared Function HandlerOf(element As UIElement) As IDropTarget
            Return If(GetDropHandler(element), DefaultDropHandler)
        End Function

        Private Shared Sub Target_DragEnter(sender As Object, e As DragEventArgs)
            Dim element = DirectCast(sender, UIElement)
            Dim info = CreateDropInfo(element, e)
            HandlerOf(element).DragEnter(info)
            DragOverCore(element, e)
        End Sub

        Private Shared Sub Target_DragOver(sender As Object, e As DragEventArgs)
            DragOverCore(DirectCast(sender, UIElement), e)
        End Sub

        Private Shared Sub DragOverCore(element As UIElement, e As DragEventArgs)
            Dim info = CreateDropInfo(element, e)
            HandlerOf(element).DragOver(info)
            e.Effects = info.Effects
            e.Handled = Not info.NotHandled
            ShowAdorner(element, info)
        End Sub

        Private Shared Sub Target_DragLeave(sender As Object, e As DragEventArgs)
            Dim element = DirectCast(sender, UIElement)
            HideAdorner(element)
            Dim info = CreateDropInfo(element, e)
            HandlerOf(element).DragLeave(info)
            e.Handled = Not info.NotHandled
        End Sub

        Private Shared Sub Target_Drop(sender As Object, e As DragEventArgs)
            Dim element = DirectCast(sender, UIElement)
            HideAdorner(element)
            Dim info = CreateDropInfo(element, e)
            HandlerOf(element).Drop(info)
            e.Effects = info.Effects
            e.Handled = Not info.NotHandled
        End Sub

        Private Shared Function CreateDropInfo(element As UIElement, e As DragEventArgs) As DropInfo
            Dim drag = TryCast(e.Data.GetData(DataFormat), DragInfo)
            Dim info As New DropInfo With {
                .DragInfo = drag,
                .Data = If(drag IsNot Nothing, drag.Data, CObj(e.Data)),
                .Effects = DragDropEffects.None,
                .IsCopy = (e.KeyStates And DragDropKeyStates.ControlKey) <> 0,
                .MousePosition = e.GetPosition(element)}

            Dim original = TryCast(e.OriginalSource, DependencyObject)
            Dim groupItem = FindAncestor(Of GroupItem)(original, element)
            If groupItem IsNot Nothing Then info.TargetGroup = TryCast(groupItem.Content, CollectionViewGroup)

            Dim container = FindContainer(original, element)
            If container IsNot Nothing Then
                Dim owner = ItemsControl.ItemsControlFromItemContainer(container)
                info.TargetList = ListOf(owner)
                Dim item = owner.ItemContainerGenerator.ItemFromContainer(container)
                Dim index = If(info.TargetList Is Nothing, -1, info.TargetList.IndexOf(item))
                Dim containerElement = TryCast(container, FrameworkElement)
                If index >= 0 AndAlso containerElement IsNot Nothing AndAlso containerElement.IsVisible Then
                    ' Before the item in its upper half, after it in its lower half.
                    Dim height = containerElement.ActualHeight
                    If TypeOf container Is TreeViewItem Then
                        Dim header = TryCast(DirectCast(container, TreeViewItem).Template?.FindName("PART_Header", containerElement), FrameworkElement)
                        If header IsNot Nothing Then height = header.ActualHeight
                    End If
                    Dim after = e.GetPosition(containerElement).Y > height / 2
                    info.InsertIndex = index + If(after, 1, 0)
                    Dim topLeft = containerElement.TranslatePoint(New Point(0, If(after, height, 0)), element)
                    info.InsertLine = New Rect(topLeft, New Size(containerElement.ActualWidth, 0))
                Else
                    info.InsertIndex = If(info.TargetList Is Nothing, 0, info.TargetList.Count)
                End If
            Else
                ' Over the list but not over an item: append.
                info.TargetList = ListOf(TryCast(element, ItemsControl))
                info.InsertIndex = If(info.TargetList Is Nothing, 0, info.TargetList.Count)
            End If
            Return info
        End Function

        Private Shared Sub ShowAdorner(element As UIElement, info As DropInfo)
            Dim showLine = info.DropTargetAdorner IsNot Nothing AndAlso info.Effects <> DragDropEffects.None AndAlso Not info.InsertLine.IsEmpty
            If Not showLine AndAlso String.IsNullOrEmpty(info.EffectText) Then
                HideAdorner(element)
                Return
            End If
            Dim adorner = TryCast(element.GetValue(AdornerProperty), DropTargetInsertionAdorner)
            If adorner Is Nothing Then
                Dim layer = AdornerLayer.GetAdornerLayer(element)
                If layer Is Nothing Then Return
                adorner = New DropTargetInsertionAdorner(element)
                layer.Add(adorner)
                element.SetValue(AdornerProperty, adorner)
            End If
            adorner.Update(If(showLine, info.InsertLine, Rect.Empty), info.EffectText, info.MousePosition)
        End Sub

        Private Shared Sub HideAdorner(element As UIElement)
            Dim adorner = TryCast(element.GetValue(AdornerProperty), DropTargetInsertionAdorner)
            If adorner Is Nothing Then Return
            AdornerLayer.GetAdornerLayer(element)?.Remove(adorner)
            element.ClearValue(AdornerProperty)
        End Sub

#End Region

#Region "Helpers"

        ''' <summary>The list behind an ItemsControl: its ItemsSource (below a collection view), else its Items.</summary>
        Private Shared Function ListOf(owner As ItemsControl) As IList
            If owner Is Nothing Then Return Nothing
            Dim source = owner.ItemsSource
            If source Is Nothing Then Return owner.Items
            Dim view = TryCast(source, ICollectionView)
            If view IsNot Nothing Then source = view.SourceCollection
            Return TryCast(source, IList)
        End Function

        ''' <summary>The nearest item container (ListBoxItem, DataGridRow, TreeViewItem, ...) from d up to root.</summary>
        Private Shared Function FindContainer(d As DependencyObject, root As DependencyObject) As DependencyObject
            While d IsNot Nothing AndAlso d IsNot root
                If ItemsControl.ItemsControlFromItemContainer(d) IsNot Nothing Then Return d
                d = ParentOf(d)
            End While
            Return Nothing
        End Function

        Private Shared Function FindAncestor(Of T As DependencyObject)(d As DependencyObject, root As DependencyObject) As T
            While d IsNot Nothing AndAlso d IsNot root
                If TypeOf d Is T Then Return DirectCast(d, T)
                d = ParentOf(d)
            End While
            Return Nothing
        End Function

        Private Shared Function ParentOf(d As DependencyObject) As DependencyObject
            If TypeOf d Is Visual OrElse TypeOf d Is System.Windows.Media.Media3D.Visual3D Then Return VisualTreeHelper.GetParent(d)
            Return LogicalTreeHelper.GetParent(d)
        End Function

#End Region

    End Class

    ''' <summary>Draws the insertion line and the effect text over a drop target.</summary>
    Public NotInheritable Class DropTargetInsertionAdorner
        Inherits Adorner

        Private _line As Rect = Rect.Empty
        Private _text As String
        Private _mouse As Point

        Friend Sub New(adornedElement As UIElement)
            MyBase.New(adornedElement)
            IsHitTestVisible = False
        End Sub

        Friend Sub Update(line As Rect, text As String, mouse As Point)
            _line = line
            _text = text
            _mouse = mouse
            InvalidateVisual()
        End Sub

        Protected Overrides Sub OnRender(dc As DrawingContext)
            If Not _line.IsEmpty Then
                Dim pen As New Pen(Brushes.Gray, 2)
                dc.DrawLine(pen, _line.TopLeft, _line.TopRight)
                dc.DrawLine(pen, New Point(_line.Left, _line.Top - 4), New Point(_line.Left, _line.Top + 4))
                dc.DrawLine(pen, New Point(_line.Right, _line.Top - 4), New Point(_line.Right, _line.Top + 4))
            End If
            If Not String.IsNullOrEmpty(_text) Then
                Dim ft As New FormattedText(_text, Globalization.CultureInfo.CurrentUICulture, FlowDirection.LeftToRight,
                                            New Typeface(SystemFonts.MessageFontFamily, FontStyles.Normal, FontWeights.Normal, FontStretches.Normal),
                                            SystemFonts.MessageFontSize, Brushes.Black, VisualTreeHelper.GetDpi(Me).PixelsPerDip)
                Dim origin As New Point(_mouse.X + 16, _mouse.Y + 16)
                dc.DrawRectangle(Brushes.LightYellow, New Pen(Brushes.Gray, 1), New Rect(origin.X - 3, origin.Y - 2, ft.Width + 6, ft.Height + 4))
                dc.DrawText(ft, origin)
            End If
        End Sub

    End Class

End Namespace
