Imports System.Xml.Serialization

Namespace Common.ProcessINSFile

    ''' <summary>Writes an object to an XML file and reads it back (XmlSerializer).</summary>
    Friend Module XmlFile

        ''' <summary>Writes the object to the file, replacing it.</summary>
        Friend Sub Save(Obj As Object, sFileName As String)
            Using sw As New IO.StreamWriter(sFileName, False, System.Text.Encoding.UTF8)
                Dim Serializer As New XmlSerializer(Obj.GetType)
                Serializer.Serialize(sw, Obj)
            End Using
        End Sub

        ''' <summary>The object stored in the file; Nothing when the file is missing, empty or holds no such object.</summary>
        Friend Function Load(Of T As Class)(sFileName As String) As T
            If String.IsNullOrEmpty(sFileName) OrElse Not IO.File.Exists(sFileName) Then Return Nothing
            Try
                Using sr As New IO.StreamReader(sFileName)
                    Return DirectCast(New XmlSerializer(GetType(T)).Deserialize(sr), T)
                End Using
            Catch ex As InvalidOperationException
                Trace.WriteLine($"XmlFile.Load - {sFileName}: {ex.Message}")
                Return Nothing
            End Try
        End Function

    End Module

End Namespace
