''' <summary>
''' Empty code-behind class that the XAML-generated partial class completes at build time.
''' </summary>
Public Class UcErrorWarningMessageCSVImport
End Class
