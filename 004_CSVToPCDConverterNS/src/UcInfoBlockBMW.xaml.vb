''' <summary>
''' Empty code-behind class whose declared name ties it to its XAML markup.
''' </summary>
Public Class UcInfoBlockBMW
End Class
