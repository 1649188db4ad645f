' Shows an integer-convertible value, such as an enum, as its number text, with -999 acting as a
' sentinel that displays as blank.
Imports System.Globalization
Imports System.Windows.Data
Imports Common
Imports CSVToPCDConverter_NS.FriendlyEnumValues

Namespace Converter
    '22.11.2023 Additional Code Quality
    Public Class Converter_EnumToNumber
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Try
                Dim number As Integer = CInt(value)

                ' For example, 7 gives "7" and -999 gives an empty string. Any value CInt cannot
                ' convert returns Binding.DoNothing, so the target keeps its current content.
                If number = -999 Then
                    Return String.Empty
                End If

                Return number.ToString()
            Catch ex As Exception
                Return Binding.DoNothing
            End Try
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Only a boxed Integer passes back unchanged. Typed text is not parsed, so the source
            ' stays untouched.
            If TypeOf value Is Integer Then
                Return value
            Else
                Return Binding.DoNothing
            End If
        End Function

    End Class
End Namespace
