' Code-behind for UcShowVerifyPaneView, which loads its XAML on construction and defines no
' handlers, fields or other members.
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
''' Interaction logic for ucShowVerifyPaneView.xaml
''' </summary>
Partial Public Class UcShowVerifyPaneView

    Sub New()
        InitializeComponent()
    End Sub

End Class
