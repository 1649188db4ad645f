Imports System.Windows.Controls

Namespace CustomControls

    ''' <summary>
    ''' List of the features of one inspection file in a comparison (UcInspectionFileToCompare binds
    ''' its ItemsSource and its item template); the selected entry is available through SelectedItem.
    ''' </summary>
    Public Class UcFlieListRecent
        Inherits ListBox

        Public Sub New()
            MyBase.New()
            SelectionMode = SelectionMode.Single
        End Sub

    End Class

End Namespace
