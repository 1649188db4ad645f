' Turns a ListBoxItem passed as the value into its 1-based row number in the ListBox that
' FindAncestor returns for it. Any other input, or no ListBox found, yields Nothing, and
' conversion back throws.
Imports Common.Helper.ListBoxHelper
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Namespace Converter
    Public Class Converter_ListItemToPosition
        Implements System.Windows.Data.IValueConverter


        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim item As ListBoxItem = TryCast(value, ListBoxItem)
            If item IsNot Nothing Then
                Dim parentListBox As ListBox = FindAncestor(Of ListBox)(item)
                If parentListBox IsNot Nothing Then
                    ' IndexOf matches the item's Content, not the container, so items with equal
                    ' content all get the first match's number. The third entry gives index 2,
                    ' shown as 3, and content that is not found gives 0.
                    Return parentListBox.Items.IndexOf(item.Content) + 1
                End If
            End If
            Return Nothing
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Throw New NotImplementedException
        End Function

    End Class
End Namespace
