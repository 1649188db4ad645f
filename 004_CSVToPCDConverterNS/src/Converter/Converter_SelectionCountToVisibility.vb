Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' Visible only when the bound count is exactly 1. So 0, 2 or more selected items give
    ''' Collapsed.
    ''' </summary>
    Public Class Converter_SelectionCountToVisibility
        Implements System.Windows.Data.IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim ReturnValue As Object = Visibility.Collapsed
            Try
                ' CInt(Nothing) is 0, so Nothing gives Collapsed. Text that cannot be converted to
                ' a number shows the message and also leaves Collapsed.
                If CInt(value) = 1 Then
                    ReturnValue = Visibility.Visible
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_SelectionCountToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_SelectionCountToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
