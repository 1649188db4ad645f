' Passes a positive error count through to the target and reports zero for anything else, so
' negative counts never reach the display. ConvertBack does no conversion.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common
Imports Common.WpfCustomControlLib

Namespace Converter
    '02.01.2022
    ''' <summary>
    ''' Returns count of the error in band if occured/created
    ''' </summary>
    ''' 13.01.2023 OK
    Public Class Converter_ErrorsCountToInteger
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim result As Object = 0

            Try
                ' CInt turns a null value into 0 and rounds fractions, so 2.6 gives 3. A value it
                ' cannot convert shows the warning box, and the result stays 0.
                Dim numberOfErrors As Integer = CInt(value)

                ' For example, 5 gives 5, while 0 or -3 keep the initial 0.
                If numberOfErrors > 0 Then
                    result = numberOfErrors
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
