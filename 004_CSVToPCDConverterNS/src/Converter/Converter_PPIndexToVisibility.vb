Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' Collapses entries whose index is at or above
    ''' ViewModel_FeatureAndOperation.INDEX_Int32MaxValue.
    ''' </summary>
    Public Class Converter_PPIndexToVisibility
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim returnValue As Object = Visibility.Visible
            ' There is no Try here, so a value CInt cannot convert throws into the binding.
            ' CInt(Nothing) is 0, which gives Visible.
            If CInt(value) >= ViewModel.ViewModel_FeatureAndOperation.INDEX_Int32MaxValue Then
                returnValue = Visibility.Collapsed
            End If
            Return returnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_PPIndexToVisibility - ConvertBack()")
        End Function

    End Class
End Namespace
