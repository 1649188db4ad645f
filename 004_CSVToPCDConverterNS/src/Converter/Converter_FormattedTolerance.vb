' Formats a numeric binding value as text with three decimals. Nothing or a non-numeric value
' becomes an empty string, and nothing is converted back.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
    Public Class Converter_FormattedTolerance : Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim objReturn As Object = String.Empty

            Try
                '-----------------------------------------------------------
                If value Is Nothing Then Return objReturn
                '-----------------------------------------------------------
                If IsNumeric(value) Then
                    ' Rounds to four places first, then ToString("F3") rounds to three using the
                    ' current thread culture rather than the culture argument. For example,
                    ' 2.71828 becomes 2.7183 and then "2.718".
                    objReturn = Math.Round(CDbl(value), 4).ToString("F3")
                    Return objReturn
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_FormattedTolerance - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return objReturn
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Hands back a NotImplementedException instance as the result value, and no reverse
            ' conversion is done.
            Return New NotImplementedException("Converter_FormattedTolerance - ConvertBack()")
        End Function

    End Class
End Namespace
