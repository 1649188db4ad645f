''' <summary>
''' Interaction logic for UcCADAccessView.xaml
''' </summary>
Partial Public Class UcCADAccessView

#Region "Constructors"

  ''' <summary>
  ''' The XAML defines no content, so the view stays empty until children are added.
  ''' </summary>
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub 'New

#End Region ' Constructors

End Class ' UcCADAccessView
