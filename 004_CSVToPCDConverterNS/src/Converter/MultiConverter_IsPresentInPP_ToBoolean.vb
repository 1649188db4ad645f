' Reduces several bound values to one Boolean by logical OR: True as soon as one value converts to
' True. An empty array gives False, as does a value CBool cannot convert.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
    Public Class MultiConverter_IsPresentInPP_ToBoolean : Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = False

            Try

                Try
                    For Each item As Object In values
                        ' Unlike the AND converters, this returns True at the first True. A value
                        ' CBool rejects before that point gives False, even if a later item is
                        ' True.
                        If CBool(item) = True Then
                            Return True
                        End If
                    Next
                Catch ex As Exception
                    Return objReturn
                End Try

                Return objReturn
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "MultiConverter_IsPresentInPP_ToBoolean - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return objReturn
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            ' Returns Nothing, so no reverse conversion is attempted.
            Dim objReturn As Object() = Nothing

            Return objReturn
        End Function
    End Class
End Namespace
