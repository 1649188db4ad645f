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
''' Interaction logic for ucWriteToCommentCommand.xaml
''' </summary>
Partial Public Class UcWriteToCommentCommand

    ''' <summary>
    ''' Loads the XAML; its only content is an empty Grid, so nothing named exists.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

End Class
