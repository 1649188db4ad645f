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
''' Interaction logic for ucReadFromCommand.xaml
''' </summary>
Partial Public Class UcReadFromCommand

    ''' <summary>
    ''' Loads the XAML: the expressions of the pane, each with its read command.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

End Class
