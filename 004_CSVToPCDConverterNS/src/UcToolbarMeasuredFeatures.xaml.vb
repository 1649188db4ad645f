Imports System.Windows.Controls

''' <summary>
''' Interaktionslogik für UcToolbarMeasuredFeatures.xaml
''' </summary>
Partial Public Class UcToolbarMeasuredFeatures
    Inherits UserControl

End Class
