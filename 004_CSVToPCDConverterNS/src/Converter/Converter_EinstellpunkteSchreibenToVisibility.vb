' Shows an element only when the bound value equals exactly one; 0, 2 or any other number
' collapses it. Nothing gives 0 through CInt and stays Collapsed. A value that cannot be converted
' is reported in a warning box and also stays Collapsed.
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports System.Windows

Namespace Converter

    Public Class Converter_EinstellpunkteSchreibenToVisibility
        Implements IValueConverter

        ''' <summary>
        ''' Converter to toggle visibility of Expander if Tree (Items present.
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="targetType"></param>
        ''' <param name="parameter"></param>
        ''' <param name="culture"></param>
        ''' <returns></returns>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert

            Dim retObjekt As Object = Visibility.Collapsed

            Try
                ' This is an equality test, not a threshold: CInt rounds 1.4 to 1, which shows the
                ' element, while 2 hides it again.
                If CInt(value) = 1 Then
                    retObjekt = Visibility.Visible
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_EinstellpunkteSchreibenToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retObjekt
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
            As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException($"Converter_EinstellpunkteSchreibenToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
