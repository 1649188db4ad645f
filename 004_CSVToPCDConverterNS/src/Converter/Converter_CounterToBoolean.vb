' Turns a count into a Boolean for check box states. The result is True when the count is above
' zero, and False for zero, for negatives or for Nothing, which CInt makes 0. The parameter is
' converted to a string but never used. If CInt fails, a warning box is shown and False is
' returned.
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib

Namespace Converter

    ''' <summary>
    ''' Converter is to set the State of CheckBoxes. If the Value, which is created out of the List is >= 1, then
    ''' List is not empty. List empty = 0 ==> False.
    ''' </summary>
    Public Class Converter_CounterToBoolean
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert

            ' False is also the value the Catch path returns.
            Dim retBool As Object = False

            Dim warning As String = String.Empty

            Try

                Dim cnt As Integer = CInt(value)
                If parameter IsNot Nothing Then
                    Dim sParameter As String = CStr(parameter)
                End If

                ' For example, 3 gives True, while 0 and -1 give False.
                If cnt > 0 Then
                    retBool = True
                Else
                    retBool = False
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_CounterToBoolean - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retBool
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
            As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException($"Converter_FunktionsmassToIsEnabled - ConvertBack()")
        End Function
    End Class
End Namespace
