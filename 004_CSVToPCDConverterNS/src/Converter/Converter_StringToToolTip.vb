Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' Passes text through as a tooltip only when it has visible content.
    ''' </summary>
    Public Class Converter_StringToToolTip
        Implements System.Windows.Data.IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim returnValue As Object = Nothing
            Try
                Dim ParameterWithoutScheme As String = String.Empty
                If parameter IsNot Nothing Then ParameterWithoutScheme = parameter.ToString

                ' Non-string values go through CStr, and values it cannot convert show the message
                ' and give Nothing.
                Dim StringValue As String = CStr(value)
                ' Nothing, "" and whitespace give Nothing. WPF shows no tooltip for a Nothing
                ' ToolTip, so empty tooltips do not pop up.
                If Not String.IsNullOrWhiteSpace(StringValue) Then
                    returnValue = StringValue
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_StringToToolTip - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_StringToToolTip - ConvertBack()")
        End Function
    End Class
End Namespace
