' Code-behind for UcOPRDist; its constructor only calls InitializeComponent, so the control's
' behavior comes from its XAML.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Imports CSVConverterViewModel
Imports CSVToPCDConverter_VM

''' <summary>
''' Interaction logic for ucOPRDist.xaml
''' </summary>
Partial Public Class UcOPRDist

    Sub New()
        InitializeComponent()
    End Sub

End Class
