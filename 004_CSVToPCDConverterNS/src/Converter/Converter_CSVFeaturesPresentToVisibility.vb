' Turns an item count into Visibility: any count above zero shows the element, and zero or less
' collapses it. The parameter is read and compared with a few sender names, but none of those
' branches changes the result. A value that CInt cannot convert raises an exception, which is
' shown in a warning box, and the element stays Collapsed.
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib

Namespace Converter

    ''' <summary>
    ''' Converter to toggle visibility of Controls, if there are Elements present in a List.
    ''' </summary>
    Public Class Converter_CSVFeaturesPresentToVisibility
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
                                               Implements IValueConverter.Convert

            ' Collapsed is the default, so both a zero count and a failed conversion hide the
            ' element.
            Dim vis As Object = System.Windows.Visibility.Collapsed

            Try

                ' CInt turns Nothing into 0 and rounds fractions, so 0.4 gives 0 (Collapsed) and
                ' 0.6 gives 1 (Visible).
                Dim cnt As Integer = CInt(value)

                ' Parameter:
                Dim senderElement As String = String.Empty

                If parameter IsNot Nothing Then
                    senderElement = CStr(parameter)
                End If

                If String.Equals(senderElement, "UcCreateFeatures") Then
                ElseIf String.IsNullOrEmpty(senderElement) Then
                ElseIf String.Equals(senderElement, "CollectionView_POPointFeatures.Count") Then
                End If

                ' Negative counts are treated like zero and leave the element Collapsed.
                If (cnt > 0) Then
                    vis = System.Windows.Visibility.Visible
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_CSVFeaturesPresentToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return vis
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
                                                                                                        As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException($"Converter_CSVFeaturesPresentToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
