' Code-behind for a WPF user control; its class body defines no members or behavior.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.DragDrop
Imports System.Windows.Markup
Imports System.Xaml

Public Class UcDistanz


End Class
