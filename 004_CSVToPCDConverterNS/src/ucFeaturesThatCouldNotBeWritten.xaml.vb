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
''' Interaction logic for ucFeaturesThatCouldNotBeWritten.xaml
''' </summary>
Partial Public Class UcFeaturesThatCouldNotBeWritten

    ''' <summary>
    ''' Loads the XAML; it names no elements.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

End Class
