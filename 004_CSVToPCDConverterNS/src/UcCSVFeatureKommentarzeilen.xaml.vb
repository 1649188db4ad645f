''' <summary>
''' Declares no members, so the control's content and behavior come from its XAML markup.
''' </summary>
Public Class UcCSVFeatureKommentarzeilen
End Class
