''' <summary>
''' Interaction logic for UcCADAccessView.xaml
''' </summary>
Partial Public Class UcCADAccessView

#Region "Constructors"

  ''' <summary>
  ''' Loads the XAML: the CAD access commands and the values of the feature read last.
  ''' </summary>
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub 'New

#End Region ' Constructors

End Class ' UcCADAccessView
