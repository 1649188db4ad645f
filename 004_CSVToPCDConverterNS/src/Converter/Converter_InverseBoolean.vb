' Negates a Boolean in both directions, so one two-way binding can show the opposite of a flag.
Imports System.Windows.Data

Namespace Converter
    <ValueConversion(GetType(Boolean), GetType(Boolean))>
    Public Class Converter_InverseBoolean
        Implements IValueConverter

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' Only Convert checks the target type; ConvertBack negates without checking it.
            If targetType IsNot GetType(Boolean) Then
                Throw New InvalidOperationException("Das Ziel muss vom Typ Boolean sein.")
            End If

            ' DirectCast throws InvalidCastException for any value that is not a Boolean.
            Return Not DirectCast(value, Boolean)
        End Function

        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Not DirectCast(value, Boolean)
        End Function
    End Class
End Namespace
