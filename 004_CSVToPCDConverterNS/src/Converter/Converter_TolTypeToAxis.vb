' Maps a tolerance type number, compared in its string form, to a one-letter axis label. 10, 11,
' 12 and 13 give X, Y, Z and L; 2 gives P and 4 gives B. Any other value gives "??".
Option Compare Text
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib


Namespace Converter
''' <summary>
''' Converts the number of the tolerance type to the letter of its axis.
''' 10 = X, 11 = Y, 12 = Z, 13 = L, 2 = P, 4 = B, all others = ??
''' </summary>
''' <remarks></remarks>
Public Class Converter_TolTypeToAxis : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Visibility.Collapsed is the result only when CStr throws, for example for an object with
        ' no string conversion. A text target then receives a Visibility value instead of a
        ' letter.
        Dim ConvertRueckgabe As Object = Visibility.Collapsed

        Try
            ' Matching is on the string, so the integer 10, the Double 10.0 and the string "10"
            ' all give "X". A string such as " 10" or "010" gives "??", and so does Nothing.
            Select Case CStr(value)
                Case "10" : ConvertRueckgabe = "X"
                Case "11" : ConvertRueckgabe = "Y"
                Case "12" : ConvertRueckgabe = "Z"
                Case "13" : ConvertRueckgabe = "L"
                Case "2" : ConvertRueckgabe = "P"
                Case "4" : ConvertRueckgabe = "B"
                Case Else : ConvertRueckgabe = "??"
            End Select

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_TolTypeToAxis - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_TolTypeToAxis - ConvertBack()")
    End Function

End Class

End Namespace
