''' <summary>
''' Declares no members; whatever the control does comes from its XAML markup.
''' </summary>
Public Class ucAutoMovePlane

End Class
