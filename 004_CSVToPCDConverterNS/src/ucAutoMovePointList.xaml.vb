''' <summary>
''' Adds no code of its own; the control's behavior lives in its XAML.
''' </summary>
Public Class ucAutoMovePointList


End Class
