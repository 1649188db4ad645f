' Shows an element only when the bound ENUM_EINSTELLPUNKTE_SCHREIBEN value selects the CSV source.
' UseCSV gives Visible and UseProgramFeature gives Collapsed. Any other member matches no case and
' keeps the Visible default, so only UseProgramFeature hides the element.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports CSVConverter.Common

Namespace Converter
Public Class Converter_ENUM_AUSRICHTUNG_SCHREIBEN_ToVisibility
    Implements IValueConverter
#Region "Converter Convert ConvertBack"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim outputVisiblity As Object = Visibility.Visible
        Try
            ' A value that cannot be cast to the enum raises an exception, which is shown in the
            ' warning dialog; the result then stays Visible.
            Select Case CType(value, ENUM_EINSTELLPUNKTE_SCHREIBEN)
                Case ENUM_EINSTELLPUNKTE_SCHREIBEN.UseCSV
                    outputVisiblity = Visibility.Visible
                Case ENUM_EINSTELLPUNKTE_SCHREIBEN.UseProgramFeature
                    outputVisiblity = Visibility.Collapsed
            End Select
        Catch ex As System.Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_ENUM_AUSRICHTUNG_SCHREIBEN_ToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


        Return outputVisiblity
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_ENUM_AUSRICHTUNG_SCHREIBEN_ToVisibility - ConvertBack()")
    End Function
#End Region 'Converter Convert ConvertBack
End Class
End Namespace
