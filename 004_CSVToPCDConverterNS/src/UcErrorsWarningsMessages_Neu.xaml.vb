''' <summary>
''' Code-behind class without members, so any change to this control belongs in its XAML.
''' </summary>
Public Class UcErrorsWarningsMessages_Neu
End Class
