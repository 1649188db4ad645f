''' <summary>
''' Adds no members, so everything this control shows is declared in its XAML.
''' </summary>
Public Class UcCSVFeatures


End Class
