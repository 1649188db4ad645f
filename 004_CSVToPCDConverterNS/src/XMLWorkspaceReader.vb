' Supplies the AvalonDock workspace settings through ISettingsReader. The constructor sets
' FilePath to the path from AvalonWorkspace.GetFilename and builds an XMLFileLoader on it.
' GetSettings then deserializes that file into an AvalonWorkspace, and returns a default instance
' when the file is absent.
Imports System.Windows
Imports Common.WpfCustomControlLib
Imports CSVConverter.DataAccessFromXMLFile.XMLDataAccess

''' <summary>
''' Reads the AvalonDock workspace settings from the XML file.
''' </summary>
Public Class XMLWorkspaceReader
  Implements CSVConverter.Common.ISettingsReader

#Region "Fields"

  Private _FileLoader As IXMLFileLoader

  Private _FilePath As String

#End Region ' Fields

#Region "Properties"

  ''' <summary>
  ''' Getter/setter for FileLoader.
  ''' </summary>
  Public Property FileLoader As IXMLFileLoader
    Get
      Return _FileLoader
    End Get
    Set(ByVal Value As IXMLFileLoader)
      _FileLoader = Value
    End Set
  End Property ' FileLoader As IXMLFileLoader

  ''' <summary>
  ''' Getter/setter for FilePath.
  ''' </summary>
  Public Property FilePath As String
    Get
      Return _FilePath
    End Get
    Set(ByVal Value As String)
      _FilePath = Value
    End Set
  End Property ' FilePath As String

#End Region ' Properties

#Region "Constructors"

  Public Sub New()

    Dim sMethod As String = String.Format("{0} - {1}", "XMLWorkspaceReader", "Sub New()")

    Try

      FilePath = AvalonWorkspace.GetFilename()
      FileLoader = New XMLFileLoader(FilePath)

    Catch ex As Exception

      ' On failure the message is shown, and FilePath and FileLoader may stay Nothing, which
      ' GetSettings treats as no file.
      CustomMessageBox.Show(ex.Message, sMethod, MessageBoxButton.OK, MessageBoxImage.Warning)

    End Try

  End Sub 'New

#End Region ' Constructors

#Region "Methods"

  ''' <summary>
  ''' Returns the AvalonDock workspace settings.
  ''' </summary>
  Public Function GetSettings() As Object Implements CSVConverter.Common.ISettingsReader.GetSettings

    Dim sMethod As String = String.Format("{0} - {1}", "XMLWorkspaceReader", "GetSettings")

    Try

      Trace.WriteLine(sMethod)

      If Not String.IsNullOrEmpty(FilePath) Then

        Dim FIWorkspace As New System.IO.FileInfo(FilePath)

        If FIWorkspace.Exists Then
          ' GetSettings is the function's implicit result variable, and it stays Nothing unless
          ' the file exists.
          GetSettings = AvalonWorkspace.XmlDeserialize(FIWorkspace.FullName)
          Trace.WriteLine(System.IO.File.ReadAllText(FIWorkspace.FullName))
        End If

      End If

      ' A missing or unnamed file therefore yields a fresh AvalonWorkspace with the Aero theme.
      If GetSettings Is Nothing Then
        Return New AvalonWorkspace
      End If

      Trace.WriteLine(System.IO.File.ReadAllText(FilePath))

    Catch ex As Exception

      ' A failure while tracing the file text still returns the settings already deserialized,
      ' since GetSettings keeps its value.
      CustomMessageBox.Show(ex.Message, sMethod, MessageBoxButton.OK, MessageBoxImage.Warning)

    End Try

  End Function ' GetSettings() As Object

#End Region ' Methods

End Class ' XMLWorkspaceReader
