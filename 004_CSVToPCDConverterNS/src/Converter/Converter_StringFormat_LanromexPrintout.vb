Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' Formats a number with exactly two decimals using "F2". For example, 3.14159 becomes "3.14".
    ''' </summary>
    Public Class Converter_StringFormat_LanromexPrintout

        Implements System.Windows.Data.IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim ReturnValue As Object = value
            Try
                ' No format provider is passed, so the current thread culture picks the decimal
                ' separator. "3,14" is possible. CDbl(Nothing) gives "0.00".
                ReturnValue = CDbl(value).ToString("F2")
            Catch ex As Exception
                ' If the conversion fails, the original value is returned unchanged.
                CustomMessageBox.Show(ex.Message, "Converter_StringFormat_LanromexPrintout - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_StringFormat_LanromexPrintout - ConvertBack()")
        End Function
    End Class
End Namespace
