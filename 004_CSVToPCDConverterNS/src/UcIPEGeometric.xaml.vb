' Empty code-behind for a XAML view; the imported namespace is unused.
Imports System.Windows.Controls

Public Class UcIPEGeometric

End Class
