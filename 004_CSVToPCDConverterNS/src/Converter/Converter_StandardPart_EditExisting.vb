' Reads the standard part type from values(0) and the standard part view model from values(1),
' then returns the child view model of that part that matches the type. For GEWINDESTIFT, a
' missing child is created on the spot and stored in the part. It gets D from the part's Zylinder
' child and 0 for DA and T. For every other type, the stored child is returned as it is, which can
' be Nothing. Reading the inputs fails silently, while a failure in the type switch shows a
' warning box. ConvertBack returns Nothing.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib

Namespace Converter
''' <summary>
''' Anhand des Typs des StandardPartSchlüssels und des Get-Only StandardPart.Typ ermitteln, ob ein existierendes StandardPart vorhanden ist.
''' Wenn ja, dieses zurückgeben -> anzeigen.
''' Wenn nein, ein neues StandardPart des Typs anzeigen -> neues StandardPart, welches aber nicht dem Standardpart zugewiesen ist.
''' </summary>
''' <remarks></remarks>
Public Class Converter_StandardPart_EditExisting : Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Dim ConvertRueckgabe As Object = Nothing

        Try
            Dim StandardPartSchlüsselTyp As NORMTEILTYP
            Dim StandardPartViewObjekt As ViewModel.ViewModel_StandardPart
            ' DA and T are never changed after this, so a created Gewindestift always starts with
            ' DA = 0 and T = 0. Only D can take a value from the Zylinder child.
            Dim DA As Double = 0
            Dim T As Double = 0
            Dim D As Double = 0

            Try
                ' A failed cast is caught locally. That Catch returns at once, so the Select Case
                ' below does not run.
                StandardPartSchlüsselTyp = CType(values(0), NORMTEILTYP)
                ' If values(1) is Nothing, CType yields Nothing, and the next line throws
                ' NullReferenceException. Fewer than two values throws an index error instead.
                ' Both cases end in the inner Catch.
                StandardPartViewObjekt = CType(values(1), ViewModel.ViewModel_StandardPart)

                'Workaround to get MasterDrehdorn of Zylinder into the DK of Children standard parts of KK
                If StandardPartViewObjekt.VM_StandartPart_Zylinder IsNot Nothing Then
                    ' Example: a Zylinder child with D = 12.5 and a GEWINDESTIFT key with no
                    ' Gewindestift child give a new Gewindestift with D = 12.5, DA = 0 and T = 0.
                    ' Without a Zylinder child, D stays 0.
                    D = StandardPartViewObjekt.VM_StandartPart_Zylinder.D
                End If

            Catch ex As Exception
                ' Unlike the outer Catch, this path shows no message box. A missing or wrong input
                ' just makes the binding receive Nothing.
                ConvertRueckgabe = ConvertRueckgabe
                Return ConvertRueckgabe

            End Try

            ' A key type outside the seven cases matches nothing and leaves Nothing as the result.
            Select Case StandardPartSchlüsselTyp
                Case NORMTEILTYP.GEWINDE
                    ConvertRueckgabe = StandardPartViewObjekt.VM_StandartPart_Gewinde
                    Exit Try

                Case NORMTEILTYP.GEWINDESTIFT
                    ' A child is created only when none exists. An existing Gewindestift, with the
                    ' values already edited into it, is returned unchanged and not reseeded from
                    ' the Zylinder.
                    If StandardPartViewObjekt.VM_StandartPart_Gewindestift Is Nothing Then
                        Dim ProvGewindestift As New Gewindestift
                        ProvGewindestift.DA = DA
                        ProvGewindestift.T = T
                        ProvGewindestift.D = D
                        ' Setting the property here means this conversion changes the view model,
                        ' not just reads it. The owning StandardPartViewObjekt is passed as the
                        ' second constructor argument.
                        StandardPartViewObjekt.VM_StandartPart_Gewindestift = New ViewModel.ViewModel_StandartPart_Gewindestift(ProvGewindestift, StandardPartViewObjekt)

                    End If

                    ' The property is read back after it may have been set, so the binding gets
                    ' the object just stored in the part.
                    ConvertRueckgabe = StandardPartViewObjekt.VM_StandartPart_Gewindestift
                    Exit Try

                Case NORMTEILTYP.KEGEL
                    ConvertRueckgabe = StandardPartViewObjekt.VM_StandartPart_Kegel
                    Exit Try

                Case NORMTEILTYP.KUGEL
                    ConvertRueckgabe = StandardPartViewObjekt.VM_StandartPart_Kugel
                    Exit Try

                Case NORMTEILTYP.ZYLINDER
                    ConvertRueckgabe = StandardPartViewObjekt.VM_StandartPart_Zylinder
                    Exit Try

                Case NORMTEILTYP.TBOLT
                    ConvertRueckgabe = StandardPartViewObjekt.VM_StandartPart_TBolt
                    Exit Try

                Case NORMTEILTYP.HUTMUTTER
                    ConvertRueckgabe = StandardPartViewObjekt.VM_StandartPart_Hutmutter
                    Exit Try

            End Select


        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Converter_StandardPart_EditExisting - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        ' Nothing is returned, and no value is written back to either source by this converter.
        Dim ConvertRueckgabe() As Object = Nothing
        Return ConvertRueckgabe
    End Function
End Class
End Namespace
