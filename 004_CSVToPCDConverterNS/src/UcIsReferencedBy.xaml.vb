''' <summary>
''' Interaktionslogik für UcIsReferencedBy.xaml
''' </summary>
Public Class UcIsReferencedBy

End Class
