''' <summary>
''' Empty code-behind class, linked to the matching XAML markup by its type name.
''' </summary>
Public Class UcCSVFeatureXYZIJK
End Class
