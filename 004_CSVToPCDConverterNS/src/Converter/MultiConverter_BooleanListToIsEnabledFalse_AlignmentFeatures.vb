Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter
    ''' <summary>
    ''' Behaves like MultiConverter_BooleanListToIsEnabledFalse, except that a hole feature is
    ''' always enabled.
    ''' </summary>
    Public Class MultiConverter_BooleanListToIsEnabledFalse_AlignmentFeatures : Implements IMultiValueConverter

        ''' <summary>
        ''' Decides IsEnabled for an alignment-feature control. A hole feature gives True; otherwise
        ''' the result is False as soon as any bound Boolean is True. For values {False, True,
        ''' feature with IsHole False}, the loop meets True and returns False. For {False, False,
        ''' feature}, it returns True.
        ''' </summary>
        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = False

            Try

                Try

                    ' The feature comes from the ConverterParameter first. The last bound value is
                    ' tried only when the parameter is absent or of another type, so a feature
                    ' passed as the parameter takes precedence over the binding.
                    Dim featureAndOperationTemp As ViewModel_FeatureAndOperation = Nothing
                    '-----------------------------------------------
                    If parameter IsNot Nothing Then
                        featureAndOperationTemp = TryCast(parameter, ViewModel_FeatureAndOperation)
                    End If
                    '-----------------------------------------------
                    If featureAndOperationTemp Is Nothing AndAlso values IsNot Nothing AndAlso values.Length > 0 Then
                        featureAndOperationTemp = TryCast(values(values.Length - 1), ViewModel_FeatureAndOperation)
                    End If
                    '-----------------------------------------------
                    If featureAndOperationTemp IsNot Nothing Then
                        ' IsHole overrides every flag, so the remaining values are not examined.
                        If featureAndOperationTemp.IsHole = True Then
                            Return True
                        End If
                    End If
                    '-----------------------------------------------
                    For Each item As Object In values
                        ' Only real Boolean values are tested. The feature object and unresolved
                        ' bindings are skipped instead of disabling the control. A null values
                        ' array throws here and yields False.
                        If TypeOf item Is Boolean Then
                            If CBool(item) Then
                                Return False
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ' Any error while reading the values, such as a null array, leaves the control
                    ' disabled.
                    Return objReturn
                End Try

                ' No Boolean was True, and this includes the case where there were no Booleans at
                ' all, so the control is enabled.
                Return True

            Catch ex As Exception
                ' Only errors that escape the inner handler reach this dialog. The result then
                ' stays False.
                CustomMessageBox.Show(ex.Message, "MultiConverter_BooleanListToIsEnabledFalse - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return objReturn
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Dim objReturn As Object() = Nothing

            ' Nothing is returned, so no values are produced for the sources when the target
            ' changes.
            Return objReturn
        End Function
    End Class
End Namespace
