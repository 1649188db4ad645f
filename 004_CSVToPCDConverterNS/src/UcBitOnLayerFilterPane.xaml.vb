' WPF user-control code-behind that adds no members or logic of its own.
Imports System.Windows.Controls

Public Class UcBitOnLayerPane
End Class
