Imports System.Windows.Controls

''' <summary>
''' Hosts one feature view in ContentControl_Feature; the code-behind only loads the XAML.
''' </summary>
Public Class UcMessprogramm
    Inherits UserControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
