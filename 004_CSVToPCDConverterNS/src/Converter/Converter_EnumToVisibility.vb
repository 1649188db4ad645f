' Shows or hides an element depending on whether the bound enum value equals the member named by
' the ConverterParameter string. A match gives Visible. A mismatch gives Collapsed for the two
' parameter names in the Select Case and Hidden for any other name, so only those two free their
' layout space. ConvertBack writes the named member back only for a true value.
Option Compare Text

Imports System.Globalization

Imports System.Windows.Data
Imports System.Windows

Imports Common
Imports Common.WpfCustomControlLib

Namespace Converter
    ''' <summary>
    ''' Converts enum to Visibility or un set value
    ''' </summary>
    Public Class Converter_EnumToVisibility
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim result As Object = DependencyProperty.UnsetValue
            Dim enumString As String = String.Empty

            Try
                enumString = TryCast(parameter, String)

                If enumString Is Nothing Then
                    Return DependencyProperty.UnsetValue
                End If

                Dim test As Object = [Enum].IsDefined(value.[GetType](), value)
                ' An undefined value returns UnsetValue, and a non-enum value makes IsDefined
                ' throw into the catch.
                If (Not [Enum].IsDefined(value.[GetType](), value)) Then
                    Return DependencyProperty.UnsetValue
                End If

                Dim enumValue As Object = [Enum].Parse(value.[GetType](), enumString)

                ' For example, value X with parameter "X" gives Visible, value Y with "SETS" gives
                ' Collapsed, and value Y with "X" gives Hidden.
                result = enumValue.Equals(value)

                If CBool(result) Then
                    result = Visibility.Visible

                    Return result
                End If

                ' Option Compare Text makes this Select Case ignore case, so "sets" also matches,
                ' even though Enum.Parse above needs the exact case.
                Select Case enumString
                    Case "SETS",
                         "SYMMETRICAL"

                        result = Visibility.Collapsed

                        Return result
                End Select

                result = Visibility.Hidden

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                      "Converter_EnumToBoolean - Convert() : " & enumString,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

            ' Exceptions can only arise before result is first reassigned, so the catch path
            ' returns UnsetValue.
            Return result
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim result As Object = DependencyProperty.UnsetValue
            Dim enumString As String = String.Empty

            Try
                enumString = TryCast(parameter, String)

                If enumString Is Nothing Then
                    Return DependencyProperty.UnsetValue
                End If

                ' Only True writes the parsed member back. False yields UnsetValue, so the source
                ' is left unchanged.
                result = If(CBool(value), [Enum].Parse(targetType, enumString), DependencyProperty.UnsetValue)
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                      "Converter_EnumToBoolean - ConvertBack() : " & enumString,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

            Return result
        End Function

    End Class
End Namespace
