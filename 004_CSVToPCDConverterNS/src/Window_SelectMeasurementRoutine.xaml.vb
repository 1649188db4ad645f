' Loads the window's layout declared in XAML; it holds no other logic.
Imports System.Windows

Partial Public Class Window_SelectMeasurementRoutine
    Inherits Window

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
