Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
    ''' <summary>
    ''' Converter that never passes a value on to its target.
    ''' </summary>
    Public Class Converter_ProxyBinding
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim ReturnValue As Object = False
            Try


                ' Binding.DoNothing keeps the target property's current value for every value and
                ' parameter.
                Return Binding.DoNothing

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_BooleanToIsEnabled - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_BooleanToIsEnabled - ConvertBack()")
        End Function
    End Class
End Namespace
