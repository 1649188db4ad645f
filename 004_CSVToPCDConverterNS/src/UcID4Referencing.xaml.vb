''' <summary>
''' Code-behind for a XAML view, with no members or event handlers.
''' </summary>
Public Class UcID4Referencing

End Class
