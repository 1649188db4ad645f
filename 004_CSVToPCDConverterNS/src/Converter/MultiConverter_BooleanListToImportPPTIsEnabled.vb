' Combines several bound values into one IsEnabled flag by logical AND. The result is True only
' when every value converts to True, so an empty array gives True and a value CBool rejects gives
' False.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
    Public Class MultiConverter_BooleanListToImportPPTIsEnabled : Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = False

            Try

                Try
                    For Each item As Object In values
                        ' CBool accepts Booleans, numbers (non-zero counts as True) and strings
                        ' such as "True". A value it cannot convert throws and lands in the inner
                        ' Catch.
                        If Not CBool(item) Then
                            Return False
                        End If
                    Next
                Catch ex As Exception
                    Return objReturn
                End Try

                Return True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "MultiConverter_BooleanListToImportPPTIsEnabled - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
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
