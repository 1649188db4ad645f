' Plain WPF window that only loads its XAML layout when constructed.
Imports System.Windows


Partial Public Class Window_OperationWasCancelledDialog
    Inherits Window


    Public Sub New()
        Me.InitializeComponent()
    End Sub
End Class
