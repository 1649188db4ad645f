Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcToolbarFumDatei.xaml
''' </summary>
Partial Public Class UcToolbarFumDatei
    Inherits UserControl

End Class
