' Maps a standard part type to the image that shows its definition. A new ImageSource is built
' from a relative path with ImageSourceConverter. Four types (GEWINDE, KEGEL, KUGEL and ZYLINDER)
' have an image. GEWINDESTIFT, TBOLT, HUTMUTTER and any other value give Nothing, and the target
' then shows no image.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib


Namespace Converter
''' <summary>
''' Converts the type of a standard part to the image of its definition
''' </summary>
''' <remarks></remarks>
Public Class Converter_StandardPartTypeToImage : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Nothing stays the result for types without a case and after an exception.
        Dim ConvertRueckgabe As Object = Nothing
        Try
            ' CType accepts the enum itself or its underlying integer. Nothing converts to zero,
            ' which matches a case only if one of the four listed members has that value.
            Select Case CType(value, ProcessINSFile.NORMTEILTYP)
                Case ProcessINSFile.NORMTEILTYP.GEWINDE
                    ' A new ImageSourceConverter is created and the path is parsed again on every
                    ' conversion. This means each update of the binding produces a new image
                    ' object. The Gewinde image is the only one that uses file _2, while the
                    ' others use _1.
                    ConvertRueckgabe = New ImageSourceConverter().ConvertFromString("../../Inkscape/Gewinde_Definition_2.png")
                    Exit Try
                Case ProcessINSFile.NORMTEILTYP.KEGEL
                    ConvertRueckgabe = New ImageSourceConverter().ConvertFromString("../../Inkscape/Kegel_Definition_1.png")
                    Exit Try
                Case ProcessINSFile.NORMTEILTYP.KUGEL
                    ConvertRueckgabe = New ImageSourceConverter().ConvertFromString("../../Inkscape/Kugel_Definition_1.png")
                    Exit Try
                Case ProcessINSFile.NORMTEILTYP.ZYLINDER
                    ConvertRueckgabe = New ImageSourceConverter().ConvertFromString("../../Inkscape/Zylinder_Definition_1.png")
                    Exit Try
            End Select
        Catch ex As Exception
            ' A failure while building the image lands here. The warning is shown and the target
            ' gets Nothing.
            CustomMessageBox.Show(ex.Message, "Converter_StandardPartTypeToImage - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return ConvertRueckgabe
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return New NotImplementedException("Converter_StandardPartTypeToImage - ConvertBack()")
    End Function
End Class
End Namespace
