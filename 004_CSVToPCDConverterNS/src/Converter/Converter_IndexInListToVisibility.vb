' Shows an element only for list indexes of 1 or more, so index 0, negative values, Nothing and
' Integer.MaxValue all stay Collapsed.
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
    Public Class Converter_IndexInListToVisibility
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim result As Object = Visibility.Collapsed

            Dim strResult As String = String.Format("{0} - {1}()", "Converter_IndexInListToVisibility", "Convert")

            Try
                If value Is Nothing Then
                    Return result
                End If

                ' This is an implicit late-bound conversion: a string such as "3" becomes 3, and a
                ' value that cannot be converted throws, ends in the message box and leaves
                ' Collapsed.
                Dim _index As Integer = value

                ' Integer.MaxValue is excluded explicitly; it would otherwise pass the check below
                ' and show.
                If _index = Integer.MaxValue Then
                    Return result
                End If

                If _index >= 1 Then
                    result = Visibility.Visible
                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, strResult, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return result
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_IndexInListToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
