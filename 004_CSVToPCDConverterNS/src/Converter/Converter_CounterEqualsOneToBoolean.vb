Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib


Namespace Converter
''' <summary>
''' if 1 then true, if not 1 then false (false could not performed to True, because there must be 1 and more else it has to be the master)
''' </summary>
''' <remarks></remarks>
Public Class Converter_CounterEqualsOneToBoolean : Implements IValueConverter

    ''' <summary>
    ''' True only when the count is exactly 1. Zero, negatives, 2 or more and null give False. CInt
    ''' rounds half to even, so 1.4 counts as 1 and 0.5 as 0. A value CInt cannot convert shows a
    ''' message and returns False.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        Dim ConvertRueckgabe As Object = False
        Try
            If CInt(value) = 1 Then
                ConvertRueckgabe = True
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_CounterEqualsOneToBoolean - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_CounterEqualsOneToBoolean - ConvertBack()")
    End Function
End Class
End Namespace
