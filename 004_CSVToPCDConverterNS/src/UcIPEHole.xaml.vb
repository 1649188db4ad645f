' Code-behind for a XAML view whose class body is entirely empty.
Imports System.Windows.Controls

Public Class UcIPEHole

End Class
