Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.MTObservableCollection


Namespace Converter
''' <summary>
''' Weil Children einer beliebig aufeinander folgenden Kombination von Gewindering, Kegel, Kugel, Zylinder, ... bestehen kann, muss jeweils angegeben werden, welcher Typ in das CSV Feature geschrieben werden soll
''' Dies ist die Viewmodell Auflösung einer Kombination aus CSV_FeatureType (experimentell), Child Type und Kind (Nominal oder Actual)
''' </summary>
''' <remarks></remarks>
Public Class Converter_StandardPart_Test : Implements IValueConverter

    ''' <summary>
    ''' Returns VM_Children of the feature's standard part for use as an ItemsSource. Null, a value
    ''' that is not a feature, or a feature without a standard part all give null, which leaves the
    ''' list empty.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim ConvertRueckgabe As Object = Nothing
        Try
            If value Is Nothing Then
                ConvertRueckgabe = Nothing
                Exit Try
            End If

            ' TryCast rather than CType, so a value of the wrong type yields null without a
            ' message box.
            Dim Feature As ViewModel.ViewModel_CSVFeature = TryCast(value, ViewModel.ViewModel_CSVFeature)
            If Feature IsNot Nothing Then
                If Feature.VM_StandardPart IsNot Nothing Then
                    ConvertRueckgabe = Feature.VM_StandardPart.VM_Children
                End If
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_StandardPart_Test - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_StandardPart_Test - ConvertBack()")
    End Function
End Class
End Namespace
