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
''' Interaction logic for ucESFMatchCAD.xaml
''' </summary>
Partial Public Class UcESFMatchCAD

    ''' <summary>
    ''' Loads the XAML; both DataGrids and both ContentControls stay Nothing until then.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

End Class
