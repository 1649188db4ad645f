Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for ucXCTDockingManager.xaml
''' </summary>
Partial Public Class UcXCTDockingManager

    ''' <summary>
    ''' Loads the XAML; _DockingManagerName stays Nothing until this call has run.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

End Class
