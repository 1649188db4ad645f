Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>The parts of a Lanromex feature ID and the K fields (trace fields) of its dimensions.</summary>
    Public Class ClsLanromexIDAttributes
        Public Property SectionID As String
        Public Property FeatureNumber As String
        Public Property FeatureSequenceLetter As String
        Public Property LastThreeDigitsOfThePartNumber As String
        Public Property DirectionOfCheck As String
        Public Property MeasuringTask As String
        Public Property IsTypeFour As Boolean
        ''' <summary>The level of each toleranced axis of the feature, in the order of its tolerance items.</summary>
        Public Property AxisLevelAttributesPerFeature As New List(Of String)
        Public Property KFieldsPerFeature As New ClsKFieldsPerFeature
    End Class

    ''' <summary>The parts of a TorlaRia (GM) feature ID.</summary>
    Public Class oTorlaRiaIDAttributes
        ''' <summary>How a centre-line feature is moved.</summary>
        Public Enum ENUM_GM_FEATURESTATUS
            None
            MoveCenterlineLeft
            MoveCenterlineRight
        End Enum

        ''' <summary>L, R or C: the side of the car (C for the centre line).</summary>
        Public Property FeatureLRCLetter As String
        Public Property TypeOfCheck As String
        Public Property DirectionOfCheck As String
        Public Property FeatureStatus As ENUM_GM_FEATURESTATUS = ENUM_GM_FEATURESTATUS.None
    End Class

    ''' <summary>The deep-hole (Tieflochbohrung) data of a Norralor feature.</summary>
    Public Class oNORRALORAttributes
        ''' <summary>The kind of form element (drilling or partly linear joint).</summary>
        Public Enum ENUM_FORMELEMENTTYP
            BOHRUNG_METAPHER
            TEILELINEARE_FUEGE
        End Enum

        Public Property Formelementtyp As ENUM_FORMELEMENTTYP
        ''' <summary>Distance of the feature from the start point of its deep hole.</summary>
        Public Property AbstandZumStartPunkt As Double
        ''' <summary>Angle between the feature and the second tip vector, in degrees.</summary>
        Public Property WinkelZuTipZweiVektor As Double
        Public Property MessungenPerTieflochbohrungCollection As New ICSVFeatures
        Public Property SchnittpunktMitTieflochbohrungCollection As New ICSVFeatures
        Public Property MessbareTieflochbohrungCollection As New ICSVFeatures
        Public Property ElementstiftCollection As New ICSVFeatures
    End Class

    ''' <summary>The bits of a feature's layer number as the Valvivia extension uses them.</summary>
    Public Class ClsLayerValviviaExtensions
        ''' <summary>The layer number; 0 when the layer is empty or no whole number.</summary>
        Public ReadOnly Property Value As Integer

        Public Sub New(sLayer As String)
            Dim i As Integer
            If Integer.TryParse(sLayer, i) Then Value = i
        End Sub

        Private Function Bit(i As Integer) As Boolean
            Return ((Value >> i) And 1) = 1
        End Function

        ''' <summary>Bits 17 to 21 as a number (0 to 31).</summary>
        Public ReadOnly Property WertBits17Bis21 As Integer
            Get
                Return (Value >> 17) And &H1F
            End Get
        End Property
        ''' <summary>Bits 4 to 6 as a number (0 to 7).</summary>
        Public ReadOnly Property WertBits4Bis6 As Integer
            Get
                Return (Value >> 4) And &H7
            End Get
        End Property

        Public ReadOnly Property Bit0 As Boolean
            Get
                Return Bit(0)
            End Get
        End Property
        Public ReadOnly Property Bit1 As Boolean
            Get
                Return Bit(1)
            End Get
        End Property
        Public ReadOnly Property Bit2 As Boolean
            Get
                Return Bit(2)
            End Get
        End Property
        Public ReadOnly Property Bit3 As Boolean
            Get
                Return Bit(3)
            End Get
        End Property
        Public ReadOnly Property Bit4 As Boolean
            Get
                Return Bit(4)
            End Get
        End Property
        Public ReadOnly Property Bit5 As Boolean
            Get
                Return Bit(5)
            End Get
        End Property
        Public ReadOnly Property Bit6 As Boolean
            Get
                Return Bit(6)
            End Get
        End Property
        Public ReadOnly Property Bit7 As Boolean
            Get
                Return Bit(7)
            End Get
        End Property
        Public ReadOnly Property Bit8 As Boolean
            Get
                Return Bit(8)
            End Get
        End Property
        Public ReadOnly Property Bit9 As Boolean
            Get
                Return Bit(9)
            End Get
        End Property
        Public ReadOnly Property Bit10 As Boolean
            Get
                Return Bit(10)
            End Get
        End Property
        Public ReadOnly Property Bit11 As Boolean
            Get
                Return Bit(11)
            End Get
        End Property
        Public ReadOnly Property Bit12 As Boolean
            Get
                Return Bit(12)
            End Get
        End Property
        Public ReadOnly Property Bit13 As Boolean
            Get
                Return Bit(13)
            End Get
        End Property
        Public ReadOnly Property Bit14 As Boolean
            Get
                Return Bit(14)
            End Get
        End Property
        Public ReadOnly Property Bit15 As Boolean
            Get
                Return Bit(15)
            End Get
        End Property
        Public ReadOnly Property Bit16 As Boolean
            Get
                Return Bit(16)
            End Get
        End Property
        Public ReadOnly Property Bit17 As Boolean
            Get
                Return Bit(17)
            End Get
        End Property
        Public ReadOnly Property Bit18 As Boolean
            Get
                Return Bit(18)
            End Get
        End Property
        Public ReadOnly Property Bit19 As Boolean
            Get
                Return Bit(19)
            End Get
        End Property
        Public ReadOnly Property Bit20 As Boolean
            Get
                Return Bit(20)
            End Get
        End Property
        Public ReadOnly Property Bit21 As Boolean
            Get
                Return Bit(21)
            End Get
        End Property
        Public ReadOnly Property Bit22 As Boolean
            Get
                Return Bit(22)
            End Get
        End Property
    End Class

#Region "K fields (trace fields of the dimensions)"
    ''' <summary>One K field: its value, and whether a comparison found it changed.</summary>
    Public Class ClsKField
        Inherits oChangeMangerBase
        Public Property sValue As String
    End Class

    ''' <summary>The K fields 2005, 2006 and 2434 of the dimension of one axis.</summary>
    Public Class ClsKFieldsPerAxis
        ''' <summary>The axis letter of the dimension (X, Y, Z, D …).</summary>
        Public Property AxisLetter As String
        ''' <summary>The axis the fields are assigned to where it differs from the letter (e.g. RT).</summary>
        Public Property AssignedToAxis As String
        Public Property K2005 As New ClsKField
        Public Property K2006 As New ClsKField
        Public Property K2434 As New ClsKField
    End Class

    ''' <summary>The K fields of the dimensions of a feature, per axis, and the feature ID its trace field names.</summary>
    Public Class ClsKFieldsPerFeature
        Inherits List(Of ClsKFieldsPerAxis)

        Public Sub New()
        End Sub

        ''' <summary>For the trace field of a command (or of a dimension of the change manager).</summary>
        Public Sub New(_Source As Object)
            Source = _Source
        End Sub

        ''' <summary>The command the fields belong to, if any.</summary>
        Public Property Source As Object
        ''' <summary>The feature ID the trace field names; Nothing when it is not known.</summary>
        Public Property FeatureIDInTraceField As String

        ''' <summary>The feature ID the trace field names (the feature's original name).</summary>
        Public Function GetTraceFieldValue() As String
            Return FeatureIDInTraceField
        End Function

        Public Function FindByAxisLetter(sAxisLetter As String) As ClsKFieldsPerAxis
            Return Me.FirstOrDefault(Function(x) String.Equals(x.AxisLetter, sAxisLetter))
        End Function

        ''' <summary>The fields of the first axis whose letter is one of the letters.</summary>
        Public Function FindByAxisLetter(AxisLetters As IEnumerable(Of String)) As ClsKFieldsPerAxis
            If AxisLetters Is Nothing Then Return Nothing
            Return Me.FirstOrDefault(Function(x) AxisLetters.Contains(x.AxisLetter))
        End Function

        Public Function FindByAssignedToAxis(sAxis As String) As ClsKFieldsPerAxis
            Return Me.FirstOrDefault(Function(x) String.Equals(x.AssignedToAxis, sAxis))
        End Function
    End Class
#End Region

End Namespace
