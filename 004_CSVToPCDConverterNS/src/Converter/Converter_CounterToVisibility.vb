' Converts a bound value to Visibility, with the behavior chosen by the converter parameter.
' Nothing always collapses the element. Each known parameter either decides the result and leaves
' the Try at once, or falls through to the general rule at the end, which shows the element for a
' count above zero. Option Compare Text makes the parameter match case-insensitive.
Option Compare Text
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter

    ''' <summary>
    ''' Converter to toggle visibility of Controls, if there are Elements present in a List.
    ''' </summary>
    Public Class Converter_CounterToVisibility
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert

            Dim vis As Object = System.Windows.Visibility.Collapsed


            Try

                ' The Nothing check comes first, so no CInt or TypeOf test runs on a missing
                ' value.
                If value Is Nothing Then
                    vis = System.Windows.Visibility.Collapsed
                    Exit Try
                End If

                ' CStr turns a Nothing parameter into Nothing, which the IsNullOrEmpty check then
                ' routes to the general rule.
                Dim sParameter As String = CStr(parameter)

                If Not String.IsNullOrEmpty(sParameter) Then
                    Select Case sParameter

                        ' A count of zero or less falls through to the general rule, which gives
                        ' the same Collapsed result.
                        Case "MoveLinesPresenter"
                            If CInt(value) > 0 Then
                                vis = System.Windows.Visibility.Visible
                                Exit Try
                            End If

                        Case "SelectedItem"
                            ' Here the value is an object, not a count, and any
                            ' ViewModel_FeatureAndOperation shows the element. Other objects reach
                            ' the CInt below, so they must then convert to Integer or the warning
                            ' box appears.
                            Dim fao As ViewModel_FeatureAndOperation = TryCast(value, ViewModel_FeatureAndOperation)
                            If fao IsNot Nothing Then
                                vis = System.Windows.Visibility.Visible
                                Exit Try
                            End If
                            ' otherwise it will be handled in general code

                        Case "ViewModel_MST"
                            If CInt(value) > 0 Then
                                vis = System.Windows.Visibility.Visible
                            Else
                                vis = System.Windows.Visibility.Collapsed
                            End If
                            Exit Try

                        ' The threshold is above one, so 1 gives Collapsed and 2 gives Visible.
                        Case "AllowedMatchTypesArray"
                            If CInt(value) > 1 Then
                                vis = System.Windows.Visibility.Visible
                            Else
                                vis = System.Windows.Visibility.Collapsed
                            End If
                            Exit Try

                    End Select
                End If

                ' Reached with no parameter, an unknown parameter, or one of the fall-through
                ' cases; for example, 5 gives Visible and 0 stays Collapsed.
                If CInt(value) > 0 Then
                    vis = System.Windows.Visibility.Visible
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
