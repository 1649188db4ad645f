Option Compare Text
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' True unless the value converts to an empty string.
    ''' </summary>
    Public Class Converter_StringEmptyToBoolean
        Implements System.Windows.Data.IValueConverter    ' StringEmptyToBoolean

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim returnValue As Object = True
            Try
                ' CStr(Nothing) is "", so Nothing gives False. Other types go through CStr too, so
                ' 0 becomes "0" and gives True.
                Dim ValueToCheck As String = CStr(value)
                ' Only an exact empty string counts, so whitespace such as " " still gives True.
                If ValueToCheck = String.Empty Then
                    returnValue = False
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_StringEmptyToBoolean - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_StringEmptyToBoolean - ConvertBack()")
        End Function
    End Class
End Namespace
