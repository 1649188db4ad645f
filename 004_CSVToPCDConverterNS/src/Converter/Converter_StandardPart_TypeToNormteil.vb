' Turns a standard part type into a new child view model of that type, wrapping a new default
' model. There are seven supported types, each case returning at once. Nothing is passed as the
' second argument, and a type outside the seven cases gives Nothing. Errors are reported through
' WindowDialogServices.DialogService.ShowError rather than CustomMessageBox.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib
Imports Common.ProcessINSFile.ProcessINSFile


Namespace Converter
''' <summary>
''' Unlike Converter_StandardPart_EditExisting, this converter never reads an existing standard part
''' view model. Its result depends only on the type value.
''' </summary>
Public Class Converter_StandardPart_TypeToNormteil : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Nothing is the result when the type matches no case or the conversion throws.
        Dim ConvertRueckgabe As Object = Nothing
        Try
            ' CType accepts the enum or its underlying integer. Nothing converts to zero and
            ' matches a case only if a listed member has that value.
            Select Case CType(value, NORMTEILTYP)
                Case NORMTEILTYP.GEWINDE
                    ' Nothing goes where Converter_StandardPart_EditExisting passes the owning
                    ' standard part view model. Each update of the binding builds a new object, so
                    ' values entered into an earlier one are not kept by this converter.
                    Dim neueNorm As New ViewModel.ViewModel_StandartPart_Gewinde(New Gewinde, Nothing)
                    ConvertRueckgabe = neueNorm
                    Return ConvertRueckgabe
                Case NORMTEILTYP.GEWINDESTIFT
                    Dim neueNorm As New ViewModel.ViewModel_StandartPart_Gewindestift(New Gewindestift, Nothing)
                    ConvertRueckgabe = neueNorm
                    Return ConvertRueckgabe
                Case NORMTEILTYP.KEGEL
                    Dim neueNorm As New ViewModel.ViewModel_StandartPart_Kegel(New Kegel, Nothing)
                    ConvertRueckgabe = neueNorm
                    Return ConvertRueckgabe
                Case NORMTEILTYP.KUGEL
                    Dim neueNorm As New ViewModel.ViewModel_StandartPart_Kugel(New Kugel, Nothing)
                    ConvertRueckgabe = neueNorm
                    Return ConvertRueckgabe
                Case NORMTEILTYP.ZYLINDER
                    Dim neueNorm As New ViewModel.ViewModel_StandartPart_Zylinder(New Zylinder, Nothing)
                    ConvertRueckgabe = neueNorm
                    Return ConvertRueckgabe
                Case NORMTEILTYP.TBOLT
                    Dim neueNorm As New ViewModel.ViewModel_StandartPart_TBolt(New TBolt, Nothing)
                    ConvertRueckgabe = neueNorm
                    Return ConvertRueckgabe
                Case NORMTEILTYP.HUTMUTTER
                    Dim neueNorm As New ViewModel.ViewModel_StandartPart_Hutmutter(New Hutmutter, Nothing)
                    ConvertRueckgabe = neueNorm
                    Return ConvertRueckgabe
            End Select
        Catch ex As Exception
            ' The caption names the converter and method, so the error can be traced to this
            ' conversion.
            WindowDialogServices.DialogService.ShowError(ex.Message, "Converter_StandardPart_TypeToNormteil - Convert()")
        End Try
        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_StandardPart_TypeToNormteil - ConvertBack()")
    End Function
End Class
End Namespace
