''' <summary>
''' One ClsAutoMoveLinePresenter: its commands, its start and end point and its CICO step points; all layout is in the XAML.
''' </summary>
Class ucAutoMoveLine

End Class
