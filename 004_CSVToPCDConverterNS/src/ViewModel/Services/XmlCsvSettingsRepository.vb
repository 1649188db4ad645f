Imports System.IO
Imports System.Xml.Serialization
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel.Services
''' <summary>
''' Keeps the CSV settings as XML in the given file (the format oCSVSettings.XMLSerialize writes).
''' </summary>
Public NotInheritable Class XmlCsvSettingsRepository
    Implements ICsvSettingsRepository

    ''' <summary>
    ''' A missing file gives default settings.
    ''' </summary>
    Public Function Load(file As FileInfo) As oCSVSettings Implements ICsvSettingsRepository.Load
        If file Is Nothing Then Throw New ArgumentNullException(NameOf(file))
        file.Refresh()
        If Not file.Exists Then Return New oCSVSettings()
        Using reader As New StreamReader(file.FullName)
            Return DirectCast(New XmlSerializer(GetType(oCSVSettings)).Deserialize(reader), oCSVSettings)
        End Using
    End Function

    ''' <summary>
    ''' Replaces the file; its folder is created when missing.
    ''' </summary>
    Public Sub Save(file As FileInfo, settings As oCSVSettings) Implements ICsvSettingsRepository.Save
        If file Is Nothing Then Throw New ArgumentNullException(NameOf(file))
        If settings Is Nothing Then Throw New ArgumentNullException(NameOf(settings))
        If file.Directory IsNot Nothing AndAlso Not file.Directory.Exists Then file.Directory.Create()
        settings.XMLSerialize(file.FullName)
    End Sub

End Class
End Namespace
