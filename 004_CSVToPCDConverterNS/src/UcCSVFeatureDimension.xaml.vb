''' <summary>
''' Empty code-behind class whose name must match the x:Class in its XAML.
''' </summary>
Public Class UcCSVFeatureDimension
End Class
