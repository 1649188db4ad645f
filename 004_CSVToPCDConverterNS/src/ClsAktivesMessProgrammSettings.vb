Imports System.IO
Imports System.Windows
Imports System.Xml.Serialization
Imports Common.WpfCustomControlLib

<Serializable>
Public Class ClsAktivesMessprogrammSettings

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to create the instance before
    ''' it fills it.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' A flag missing from the file keeps this default of True, because the serializer only
    ''' sets the elements it finds.
    ''' </summary>
    Public Property IsAllCommandsPresenterVisible As Boolean = True
    Public Property IsFeatureCommandsPresenterVisible As Boolean = True
    Public Property IsDimensionCommandsPresenterVisible As Boolean = True

    Public Property IsLabelCommandsPresenterVisible As Boolean = True
    Public Property IsCommentCommandsPresenterVisible As Boolean = True
    Public Property IsCommandDetailVisible As Boolean = True

    Public Sub XMLSerialize(Dateiname As String)

        Dim ser As XmlSerializer = New XmlSerializer(GetType(ClsAktivesMessprogrammSettings))

        ' An existing file is overwritten, not appended to.
        Dim writer As StreamWriter = New StreamWriter(Dateiname)
        ser.Serialize(writer, Me)
        writer.Flush()
        writer.Close()
    End Sub

    Public Shared Function XmlDeserialize(Dateiname As String) As ClsAktivesMessprogrammSettings
        Dim AktivesMessprogrammSettingsFileInfo As FileInfo = Nothing

        Dim AktivesMessprogrammSettings As ClsAktivesMessprogrammSettings = New ClsAktivesMessprogrammSettings()

        Dim Serializer As XmlSerializer = Nothing
        Dim Reader As StreamReader = Nothing
        Try
            If String.IsNullOrEmpty(Dateiname) Then
                ' An empty name gives the defaults and writes no file.
                Return AktivesMessprogrammSettings
            End If

            Dim MyType As Type = GetType(ClsAktivesMessprogrammSettings)
            Dim FullName As String = MyType.FullName
            Serializer = New XmlSerializer(MyType)
            AktivesMessprogrammSettingsFileInfo = New FileInfo(Dateiname)
            ' A missing file also gives the defaults and is not created here.
            If AktivesMessprogrammSettingsFileInfo.Exists Then
                Reader = New StreamReader(Dateiname)
                AktivesMessprogrammSettings = TryCast(Serializer.Deserialize(Reader), ClsAktivesMessprogrammSettings)
            End If
        Catch ex As Exception
            Try
                ' The reader must be closed first, or the open file cannot be deleted.
                If Reader IsNot Nothing Then Reader.Close()
                If AktivesMessprogrammSettingsFileInfo IsNot Nothing Then AktivesMessprogrammSettingsFileInfo.Delete()
                ' Deserialize threw before the assignment, so this writes the defaults.
                AktivesMessprogrammSettings.XMLSerialize(Dateiname)
            Catch ex1 As Exception
                ' Only a failure during recovery reaches the user; the first exception is not
                ' shown.
                CustomMessageBox.Show(ex1.Message + vbCrLf + vbCrLf + Dateiname, "ClsAktivesMessprogrammSettings  - XmlDeserialize()", MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try
        Finally
            Serializer = Nothing
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try

        Return AktivesMessprogrammSettings
    End Function
End Class
