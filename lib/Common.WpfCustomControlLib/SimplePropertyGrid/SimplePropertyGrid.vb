Imports System.Windows.Media

Namespace SimplePropertyGrid

    ''' <summary>
    ''' Lists the browsable properties of SelectedObject (or, while that is Nothing, of the
    ''' DataContext): one row per property with its display name, its description as tool tip and an
    ''' editor for its type (check box, drop-down for enums and ItemsSource, text box for what converts
    ''' from text, read-only text otherwise). Rows follow PropertyOrder and the declared order;
    ''' IsCategorized groups them under their categories. VisibleWhen rows appear and disappear as
    ''' the object reports property changes.
    ''' </summary>
    Public Class SimplePropertyGrid
        Inherits UserControl

        ''' <summary>
        ''' All three dependency properties share OnLayoutPropertyChanged, so changing any of them
        ''' throws away the rows and builds them again.
        ''' </summary>
        Public Shared ReadOnly SelectedObjectProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(SelectedObject), GetType(Object), GetType(SimplePropertyGrid),
                                        New PropertyMetadata(Nothing, AddressOf OnLayoutPropertyChanged))

        Public Shared ReadOnly IsCategorizedProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(IsCategorized), GetType(Boolean), GetType(SimplePropertyGrid),
                                        New PropertyMetadata(True, AddressOf OnLayoutPropertyChanged))

        Public Shared ReadOnly AutoGeneratePropertiesProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(AutoGenerateProperties), GetType(Boolean), GetType(SimplePropertyGrid),
                                        New PropertyMetadata(True, AddressOf OnLayoutPropertyChanged))

        ''' <summary>
        ''' The rows that carry a VisibleWhen condition, re-evaluated on every property change.
        ''' </summary>
        Private ReadOnly _conditionalRows As New List(Of Tuple(Of VisibleWhenAttribute, UIElement, UIElement))
        ''' <summary>
        ''' _observed is the object whose PropertyChanged is subscribed. It is unsubscribed at the
        ''' start of every Rebuild, so a previous object never updates the rows of the next one.
        ''' _shown is the object the editors bind to and the VisibleWhen conditions read.
        ''' </summary>
        Private _observed As INotifyPropertyChanged
        Private _shown As Object

        Public Sub New()
            ' The DataContext matters only while SelectedObject is Nothing. Otherwise a new
            ' DataContext leaves the rows as they are.
            AddHandler DataContextChanged, Sub() If SelectedObject Is Nothing Then Rebuild()
        End Sub

        Public Property SelectedObject As Object
            Get
                Return GetValue(SelectedObjectProperty)
            End Get
            Set(value As Object)
                SetValue(SelectedObjectProperty, value)
            End Set
        End Property

        Public Property IsCategorized As Boolean
            Get
                Return CBool(GetValue(IsCategorizedProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsCategorizedProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' False shows no rows.
        ''' </summary>
        Public Property AutoGenerateProperties As Boolean
            Get
                Return CBool(GetValue(AutoGeneratePropertiesProperty))
            End Get
            Set(value As Boolean)
                SetValue(AutoGeneratePropertiesProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Builds the rows again, so names, categories and descriptions are read in the current
        ''' culture.
        ''' </summary>
        Public Sub RefreshLocalization()
            Rebuild()
        End Sub

        Private Shared Sub OnLayoutPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            DirectCast(d, SimplePropertyGrid).Rebuild()
        End Sub

        ''' <summary>
        ''' The order of steps matters. First the old subscription and conditional rows are dropped,
        ''' because NewRowGrid refills _conditionalRows. Then the rows are built, and only after
        ''' that is the object subscribed and every condition evaluated, so the rows start with the
        ''' right visibility.
        ''' </summary>
        Private Sub Rebuild()
            If _observed IsNot Nothing Then RemoveHandler _observed.PropertyChanged, AddressOf OnObjectPropertyChanged
            _observed = Nothing
            _conditionalRows.Clear()

            _shown = If(SelectedObject, DataContext)
            If _shown Is Nothing OrElse Not AutoGenerateProperties Then
                Content = Nothing
                Return
            End If

            ' The unsorted list keeps the descriptor collection's order. The ordering below uses
            ' that order as its tie-breaker.
            Dim all = TypeDescriptor.GetProperties(_shown).Cast(Of PropertyDescriptor)().
                Where(Function(pd) pd.IsBrowsable).ToList()
            ' Example: A has no order, B has Order 2 and C has Order 1, giving C, B, A. Properties
            ' without an order all get Integer.MaxValue, so they keep their listed order behind
            ' the ordered ones.
            Dim ordered = all.OrderBy(Function(pd) OrderOf(pd)).ThenBy(Function(pd) all.IndexOf(pd)).ToList()

            Dim panel As New StackPanel()
            If IsCategorized Then
                ' Categories are taken from the unsorted list, not from the PropertyOrder
                ' sequence. Inside each expander the rows follow the ordered list.
                Dim categories = all.Select(Function(pd) pd.Category).Distinct().ToList()
                For Each category In categories
                    Dim cat = category
                    Dim rowGrid = NewRowGrid(ordered.Where(Function(pd) pd.Category = cat))
                    panel.Children.Add(New Expander With {.Header = cat, .IsExpanded = True, .Content = rowGrid, .Margin = New Thickness(0, 0, 0, 2)})
                Next
            Else
                panel.Children.Add(NewRowGrid(ordered))
            End If
            Content = New ScrollViewer With {.Content = panel, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}

            ' An object without INotifyPropertyChanged has its VisibleWhen rows evaluated only
            ' once, by the call below.
            _observed = TryCast(_shown, INotifyPropertyChanged)
            If _observed IsNot Nothing Then AddHandler _observed.PropertyChanged, AddressOf OnObjectPropertyChanged
            UpdateConditionalRows()
        End Sub

        Private Shared Function OrderOf(pd As PropertyDescriptor) As Integer
            Dim attr = TryCast(pd.Attributes(GetType(PropertyOrderAttribute)), PropertyOrderAttribute)
            Return If(attr Is Nothing, Integer.MaxValue, attr.Order)
        End Function

        ''' <summary>
        ''' Builds two equal star columns, label left and editor right, with one Auto-height row per
        ''' property. As a side effect it registers VisibleWhen rows in _conditionalRows, so it
        ''' belongs inside Rebuild, after the list has been cleared.
        ''' </summary>
        Private Function NewRowGrid(properties As IEnumerable(Of PropertyDescriptor)) As Grid
            Dim rows As New Grid()
            rows.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
            rows.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
            For Each pd In properties
                Dim row = rows.RowDefinitions.Count
                rows.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})

                Dim label As New TextBlock With {.Text = pd.DisplayName, .Margin = New Thickness(4, 2, 4, 2),
                                                 .VerticalAlignment = VerticalAlignment.Center, .TextTrimming = TextTrimming.CharacterEllipsis}
                If Not String.IsNullOrEmpty(pd.Description) Then label.ToolTip = pd.Description
                Dim editor = CreateEditor(pd, _shown)
                editor.Margin = New Thickness(2)
                Grid.SetRow(label, row)
                Grid.SetRow(editor, row)
                Grid.SetColumn(editor, 1)
                rows.Children.Add(label)
                rows.Children.Add(editor)

                Dim condition = TryCast(pd.Attributes(GetType(VisibleWhenAttribute)), VisibleWhenAttribute)
                ' Label and editor are stored together so that a condition hides or shows the
                ' whole row.
                If condition IsNot Nothing Then _conditionalRows.Add(Tuple.Create(Of VisibleWhenAttribute, UIElement, UIElement)(condition, label, editor))
            Next
            Return rows
        End Function

        ''' <summary>
        ''' Editors are chosen in this order: an ItemsSource attribute, then an enum, then Boolean,
        ''' then a type whose converter reads text, and anything else gets read-only text.
        ''' </summary>
        Private Shared Function CreateEditor(pd As PropertyDescriptor, component As Object) As FrameworkElement
            ' With ValidatesOnExceptions, an exception thrown while writing the edited value back
            ' becomes a validation error on the editor instead of escaping the binding.
            Dim bind As New Binding(pd.Name) With {
                .Source = component,
                .Mode = If(pd.IsReadOnly, BindingMode.OneWay, BindingMode.TwoWay),
                .ValidatesOnExceptions = True
            }
            ' Nullable types are unwrapped, so an Integer? gets a text box like an Integer, and a
            ' Boolean? gets a check box.
            Dim propType As Type = If(Nullable.GetUnderlyingType(pd.PropertyType), pd.PropertyType)

            Dim items As IEnumerable(Of ItemDescriptor) = Nothing
            Dim itemsSource = TryCast(pd.Attributes(GetType(ItemsSourceAttribute)), ItemsSourceAttribute)
            If itemsSource IsNot Nothing Then
                ' The source type is created with its parameterless constructor. If it does not
                ' implement IItemsSource, items stays Nothing and the property falls through to
                ' the other editors.
                Dim source = TryCast(Activator.CreateInstance(itemsSource.Type), IItemsSource)
                If source IsNot Nothing Then items = source.GetValues()
            ElseIf propType.IsEnum Then
                ' Enum entries are labelled by the property's converter, while the enum value
                ' itself is what gets written back.
                items = [Enum].GetValues(propType).Cast(Of Object)().
                    Select(Function(v) New ItemDescriptor(v, pd.Converter.ConvertToString(v)))
            End If

            If items IsNot Nothing Then
                ' Through SelectedValuePath, the bound property receives the ItemDescriptor's
                ' Value, while the list shows DisplayName.
                Dim combo As New ComboBox With {
                    .ItemsSource = items.ToList(),
                    .DisplayMemberPath = NameOf(ItemDescriptor.DisplayName),
                    .SelectedValuePath = NameOf(ItemDescriptor.Value),
                    .IsEnabled = Not pd.IsReadOnly
                }
                combo.SetBinding(ComboBox.SelectedValueProperty, bind)
                Return combo
            End If

            If propType Is GetType(Boolean) Then
                Dim check As New CheckBox With {.IsEnabled = Not pd.IsReadOnly, .VerticalAlignment = VerticalAlignment.Center}
                check.SetBinding(CheckBox.IsCheckedProperty, bind)
                Return check
            End If

            ' A TextBox.Text binding writes back when the box loses focus, so typed text reaches
            ' the object only then.
            If pd.Converter IsNot Nothing AndAlso pd.Converter.CanConvertFrom(GetType(String)) Then
                Dim text As New TextBox With {.IsReadOnly = pd.IsReadOnly}
                If pd.IsReadOnly Then text.Foreground = Brushes.Gray
                text.SetBinding(TextBox.TextProperty, bind)
                Return text
            End If

            ' The fallback display is forced to OneWay, so it never writes back, even for a
            ' writable property.
            bind.Mode = BindingMode.OneWay
            Dim shown As New TextBlock With {.VerticalAlignment = VerticalAlignment.Center, .TextTrimming = TextTrimming.CharacterEllipsis}
            shown.SetBinding(TextBlock.TextProperty, bind)
            Return shown
        End Function

        Private Sub OnObjectPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' PropertyChanged may be raised on another thread. The rows are UI elements, so the
            ' update is queued to the control's dispatcher instead of running there.
            If Dispatcher.CheckAccess() Then
                UpdateConditionalRows()
            Else
                Dispatcher.BeginInvoke(New Action(AddressOf UpdateConditionalRows))
            End If
        End Sub

        ''' <summary>
        ''' Every property change re-evaluates every condition, whichever property changed. The
        ''' label and editor of a row always get the same visibility.
        ''' </summary>
        Private Sub UpdateConditionalRows()
            For Each row In _conditionalRows
                Dim state = If(row.Item1.IsVisibleFor(_shown), Visibility.Visible, Visibility.Collapsed)
                row.Item2.Visibility = state
                row.Item3.Visibility = state
            Next
        End Sub

    End Class

End Namespace
