' Shows an element only when the bound features-and-operations view model reports change items;
' any other value, including Nothing, gives Collapsed. When there are no change items, Convert
' also sets IsChangeFeaturesFilterSelected to False, so the change-features filter cannot stay
' selected while its control is hidden.
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
    Public Class Converter_HasChangeItemsToVisibility
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim result As Object = Visibility.Collapsed

            Try
                Dim Name = String.Empty

                ' TryCast gives Nothing for any other type, so the binding must supply the view
                ' model itself, not one of its properties.
                Dim _VM As ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder = TryCast(value, ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder)
                If _VM Is Nothing Then
                    Return result
                End If

                If _VM.HasChangeItems = True Then
                    result = Visibility.Visible
                Else
                    ' This write to the view model happens on every evaluation that finds no
                    ' change items, not only the first.
                    _VM.IsChangeFeaturesFilterSelected = False
                End If

            Catch ex As Exception
                ' After the message box, the method still returns whatever result holds at that
                ' point.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_HasChangeItemsToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return result
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return New NotImplementedException("Converter_HasChangeItemsToVisibility - ConvertBack()")
        End Function

    End Class
End Namespace
