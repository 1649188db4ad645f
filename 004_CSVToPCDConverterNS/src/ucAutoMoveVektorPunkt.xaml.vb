''' <summary>
''' One ClsAutoMoveVectorPointPresenter: its coordinates and its write and delete commands; needs no code.
''' </summary>
Public Class ucAutoMoveVektorPunkt

End Class
