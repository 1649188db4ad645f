' Turns an enum value into display text taken from the LocalizableDescriptionAttribute on its
' member field, falling back to the member's name. ConvertBack always throws.
Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Data
Imports System.Windows.Markup
Imports CSVToPCDConverter_NS.FriendlyEnumValues


Namespace Converter
    ''' <summary>
    ''' Converts enum to string enum value custom attribute
    ''' </summary>
    ''' <remarks>NOT IN USE https://stackoverflow.com/questions/8971791/bind-enum-to-combobox-in-wpf</remarks>
    <ValueConversion(GetType(Object), GetType(String))>
    Public Class Converter_EnumToFriendlyName
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' A null value gives an empty string. The field is looked up by its ToString name, so
            ' a value with no matching field, such as an undefined numeric enum value, also ends
            ' with an empty string.
            If value IsNot Nothing Then
                'Get field info
                Dim fieldInfo = value.[GetType]().GetField(value.ToString())

                'Test that we found something
                If fieldInfo IsNot Nothing Then
                    Dim attributes = DirectCast(fieldInfo.GetCustomAttributes(GetType(LocalizableDescriptionAttribute), False), LocalizableDescriptionAttribute())

                    ' Only the first attribute is read. If there is none, or its Description is
                    ' null or empty, the member name is shown instead; for example, a member Red
                    ' without a description displays "Red".
                    Return If(attributes.Length > 0 AndAlso
                              Not String.IsNullOrEmpty(attributes(0).Description),
                              attributes(0).Description,
                              value.ToString())
                End If
            End If

            Return String.Empty
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New Exception("Cant convert back")
        End Function
    End Class
End Namespace
