' Passes a ViewModel_AvalonFile through a binding in both directions and stops everything else.
' Any other value, including Nothing, returns Binding.DoNothing, so the other side keeps its
' current value instead of being cleared.
Imports System.Windows.Data
Imports System.Globalization


Namespace Converter

Public Class Converter_ActiveDocument
    Implements IValueConverter


#Region "Converter Convert ConvertBack"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim outputVMFile As Object

        If TypeOf value Is ViewModel.ViewModel_AvalonFile Then
            outputVMFile = value

        Else
            outputVMFile = Binding.DoNothing
        End If

        Return outputVMFile
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim outputVMFile As Object

        ' The same filter applies on the way back, so only a ViewModel_AvalonFile is written to
        ' the source property.
        If TypeOf value Is ViewModel.ViewModel_AvalonFile Then
            outputVMFile = value

        Else
            outputVMFile = Binding.DoNothing
        End If

        Return outputVMFile
    End Function


#End Region 'Converter Convert ConvertBack



End Class
End Namespace
