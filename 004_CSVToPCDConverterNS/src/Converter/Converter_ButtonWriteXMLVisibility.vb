' Multi-value converter that hides a button as soon as any bound value is True. Values are checked
' in order, and the first True returns Collapsed. With no values, or all of them False, the result
' is Visible.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
Public Class Converter_ButtonWriteXMLVisibility
    Implements IMultiValueConverter


    Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim outputBool As Object = Visibility.Visible
        Try
            ' The inner catch returns Visible without a dialog, so a value CBool cannot convert,
            ' such as "abc", ends the scan even if a later value is True.
            Try
                For Each value In values
                    If CBool(value) Then
                        Return Visibility.Collapsed
                    End If
                Next
            Catch ex As System.Exception
                Return outputBool
            End Try
        Catch ex As System.Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_ButtonWriteXMLVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return outputBool
    End Function




    Function ConvertBack(value As Object, targetTypes() As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
