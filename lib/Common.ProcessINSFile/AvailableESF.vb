Imports System.Xml.Serialization

Namespace Common.ProcessINSFile

    ''' <summary>
    ''' A measuring principle (MP, e.g. "CA") that can be written as an ESF feature: whether the
    ''' host writes it tactile and optical, and which way the user marked it.
    ''' </summary>
    Public Class AvailableESF
        ''' <summary>The measuring principle, two letters.</summary>
        Public Property ID As String
        Public Property FeatureTyp As ENUM_AVAILABLE_ESFTYPE = ENUM_AVAILABLE_ESFTYPE.UNKOWN
        Public Property IsAvailableTactile As Boolean = True
        Public Property IsAvailableOptical As Boolean
        Public Property IsMarked As Boolean
        Public Property IsMarkedTactile As Boolean
        Public Property IsMarkedOptical As Boolean
    End Class

End Namespace

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' The measuring principles that can be written as ESF features, kept in an XML file
    ''' (DefaultAvailableESFsOptical.xml of the program).
    ''' </summary>
    <XmlRoot("AvailableESFsOptical")>
    Public Class AvailableESFsOptical
        Inherits List(Of Global.Common.ProcessINSFile.AvailableESF)

        ''' <summary>The measuring principles and the kind of feature each stands for.</summary>
        Private Shared ReadOnly KnownMPs As New Dictionary(Of String, ENUM_AVAILABLE_ESFTYPE) From {
            {"AA", ENUM_AVAILABLE_ESFTYPE.POINT}, {"AC", ENUM_AVAILABLE_ESFTYPE.POINT},
            {"BA", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT}, {"BD", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT}, {"BF", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT},
            {"BH", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT}, {"BK", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT}, {"BM", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT},
            {"BN", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT}, {"BP", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT},
            {"CA", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"CB", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"CD", ENUM_AVAILABLE_ESFTYPE.HOLE},
            {"DG", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"DH", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"DI", ENUM_AVAILABLE_ESFTYPE.HOLE},
            {"EG", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"EH", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"EI", ENUM_AVAILABLE_ESFTYPE.HOLE},
            {"GA", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"GB", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"GD", ENUM_AVAILABLE_ESFTYPE.HOLE},
            {"HA", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"HB", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"HD", ENUM_AVAILABLE_ESFTYPE.HOLE},
            {"IG", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"IH", ENUM_AVAILABLE_ESFTYPE.HOLE}, {"II", ENUM_AVAILABLE_ESFTYPE.HOLE},
            {"LA", ENUM_AVAILABLE_ESFTYPE.STANDARDPART}, {"LB", ENUM_AVAILABLE_ESFTYPE.STANDARDPART}, {"LC", ENUM_AVAILABLE_ESFTYPE.STANDARDPART},
            {"LD", ENUM_AVAILABLE_ESFTYPE.STANDARDPART}, {"LE", ENUM_AVAILABLE_ESFTYPE.STANDARDPART}}

        ''' <summary>Fills the list anew with every known measuring principle: available tactile, not optical, unmarked.</summary>
        Public Sub InitNew()
            Clear()
            For Each MP In KnownMPs
                Add(New Global.Common.ProcessINSFile.AvailableESF With {.ID = MP.Key, .FeatureTyp = MP.Value})
            Next
        End Sub

        ''' <summary>The entry of the measuring principle: its two letters, or the last two of a strategy name such as "TELRILIN_CA"; Nothing when there is none.</summary>
        Public Function FindByMP(sMP As String) As Global.Common.ProcessINSFile.AvailableESF
            If String.IsNullOrEmpty(sMP) Then Return Nothing
            If sMP.Length > 2 Then sMP = sMP.Substring(sMP.Length - 2)
            Return Me.FirstOrDefault(Function(x) String.Equals(x.ID, sMP))
        End Function

        ''' <summary>Writes the list to the XML file, replacing it.</summary>
        Public Sub XMLSerialize(sFileName As String)
            XmlFile.Save(Me, sFileName)
        End Sub

        ''' <summary>The list kept in the file; the list of InitNew when the file is missing or unreadable.</summary>
        Public Shared Function XmlDeserialize(sFileName As String) As AvailableESFsOptical
            Dim List = XmlFile.Load(Of AvailableESFsOptical)(sFileName)
            If List Is Nothing Then
                List = New AvailableESFsOptical
                List.InitNew()
            End If
            Return List
        End Function
    End Class

End Namespace

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' How a feature is written into the program: as optical ESF feature when its measuring
    ''' principle is available and marked optical, otherwise tactile.
    ''' </summary>
    Public Class ClsWriteMode
        Public Enum ENUM_WRITTEN_AS
            TACTILE
            OPTICAL
        End Enum

        Public Property AvailableESFOpticalItem As Global.Common.ProcessINSFile.AvailableESF
        ''' <summary>The command the feature is written at (a command or its wrapper).</summary>
        Public Property Command As Object
        Public Property IsWrittenAS As ENUM_WRITTEN_AS = ENUM_WRITTEN_AS.TACTILE

        Public ReadOnly Property IsESFOptical As Boolean
            Get
                Return IsWrittenAS = ENUM_WRITTEN_AS.OPTICAL
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(Feature As Global.Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature, _Command As Object)
            Command = _Command
            AvailableESFOpticalItem = Feature?.AvailableESFOptical
            If AvailableESFOpticalItem Is Nothing AndAlso Feature?.Parent?.AvailableESFsOptical IsNot Nothing Then
                AvailableESFOpticalItem = Feature.Parent.AvailableESFsOptical.FindByMP(Feature.GetOriginalMessStrategyName())
            End If
            If AvailableESFOpticalItem IsNot Nothing AndAlso AvailableESFOpticalItem.IsAvailableOptical AndAlso AvailableESFOpticalItem.IsMarkedOptical Then
                IsWrittenAS = ENUM_WRITTEN_AS.OPTICAL
            End If
        End Sub

        ''' <summary>The write mode of the operation: the one of its own feature row.</summary>
        Public Shared Function Read_WriteMode(OPR As Global.Common.ProcessINSFile.ProcessINSFile.CSV_OPR, _Command As Object) As ClsWriteMode
            Return New ClsWriteMode(OPR?.CSVFeature, _Command)
        End Function
    End Class

End Namespace
