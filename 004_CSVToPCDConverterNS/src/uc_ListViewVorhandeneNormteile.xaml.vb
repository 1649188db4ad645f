Imports System.Windows.Controls

Partial Public Class uc_ListViewVorhandeneNormteile
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent loads the markup; put further setup after it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
