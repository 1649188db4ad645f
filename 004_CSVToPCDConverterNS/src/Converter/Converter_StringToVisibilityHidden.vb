' Maps a bound value to a Visibility by reading it as text. Nothing hides it. "RoleName" and
' "SetID" select fixed rules, and any other text is parsed as a number: zero or blank hides, while
' a nonzero or non-numeric value shows. Option Compare Text makes the parameter match
' case-insensitive.
Option Compare Text
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Namespace Converter
    Public Class Converter_StringToVisibilityHidden
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim returnValue As Object = Visibility.Visible
            Try
                If value Is Nothing Then
                    returnValue = Visibility.Hidden
                    Return returnValue
                End If

                Dim StringValue As String = CStr(value)

                Dim sParameter As String = String.Empty
                ' A parameter that is not a String becomes Nothing, matches neither case, and uses
                ' the numeric rule.
                If Not parameter Is Nothing Then sParameter = TryCast(parameter, String)

                Select Case sParameter

                    Case "RoleName"
                        ' Whitespace-only text counts as non-empty here, so " " shows, unlike
                        ' under the numeric rule.
                        If Not String.IsNullOrEmpty(StringValue) Then
                            returnValue = Visibility.Visible
                        Else
                            returnValue = Visibility.Hidden
                        End If
                        Return returnValue

                    ' Collapsed whatever the text, once the value is non-null.
                    Case "SetID"
                        returnValue = Visibility.Collapsed
                        Return returnValue

                End Select

                'Electrode length is double Value
                If Not String.IsNullOrWhiteSpace(StringValue) Then
                    Try
                        ' CDbl parses with the current culture: "0" hides and "12.5" shows. Text
                        ' such as "abc" throws into the inner handler, which shows it.
                        If CDbl(StringValue) <> 0 Then
                            returnValue = Visibility.Visible
                            Return returnValue
                        Else
                            returnValue = Visibility.Hidden
                        End If
                    Catch ex As Exception
                        returnValue = Visibility.Visible
                        Return returnValue
                    End Try
                Else
                    returnValue = Visibility.Hidden
                End If
            Catch ex As Exception
                ' Only failures outside the numeric parse reach here, such as CStr on a value it
                ' cannot convert, and they return the default Visible.
                CustomMessageBox.Show(ex.Message, "Converter_StringToVisibilityHidden - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_StringToVisibilityHidden - ConvertBack()")
        End Function

    End Class
End Namespace
