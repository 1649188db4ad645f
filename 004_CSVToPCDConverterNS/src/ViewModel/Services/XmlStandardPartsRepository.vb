Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel.Services
''' <summary>
''' Keeps a set of standard parts as XML in the given file (the format Normteile.XmlDeserializeFromFile reads).
''' </summary>
Public NotInheritable Class XmlStandardPartsRepository
    Implements IStandardPartsRepository

    ''' <summary>
    ''' A missing file gives an empty set.
    ''' </summary>
    Public Function Load(file As FileInfo) As Normteile Implements IStandardPartsRepository.Load
        If file Is Nothing Then Throw New ArgumentNullException(NameOf(file))
        file.Refresh()
        If Not file.Exists Then Return New Normteile()
        Return Normteile.XmlDeserializeFromFile(file.FullName)
    End Function

    ''' <summary>
    ''' Replaces the file; its folder is created when missing.
    ''' </summary>
    Public Sub Save(file As FileInfo, parts As Normteile) Implements IStandardPartsRepository.Save
        If file Is Nothing Then Throw New ArgumentNullException(NameOf(file))
        If parts Is Nothing Then Throw New ArgumentNullException(NameOf(parts))
        If file.Directory IsNot Nothing AndAlso Not file.Directory.Exists Then file.Directory.Create()
        Using writer As New StreamWriter(file.FullName, False, Encoding.UTF8)
            Dim serializer As New XmlSerializer(GetType(Normteile))
            serializer.Serialize(writer, parts)
        End Using
    End Sub

End Class
End Namespace
