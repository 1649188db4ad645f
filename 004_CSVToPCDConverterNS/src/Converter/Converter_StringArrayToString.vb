Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' Shows a string array as one multi-line text, one element per line. For example, {"A", "B"}
    ''' becomes "A" and "B" on separate lines.
    ''' </summary>
    Public Class Converter_StringArrayToString
        Implements System.Windows.Data.IValueConverter

        ''' <summary>
        ''' ListBox itemSource = XML string()
        ''' ListBox item = string
        ''' XML string() to string
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="targetType"></param>
        ''' <param name="parameter"></param>
        ''' <param name="culture"></param>
        ''' <returns></returns>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim returnValue As Object = String.Empty
            Try
                ' Nothing gives an empty string, not Nothing.
                If value Is Nothing Then Return returnValue
                ' DirectCast needs an actual String() here. Any other type throws, shows the
                ' message and returns the empty string.
                Dim StringArray As String() = DirectCast(value, String())
                Dim StringList As List(Of String) = StringArray.ToList
                ' String.Join writes Nothing elements as empty lines. An empty array gives an
                ' empty string.
                Dim returnStringValue As String = String.Join(vbNewLine, StringList)
                If returnStringValue IsNot Nothing Then
                    returnValue = returnStringValue
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_StringArrayToString - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_StringArrayToString - ConvertBack()")
        End Function

    End Class
End Namespace
