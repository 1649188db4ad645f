' Maps a count to Visibility: Visible above zero, Collapsed otherwise. Two parameter values are
' recognized by the Select Case, but neither branch changes vis, so the parameter has no bearing
' on the result. Option Compare Text would make those cases match regardless of letter case.
Option Compare Text
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports System.Windows

Namespace Converter

    Public Class Converter_CounterPPFeaturesToVisibility
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert

            ' Collapsed is kept when the count is zero or negative, or when CInt throws.
            Dim vis As Object = Visibility.Collapsed

            ' Parameter:
            Dim visibilityCase As String

            Try

                ' CInt runs before the parameter is looked at, so an unconvertible value skips the
                ' rest of the Try and goes straight to the warning box.
                Dim cnt As Integer = CInt(value)

                If parameter IsNot Nothing Then
                    visibilityCase = CStr(parameter)
                    Select Case visibilityCase
                        Case "ColumnUpdateCase_Visibility"
                        Case "ColumnIndexInPP_Visibility"
                    End Select
                End If

                If cnt > 0 Then
                    vis = Visibility.Visible
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_CounterToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return vis
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
            As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException($"Converter_CounterToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
