' Combines two bound flags into True only when the first is True and the second is False, as with
' {True, False}. Every other pair, and any input that is missing or fails CBool, yields False.
' ConvertBack returns Nothing, so only the source-to-target direction is used.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
    Public Class MultiConverter_ViewMenuItem_ToIsEnabled
        Implements IMultiValueConverter


        Public Function Convert(ByVal values As Object(),
                                    ByVal targetType As Type,
                                    ByVal parameter As Object,
                                    ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

            Dim retVal As Object = False

            Try

                'Return TRUE if the first value is TRUE and the second value is FALSE

                Try
                    ' Here values(0) must be True and values(1) False. A null array, fewer than
                    ' two values, or a value such as UnsetValue that CBool rejects throws and is
                    ' caught below, leaving False.
                    Dim isEnabled1 As Boolean = CBool(values(0))
                    Dim isEnabled2 As Boolean = CBool(values(1))

                    If (isEnabled1 AndAlso (Not isEnabled2)) Then
                        retVal = True
                        Exit Try
                    End If
                Catch ex As Exception
                    retVal = retVal
                End Try

                retVal = retVal

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "MultiConverter_BooleanListToIsEnabledFalse - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return retVal
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetTypes As Type(),
                             ByVal parameter As Object,
                             ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack

            Dim retVal() As Object = Nothing

            Return retVal
        End Function

    End Class
End Namespace
