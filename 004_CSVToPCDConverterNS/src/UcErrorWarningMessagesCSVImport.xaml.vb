''' <summary>
''' Holds no code, so this control is defined only by its XAML markup.
''' </summary>
Public Class UcErrorWarningMessagesCSVImport
End Class
