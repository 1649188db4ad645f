' Turns a Boolean into a Visibility. A true value takes the visibility named in the converter
' parameter, and a false value always gives Visible. Option Compare Text makes the parameter names
' match regardless of case.
Option Compare Text
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib

Namespace Converter
''' <summary>
''' if true then the visibility given by the parameter (Hidden, Collapsed or Visible), if false then visible
''' </summary>
''' <remarks></remarks>
Public Class Converter_TrueToVisibility : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Visible is the default. It covers false input, a missing or unknown parameter, and any
        ' exception.
        Dim ConvertRueckgabe As Object = Visibility.Visible

        Try
            Dim param As String = String.Empty
            ' Example: True with "collapsed" gives Collapsed, and True with "Hidden" gives Hidden.
            ' True with "Shown" or with no parameter gives Visible, and so does False with any
            ' parameter.
            If CBool(value) AndAlso parameter IsNot Nothing Then
                ' CStr throws for a parameter that has no string conversion. The warning is shown
                ' and the result stays Visible.
                param = CStr(parameter)

                If param = "Hidden" Then
                    ConvertRueckgabe = Visibility.Hidden
                    ' Returning here skips the later checks, so only the first matching name
                    ' decides the result.
                    Return ConvertRueckgabe
                End If
                If param = "Collapsed" Then
                    ConvertRueckgabe = Visibility.Collapsed
                    Return ConvertRueckgabe
                End If
                If param = "Visible" Then
                    ConvertRueckgabe = Visibility.Visible
                End If
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_TrueToVisibilityHidden - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_TrueToVisibilityHidden - ConvertBack()")
    End Function

End Class
End Namespace
