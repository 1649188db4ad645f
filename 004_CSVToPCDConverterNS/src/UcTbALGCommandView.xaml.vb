Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcTbALGCommandView.xaml
''' </summary>
Partial Public Class UcTbALGCommandView
    Inherits UserControl

End Class
