' Decides whether one characteristic of the IPP properties view model is shown. The bound value
' must be a ViewModel_Chacteristic whose IsVisible flag is set and whose Characteristic text is
' non-empty; only then is the result Visible. Anything else, including Nothing or another type,
' stays Hidden, so the element keeps its layout space.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
Public Class Converter_IXVIVANIppCharacteristicToVisibility
    Implements IValueConverter


#Region "Converter Convert ConvertBack"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim outputVisibility As Object = Visibility.Hidden
        Try
            Dim OutputString As String = String.Empty
            Dim characteristic As ViewModel.ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic = TryCast(value, ViewModel.ViewModel_IXVIVANIppProperties.ViewModel_Chacteristic)
            ' TryCast yields Nothing for a wrong type, and AndAlso then skips the property reads;
            ' for example, IsVisible True with Characteristic "" still gives Hidden.
            If characteristic IsNot Nothing AndAlso characteristic.IsVisible AndAlso Not String.IsNullOrEmpty(characteristic.Characteristic) Then
                outputVisibility = Visibility.Visible
            End If
        Catch ex As System.Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_IXVIVANIppCharacteristicToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


        Return outputVisibility
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_IXVIVANIppCharacteristicToVisibility - ConvertBack()")
    End Function
#End Region 'Converter Convert ConvertBack
End Class
End Namespace
