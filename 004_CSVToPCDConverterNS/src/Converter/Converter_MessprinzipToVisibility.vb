Option Compare Text
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace Converter
    ''' <summary>
    ''' Converter für die Anzeige einer
    ''' Bemaßungs Ausgabe Liste
    ''' </summary>
    Public Class Converter_MessprinzipToVisibility
        Implements IValueConverter

        ''' <summary>
        ''' Visible only for the strategy names listed. Option Compare Text makes the matching
        ''' case-insensitive. Everything else stays Hidden and keeps its layout space.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert

            'Input: Value As Object; source value produced by the binding source.
            'Input: TargetType; The type of the binding target property.
            'Input: Parameter; The converter parameter to use.
            'Input: Culture; The culture to use in the converter.
            'Output: A converted value. If the method returns null, the valid null value is used.

            Dim ReturnValue As Object = Visibility.Hidden
            Try

                ' A value that is not a ViewModel_CSVFeature gives Hidden without an error.
                Dim VM_CSVFeature As ViewModel.ViewModel_CSVFeature = TryCast(value, ViewModel.ViewModel_CSVFeature)
                If VM_CSVFeature IsNot Nothing Then

                    ' A Nothing VM_CSV_MST throws and ends in the message box with Hidden. A
                    ' Nothing StrategyName matches none of the names.
                    Select Case VM_CSVFeature.VM_CSV_MST.StrategyName
                        ' A new strategy only shows the element once its name is added to this
                        ' list.
                        Case "TELRILIN_LA", "TELRILIN_LB", "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_LF", "TELRILIN_LG", "TELRILIN_CA"
                            ReturnValue = Visibility.Visible
                    End Select

                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "Converter_MessprinzipToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return ReturnValue

        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_MessprinzipToVisibility - ConvertBack()")
        End Function
    End Class
End Namespace
