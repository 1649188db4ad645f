' Maps a bound True to Visible, and False or any non-Boolean value to Collapsed, which removes the
' element from layout.
Imports System.Windows

Namespace Converter.Boolean
    Public NotInheritable Class BooleanToVisibilityConverter
        Inherits BooleanConverter(Of Visibility)

        Public Sub New()
            MyBase.New(Visibility.Visible, Visibility.Collapsed)
        End Sub

    End Class
End Namespace
