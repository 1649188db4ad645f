' Code-behind for a XAML view with no members or handlers.
Imports System.Windows.Controls

Public Class ucIPEMappenUid

End Class
