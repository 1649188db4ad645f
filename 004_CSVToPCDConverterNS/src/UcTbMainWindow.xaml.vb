Imports System.Windows.Controls

Partial Public Class UcTbMainWindow
    Inherits UserControl

End Class
