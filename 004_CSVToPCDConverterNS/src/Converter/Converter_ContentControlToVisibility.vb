Option Compare Text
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
    Public Class Converter_ContentControlToVisibility
        Implements IValueConverter

        ''' <summary>
        ''' Visible only when the value is a ViewModel_CSVFeature whose VM_CSV_MST.StrategyName is
        ''' one of the listed TELRILIN names. Any other value, Nothing included, stays Collapsed.
        ''' </summary>
        Public Function Convert(value As Object,
                                    targetType As Type,
                                    parameter As Object,
                                    culture As CultureInfo) As Object _
                                        Implements IValueConverter.Convert
            Dim vis As Object = Visibility.Collapsed

            Try

                Dim csvFeatureViewModel As ViewModel_CSVFeature = TryCast(value, ViewModel_CSVFeature)
                If csvFeatureViewModel IsNot Nothing Then
                    ' Option Compare Text makes this Select Case case-insensitive, so "telrilin_la"
                    ' matches as well.
                    Select Case csvFeatureViewModel.VM_CSV_MST.StrategyName
                        Case "TELRILIN_LA", "TELRILIN_LB", "TELRILIN_LC",
                            "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_LF",
                            "TELRILIN_LG", "TELRILIN_CA"

                            If csvFeatureViewModel.CSVFeature.VWMP = "CA" Then
                            End If

                            vis = Visibility.Visible

                    End Select


                End If

            Catch ex As Exception
                ' An exception is reported to the user, and the Collapsed default is still
                ' returned.
                CustomMessageBox.Show(ex.Message, $"Converter_ContentControlToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return vis
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
                                                                                    As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException($"Converter_ContentControlToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
