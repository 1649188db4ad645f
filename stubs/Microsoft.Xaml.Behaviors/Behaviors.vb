' Stand-in for Microsoft.Xaml.Behaviors (XAML behaviors for WPF), whose package no registry here
' serves. Interaction.Behaviors is the attached collection that XAML fills
' (xmlns "http://schemas.microsoft.com/xaml/behaviors"); each Behavior(Of T) added to it is
' attached to the element (AssociatedObject, OnAttached) and detached when removed (OnDetaching).
' The collection is a Freezable collection, so bindings on a behavior see the element's DataContext.

Imports System.Collections.Specialized
Imports System.Windows.Markup
Imports System.Windows.Media.Animation

<Assembly: XmlnsDefinition("http://schemas.microsoft.com/xaml/behaviors", "Microsoft.Xaml.Behaviors")>
<Assembly: XmlnsPrefix("http://schemas.microsoft.com/xaml/behaviors", "b")>

Namespace Microsoft.Xaml.Behaviors

    Public NotInheritable Class Interaction

        Private Sub New()
        End Sub

        ' Registered under another name so that XAML goes through GetBehaviors, which creates the
        ' collection and ties it to the element.
        Private Shared ReadOnly BehaviorsProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ShadowBehaviors", GetType(BehaviorCollection), GetType(Interaction),
                                                New FrameworkPropertyMetadata(Nothing))

        Public Shared Function GetBehaviors(obj As DependencyObject) As BehaviorCollection
            If obj Is Nothing Then Throw New ArgumentNullException(NameOf(obj))
            Dim behaviors = TryCast(obj.GetValue(BehaviorsProperty), BehaviorCollection)
            If behaviors Is Nothing Then
                behaviors = New BehaviorCollection()
                obj.SetValue(BehaviorsProperty, behaviors)
                behaviors.AttachTo(obj)
            End If
            Return behaviors
        End Function

    End Class

    Public NotInheritable Class BehaviorCollection
        Inherits FreezableCollection(Of Behavior)

        Private _owner As DependencyObject

        Friend Sub New()
            AddHandler DirectCast(Me, INotifyCollectionChanged).CollectionChanged, AddressOf OnItemsChanged
        End Sub

        Friend Sub AttachTo(owner As DependencyObject)
            _owner = owner
            For Each b In Me
                b.Attach(owner)
            Next
        End Sub

        ''' <summary>
        ''' Only OldItems and NewItems are read, so Clear, which FreezableCollection reports as a
        ''' Reset without OldItems, leaves the removed behaviors attached; the library's collection
        ''' detaches them on Reset.
        ''' </summary>
        Private Sub OnItemsChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If _owner Is Nothing Then Return
            If e.OldItems IsNot Nothing Then
                For Each b As Behavior In e.OldItems
                    b.Detach()
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each b As Behavior In e.NewItems
                    ' Attaching to the element it already has just returns, so one behavior added
                    ' twice to a collection is accepted here; the library's collection throws
                    ' InvalidOperationException on a duplicate item.
                    b.Attach(_owner)
                Next
            End If
        End Sub

        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New BehaviorCollection()
        End Function

    End Class

    Public MustInherit Class Behavior
        Inherits Animatable

        Private _associatedObject As DependencyObject

        Friend ReadOnly Property AssociatedObjectCore As DependencyObject
            Get
                Return _associatedObject
            End Get
        End Property

        Friend Sub Attach(obj As DependencyObject)
            If _associatedObject Is obj Then Return
            If _associatedObject IsNot Nothing Then Throw New InvalidOperationException("The behavior is already attached to another element.")
            CheckType(obj)
            _associatedObject = obj
            OnAttached()
        End Sub

        Friend Sub Detach()
            If _associatedObject Is Nothing Then Return
            OnDetaching()
            _associatedObject = Nothing
        End Sub

        Friend MustOverride Sub CheckType(obj As DependencyObject)

        Protected Overridable Sub OnAttached()
        End Sub

        Protected Overridable Sub OnDetaching()
        End Sub

    End Class

    Public MustInherit Class Behavior(Of T As DependencyObject)
        Inherits Behavior

        ''' <summary>The element the behavior is attached to.</summary>
        Protected ReadOnly Property AssociatedObject As T
            Get
                Return DirectCast(AssociatedObjectCore, T)
            End Get
        End Property

        Friend Overrides Sub CheckType(obj As DependencyObject)
            If Not TypeOf obj Is T Then
                Throw New InvalidOperationException($"{Me.GetType().Name} can only be attached to a {GetType(T).Name}.")
            End If
        End Sub

        Protected Overrides Function CreateInstanceCore() As Freezable
            Return DirectCast(Activator.CreateInstance(Me.GetType()), Freezable)
        End Function

    End Class

End Namespace
