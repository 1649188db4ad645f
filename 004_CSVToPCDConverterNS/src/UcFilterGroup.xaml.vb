Imports System.Windows.Controls

''' <summary>
''' Layout lives in XAML: the group's add button above its statements and groups, which take the
''' templates of the enclosing UcFilter.
''' </summary>
Public Class UcFilterGroup
End Class
