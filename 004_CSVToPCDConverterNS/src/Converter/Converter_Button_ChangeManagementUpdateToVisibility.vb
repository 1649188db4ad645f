' Turns several bound values into a Visibility by adding them up as integers. A total of zero
' hides the target, while any non-zero total, or a value that cannot be converted, leaves it
' Visible.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
    Public Class Converter_Button_ChangeManagementUpdateToVisibility : Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = Visibility.Visible

            Try
                Dim cnt As Integer = 0
                Try
                    For Each item As Object In values
                        ' CInt accepts Booleans, and True becomes -1, so True plus False sums to
                        ' -1, which is non-zero and gives Visible. A value that CInt rejects
                        ' throws, and the inner Catch returns Visible.
                        Dim boolValue As Integer = CInt(item)
                        cnt = cnt + boolValue
                    Next
                Catch ex As Exception
                    Return objReturn
                End Try

                If cnt = 0 Then
                    ' Hidden keeps the control's layout space, unlike Collapsed.
                    Return Visibility.Hidden
                Else
                    Return objReturn
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_Button_ChangeManagementUpdateToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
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
