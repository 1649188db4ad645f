''' <summary>
''' Interaction logic for Window_AvalonEdit_CSV.xaml
''' </summary>
Partial Public Class Window_AvalonEdit_CSV
    ''' <summary>
    ''' Only builds the XAML tree; nothing here fills the editor.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
