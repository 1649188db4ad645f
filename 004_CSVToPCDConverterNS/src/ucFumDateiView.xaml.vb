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
''' Interaction logic for ucFumDateiView.xaml
''' </summary>
Partial Public Class UcFumDateiView

    ''' <summary>
    ''' Loads the XAML: the FUM toolbar and the elements of the file.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

End Class
