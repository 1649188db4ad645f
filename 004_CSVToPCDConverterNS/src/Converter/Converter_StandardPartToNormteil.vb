' Returns the one child view model of a standard part view model that matches the part's own Typ,
' so that a control is bound to that part alone. There are seven supported types, each returning
' its own VM_StandartPart_ property. Nothing as input, a Typ without a case, or a failed cast
' gives Nothing. A failed cast also shows a warning box first.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Common.WpfCustomControlLib

Namespace Converter
''' <summary>
''' Im MeasureNominalActualView wird mehreren Controls ein ItemSource gebunden, dies setzt sich aus dem VM.VM_Children des CSV_FeatureType zusammen und dem konkreten Cast vom "Child" VM.
''' In Abhängigkeit von der ImageSource des StandardPartItemDefinitionControl.xaml welches dieses Binding bekommt wird der Cast festgelegt.
''' Damit wird nur ein Teil des VM.VM_Children als ItemSource gebunden.
''' </summary>
''' <remarks></remarks>
Public Class Converter_StandardPartToNormteil : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Nothing is the result for a null input, for a Typ that matches no case, and after an
        ' exception.
        Dim ConvertRueckgabe As Object = Nothing
        Try
            ' Returning early keeps the cast below from running on Nothing. It also means a
            ' binding that starts empty shows no warning box.
            If value Is Nothing Then
                ConvertRueckgabe = Nothing
                Exit Try
            End If

            ' CType throws InvalidCastException when the value is not a ViewModel_StandardPart.
            ' The Catch then shows the message, and the result stays Nothing.
            Dim StandardPartViewModel As ViewModel.ViewModel_StandardPart = CType(value, ViewModel.ViewModel_StandardPart)
            ' Example: with Typ KEGEL the result is VM_StandartPart_Kegel. The property is
            ' returned without a check, so if it holds Nothing the binding receives Nothing.
            Select Case StandardPartViewModel.Typ
                Case ViewModel.ENUM_NORMTEIL.GEWINDE
                    ConvertRueckgabe = StandardPartViewModel.VM_StandartPart_Gewinde
                    ' Exit Try jumps past the End Try to the Return. The Catch is not run, so each
                    ' case ends with its own property as the result.
                    Exit Try
                Case ViewModel.ENUM_NORMTEIL.GEWINDESTIFT
                    ConvertRueckgabe = StandardPartViewModel.VM_StandartPart_Gewindestift
                    Exit Try
                Case ViewModel.ENUM_NORMTEIL.KEGEL
                    ConvertRueckgabe = StandardPartViewModel.VM_StandartPart_Kegel
                    Exit Try
                Case ViewModel.ENUM_NORMTEIL.KUGEL
                    ConvertRueckgabe = StandardPartViewModel.VM_StandartPart_Kugel
                    Exit Try
                Case ViewModel.ENUM_NORMTEIL.ZYLINDER
                    ConvertRueckgabe = StandardPartViewModel.VM_StandartPart_Zylinder
                    Exit Try
                Case ViewModel.ENUM_NORMTEIL.TBOLT
                    ConvertRueckgabe = StandardPartViewModel.VM_StandartPart_TBolt
                    Exit Try
                Case ViewModel.ENUM_NORMTEIL.HUTMUTTER
                    ConvertRueckgabe = StandardPartViewModel.VM_StandartPart_Hutmutter
                    Exit Try
            End Select

        Catch ex As Exception
            ' The caption names the converter and method, so a warning can be traced to this
            ' conversion.
            CustomMessageBox.Show(ex.Message, "Converter_StandardPartToNormteil - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_StandardPartToNormteil - ConvertBack()")
    End Function
End Class
End Namespace
