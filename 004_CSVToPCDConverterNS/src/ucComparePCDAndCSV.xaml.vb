Imports System.Windows
Imports System.Windows.Controls
''' <summary>
''' Interaction logic for ucComparePCDAndCSV.xaml
''' </summary>
Partial Public Class UcCompareDebugPaneView
    Inherits UserControl

End Class
