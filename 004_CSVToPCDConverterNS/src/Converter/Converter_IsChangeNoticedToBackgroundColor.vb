' Picks a background brush from a Boolean value and a string parameter, compared without regard to
' case. Transparent always gives Transparent. IsAlreadyPresentInPP gives LightGreen for True and
' Transparent for False. Any other parameter, or none, gives Tomato for True and the White default
' otherwise.
Option Compare Text

Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Converter
    Public Class Converter_IsChangeNoticedToBackgroundColor
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim result As Object = Brushes.White

            Try
                Dim _param As String = String.Empty
                ' A missing parameter stays an empty string, so it reaches Case Else.
                If parameter IsNot Nothing Then
                    _param = parameter.ToString()
                End If

                Select Case _param
                    Case "Transparent"
                        Return Brushes.Transparent

                    Case "IsAlreadyPresentInPP"
                        ' CBool turns Nothing into False and accepts numbers and strings such as
                        ' "True"; a value it cannot convert throws, and the method returns White
                        ' after the message box.
                        If CBool(value) Then
                            Return Brushes.LightGreen

                        Else
                            Return Brushes.Transparent

                        End If

                    Case Else
                        If CBool(value) Then
                            Return Brushes.Tomato

                        End If

                End Select

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_IsChangeNoticedToBackgroundColor - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try
            Return result
        End Function
        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_IsChangeNoticedToBackgroundColor - ConvertBack()")
        End Function
    End Class
End Namespace
