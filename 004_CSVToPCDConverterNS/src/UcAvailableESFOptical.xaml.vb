Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcAvailableESFOptical.xaml
''' </summary>
Partial Public Class UcAvailableESFOptical
    Inherits UserControl

End Class
