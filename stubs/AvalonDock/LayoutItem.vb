' Part of the stand-in for AvalonDock (docking windows for WPF), which no registry here serves: the
' element that shows one document or tool pane. For an item of DocumentsSource/AnchorablesSource its
' Model is that item, its DataContext is the LayoutItem itself and it gets the style of
' LayoutItemContainerStyleSelector, so setters bind like Value="{Binding Model.Title}". Its Title,
' ContentId, IsSelected, IsActive, CanClose, IconSource (and CanHide, and Visibility for the hidden
' state of a tool pane) follow the layout content both ways. CloseCommand, when set, is what the close
' button of a document runs.

Imports System.Windows.Input
Imports System.Windows.Media
Imports AvalonDock.Layout

Namespace AvalonDock.Controls

    ''' <summary>
    ''' Wraps one LayoutContent for display: when built for a source item it becomes its own
    ''' DataContext and shows the model; otherwise it shows the element's Content and follows later
    ''' changes to it. PropertyMap pairs each mirrored content property with its item property.
    ''' SyncFromModel copies content to item while _syncing is set; the constructor calls it once
    ''' per pair, and the content's callbacks call it through Host. OnPropertyChanged copies item
    ''' changes back unless _syncing is set, and equality checks on both sides stop a change
    ''' bouncing between them. LayoutAnchorableItem mirrors CanHide the same way, turns Visibility
    ''' changes into Hide or Show, and SyncHidden sets Visibility from IsHidden.
    ''' </summary>
    Public Class LayoutItem
        Inherits ContentControl

        Public Shared ReadOnly TitleProperty As DependencyProperty = Register("Title", GetType(String), Nothing)
        Public Shared ReadOnly ContentIdProperty As DependencyProperty = Register("ContentId", GetType(String), Nothing)
        Public Shared ReadOnly IconSourceProperty As DependencyProperty = Register("IconSource", GetType(ImageSource), Nothing)
        Public Shared ReadOnly IsSelectedProperty As DependencyProperty = Register("IsSelected", GetType(Boolean), False)
        Public Shared ReadOnly IsActiveProperty As DependencyProperty = Register("IsActive", GetType(Boolean), False)
        Public Shared ReadOnly CanCloseProperty As DependencyProperty = Register("CanClose", GetType(Boolean), True)
        Public Shared ReadOnly CloseCommandProperty As DependencyProperty =
            DependencyProperty.Register("CloseCommand", GetType(ICommand), GetType(LayoutItem))

        Protected Shared Function Register(name As String, type As Type, defaultValue As Object) As DependencyProperty
            Return DependencyProperty.Register(name, type, GetType(LayoutItem),
                New FrameworkPropertyMetadata(defaultValue, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
        End Function

        ' Layout content property <-> item property.
        Private Shared ReadOnly PropertyMap As New Dictionary(Of DependencyProperty, DependencyProperty) From {
            {LayoutContent.TitleProperty, TitleProperty},
            {LayoutContent.ContentIdProperty, ContentIdProperty},
            {LayoutContent.IconSourceProperty, IconSourceProperty},
            {LayoutContent.IsSelectedProperty, IsSelectedProperty},
            {LayoutContent.IsActiveProperty, IsActiveProperty},
            {LayoutContent.CanCloseProperty, CanCloseProperty}}

        Private _syncing As Boolean

        Friend Sub New(element As LayoutContent, model As Object)
            LayoutElement = element
            Me.Model = model
            Focusable = False
            If model IsNot Nothing Then
                DataContext = Me
                Content = model
            Else
                Content = element.Content
            End If
            For Each pair In PropertyMap
                SyncFromModel(pair.Key)
            Next
        End Sub

        ''' <summary>The layout content shown.</summary>
        Public ReadOnly Property LayoutElement As LayoutContent

        ''' <summary>The source item shown, Nothing for content placed in the layout directly.</summary>
        Public ReadOnly Property Model As Object

        Public Property Title As String
            Get
                Return CStr(GetValue(TitleProperty))
            End Get
            Set(value As String)
                SetValue(TitleProperty, value)
            End Set
        End Property

        Public Property ContentId As String
            Get
                Return CStr(GetValue(ContentIdProperty))
            End Get
            Set(value As String)
                SetValue(ContentIdProperty, value)
            End Set
        End Property

        Public Property IconSource As ImageSource
            Get
                Return DirectCast(GetValue(IconSourceProperty), ImageSource)
            End Get
            Set(value As ImageSource)
                SetValue(IconSourceProperty, value)
            End Set
        End Property

        Public Property IsSelected As Boolean
            Get
                Return CBool(GetValue(IsSelectedProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsSelectedProperty, value)
            End Set
        End Property

        Public Property IsActive As Boolean
            Get
                Return CBool(GetValue(IsActiveProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsActiveProperty, value)
            End Set
        End Property

        Public Property CanClose As Boolean
            Get
                Return CBool(GetValue(CanCloseProperty))
            End Get
            Set(value As Boolean)
                SetValue(CanCloseProperty, value)
            End Set
        End Property

        Public Property CloseCommand As ICommand
            Get
                Return DirectCast(GetValue(CloseCommandProperty), ICommand)
            End Get
            Set(value As ICommand)
                SetValue(CloseCommandProperty, value)
            End Set
        End Property

        ''' <summary>Copies a changed property of the layout content to the item.</summary>
        Friend Overridable Sub SyncFromModel(contentProperty As DependencyProperty)
            If contentProperty Is LayoutContent.ContentProperty Then
                If Model Is Nothing Then Content = LayoutElement.Content
                Return
            End If
            Dim itemProperty As DependencyProperty = Nothing
            If Not PropertyMap.TryGetValue(contentProperty, itemProperty) Then Return
            Dim value = LayoutElement.GetValue(contentProperty)
            If Object.Equals(GetValue(itemProperty), value) Then Return
            _syncing = True
            Try
                SetCurrentValue(itemProperty, value)
            Finally
                _syncing = False
            End Try
        End Sub

        Friend Overridable Sub SyncHidden()
        End Sub

        Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            If _syncing OrElse LayoutElement Is Nothing Then Return
            For Each pair In PropertyMap
                If pair.Value Is e.Property Then
                    If Not Object.Equals(LayoutElement.GetValue(pair.Key), e.NewValue) Then LayoutElement.SetCurrentValue(pair.Key, e.NewValue)
                    Exit For
                End If
            Next
        End Sub

    End Class

    Public Class LayoutDocumentItem
        Inherits LayoutItem

        Friend Sub New(element As LayoutContent, model As Object)
            MyBase.New(element, model)
        End Sub

    End Class

    Public Class LayoutAnchorableItem
        Inherits LayoutItem

        Public Shared ReadOnly CanHideProperty As DependencyProperty = Register("CanHide", GetType(Boolean), True)

        Friend Sub New(element As LayoutAnchorable, model As Object)
            MyBase.New(element, model)
            SyncFromModel(LayoutAnchorable.CanHideProperty)
            SyncHidden()
        End Sub

        Public Property CanHide As Boolean
            Get
                Return CBool(GetValue(CanHideProperty))
            End Get
            Set(value As Boolean)
                SetValue(CanHideProperty, value)
            End Set
        End Property

        Private ReadOnly Property Anchorable As LayoutAnchorable
            Get
                Return DirectCast(LayoutElement, LayoutAnchorable)
            End Get
        End Property

        Friend Overrides Sub SyncFromModel(contentProperty As DependencyProperty)
            If contentProperty Is LayoutAnchorable.CanHideProperty Then
                If CanHide <> Anchorable.CanHide Then SetCurrentValue(CanHideProperty, Anchorable.CanHide)
                Return
            End If
            MyBase.SyncFromModel(contentProperty)
        End Sub

        ''' <summary>A hidden tool pane makes the item Collapsed.</summary>
        Friend Overrides Sub SyncHidden()
            Dim wanted = If(Anchorable.IsHidden, Visibility.Collapsed, Visibility.Visible)
            If Visibility <> wanted Then SetCurrentValue(VisibilityProperty, wanted)
        End Sub

        ''' <summary>Setting Visibility (say through a style) hides or shows the tool pane.</summary>
        Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            If Anchorable Is Nothing Then Return
            If e.Property Is VisibilityProperty Then
                If CType(e.NewValue, Visibility) = Visibility.Visible Then
                    Anchorable.Show()
                Else
                    Anchorable.Hide()
                End If
            ElseIf e.Property Is CanHideProperty Then
                If Anchorable.CanHide <> CBool(e.NewValue) Then Anchorable.CanHide = CBool(e.NewValue)
            End If
        End Sub

    End Class

End Namespace
