' Checks a check box when the Name of the bound CultureInfo equals the culture name given as the
' converter parameter. For example, parameter de-DE against a culture whose Name is de-DE gives
' True. Any value that is not a CultureInfo, Nothing included, gives False.
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib

Namespace Converter

    ''' <summary>
    ''' Converter to set the State of CheckBoxes. If the Value is equal to the Parameter, which is created from
    ''' the Content of the checkBox, the checkBox is set an.
    ''' </summary>
    Public Class Converter_CultureToBoolean
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
           Implements IValueConverter.Convert
            Dim retValue As Object = False

            Try
                Dim binCulture As String = String.Empty

                If parameter IsNot Nothing Then
                    binCulture = CStr(parameter)
                End If

                ' TryCast returns Nothing instead of throwing for other types, so a wrong value
                ' type simply leaves the result False.
                Dim vmCulture As CultureInfo = TryCast(value, CultureInfo)

                If vmCulture IsNot Nothing Then
                    ' String.Equals compares ordinally, so letter case must match exactly: de-de
                    ' does not match de-DE.
                    If String.Equals(binCulture, vmCulture.Name) Then
                        retValue = True
                    End If
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_CultureToBoolean - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retValue
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
           As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException($"Converter_CultureToBoolean - ConvertBack()")
        End Function
    End Class
End Namespace
