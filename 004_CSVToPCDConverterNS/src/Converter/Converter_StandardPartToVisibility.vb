' Makes an element Visible only when the bound CSV feature has a standard part view model. A null
' value, a feature without a standard part, and any value that fails the cast all give Collapsed.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib


Namespace Converter
''' <summary>
''' Returns Visible if the CSV feature has a standard part
''' </summary>
''' <remarks></remarks>
Public Class Converter_StandardPartToVisibility : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim ConvertReturn As Object = Visibility.Collapsed

        Try
            ' Without this early exit, CType(Nothing) would give Nothing, and reading
            ' VM_StandardPart from it would throw. That would show a warning box for every empty
            ' binding.
            If value Is Nothing Then
                ConvertReturn = Visibility.Collapsed
                Exit Try

            End If

            ' The cast throws for any value that is not a ViewModel_CSVFeature. The warning is
            ' then shown, and Collapsed stays as the result.
            If CType(value, ViewModel.ViewModel_CSVFeature).VM_StandardPart IsNot Nothing Then
                ConvertReturn = Visibility.Visible
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_StandardPartToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        ' The result is Visibility.Visible or Visibility.Collapsed only. Hidden is never returned,
        ' so the hidden element gives up its layout space.
        Return ConvertReturn
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        Return New NotImplementedException("Converter_StandardPartToVisibility - ConvertBack()")

    End Function
End Class

End Namespace
