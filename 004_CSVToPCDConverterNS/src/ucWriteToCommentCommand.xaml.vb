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
    ''' Loads the XAML: the comment commands, the stored files and the comment previews.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

End Class
