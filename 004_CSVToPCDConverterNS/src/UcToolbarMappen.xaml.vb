Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcToolbarMappen.xaml
''' </summary>
Partial Public Class UcToolbarMappen
    Inherits UserControl

End Class
