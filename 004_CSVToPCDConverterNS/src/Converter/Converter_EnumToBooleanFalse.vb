' Drives radio-button style bindings. Convert reports whether the bound enum value equals the
' member named by the ConverterParameter string, and ConvertBack turns a checked state back into
' that member. Both methods return DependencyProperty.UnsetValue when the parameter is not a
' string. Any exception shows a warning box and leaves UnsetValue as the result.
Imports System.Globalization

Imports System.Windows.Data
Imports System.Windows

Imports Common
Imports Common.WpfCustomControlLib

Namespace Converter
    Public Class Converter_EnumToBooleanFalse
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim result As Object = DependencyProperty.UnsetValue
            Dim enumString As String = String.Empty

            Try
                ' TryCast yields Nothing for a missing or non-string parameter, and the next check
                ' turns that into UnsetValue instead of an exception.
                enumString = TryCast(parameter, String)

                If enumString Is Nothing Then
                    Return DependencyProperty.UnsetValue
                End If

                Dim test As Object = [Enum].IsDefined(value.[GetType](), value)
                ' A value that is not a named member of its own enum type, such as an integer cast
                ' to the enum with no matching member, gives UnsetValue. A non-enum value makes
                ' IsDefined throw, which ends in the catch.
                If (Not [Enum].IsDefined(value.[GetType](), value)) Then
                    Return DependencyProperty.UnsetValue
                End If

                ' Parsing uses the value's own type, so the parameter must name a member of that
                ' enum in exact case. For example, value Mode.B with parameter "B" gives True, and
                ' with "A" gives False. An unknown name throws into the catch.
                Dim enumValue As Object = [Enum].Parse(value.[GetType](), enumString)

                result = enumValue.Equals(value)
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                      "Converter_EnumToBoolean - Convert() : " & enumString,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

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

                ' Only a true value writes back. False returns UnsetValue, so an unchecked button
                ' leaves the source alone. A value CBool cannot convert throws and ends with
                ' UnsetValue.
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
