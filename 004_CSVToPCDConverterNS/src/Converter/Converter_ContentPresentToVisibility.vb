' Shows an element whenever the bound value is not Nothing and collapses it when the value is
' Nothing. The value's type and contents are never looked at, so an empty list or a zero still
' counts as present, and the parameter is ignored.
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports System.Windows

Namespace Converter

    ''' <summary>
    ''' Converter for Trees to hide the Switch-lines, if there are no Elements to display inside.
    ''' </summary>
    Public Class Converter_ContentPresentToVisibility
        Implements IValueConverter

        Public Function Convert(value As Object,
                                    targetType As Type,
                                    parameter As Object,
                                    culture As CultureInfo) As Object _
                                        Implements IValueConverter.Convert
            Dim vis As Object = Visibility.Collapsed

            Try
                ' Keine Datei geladen.
                If value Is Nothing Then
                Else
                    ' Only a reference check is made here, so any object, even an empty collection
                    ' or an empty string, reaches this branch.
                    vis = Visibility.Visible
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_ContentPresentToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return vis
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
                                                                                    As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException($"Converter_ContentPresentToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
