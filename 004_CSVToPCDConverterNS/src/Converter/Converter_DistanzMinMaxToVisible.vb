Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports System.Windows

Namespace Converter

    ''' <summary>
    ''' Counterpart to Converter_DistanzMinMaxToCollapsed: Visible only for DISTANZMAX and DISTANZMIN,
    ''' Collapsed otherwise.
    ''' </summary>
    Public Class Converter_DistanzMinMaxToVisible
        Implements IValueConverter

        ''' <summary>
        ''' Converter to make the textboxes for Nominal, Max and Min visible in the array-distance-case.
        ''' </summary>
        ''' <param name="value">Characteristic type as ENUM_MERKMALART.</param>
        ''' <param name="targetType"></param>
        ''' <param name="parameter"></param>
        ''' <param name="culture"></param>
        ''' <returns></returns>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
            Implements IValueConverter.Convert

            Dim vis As Object = Visibility.Collapsed

            Try
                ' An undefined integer casts without error and matches no case, so it stays
                ' Collapsed. An unconvertible value is caught and also stays Collapsed.
                Dim config As ENUM_MERKMALART = CType(CInt(value), ENUM_MERKMALART)
                Select Case config
                    Case ENUM_MERKMALART.DISTANZMAX, ENUM_MERKMALART.DISTANZMIN
                        vis = Visibility.Visible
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
