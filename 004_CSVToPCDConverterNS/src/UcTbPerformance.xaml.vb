Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcTbPerformance.xaml
''' </summary>
Partial Public Class UcTbPerformance
    Inherits UserControl

End Class
