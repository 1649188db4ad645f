' Converts both ways between Visibility and Boolean, for an IsChecked binding. Visible maps to
' True and True maps to Visible. Every other value maps to False or Collapsed.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls

Namespace Converter
''' <summary>
''' This class converts the Visibility of a UI Element to a boolean - used as a IsChecked binding for the Hide button
''' </summary>
''' <remarks></remarks>
Public Class Converter_VisibilityToBool : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim ConvertRueckgabe As Object

        ' The type check guards the cast, so no exception handling is needed. Nothing or a
        ' non-Visibility value gives False.
        If TypeOf (value) Is Visibility Then
            ' Hidden and Collapsed both give False. Because ConvertBack turns False into
            ' Collapsed, a source set to Hidden comes back as Collapsed after a round trip.
            ConvertRueckgabe = CType(value, Visibility) = Visibility.Visible
        Else
            ConvertRueckgabe = False
        End If

        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim visible As Boolean = False

        ' Only a real Boolean is read. Nothing or any other type counts as not visible and yields
        ' Collapsed.
        If TypeOf (value) Is Boolean Then
            visible = CBool(value)
        End If

        Return If(visible, Visibility.Visible, Visibility.Collapsed)
    End Function

End Class
End Namespace
