' Negates a bound Boolean for one-way bindings.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib

Namespace Converter
''' <summary>
''' if true then false, if false then true   
''' </summary>
''' <remarks></remarks>
Public Class Converter_TrueToFalse : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' True is the starting result. So False, 0 and Nothing give True, and a value CBool
        ' rejects also ends as True once the warning has been shown.
        Dim ConvertRueckgabe As Object = True

        Try
            ' CBool accepts Booleans, numbers and strings such as "True". Any nonzero number
            ' counts as true, so 2 or "-1" give False.
            If CBool(value) Then
                ConvertRueckgabe = False
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_TrueToFalse - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_TrueToFalse - ConvertBack()")
    End Function
End Class
End Namespace
