' Saves and loads a whole list of changes as one XML file, using a serializer built for this list
' type; loading returns a new list rather than filling the current one.
Imports System.IO
Imports System.Xml.Serialization
Imports CSVToPCDConverter_NS.ViewModel

Public Class ClsChanges
    Inherits List(Of ClsChange)

    ''' <summary>
    ''' Do the XML Serialization
    ''' </summary>
    Public Sub XMLSerialize(ByVal Dateiname As String)
        Dim ser As New XmlSerializer(GetType(CSVToPCDConverter_NS.ClsChanges))
        Dim tw As New StreamWriter(Dateiname)

        ser.Serialize(tw, Me)
        tw.Flush()
        tw.Close()
    End Sub

    ''' <summary>
    ''' Do the XML deserialization
    ''' </summary>
    Public Shared Function XmlDeserialize(ByVal Dateiname As String) As ClsChanges
        Dim ser As New XmlSerializer(GetType(CSVToPCDConverter_NS.ClsChanges))
        Dim sr As New StreamReader(Dateiname)
        Try
            Return CType(ser.Deserialize(sr), CSVToPCDConverter_NS.ClsChanges)
        Finally
            ' The reader is closed even when Deserialize throws, for example on malformed XML.
            sr.Close()
        End Try
    End Function

End Class
