''' <summary>
''' The ALG commands of ClsALGCommandsPresenter and the features of the selected one, with its toolbar; all layout is in the XAML.
''' </summary>
Class UcALGCommands

End Class
