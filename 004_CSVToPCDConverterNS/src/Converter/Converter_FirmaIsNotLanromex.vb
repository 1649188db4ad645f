Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows

Imports Common
Imports Common.CommonEnumerations

Namespace Converter
    ''' <summary>
    ''' Returns True for every company except Lanromex. Null also yields True.
    ''' </summary>
    Public Class Converter_FirmaIsNotLanromex
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Only a boxed ENUM_COMPANIES.Lanromex yields False. A plain integer with the same number
            ' is a different type, so Equals fails and it yields True.
            If value Is Nothing OrElse Not value.Equals(ENUM_COMPANIES.Lanromex) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' ConvertBack throws, so only one-way bindings can use this converter.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException
        End Function
    End Class
End Namespace
