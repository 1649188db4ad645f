Imports System.Windows.Controls

''' <summary>
''' Shows a fixed four-item ComboBox; this code-behind handles no selection.
''' </summary>
Public Class UcMessprogrammEinlesenDebug
    Inherits UserControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
