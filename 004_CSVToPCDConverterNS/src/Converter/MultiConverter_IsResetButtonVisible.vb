' Shows a reset button only when values(0), cast to ENUM_MAPPEN, is one of three listed members
' and values(1) is a ViewModel_FeatureToMap. Every other case stays Collapsed, which frees the
' layout space. An input that cannot be converted, or a missing second value, also gives Collapsed
' through the inner Catch.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter
    Public Class MultiConverter_IsResetButtonVisible : Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = Visibility.Collapsed

            Try
                Try

                    ' Both values are read by position, so the MultiBinding order matters. A value
                    ' that CType cannot turn into ENUM_MAPPEN throws, and so does a missing
                    ' values(1) index, both landing in the inner Catch.
                    Dim AlignmentTyp As ENUM_MAPPEN = CType(values(0), ENUM_MAPPEN)
                    ' TryCast yields Nothing for any other object, which keeps the button
                    ' Collapsed even when the enum value matches.
                    Dim eventualVM_FeatureToMap As ViewModel_FeatureToMap = TryCast(values(1), ViewModel_FeatureToMap)
                    Select Case AlignmentTyp
                        Case ENUM_MAPPEN.MULTIPLE_POINTID,
                             ENUM_MAPPEN.SingleMULTIPLE_POINTID,
                             ENUM_MAPPEN.SingleDOUBLEORMOREPOINTIDS
                            If eventualVM_FeatureToMap IsNot Nothing Then
                                Return Visibility.Visible
                            End If

                        ' Every other mapping type falls through to Collapsed.
                        Case Else


                    End Select
                Catch ex As Exception
                    Return objReturn
                End Try
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "MultiConverter_IsResetButtonVisible - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return objReturn
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Dim objReturn As Object() = Nothing

            Return objReturn
        End Function
    End Class
End Namespace
