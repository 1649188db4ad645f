' Shows the standard parts tab only when the count in values(0) is above zero. A zero or negative
' count, and a value that cannot be read as an integer, both give Collapsed.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib

Namespace Converter
''' <summary>
''' Bind to TabControl of StandardParts visible if > 0
''' </summary>
''' <remarks></remarks>
Public Class Converter_StandardPartsToVisibility : Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Collapsed is the default, so any path that does not reach a positive count keeps the tab
        ' collapsed.
        Dim ConvertRueckgabe As Object = Visibility.Collapsed

        Try
            Dim StandardPartsCount As Integer

            Try
                ' CInt rounds to the nearest integer, with halves going to the even one. So 0.4
                ' gives 0 (Collapsed), 0.6 gives 1 (Visible), and Nothing gives 0.
                StandardPartsCount = CInt(values(0))

            Catch ex As Exception
                ConvertRueckgabe = ConvertRueckgabe
                ' Exit Try leaves only the inner Try. The count check below still runs with
                ' StandardPartsCount at its default of 0, which keeps Collapsed, and no message is
                ' shown.
                Exit Try
            End Try

            If StandardPartsCount > 0 Then
                ConvertRueckgabe = Visibility.Visible
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_StandardPart_EditExisting - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        ' Nothing is returned, and no value is written back to the bound sources by this
        ' converter.
        Dim ConvertRueckgabe() As Object = Nothing
        Return ConvertRueckgabe
    End Function
End Class
End Namespace
