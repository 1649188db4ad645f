' Displays any bound value by its ToString text, and passes only boxed Integers back to the
' source.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converter
    '22.11.2023 Additional Code Quality
    ''' <summary>
    ''' EtoSTc
    ''' </summary>
    Public Class Converter_EnumToString
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' There is no null check here, so the bound value must not be Nothing when this runs.
            Return value.ToString()
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Anything other than a boxed Integer returns Binding.DoNothing, which leaves the
            ' source unchanged.
            If TypeOf value Is Integer Then
                Return value
            Else
                Return Binding.DoNothing
            End If
        End Function

    End Class
End Namespace
