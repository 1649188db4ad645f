' Empty code-behind for a XAML view, with no event handlers defined.
Imports System.Windows.Controls

Public Class UcIPELine

End Class
