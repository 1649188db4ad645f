''' <summary>
''' The group box of the program's views; looks like a GroupBox unless a style (G70, G80, ...)
''' dresses it.
''' </summary>
Public Class UcGroupboxModern
    Inherits GroupBox
End Class
