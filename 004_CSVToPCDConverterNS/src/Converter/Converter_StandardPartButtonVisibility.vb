' Decides from the first value of a multi-binding whether a button is Visible or Collapsed. A
' non-null first value makes it Visible. Otherwise the code tries that value as a CSV feature and
' checks its master strategy name against a fixed list of eight names. Because of Option Compare
' Text, the Select Case on that name ignores case.
Option Compare Text
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib


Namespace Converter
''' <summary>
''' Returns Visible for a bound value or for a feature with an allowed strategy name
''' </summary>
''' <remarks></remarks>
Public Class Converter_StandardPartButtonVisibility : Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Collapsed is the default result, both when no rule matches and after any exception.
        Dim ConvertReturn As Object = Visibility.Collapsed

        Try
            ' Only values(0) is read, so further values in the multi-binding have no effect. An
            ' empty values array throws here, which shows the warning and leaves Collapsed.
            If values(0) IsNot Nothing Then
                ConvertReturn = Visibility.Visible
                Exit Try

            Else
                'Give Visible by allowed StrategyName
                Dim Feature As ViewModel.ViewModel_CSVFeature = TryCast(values(0), ViewModel.ViewModel_CSVFeature)
                If Feature IsNot Nothing Then
                    Select Case Feature.VM_CSV_MST.StrategyName
                        ' With Option Compare Text, "telrilin_la" matches as well as
                        ' "TELRILIN_LA". Any name outside these eight leaves the result Collapsed.
                        Case "TELRILIN_LA", "TELRILIN_LB", "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_LF", "TELRILIN_LG", "TELRILIN_CA"
                            ConvertReturn = Visibility.Visible

                    End Select
                End If
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_StandardPartButtonVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ConvertReturn
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        ' Converting back throws, so the multi-binding has to be one-way.
        Throw New NotImplementedException("Converter_StandardPartButtonVisibility - ConvertBack()")
    End Function
End Class


End Namespace
