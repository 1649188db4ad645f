''' <summary>
''' Empty code-behind class with no members or event handlers of its own.
''' </summary>
Public Class UcExportESF

End Class
