' Extracts the VM_StandardPart of a bound ViewModel_CSVFeature so a view can bind straight to it.
' Nothing, any other type, or a feature without a standard part yields Nothing. An exception while
' reading it is reported through DialogService.ShowError, and Nothing is returned.
Imports System.Globalization
Imports System.Windows.Data

Imports System.Windows
Imports WindowDialogServices


Namespace Converter
    Public Class Converter_VM_CSVOrOPR_StandardPart : Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim objReturn As Object = Nothing

            Try
                '-----------------------------------------------------------
                If value Is Nothing Then Return Nothing
                '-----------------------------------------------------------
                Dim objCSVFeature As CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature = TryCast(value, CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature)
                '-----------------------------------------------------------
                If objCSVFeature IsNot Nothing AndAlso objCSVFeature.VM_StandardPart IsNot Nothing Then
                    ' TryCast gives Nothing for a value of any other type instead of throwing, so
                    ' a wrongly typed value falls through to the Nothing result.
                    Return objCSVFeature.VM_StandardPart
                End If

            Catch ex As Exception
                DialogService.ShowError(ex.Message, "Converter_VM_CSVOrOPR_StandardPart - Convert()")
            End Try

            Return objReturn
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Returns an exception object as the value, and no reverse conversion takes place.
            Return New NotImplementedException("Converter_VM_CSVOrOPR_StandardPart - ConvertBack()")
        End Function

    End Class
End Namespace
