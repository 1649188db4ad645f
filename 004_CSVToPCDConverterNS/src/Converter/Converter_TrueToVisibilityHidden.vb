' Shows an element when the bound Boolean is false and hides it when it is true.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib

Namespace Converter
''' <summary>
''' if true then hidden, if false then visible
''' </summary>
''' <remarks></remarks>
Public Class Converter_TrueToVisibilityHidden : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Visible is the default. So False, 0, Nothing and any value CBool rejects all leave the
        ' element shown, the last one after a warning.
        Dim ConvertRueckgabe As Object = Visibility.Visible

        Try
            Dim param As String = String.Empty
            If CBool(value) Then
                ' Hidden, not Collapsed, is used, so the hidden element still takes up its place
                ' in the layout. Any nonzero number counts as true.
                ConvertRueckgabe = Visibility.Hidden
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_TrueToVisibilityHidden - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_TrueToVisibilityHidden - ConvertBack()")
    End Function

End Class
End Namespace
