''' <summary>
''' Code-behind for a XAML view that declares no handlers or fields.
''' </summary>
Public Class UcIPEGroups

End Class
