Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcToolbarFunktionsmasseMTA.xaml
''' </summary>
Partial Public Class UcToolbarFunktionsmasseMTA
    Inherits UserControl

End Class
