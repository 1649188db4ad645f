' Enables a control only when every bound value converts to False, a logical NOR. An empty array
' gives True, and a value CBool cannot convert gives False.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib


Namespace Converter
    Public Class MultiConverter_BooleanListToIsEnabledFalse : Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = False

            Try

                Try
                    For Each item As Object In values
                        ' The first value that converts to True ends the loop. For example,
                        ' {False, True, False} returns False at the second item.
                        If CBool(item) Then
                            Return False
                        End If
                    Next
                Catch ex As Exception
                    Return objReturn
                End Try

                Return True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "MultiConverter_BooleanListToIsEnabledFalse - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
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
