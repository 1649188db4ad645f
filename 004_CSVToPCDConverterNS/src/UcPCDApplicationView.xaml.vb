Imports System.Windows.Controls

''' <summary>
''' The XAML only declares namespaces and no visual content, so nothing is drawn.
''' </summary>
Public Class UcPCDApplicationView
    Inherits UserControl


#Region "Dependency Properties"

#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
