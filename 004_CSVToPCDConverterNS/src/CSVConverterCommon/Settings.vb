Imports System.IO
Imports System.Xml.Serialization

Namespace Global.CSVConverter.Common

    ''' <summary>Reads the settings of one kind; the caller knows the type of the result.</summary>
    Public Interface ISettingsReader
        Function GetSettings() As Object
    End Interface

    ''' <summary>Settings of the debug pane, kept in DebugSettings.xml in the user's application data.</summary>
    Public Class DebugSettings

        Public Property ShowDebugControls As Boolean = False
        ''' <summary>In the performance view the analysis of a part program stops after this many commands.</summary>
        Public Property MaxNumberOfCommands As Integer = 1000

        Public Shared Function GetFilename() As String
            Return SettingsFile("DebugSettings.xml")
        End Function

        Public Sub XMLSerialize(Dateiname As String)
            Using writer As New StreamWriter(Dateiname)
                Call New XmlSerializer(GetType(DebugSettings)).Serialize(writer, Me)
            End Using
        End Sub

    End Class

    ''' <summary>Settings of the data grids, read from DatagridSettings.xml in the user's application data.</summary>
    Public Class DatagridSettings

        Public Property IsDeferredScrollingEnabled As Boolean = True

        Public Shared Function GetFilename() As String
            Return SettingsFile("DatagridSettings.xml")
        End Function

    End Class

    Friend Module SettingsFolder

        ''' <summary>The file in ApplicationData\company\product; the folder is created when missing.</summary>
        Friend Function SettingsFile(fileName As String) As String
            Dim info = Global.Common.BasisKlassen.MyApplication.Info
            Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), info.CompanyName, info.ProductName)
            Directory.CreateDirectory(folder)
            Return Path.Combine(folder, fileName)
        End Function

    End Module

End Namespace

Namespace Global.CSVConverter.DataAccessFromXMLFile.XMLDataAccess

    Public Interface IXMLFileLoader
        ReadOnly Property FilePath As String
        Function Load(Of T As New)() As T
    End Interface

    ''' <summary>Reads an XML file written by XmlSerializer.</summary>
    Public Class XMLFileLoader
        Implements IXMLFileLoader

        Public Sub New(FilePath As String)
            Me.FilePath = FilePath
        End Sub

        Public ReadOnly Property FilePath As String Implements IXMLFileLoader.FilePath

        ''' <summary>The file's object; a new T when the file is missing or holds no T.</summary>
        Public Function Load(Of T As New)() As T Implements IXMLFileLoader.Load
            If Not File.Exists(FilePath) Then Return New T
            Try
                Using reader As New StreamReader(FilePath)
                    Dim loaded As Object = New XmlSerializer(GetType(T)).Deserialize(reader)
                    If TypeOf loaded Is T Then Return CType(loaded, T)
                End Using
            Catch ex As InvalidOperationException
                Trace.WriteLine($"XMLFileLoader - {FilePath}: {ex.Message}")
            End Try
            Return New T
        End Function

    End Class

End Namespace

Namespace Global.CSVConverter.DataAccessFromXMLFile

    Public Class DebugSettingsReader
        Implements CSVConverter.Common.ISettingsReader

        Public Function GetSettings() As Object Implements CSVConverter.Common.ISettingsReader.GetSettings
            Return New XMLDataAccess.XMLFileLoader(CSVConverter.Common.DebugSettings.GetFilename()).Load(Of CSVConverter.Common.DebugSettings)()
        End Function

    End Class

    Public Class DatagridSettingsReader
        Implements CSVConverter.Common.ISettingsReader

        Public Function GetSettings() As Object Implements CSVConverter.Common.ISettingsReader.GetSettings
            Return New XMLDataAccess.XMLFileLoader(CSVConverter.Common.DatagridSettings.GetFilename()).Load(Of CSVConverter.Common.DatagridSettings)()
        End Function

    End Class

End Namespace
