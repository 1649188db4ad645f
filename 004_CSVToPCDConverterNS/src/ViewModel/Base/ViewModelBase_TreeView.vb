Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Imaging

Namespace ViewModel

    ''' <summary>
    ''' Base of the items of the feature tree views. With lazyLoadChildren a placeholder child stands in
    ''' until the item is first expanded; then LoadChildren fills the children.
    ''' </summary>
    Public Class ViewModelBase_TreeView
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' One placeholder instance is shared by all items. HasDummyChild tests by reference, so
        ''' only this exact object counts as the placeholder, never some other empty item.
        ''' </summary>
        Private Shared ReadOnly DummyChild As New ViewModelBase_TreeView()

        ''' <summary>
        ''' This field is protected so that subclasses can add their children straight into it, as
        ''' the strategy item does with its parameter pairs.
        ''' </summary>
        Protected ReadOnly _children As New ObservableCollection(Of ViewModelBase_TreeView)
        Private ReadOnly _parent As ViewModelBase_TreeView
        Private _isExpanded As Boolean
        Private _isSelected As Boolean
        Private _image As BitmapSource

        ''' <summary>
        ''' This constructor leaves the item with no parent and no placeholder child; DummyChild
        ''' itself is created this way.
        ''' </summary>
        Public Sub New()
        End Sub

        Protected Sub New(parent As ViewModelBase_TreeView, lazyLoadChildren As Boolean)
            _parent = parent
            ' The placeholder gives the tree an expander arrow before any real child exists. The
            ' children are loaded only when the item is first expanded.
            If lazyLoadChildren Then _children.Add(DummyChild)
        End Sub

        Public ReadOnly Property Children As ObservableCollection(Of ViewModelBase_TreeView)
            Get
                Return _children
            End Get
        End Property

        Public ReadOnly Property HasDummyChild As Boolean
            Get
                ' This is True only when the placeholder is the sole child. If a subclass adds a
                ' real child next to it, the check fails and LoadChildren never runs.
                Return _children.Count = 1 AndAlso _children(0) Is DummyChild
            End Get
        End Property

        Public ReadOnly Property Parent As ViewModelBase_TreeView
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>Expanding an item expands its parent too and loads the children once.</summary>
        Public Overridable Property IsExpanded As Boolean
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)
                ' Only the notification is guarded by the change test. Parent expansion and the
                ' placeholder check run on every assignment, whatever value is set.
                If value <> _isExpanded Then
                    _isExpanded = value
                    OnPropertyChanged(NameOf(IsExpanded))
                End If
                ' Each parent's setter expands its own parent in turn, so expanding a deep item
                ' expands every ancestor up to the root.
                If _isExpanded AndAlso _parent IsNot Nothing Then _parent.IsExpanded = True
                ' This check ignores the value just set. Even assigning False to an item that has
                ' not been loaded yet removes the placeholder and loads its children.
                If HasDummyChild Then
                    ' The placeholder is removed before LoadChildren runs, so the loaded children
                    ' never sit beside it. Afterwards HasDummyChild stays False, which makes the
                    ' load happen only once.
                    _children.Remove(DummyChild)
                    LoadChildren()
                End If
            End Set
        End Property

        Public Overridable Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                If value <> _isSelected Then
                    _isSelected = value
                    OnPropertyChanged(NameOf(IsSelected))
                End If
            End Set
        End Property

        Public Property Image As BitmapSource
            Get
                Return _image
            End Get
            Set(value As BitmapSource)
                ' Unlike IsExpanded and IsSelected, the image notifies on every assignment, even
                ' when the same bitmap is set again.
                _image = value
                OnPropertyChanged(NameOf(Image))
            End Set
        End Property

        ''' <summary>Fills Children when a lazily loaded item is first expanded.</summary>
        Protected Overridable Sub LoadChildren()
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Both overloads end here, so a subclass can override this one method to see every
        ''' property notification the item raises.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        ''' <summary>
        ''' When called without an argument from inside a property, CallerMemberName fills in that
        ''' property's name.
        ''' </summary>
        Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
