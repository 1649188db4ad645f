' Stores the AvalonDock workspace settings, the theme and SelectBySide, as XML in a fixed file
' under the user's application data folder. GetFilename builds that path, XMLSerialize writes the
' current instance there, and XmlDeserialize reads it back. If no usable file is found,
' XmlDeserialize falls back to a default instance with the Aero theme. The AvalonTheme property
' copies its value into the application resource "AppAvalonTheme" on every get and set, so loading
' or saving also refreshes that resource.
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.WpfCustomControlLib

''' <summary>
''' AvalonWorkspace stores information about the workspace of the AvalonDock control.
''' </summary>
Public Class AvalonWorkspace

#Region "Fields"

  ''' <summary>
  ''' The actual AvalonDock theme.
  ''' </summary>
  ''' <remarks></remarks>
  Protected _AvalonTheme As ENUM_AVALONTHEME = ENUM_AVALONTHEME.AERO

#End Region ' Fields

#Region "Methods"

  ''' <summary>
  ''' Returns the filename of the AvalonDock layout file.
  ''' </summary>
  Public Shared Function GetFilename() As String

    Dim sMethod As String = String.Format("{0} - {1}", "AvalonWorkspace", "GetFilename")

    Try

      Trace.WriteLine(sMethod)

      ' The folder is the roaming application data folder plus two fixed subfolders, created if
      ' absent so that a later write finds its directory.
      Dim Dir As String = System.IO.Path.Combine({Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                                 "Example Vendor",
                                                 "CSV to PC-DMIS Converter"})

      ' Create WS Folder at ApplicationData folder
      Dim di As New IO.DirectoryInfo(Dir)
      If Not di.Exists Then di.Create()

      Dim sAvalonWorkspaceFilename As String = System.IO.Path.Combine({di.FullName, "DefaultAvalonWorkSpace.xml"})
      Dim FIAvalonWS As New System.IO.FileInfo(sAvalonWorkspaceFilename)

      If FIAvalonWS.Exists Then

        Trace.WriteLine(String.Format("FIAvalonWS.FullName - {0}", FIAvalonWS.FullName))

        Return FIAvalonWS.FullName

      Else

        Trace.WriteLine(String.Format("sWSFilenane - {0}", sAvalonWorkspaceFilename))

        Return sAvalonWorkspaceFilename

      End If


    Catch ex As Exception

      ' After the message the function ends without a Return, so the caller gets Nothing.
      CustomMessageBox.Show(ex.Message, sMethod, MessageBoxButton.OK, MessageBoxImage.Warning)

    End Try

  End Function ' GetFilename() As String

  ''' <summary>
  ''' Serializes AvalonWorkspace.
  ''' </summary>
  Public Sub XMLSerialize(ByVal Dateiname As String)

    ' XmlSerializer writes only the public read/write members, here AvalonTheme and SelectBySide,
    ' and reading AvalonTheme also updates the app resource. An existing file is overwritten, and
    ' errors reach the caller because there is no Try.
    Dim Serializer As New XmlSerializer(GetType(AvalonWorkspace))
    Dim Writer As New System.IO.StreamWriter(Dateiname)

    Serializer.Serialize(Writer, Me)
    Writer.Flush()
    Writer.Close()

  End Sub ' XMLSerialize 

  ''' <summary>
  ''' Deserialize AvalonWorkspace.
  ''' </summary>
  Public Shared Function XmlDeserialize(ByVal Dateiname As String) As AvalonWorkspace

    Dim AWorkspace As New AvalonWorkspace

    Try
      ' An empty or Nothing name gives a default instance with AERO and SelectBySide 0.
      If String.IsNullOrEmpty(Dateiname) Then
        Return AWorkspace
      End If

      Dim TheType As Type = GetType(AvalonWorkspace)

      Dim mySerializer As XmlSerializer = Nothing
      Dim Reader As System.IO.StreamReader = Nothing
      mySerializer = New XmlSerializer(TheType)

      If New System.IO.FileInfo(Dateiname).Exists() Then
        Reader = New System.IO.StreamReader(Dateiname)
        Try
          ' Deserializing calls the AvalonTheme setter, so the stored theme reaches the app
          ' resource; TryCast gives Nothing for a root of another type, which leads to a fresh
          ' instance.
          AWorkspace = TryCast(mySerializer.Deserialize(Reader), AvalonWorkspace)
        Finally
          Reader.Close()
        End Try

        If Not AWorkspace Is Nothing Then
          Return AWorkspace
        End If
      End If
      AWorkspace = New AvalonWorkspace

    Catch ex As Exception

      ' If reading fails, the instance returned is still the default one created at the start.
      CustomMessageBox.Show(ex.Message, _
                            "AvalonWorkspace - XmlDeserialize()", _
                            MessageBoxButton.OK, _
                            MessageBoxImage.Warning)


    End Try ' XmlDeserialize() As AvalonWorkspace

    Return AWorkspace

  End Function ' XmlDeserialize() As AvalonWorkspace

#End Region ' Methods

#Region "Properties"

  Public Property AvalonTheme As ENUM_AVALONTHEME
    Get
      ' The resource is written only when the key already resolves, so a missing key stays
      ' missing.
      If Not (Application.Current.TryFindResource("AppAvalonTheme") Is Nothing) Then
        Application.Current.Resources("AppAvalonTheme") = _AvalonTheme
      End If
      Return _AvalonTheme
    End Get
    Set(ByVal Value As ENUM_AVALONTHEME)
      _AvalonTheme = Value

      If Not (Application.Current.TryFindResource("AppAvalonTheme") Is Nothing) Then
        Application.Current.Resources("AppAvalonTheme") = _AvalonTheme
      End If

    End Set
  End Property ' AvalonTheme As ENUM_AVALONTHEME

  ''' <summary>
  ''' Getter/setter for SelectBySide.
  ''' </summary>
  Public Property SelectBySide As Integer

#End Region ' Properties

End Class ' AvalonWorkspace
