Imports System.Xml.Serialization

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' Kind of a standard part (Normteil). The numbers match the converter's own list of standard
    ''' part kinds, which is converted to and from this one. The ENUM_NORMTEILTYP_* names are the
    ''' geometry a part is exported as.
    ''' </summary>
    Public Enum NORMTEILTYP
        KUGEL = 0
        KEGEL = 1
        ZYLINDER = 2
        GEWINDE = 3
        GEWINDESTIFT = 4
        UNBEKANNT = 5
        TBOLT = 6
        HUTMUTTER = 7
        ''' <summary>Measured from the strategy parameters of the feature instead of a part definition.</summary>
        MST_PARAMETER = 8
        NOT_SUPPORTED = 9
        ENUM_NORMTEILTYP_PLANE = 10
        ENUM_NORMTEILTYP_KUGEL = KUGEL
        ENUM_NORMTEILTYP_KEGEL = KEGEL
        ENUM_NORMTEILTYP_ZYLINDER = ZYLINDER
    End Enum

    ''' <summary>Threaded hole: diameter D, outer diameter DA, depth T, pitch, width across S, height H.</summary>
    Public Class Gewinde
        Public Property D As Double
        Public Property DA As Double
        Public Property T As Double
        Public Property S As Double
        Public Property Pitch As Double
        Public Property H As Double
    End Class

    ''' <summary>Threaded pin.</summary>
    Public Class Gewindestift
        Public Property D As Double
        Public Property DA As Double
        Public Property T As Double
        Public Property H As Double
        Public Property Pitch As Double
    End Class

    ''' <summary>Cap nut.</summary>
    Public Class Hutmutter
        Public Property IsMeasureBasePlane As Boolean
        Public Property DA As Double
        Public Property D1 As Double
        Public Property D2 As Double
        Public Property T As Double
        Public Property H1 As Double
        Public Property H2 As Double
        Public Property H As Double
    End Class

    ''' <summary>Cone: diameters D1 (bottom) and D2 (top), height H, radius R.</summary>
    Public Class Kegel
        Public Property D1 As Double
        Public Property D2 As Double
        Public Property DA As Double
        Public Property H As Double
        Public Property R As Double
        Public Property T As Double
        Public Property IsMeasureBasePlane As Boolean
    End Class

    Public Class Kugel
        Public Property D As Double
        Public Property DA As Double
        Public Property T As Double
    End Class

    Public Class TBolt
        Public Property D As Double
        Public Property DA As Double
        Public Property H As Double
        Public Property T As Double
    End Class

    Public Class Zylinder
        Public Property D As Double
        Public Property H As Double
        Public Property IsMeasureBasePlane As Boolean
    End Class

    ''' <summary>
    ''' A standard part: its ID, its kind and the sizes of that kind, and the CSV feature it is
    ''' needed for. Only the member of its kind is set.
    ''' </summary>
    <Serializable>
    Public Class Normteil
        Implements ICloneable

        Public Property ID As String = String.Empty
        Public Property Typ As NORMTEILTYP = NORMTEILTYP.UNBEKANNT
        Public Property FuerCSVFeature As String = String.Empty
        Public Property Gewinde As Gewinde
        Public Property Gewindestift As Gewindestift
        Public Property Hutmutter As Hutmutter
        Public Property Kegel As Kegel
        Public Property Kugel As Kugel
        Public Property TBolt As TBolt
        Public Property Zylinder As Zylinder

        ''' <summary>Set from VerifyIfNormteilIsSupported: the part can be measured.</summary>
        <XmlIgnore>
        Public Property IsReadyForPCDmis As Boolean
        ''' <summary>The sizes the kind of the part needs that are not given (0), from VerifyIfNormteilIsSupported.</summary>
        <XmlIgnore>
        Public ReadOnly Property MissingParameter As New List(Of String)

        ''' <summary>
        ''' Whether the part can be measured, whatever way it is written: its kind is known and
        ''' every size the kind needs is given; the missing sizes go to MissingParameter.
        ''' </summary>
        Public Function VerifyIfNormteilIsSupported(_WriteMode As ClsWriteMode) As Boolean
            MissingParameter.Clear()
            Dim Needed As New Dictionary(Of String, Double)
            Select Case Typ
                Case NORMTEILTYP.KUGEL
                    Needed.Add("D", If(Kugel?.D, 0))
                Case NORMTEILTYP.ZYLINDER
                    Needed.Add("D", If(Zylinder?.D, 0)) : Needed.Add("H", If(Zylinder?.H, 0))
                Case NORMTEILTYP.KEGEL
                    Needed.Add("D1", If(Kegel?.D1, 0)) : Needed.Add("D2", If(Kegel?.D2, 0)) : Needed.Add("H", If(Kegel?.H, 0))
                Case NORMTEILTYP.GEWINDE
                    Needed.Add("D", If(Gewinde?.D, 0)) : Needed.Add("T", If(Gewinde?.T, 0))
                Case NORMTEILTYP.GEWINDESTIFT
                    Needed.Add("D", If(Gewindestift?.D, 0)) : Needed.Add("T", If(Gewindestift?.T, 0))
                Case NORMTEILTYP.TBOLT
                    Needed.Add("D", If(TBolt?.D, 0)) : Needed.Add("H", If(TBolt?.H, 0))
                Case NORMTEILTYP.HUTMUTTER
                    Needed.Add("DA", If(Hutmutter?.DA, 0)) : Needed.Add("H", If(Hutmutter?.H, 0))
                Case NORMTEILTYP.MST_PARAMETER, NORMTEILTYP.ENUM_NORMTEILTYP_PLANE
                Case Else
                    Return False
            End Select
            MissingParameter.AddRange(Needed.Where(Function(kv) kv.Value = 0).Select(Function(kv) kv.Key))
            Return MissingParameter.Count = 0
        End Function

        ''' <summary>A deep copy, so that the copy's sizes can be changed on their own.</summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim ser As New XmlSerializer(GetType(Normteil))
            Using ms As New MemoryStream()
                ser.Serialize(ms, Me)
                ms.Position = 0
                Return ser.Deserialize(ms)
            End Using
        End Function
    End Class

    ''' <summary>A list of standard parts, kept as an XML file.</summary>
    <XmlRoot("Normteile")>
    Public Class Normteile
        Inherits List(Of Normteil)

        ''' <summary>The part with the same ID as the given one, or Nothing.</summary>
        Public Function FindByID(_Normteil As Normteil) As Normteil
            If _Normteil Is Nothing Then Return Nothing
            Return Me.FirstOrDefault(Function(x) String.Equals(x.ID, _Normteil.ID))
        End Function

        Public Shared Function XmlDeserializeFromFile(_FileName As String) As Normteile
            Using fs As New FileStream(_FileName, FileMode.Open, FileAccess.Read)
                Return CType(New XmlSerializer(GetType(Normteile)).Deserialize(fs), Normteile)
            End Using
        End Function
    End Class

End Namespace
