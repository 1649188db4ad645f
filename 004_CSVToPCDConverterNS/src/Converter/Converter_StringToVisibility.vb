Option Compare Text
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' Starts from Hidden, so an empty element keeps its layout space unless a parameter asks for
    ''' Collapsed.
    ''' </summary>
    Public Class Converter_StringToVisibility
        Implements System.Windows.Data.IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim returnValue As Object = Visibility.Hidden
            Try
                Dim ParameterWithoutScheme As String = String.Empty
                ' CStr runs before the parameter is read, so a value it cannot convert throws for
                ' every parameter and returns Hidden.
                Dim StringValue As String = CStr(value)
                If Not parameter Is Nothing Then
                    ParameterWithoutScheme = parameter.ToString
                    ' String.Equals compares ordinally and ignores Option Compare Text, so
                    ' "Hidden" and "Collapsed" must match case exactly. The names in the Select
                    ' Case below match any case.
                    If String.Equals(ParameterWithoutScheme, "Hidden") Then
                        'Show Empty Control
                        returnValue = Visibility.Hidden
                        ' The Hidden parameter hides the element whatever the value is.
                        Return returnValue
                    ElseIf String.Equals(ParameterWithoutScheme, "Collapsed") Then
                        'Show Empty Control nay empty value
                        'Die textbox ist versteckt wenn ihr Wert Nothing ist
                        If String.IsNullOrWhiteSpace(StringValue) Then
                            returnValue = Visibility.Collapsed
                        Else
                            returnValue = Visibility.Visible
                        End If
                        Return returnValue
                    Else
                        Select Case ParameterWithoutScheme
                            ' Setting Hidden here is overwritten by the check below when the text
                            ' is non-blank. The result is the same as having no parameter.
                            Case "VM_StandardPart.ID"
                                returnValue = Visibility.Hidden
                            Case "SearchBox"
                                returnValue = "SearchBox"
                                Return returnValue
                            Case Else
                                ' Unknown parameters fall through to the general rule below.
                                Trace.WriteLine("sParameter")
                        End Select
                    End If
                End If
                ' Non-blank text gives Visible. Nothing, "" and whitespace stay Hidden.
                If Not String.IsNullOrWhiteSpace(StringValue) Then
                    returnValue = Visibility.Visible
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_StringToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_StringToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
