' Inverts a bound read-only flag into an enabled state: a true flag gives False and a false flag
' gives True.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib


Namespace Converter
''' <summary>
''' Need to inverse the ReadOnly true/false CheckBox Display
''' </summary>
''' <remarks></remarks>
Public Class Converter_ReadOnlyToIsEnabled : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' False is the starting result, so it is what remains when CBool throws for a value it
        ' cannot convert, such as a non-numeric string, after the warning box has been shown.
        Dim ConvertRueckgabe As Object = False
        Try
            ' CBool treats Nothing and 0 as False, so those inputs give True. Any nonzero number
            ' counts as true and returns False at once.
            If CBool(value) Then
                ConvertRueckgabe = False
                Return ConvertRueckgabe
            Else
                ConvertRueckgabe = True
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_ReadOnlyToIsEnabled - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_ReadOnlyToIsEnabled - ConvertBack()")
    End Function
End Class
End Namespace
