' Code-behind for UcESF, which only loads its XAML in the constructor and adds no handlers or
' state.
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
''' Interaction logic for ucESF.xaml
''' </summary>
Partial Public Class UcESF

    Sub New()
        InitializeComponent()
    End Sub

End Class
