''' <summary>
''' Declares the window class, with no code-behind members of its own.
''' </summary>
Public Class Window_ProgressEinlesenPP
End Class
