Imports System.Windows.Controls

''' <summary>
''' The tree takes its items from WrappedCommands, found on this control by the name HostControl.
''' </summary>
Public Class UcWrappedCommands
    Inherits UserControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
