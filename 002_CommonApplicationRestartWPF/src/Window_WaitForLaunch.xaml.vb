Imports Common.ApplicationRestartWPF.Presenter

Partial Public Class Window_WaitForLaunch
    ''' <summary>
    ''' The presenter becomes the DataContext so the XAML bindings read its properties.
    ''' </summary>
    Sub New(_ApplicationStarterPresenter As ClsApplicationStarterPresenter)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = _ApplicationStarterPresenter

    End Sub

End Class
