Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

''' <summary>
''' Interaction logic for UcFilterStatement.xaml
''' </summary>
Partial Public Class UcFilterStatement
  Inherits UserControl

#Region "Constructors"

  ''' <summary>
  ''' InitializeComponent must run first, because it creates the named elements userControl and
  ''' LastChild.
  ''' </summary>
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
  End Sub

#End Region ' Constructors

End Class ' UcFilterStatement
