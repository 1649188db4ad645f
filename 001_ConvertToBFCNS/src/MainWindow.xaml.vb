''' <summary>
''' Empty code-behind class that declares no members or event handlers of its own.
''' </summary>
Class MainWindow

End Class
