' Maps a string binding source to a WPF Visibility. Text with at least one non-blank character
' shows the element. Null, empty or whitespace-only text collapses it.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common
Imports Common.WpfCustomControlLib

Namespace Converter
    '09.09.2022 OK
    Public Class Converter_ERuleToVisibility
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim result As Object = Visibility.Collapsed
            Try
                ' A null source ends as Collapsed through the blank check. If CStr cannot convert
                ' the value, it throws, the warning box appears, and Collapsed is still returned.
                Dim formula As String = CStr(value)

                If String.IsNullOrWhiteSpace(formula) = False Then
                    result = Visibility.Visible
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                      "Converter_ERuleToVisibility - Convert()",
                                       MessageBoxButton.OK,
                                       MessageBoxImage.Warning)
            End Try

            Return result
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_ERuleToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
