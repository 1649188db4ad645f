' Returns the help file name for the view bound as value: a SettingsESFMatchCADView yields
' CSVToPCDConverter.chm, and anything else yields an empty string.
Imports System.Windows
Imports System.Windows.Data
Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter
    Public Class Converter_HelpFile
        Implements IValueConverter

#Region "Methods"

        Public Function Convert(value As Object, targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim result As Object = String.Empty

            Try

                ' TypeOf is False for Nothing, so no null check is needed; a type derived from
                ' SettingsESFMatchCADView also matches.
                If TypeOf value Is SettingsESFMatchCADView Then
                    result = "CSVToPCDConverter.chm"
                End If

            Catch ex As Exception
                ' After the warning, the prepared result is still returned.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_HelpFile - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return result
        End Function
        Public Function ConvertBack(ByVal value As Object, targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_HelpFile - ConvertBack()")
        End Function

#End Region ' Methods

    End Class
End Namespace
