''' <summary>
''' The lines of a ClsAutoMoveLinesPresenter with its commands; all layout is in the XAML.
''' </summary>
Class ucAutoMoveLinesList

End Class
