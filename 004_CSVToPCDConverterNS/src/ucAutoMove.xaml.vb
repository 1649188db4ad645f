''' <summary>
''' The auto-move pane of ClsAutoMovePresenter: its commands and its lines; all layout is in the XAML.
''' </summary>
Class ucAutoMove

End Class
