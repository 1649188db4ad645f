Imports System.Windows.Controls

Namespace CustomControls

    ''' <summary>
    ''' List of recently used inspection files (UcInspectionFileToCompare binds its ItemsSource).
    ''' Each entry is shown by its text; the selected entry is available through SelectedItem.
    ''' </summary>
    Public Class UcFlieListRecent
        Inherits ListBox

        Public Sub New()
            MyBase.New()
            SelectionMode = SelectionMode.Single
        End Sub

    End Class

End Namespace
