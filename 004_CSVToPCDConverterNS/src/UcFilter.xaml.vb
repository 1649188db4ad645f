Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcFilter.xaml
''' </summary>
Partial Public Class UcFilter
    Inherits UserControl

End Class
