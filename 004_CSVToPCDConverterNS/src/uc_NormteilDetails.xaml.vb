' Loads the control's layout declared in XAML; it holds no other logic.
Imports System.Windows.Controls

Partial Public Class uc_NormteilDetails
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
