''' <summary>
''' This panel only draws a fixed diagonal line and needs no code.
''' </summary>
Public Class ucAutoMoveVektorPunkt

End Class
