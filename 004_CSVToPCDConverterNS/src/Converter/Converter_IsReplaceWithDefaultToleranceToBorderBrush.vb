' Turns a flag into a border brush: Red when the value converts to True, Black otherwise.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Converter
    Public Class Converter_IsReplaceWithDefaultToleranceToBorderBrush
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim result As Object = Brushes.Black

            Try
                ' CBool turns Nothing into False and any number other than 0 into True; a value it
                ' cannot convert throws, the message box appears and Black is returned.
                If CBool(value) Then
                    Return Brushes.Red
                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_IsChangeNoticedToBackgroundColor - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

            Return result
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_IsChangeNoticedToBackgroundColor - ConvertBack()")
        End Function
    End Class
End Namespace
