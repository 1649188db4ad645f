''' <summary>
''' Interaktionslogik für UcSectionCutPlanes.xaml
''' </summary>
Public Class UcSectionCutPlanes

End Class
