''' <summary>
''' Empty code-behind class for a XAML view that adds no behaviour.
''' </summary>
Public Class UcIPEDistance

End Class
