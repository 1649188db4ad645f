' Returns True unless the bound value is exactly the one ENUM_COMPANIES member it tests; Nothing
' also gives True. Conversion back throws.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows

Imports Common
Imports Common.CommonEnumerations

Namespace Converter
    Public Class Converter_FirmaIsNotBMW
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Equals on the boxed value also compares the type, so an Integer holding that
            ' member's number is not equal and yields True.
            If value Is Nothing OrElse Not value.Equals(ENUM_COMPANIES.BMW) Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException
        End Function
    End Class
End Namespace
