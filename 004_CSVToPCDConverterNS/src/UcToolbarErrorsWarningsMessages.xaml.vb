Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcToolbarErrorsWarningsMessages.xaml
''' </summary>
Partial Public Class UcToolbarErrorsWarningsMessages
    Inherits UserControl

End Class
