' Shows an element only when the bound count is greater than one, so a single mapped feature keeps
' it collapsed: 0 or 1 gives Collapsed, and 2 gives Visible. Nothing converts to 0 through CInt. A
' value that cannot be converted is reported in a warning box, and the element stays Collapsed.
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports System.Windows

Namespace Converter

    ''' <summary>
    ''' Converter to toggle visibility of Controls, if there are Elements present in a List.
    ''' </summary>
    Public Class Converter_CounterMappedFeaturesToVisibility
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert

            Dim vis As Object = Visibility.Collapsed

            Try

                ' The threshold is strictly above one, not the above-zero check used by several
                ' other counter converters in this namespace.
                If CInt(value) > 1 Then
                    vis = Visibility.Visible
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_CounterMappedFeaturesToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return vis
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
            As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException($"Converter_CounterMappedFeaturesToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
