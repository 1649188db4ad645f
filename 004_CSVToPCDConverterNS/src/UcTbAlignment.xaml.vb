Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcTbAlignment.xaml
''' </summary>
Partial Public Class UcTbAlignment
    Inherits UserControl

End Class
