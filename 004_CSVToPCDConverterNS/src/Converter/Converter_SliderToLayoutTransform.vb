Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Media

Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' Turns a slider percentage into a uniform scale. For example, 150 gives 1.5, 100 gives 1.0
    ''' and 0 shrinks the content to nothing.
    ''' </summary>
    Public Class Converter_SliderToLayoutTransform
        Implements System.Windows.Data.IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim ReturnValue As New ScaleTransform
            ' If the value cannot be converted, the new ScaleTransform keeps its default scale of
            ' 1, so the view stays unscaled.
            Try
                Dim SliderValue As Double = CDbl(value)
                ReturnValue.ScaleX = SliderValue / 100
                ReturnValue.ScaleY = SliderValue / 100

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_SliderToLayoutTransform - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_SliderToLayoutTransform - ConvertBack()")
        End Function
    End Class
End Namespace
