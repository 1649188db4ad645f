Imports System.Windows.Controls

Partial Public Class UcToolbarESFMatchCAD
    Inherits UserControl

End Class
