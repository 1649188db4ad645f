' Code-behind with no members of its own, so the control's layout and behavior are declared
' entirely in its XAML.
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Common.UI.Wpf
Imports CSVConverter
Imports CSVConverter.Common
Imports CSVConverter.ViewModel
Imports CSVConverter.ViewModel.Model

Public Class UcCSVOperation
End Class
