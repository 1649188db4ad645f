' Maps a boolean to Visibility, showing the element for True and using Hidden for everything else,
' so the element keeps its layout space when not shown.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common
Imports Common.WpfCustomControlLib

Namespace Converter
    Public Class Converter_FalseToVisibilityHidden
        Implements IValueConverter
#Region "Methods"
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim result As Object = Visibility.Hidden
            Dim message As String = String.Empty

            Try
                ' CBool treats Nothing as False, so a null source stays Hidden. A string such as
                ' "True" converts, while non-boolean text throws, shows the warning box and still
                ' returns Hidden.
                If CBool(value) Then
                    result = Visibility.Visible
                End If

            Catch ex As Exception
                ' The caption is built with NameOf, so it follows renames of the class or method.
                Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(Converter_FalseToVisibilityHidden), NameOf(Convert))
                CustomMessageBox.Show(ex.Message,
                                      caption,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

            Return result
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim result As Object = New NotImplementedException("Converter_FalseToVisibilityHidden - ConvertBack()")

            Return result
        End Function
#End Region
    End Class
End Namespace
