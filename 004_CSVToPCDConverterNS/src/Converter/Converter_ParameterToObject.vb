Option Compare Text
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports System.Windows.Data
Namespace Converter
    ''' <summary>
    ''' Turns a value into a Boolean chosen by the parameter name. Option Compare Text makes the
    ''' name matching case-insensitive.
    ''' </summary>
    Public Class Converter_ParameterToObject
        Implements System.Windows.Data.IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            'Input: Value; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Returns: A converted value. If the method returns null, the valid null value is used.

            Dim ReturnValue As Object = Nothing
            Dim ParameterWithoutScheme As String = String.Empty
            Try
                ' This check comes before the parameter is read, so a Nothing value always gives
                ' False.
                If value Is Nothing Then
                    ReturnValue = False
                    Return ReturnValue
                End If


                ' A Nothing parameter throws here and ends in the message box with a result of
                ' Nothing.
                ParameterWithoutScheme = parameter.ToString
                Select Case ParameterWithoutScheme

                    Case "IsEnabledProcessPartProgramButton"
                        ' CBool accepts Booleans, numbers and the strings "True"/"False". Other
                        ' input throws, shows the message and returns Nothing.
                        ReturnValue = CBool(value)

                    Case "TrueFalseToggle"
                        ReturnValue = Not CBool(value)

                    ' Unknown parameter names give Nothing.
                    Case Else
                        ReturnValue = Nothing
                End Select


            Catch ex As Exception
                CustomMessageBox.Show(ex.Message & vbNewLine & ParameterWithoutScheme, "Converter_ParameterToObject - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_ParameterToObject - ConvertBack()")
        End Function
    End Class
End Namespace
