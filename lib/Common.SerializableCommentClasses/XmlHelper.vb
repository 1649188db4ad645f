Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Common.SerializableCommentClasses.IPP_DMS

    ''' <summary>
    ''' Turns the classes stored in part-program comments into XML text and back. The text carries
    ''' no XML declaration and no namespace attributes; its lines are separated by LF, the
    ''' separator the comment commands use.
    ''' </summary>
    Public NotInheritable Class XmlHelper

        Private Sub New()
        End Sub

        ''' <summary>The XML of the object as one string, lines separated by LF.</summary>
        Public Shared Function ToPCDComment(obj As Object) As String
            Dim settings As New XmlWriterSettings With {.OmitXmlDeclaration = True, .Indent = True, .NewLineChars = vbLf, .Encoding = Encoding.UTF8}
            Dim ns As New XmlSerializerNamespaces
            ns.Add(String.Empty, String.Empty)
            Dim sb As New StringBuilder
            Using w = XmlWriter.Create(sb, settings)
                Dim serializer As New XmlSerializer(obj.GetType)
                serializer.Serialize(w, obj, ns)
            End Using
            Return sb.ToString
        End Function

        ''' <summary>The lines of the object's XML.</summary>
        Public Shared Function ToList(obj As Object) As List(Of String)
            Return ToPCDComment(obj).Split({vbLf}, StringSplitOptions.None).ToList
        End Function

        ''' <summary>Reads an object of type T from XML text, e.g. the text of a comment command.</summary>
        Public Shared Function FromXml(Of T)(xml As String) As T
            ' All whitespace is kept, so a line of blanks reads back as written.
            Using r As New XmlTextReader(New StringReader(xml)) With {.WhitespaceHandling = WhitespaceHandling.All}
                Return DirectCast(New XmlSerializer(GetType(T)).Deserialize(r), T)
            End Using
        End Function

    End Class

End Namespace
