''' <summary>
''' Interaktionslogik für UcSectionCutPlanesESF.xaml 
''' </summary>
Public Class UcSectionCutPlanesESF

End Class
