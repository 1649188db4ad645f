Imports System.Windows.Controls

''' <summary>
''' Shows the host application of a PCDApplicationPresenter and its wrapped part programs.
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
