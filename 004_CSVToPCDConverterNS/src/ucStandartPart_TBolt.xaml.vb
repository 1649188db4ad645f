' Loads the control's layout declared in XAML; it holds no other logic.
Imports System.Windows.Controls

Partial Public Class UcStandartPart_TBolt
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
