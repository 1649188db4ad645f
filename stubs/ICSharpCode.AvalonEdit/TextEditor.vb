' Stand-in for ICSharpCode.AvalonEdit (a WPF text editor control), which no registry here serves.
' TextEditor is a plain WPF editor: a monospaced, scrollable text box with an optional line-number
' gutter (ShowLineNumbers); Text is the edited text, both ways.

Imports System.Windows.Media

Namespace ICSharpCode.AvalonEdit

    Public Class TextEditor
        Inherits Control

        ''' <summary>
        ''' Text is a dependency property here, so it can be bound two-way; in AvalonEdit's
        ''' TextEditor, Text is a plain property that raises TextChanged and cannot be a binding
        ''' target.
        ''' </summary>
        Public Shared ReadOnly TextProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(Text), GetType(String), GetType(TextEditor),
                New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                              Sub(d, e) DirectCast(d, TextEditor).OnTextChanged()))

        Public Shared ReadOnly ShowLineNumbersProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(ShowLineNumbers), GetType(Boolean), GetType(TextEditor),
                New FrameworkPropertyMetadata(False, Sub(d, e) DirectCast(d, TextEditor).UpdateGutter()))

        Private ReadOnly _box As New TextBox With {.AcceptsReturn = True, .AcceptsTab = True, .BorderThickness = New Thickness(0),
                                                   .FontFamily = New FontFamily("Consolas, Courier New"),
                                                   .HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled,
                                                   .VerticalScrollBarVisibility = ScrollBarVisibility.Disabled}
        Private ReadOnly _gutter As New TextBlock With {.FontFamily = New FontFamily("Consolas, Courier New"), .Foreground = Brushes.Gray,
                                                        .TextAlignment = TextAlignment.Right, .Padding = New Thickness(4, 1, 6, 0)}
        Private ReadOnly _host As ScrollViewer

        Public Sub New()
            Dim panel As New DockPanel
            DockPanel.SetDock(_gutter, Dock.Left)
            panel.Children.Add(_gutter)
            panel.Children.Add(_box)
            _host = New ScrollViewer With {.Content = panel, .HorizontalScrollBarVisibility = ScrollBarVisibility.Auto,
                                           .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}
            AddVisualChild(_host)
            AddLogicalChild(_host)
            AddHandler _box.TextChanged, Sub()
                                             If Not String.Equals(Text, _box.Text) Then Text = _box.Text
                                             UpdateGutter()
                                         End Sub
            UpdateGutter()
        End Sub

        Public Property Text As String
            Get
                Return CStr(GetValue(TextProperty))
            End Get
            Set(value As String)
                SetValue(TextProperty, value)
            End Set
        End Property

        Public Property ShowLineNumbers As Boolean
            Get
                Return CBool(GetValue(ShowLineNumbersProperty))
            End Get
            Set(value As Boolean)
                SetValue(ShowLineNumbersProperty, value)
            End Set
        End Property

        Private Sub OnTextChanged()
            If Not String.Equals(_box.Text, Text) Then _box.Text = If(Text, String.Empty)
        End Sub

        Private Sub UpdateGutter()
            _gutter.Visibility = If(ShowLineNumbers, Visibility.Visible, Visibility.Collapsed)
            If Not ShowLineNumbers Then Return
            ' Only line feeds start a new gutter number here, so text broken by lone carriage
            ' returns shows a single number; AvalonEdit also ends a line at a lone CR.
            Dim lines = _box.Text.Count(Function(c) c = vbLf(0)) + 1
            _gutter.Text = String.Join(vbLf, Enumerable.Range(1, lines))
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
            _host.Measure(constraint)
            Return _host.DesiredSize
        End Function

        Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size
            _host.Arrange(New Rect(arrangeBounds))
            Return arrangeBounds
        End Function

    End Class

End Namespace
