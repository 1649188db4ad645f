''' <summary>
''' Interaction logic for Window_FeaturesCouldNotBeWritten.xaml
''' </summary>
Partial Public Class Window_FeaturesCouldNotBeWritten
    ''' <summary>
    ''' Only builds the XAML; this window has no content or handlers.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
