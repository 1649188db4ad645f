' Code-behind for a XAML view that adds no logic of its own.
Imports System.Windows.Controls

Public Class ucCalculation_NominalElement

End Class
