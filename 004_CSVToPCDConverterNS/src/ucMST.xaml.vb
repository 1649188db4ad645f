' Code-behind for UcMST, which loads its XAML when constructed and adds no logic of its own.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Imports CSVConverterViewModel

''' <summary>
''' Interaction logic for ucMST.xaml
''' </summary>
Partial Public Class UcMST

    Sub New()
        InitializeComponent()
    End Sub

End Class
