''' <summary>
''' Interaction logic for Window_FeaturesCouldNotBeWritten.xaml
''' </summary>
Partial Public Class Window_FeaturesCouldNotBeWritten
    ''' <summary>
    ''' Only builds the XAML, whose content is the UcFeaturesThatCouldNotBeWritten view; no handlers.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
