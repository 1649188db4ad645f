''' <summary>
''' The pane of the measured features of an imported CSV file; the class comes from its XAML part.
''' </summary>
Public Class UcMeasuredFeatures

End Class
