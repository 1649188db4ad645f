''' <summary>
''' Interaktionslogik für UcToolbarSectionCutPlanes.xaml
''' </summary>
Public Class UcToolbarSectionCutPlanes

End Class
