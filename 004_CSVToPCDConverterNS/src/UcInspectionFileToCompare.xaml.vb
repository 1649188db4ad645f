''' <summary>
''' Header, context menu and file list all bind to the DataContext.
''' </summary>
Public Class UcInspectionFileToCompare

End Class
