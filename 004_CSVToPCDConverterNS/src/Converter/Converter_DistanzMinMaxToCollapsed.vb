' Collapses the nominal, max and min inputs when the bound characteristic type is DISTANZMAX or
' DISTANZMIN, and shows them for every other type. The value goes through CInt before being cast
' to ENUM_MERKMALART, so a boxed enum, an integer or a numeric string are all accepted.
' Converter_DistanzMinMaxToVisible uses the same test with the opposite results.
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports System.Windows


Namespace Converter

    Public Class Converter_DistanzMinMaxToCollapsed
        Implements IValueConverter

        ''' <summary>
        ''' Converter to collapse the textboxes for Nominal, Max and Min in the array-distance-case.
        ''' </summary>
        ''' <param name="value">Characteristic type as ENUM_MERKMALART.</param>
        ''' <param name="targetType"></param>
        ''' <param name="parameter"></param>
        ''' <param name="culture"></param>
        ''' <returns></returns>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert

            ' Visible is the default, so after the warning for an unconvertible value the inputs
            ' stay shown.
            Dim vis As Object = Visibility.Visible

            Try
                ' The cast does not check that the number is a defined member, so an undefined
                ' number misses both cases and stays Visible.
                Dim config As ENUM_MERKMALART = CType(CInt(value), ENUM_MERKMALART)
                Select Case config
                    Case ENUM_MERKMALART.DISTANZMAX, ENUM_MERKMALART.DISTANZMIN
                        vis = Visibility.Collapsed
                End Select

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, $"Converter_DistanzArtToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return vis
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
            As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException($"Converter_DistanzArtToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
