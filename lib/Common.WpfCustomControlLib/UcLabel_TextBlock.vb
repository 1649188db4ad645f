''' <summary>
''' A label whose content is a wrapping TextBlock showing Text, so long texts break into lines.
''' </summary>
Public Class UcLabel_TextBlock
    Inherits Label

    Public Shared ReadOnly TextProperty As DependencyProperty =
        DependencyProperty.Register(NameOf(Text), GetType(String), GetType(UcLabel_TextBlock), New PropertyMetadata(String.Empty))

    Public Sub New()
        Dim block As New TextBlock With {.TextWrapping = TextWrapping.Wrap}
        block.SetBinding(TextBlock.TextProperty, New Binding(NameOf(Text)) With {.Source = Me})
        Content = block
    End Sub

    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

End Class
