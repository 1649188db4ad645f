' Colours a background Tomato when any bound Boolean value is True, and White otherwise, ignoring
' values of other types. There is no inner Catch here, so a null item throws on GetType and shows
' a warning box before White is returned.
Option Compare Text

Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
    Public Class MultiConverter_IsChangeNoticedToBackgroundColor : Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = Media.Brushes.White

            Try
                For Each item As Object In values
                    If item.GetType.Name = "Boolean" Then
                        If CBool(item) = True Then
                            ' The first True wins. For example, {False, 5, True} gives Tomato,
                            ' because 5 is skipped since its type name is Int32.
                            Return Media.Brushes.Tomato
                        End If
                    End If
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "MultiConverter_IsChangeNoticedToBackgroundColor - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return objReturn
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Dim objReturn As Object() = Nothing

            Return objReturn
        End Function
    End Class
End Namespace
