' Code-behind for UcFileInfo; the constructor just loads the XAML, and the class holds no event
' handlers or fields.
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
''' Interaction logic for ucFileInfo.xaml
''' </summary>
Partial Public Class UcFileInfo

    Sub New()
        InitializeComponent()
    End Sub

End Class
