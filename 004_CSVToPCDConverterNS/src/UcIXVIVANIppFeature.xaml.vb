Imports System.Windows.Controls

''' <summary>
''' Interaction logic for UcIXVIVANIppFeature.xaml
''' </summary>
Partial Public Class UcIXVIVANIppFeature
  Inherits UserControl

  ''' <summary>
  ''' InitializeComponent creates Dockpanel_FeatureID, so the panel can only be used after this
  ''' call.
  ''' </summary>
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub 'New

End Class ' UcIXVIVANIppFeature
