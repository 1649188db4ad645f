' Empty code-behind for a XAML view; none of the imports are used.
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Windows.Controls
Imports System.Windows

Public Class ucDGVIppFeaturesMappen

End Class
