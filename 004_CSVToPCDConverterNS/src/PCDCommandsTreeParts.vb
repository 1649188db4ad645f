Imports Microsoft.Xaml.Behaviors

''' <summary>
''' Attached value that the data-grid cells of Window_PCDCommands carry (the CSV features view model).
''' </summary>
Public Class Behavior
    Public Shared ReadOnly AttachProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Attach", GetType(Object), GetType(Behavior), New PropertyMetadata(Nothing))

    Public Shared Function GetAttach(d As DependencyObject) As Object
        Return d.GetValue(AttachProperty)
    End Function

    Public Shared Sub SetAttach(d As DependencyObject, value As Object)
        d.SetValue(AttachProperty, value)
    End Sub
End Class

''' <summary>The tree of Window_PCDCommands, whose items are TreeViewItemPCDCommand as its item style expects.</summary>
Public Class TreeViewPCDCommands
    Inherits TreeView

    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New TreeViewItemPCDCommand()
    End Function

    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
        Return TypeOf item Is TreeViewItemPCDCommand
    End Function
End Class

''' <summary>The tree item of a part-program command in Window_PCDCommands; its children are of the same kind.</summary>
Public Class TreeViewItemPCDCommand
    Inherits TreeViewItem

    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New TreeViewItemPCDCommand()
    End Function

    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
        Return TypeOf item Is TreeViewItemPCDCommand
    End Function
End Class

''' <summary>
''' Binds the selected item of a TreeView, whose own SelectedItem can't be bound: a selection in the tree is
''' written to SelectedItem.
''' </summary>
Public Class BindableSelectedItemBehavior
    Inherits Behavior(Of TreeView)

    Public Shared ReadOnly SelectedItemProperty As DependencyProperty =
        DependencyProperty.Register("SelectedItem", GetType(Object), GetType(BindableSelectedItemBehavior),
                                    New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Property SelectedItem As Object
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnAttached()
        MyBase.OnAttached()
        AddHandler AssociatedObject.SelectedItemChanged, AddressOf OnTreeViewSelectedItemChanged
    End Sub

    Protected Overrides Sub OnDetaching()
        RemoveHandler AssociatedObject.SelectedItemChanged, AddressOf OnTreeViewSelectedItemChanged
        MyBase.OnDetaching()
    End Sub

    Private Sub OnTreeViewSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
        SelectedItem = e.NewValue
    End Sub
End Class

Namespace ViewModel
    ''' <summary>A step below a command in the tree of Window_PCDCommands; the tree shows its Item's key.</summary>
    Public Class TreeViewItemPCDCommand_Steps
        Public Property Item As Object
    End Class
End Namespace
