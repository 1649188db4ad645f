' Loads the control's layout declared in XAML when it is constructed.
Imports System.Windows.Controls

Partial Public Class UcStandardPart_Kegel
    Inherits UserControl

    Public Sub New()
        InitializeComponent()

        Dim v = Me.DataContext
    End Sub

End Class
