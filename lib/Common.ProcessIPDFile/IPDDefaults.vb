Imports System.IO
Imports System.Xml

Namespace Common.ProcessIPDFile.ProcessIPDFile

    ''' <summary>
    ''' An IPD file: default field values the converter writes into the measurement commands it
    ''' creates, one block per kind of command. Layout:
    ''' <code>
    ''' &lt;IPD Version="1"&gt;
    '''   &lt;Defaults Feature="AutoVectorPoint"&gt;
    '''     &lt;Field Type="FT_X" Index="0" Text="NO" /&gt;      text field (PutText)
    '''     &lt;Field Type="2005" Index="0" Toggle="1" /&gt;     toggle field (SetToggleString)
    '''   &lt;/Defaults&gt;
    '''   &lt;Defaults Feature="LaserSurfacePoint"&gt; … &lt;/Defaults&gt;
    ''' &lt;/IPD&gt;
    ''' </code>
    ''' Type is the name or the number of the host's field type.
    ''' </summary>
    <XmlRoot("IPD")>
    Public Class IPDFile
        Public Const SupportedVersion As String = "1"

        <XmlAttribute> Public Property Version As String
        <XmlElement("Defaults")> Public Property Defaults As New List(Of IPDFeatureDefaults)
    End Class

    ''' <summary>The default fields of one kind of command.</summary>
    Public Class IPDFeatureDefaults
        <XmlAttribute> Public Property Feature As String
        <XmlElement("Field")> Public Property Fields As New List(Of IPDField)

        ''' <summary>Writes every default field into the command.</summary>
        Public Sub Write_Defaults(cmd As PCDLRN.Command)
            For Each f In Fields
                f.WriteTo(cmd)
            Next
        End Sub
    End Class

    Public Class IPDField
        <XmlAttribute> Public Property Type As String
        <XmlAttribute> Public Property Index As Integer
        <XmlAttribute> Public Property Text As String
        <XmlAttribute> Public Property Toggle As Integer
        <XmlIgnore> Public Property ToggleSpecified As Boolean

        ''' <summary>The field type named by Type (member name or number).</summary>
        Public Function FieldType() As PCDLRN.ENUM_FIELD_TYPES
            Dim number As Integer
            If Integer.TryParse(Type, number) Then Return CType(number, PCDLRN.ENUM_FIELD_TYPES)
            Return DirectCast([Enum].Parse(GetType(PCDLRN.ENUM_FIELD_TYPES), Type.Trim, True), PCDLRN.ENUM_FIELD_TYPES)
        End Function

        Public Sub WriteTo(cmd As PCDLRN.Command)
            If ToggleSpecified Then
                cmd.SetToggleString(Toggle, FieldType, Index)
            Else
                cmd.PutText(If(Text, String.Empty), FieldType, Index)
            End If
        End Sub
    End Class

    ''' <summary>The defaults read from the IPD file the settings name.</summary>
    Public Class IPDDefaults

        ''' <summary>What importing the IPD file came to.</summary>
        Public Enum ENUM_IPDFILE As Integer
            ''' <summary>No IPD file is named in the settings.</summary>
            NONE = 0
            ''' <summary>The defaults are read (or still current from an earlier read).</summary>
            AVAILABLE
            ''' <summary>A kind of command has more than one block; the first one is used.</summary>
            MORETHANONE
            ''' <summary>An unexpected error.</summary>
            [ERROR]
            ''' <summary>The file holds no defaults.</summary>
            NOTDEFINED
            ''' <summary>The named file does not exist.</summary>
            NoIPDFile
            ''' <summary>The file exists but cannot be read.</summary>
            FILE_CANT_READ
            ''' <summary>The file is no IPD file or has an unsupported version.</summary>
            INCOMPATIBLEIPDFILE
            ''' <summary>The user cancelled.</summary>
            Cancel
        End Enum

        Public Const FeatureAutoVectorPoint As String = "AutoVectorPoint"
        Public Const FeatureLaserSurfacePoint As String = "LaserSurfacePoint"

        Public Property FileName As String
        Public Property LastWriteTimeUtc As Date
        Public Property IPD As IPDFile

        ''' <summary>Defaults of a vector point measured by touch; empty when the file has none.</summary>
        Public ReadOnly Property DefAutoVectorPoint As IPDFeatureDefaults
            Get
                Return GetDefaults(FeatureAutoVectorPoint)
            End Get
        End Property

        ''' <summary>Defaults of a surface point measured by laser; empty when the file has none.</summary>
        Public ReadOnly Property DefLaserSurfacePoint As IPDFeatureDefaults
            Get
                Return GetDefaults(FeatureLaserSurfacePoint)
            End Get
        End Property

        Public Function GetDefaults(feature As String) As IPDFeatureDefaults
            Dim d = IPD?.Defaults.FirstOrDefault(Function(x) String.Equals(x.Feature, feature, StringComparison.OrdinalIgnoreCase))
            Return If(d, New IPDFeatureDefaults With {.Feature = feature})
        End Function

        ''' <summary>
        ''' Makes _IPDDefaults hold the defaults of the named IPD file and tells which case applied.
        ''' Defaults already read from the same, unchanged file are kept; otherwise the file is read
        ''' again. When nothing usable is read, _IPDDefaults becomes Nothing. Cases other than
        ''' AVAILABLE are traced under the caption.
        ''' </summary>
        Public Shared Function ImportIPDFileAndManageAllConditions(ByRef _IPDDefaults As IPDDefaults, _IPDFileName As String, _Caption As String) As ENUM_IPDFILE
            Dim result = Import(_IPDDefaults, _IPDFileName)
            If result <> ENUM_IPDFILE.AVAILABLE Then Trace.WriteLine($"{_Caption}: IPD file '{_IPDFileName}' - {result}")
            Return result
        End Function

        Private Shared Function Import(ByRef _IPDDefaults As IPDDefaults, _IPDFileName As String) As ENUM_IPDFILE
            Try
                If String.IsNullOrWhiteSpace(_IPDFileName) Then
                    _IPDDefaults = Nothing
                    Return ENUM_IPDFILE.NONE
                End If
                Dim fi As New FileInfo(_IPDFileName)
                If Not fi.Exists Then
                    _IPDDefaults = Nothing
                    Return ENUM_IPDFILE.NoIPDFile
                End If
                If _IPDDefaults IsNot Nothing AndAlso _IPDDefaults.IPD IsNot Nothing AndAlso
                   String.Equals(_IPDDefaults.FileName, fi.FullName, StringComparison.OrdinalIgnoreCase) AndAlso
                   _IPDDefaults.LastWriteTimeUtc = fi.LastWriteTimeUtc Then
                    Return ENUM_IPDFILE.AVAILABLE
                End If

                _IPDDefaults = Nothing
                Dim text As String
                Try
                    text = File.ReadAllText(fi.FullName)
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    Return ENUM_IPDFILE.FILE_CANT_READ
                End Try

                Dim ipd As IPDFile
                Try
                    Using sr As New StringReader(text)
                        ipd = DirectCast(New XmlSerializer(GetType(IPDFile)).Deserialize(sr), IPDFile)
                    End Using
                    For Each d In ipd.Defaults
                        For Each f In d.Fields
                            f.FieldType()
                        Next
                    Next
                Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is XmlException OrElse TypeOf ex Is ArgumentException
                    Return ENUM_IPDFILE.INCOMPATIBLEIPDFILE
                End Try
                If Not String.Equals(ipd.Version, IPDFile.SupportedVersion) Then Return ENUM_IPDFILE.INCOMPATIBLEIPDFILE
                If ipd.Defaults.Count = 0 Then Return ENUM_IPDFILE.NOTDEFINED

                _IPDDefaults = New IPDDefaults With {.FileName = fi.FullName, .LastWriteTimeUtc = fi.LastWriteTimeUtc, .IPD = ipd}
                Dim isRepeated = ipd.Defaults.GroupBy(Function(d) If(d.Feature, String.Empty).ToUpperInvariant).Any(Function(g) g.Count > 1)
                Return If(isRepeated, ENUM_IPDFILE.MORETHANONE, ENUM_IPDFILE.AVAILABLE)
            Catch ex As Exception
                Trace.WriteLine(ex.Message)
                _IPDDefaults = Nothing
                Return ENUM_IPDFILE.ERROR
            End Try
        End Function
    End Class

End Namespace
