Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' Parses text into a Double and accepts both comma and dot as the decimal mark.
    ''' </summary>
    Public Class Converter_StringToDouble
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim returnValue As Object = String.Empty
            Try
                Dim ParameterWithoutScheme As String = String.Empty
                If parameter IsNot Nothing Then ParameterWithoutScheme = parameter.ToString

                Dim ValueToConvert As String = CStr(value)
                ' Nothing or blank text returns an empty string, not a number.
                If Not String.IsNullOrWhiteSpace(ValueToConvert) Then
                    ' Every comma is turned into a dot before parsing with en-US rules. So "1,5"
                    ' gives 1.5, but "1,000.5" becomes "1.000.5" and throws.
                    If ValueToConvert.Contains(",") Then
                        ValueToConvert = ValueToConvert.Replace(",", ".")
                    End If
                    returnValue = System.Convert.ToDouble(ValueToConvert, System.Globalization.CultureInfo.GetCultureInfo("en-US").NumberFormat)
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_StringToDouble - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            ' Only Integer values are passed back to the source. Anything else returns
            ' Binding.DoNothing, which leaves the source unchanged.
            If TypeOf value Is Integer Then
                Return value
            Else
                Return Binding.DoNothing
            End If

        End Function
    End Class
End Namespace
