Imports System.Windows.Controls

''' <summary>
''' Layout lives in XAML; LastChildFill is off, so the CloneFilter button keeps its own size.
''' </summary>
Public Class UcFilterGroup
End Class
