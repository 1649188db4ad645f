' Shows an element when the bound count is above zero and otherwise sets it to Hidden rather than
' Collapsed, so the element keeps its layout space while invisible. Nothing becomes 0 through CInt
' and hides the element. A value that cannot be converted is reported in a warning box and also
' leaves the element Hidden.
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib

Namespace Converter

    ''' <summary>
    ''' Converter to hide a Control if List is empty.
    ''' </summary>
    Public Class Converter_CounterToVisibilityHidden
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert

            Dim vis As Object = System.Windows.Visibility.Hidden

            Try

                If CInt(value) > 0 Then
                    vis = System.Windows.Visibility.Visible
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_CounterToVisibilityHidden - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return vis
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
            As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException($"Converter_CounterToVisibilityHidden - ConvertBack()")

        End Function
    End Class

End Namespace
