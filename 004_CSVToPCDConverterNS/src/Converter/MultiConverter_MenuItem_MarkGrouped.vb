' Shows a menu entry when values(0) converts to True, provided a second value of type
' ViewModel_Settings is present. A null array, a null first value, fewer than two values, or a
' second value of another type give Hidden. The settings object is only type-checked, never read.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Imports CSVToPCDConverter_NS.ViewModel

Namespace Converter
    Public Class MultiConverter_MenuItem_MarkGrouped : Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim objReturn As Object = Visibility.Hidden

            Try
                Dim enum_MenuEntry As String = String.Empty

                If values Is Nothing Then Return Visibility.Hidden
                If values(0) Is Nothing Then Return objReturn
                ' An empty array already fails on values(0) above, before this count check runs,
                ' and that exception goes to the warning box.
                If values.Count < 2 Then Return objReturn
                If Not TypeOf values(1) Is ViewModel_Settings Then Return objReturn

                Dim isMarked As Boolean

                ' There is no inner Catch here, so a value CBool rejects is shown in the warning
                ' box and Hidden is returned.
                isMarked = CBool(values(0))
                If isMarked Then
                    Return Visibility.Visible
                Else
                    enum_MenuEntry = parameter.ToString
                End If


            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "MultiConverter_MenuItem_MarkGrouped - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return objReturn
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            ' Throws, so this converter suits only a one-way binding.
            Throw New NotImplementedException("MultiConverter_MenuItem_MarkGrouped - ConvertBack()")
        End Function
    End Class
End Namespace
