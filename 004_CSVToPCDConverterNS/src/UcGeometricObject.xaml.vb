''' <summary>
''' Empty code-behind for a XAML view that defines no handlers or state.
''' </summary>
Public Class UcGeometricObject

End Class
