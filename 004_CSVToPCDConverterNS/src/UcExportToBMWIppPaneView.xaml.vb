' Code-behind whose constructor only loads the control's XAML through InitializeComponent.
Imports System.Windows.Controls

Partial Public Class UcExportToBMWIppPaneView
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
