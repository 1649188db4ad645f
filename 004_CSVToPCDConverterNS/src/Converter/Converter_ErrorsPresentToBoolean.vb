' Turns an error count into a boolean that is True when the count is zero or below and False once
' it is positive.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows
Imports Common.WpfCustomControlLib

Namespace Converter
    '08/11/2022 OK
    Public Class Converter_ErrorsPresentToBoolean
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim result As Object = True

            Try
                ' CInt maps a null value to 0, so no value gives True. For example, 0 gives True
                ' and 4 gives False. A value CInt cannot convert shows the warning box and leaves
                ' True.
                Dim numberOfErrors As Integer = CInt(value)

                If numberOfErrors > 0 Then
                    result = False
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                       "Converter_ErrorsPresentToBoolean - Convert()",
                                       MessageBoxButton.OK,
                                       MessageBoxImage.Warning)
            End Try


            Return result
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_ErrorsPresentToBoolean - ConvertBack()")
        End Function
    End Class
End Namespace
