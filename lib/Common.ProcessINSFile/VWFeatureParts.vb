Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' Where an ES feature keeps its data: the toolkit data of its command, under these keys. A
    ''' sub-feature of a feature made of several points (a contour point) keeps its keys with the
    ''' name of its slot in front, e.g. "DP1TheoVector.X".
    ''' </summary>
    Friend Module ToolkitKeys
        Public Const VWMP As String = "VWMP"
        Public Const T1 As String = "T1"
        Public Const T2 As String = "T2"
        Public Const T3 As String = "T3"
        Public Const ID As String = "ID"
        Public Const Artifact As String = "Artifact"
        Public Const Skip As String = "Skip"
        Public Const Layer As String = "Layer"
        Public Const TheoCenter As String = "TheoCenter"
        Public Const TheoVector As String = "TheoVector"
        Public Const SurfaceVector As String = "SurfaceVector"
        Public Const SlotVector As String = "SlotVector"
        Public Const Var1 As String = "Var1"
        Public Const Var2 As String = "Var2"
        Public Const Thickness As String = "Thickness"
        Public Const RMeas As String = "RMEAS"
        Public Const UpTol As String = "UpTol"
        Public Const LoTol As String = "LoTol"

        ''' <summary>The text kept under the key, or "" when there is none.</summary>
        Public Function GetString(_Cmd As Command, _Key As String) As String
            If _Cmd Is Nothing Then Return String.Empty
            Dim o As Object = _Cmd.GetToolkitData(_Key)
            Return If(o Is Nothing, String.Empty, CStr(o))
        End Function

        ''' <summary>The number kept under the key (written with the invariant culture), or 0.</summary>
        Public Function GetDouble(_Cmd As Command, _Key As String) As Double
            Dim o As Object = If(_Cmd Is Nothing, Nothing, _Cmd.GetToolkitData(_Key))
            If o Is Nothing Then Return 0
            If TypeOf o Is Double OrElse TypeOf o Is Single OrElse TypeOf o Is Integer OrElse TypeOf o Is Decimal Then Return CDbl(o)
            Dim d As Double
            Return If(Double.TryParse(CStr(o), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d), d, 0)
        End Function

        Public Sub PutDouble(_Cmd As Command, _Key As String, _Value As Double)
            _Cmd.PutToolkitData(_Value.ToString("R", Globalization.CultureInfo.InvariantCulture), _Key)
        End Sub

        Public Function GetVector(_Cmd As Command, _Key As String) As Vektor3
            Return New Vektor3(GetDouble(_Cmd, _Key & ".X"), GetDouble(_Cmd, _Key & ".Y"), GetDouble(_Cmd, _Key & ".Z"))
        End Function

        Public Sub PutXYZ(_Cmd As Command, _Key As String, _X As Double, _Y As Double, _Z As Double)
            PutDouble(_Cmd, _Key & ".X", _X)
            PutDouble(_Cmd, _Key & ".Y", _Y)
            PutDouble(_Cmd, _Key & ".Z", _Z)
        End Sub

        ''' <summary>Text of a CSV field as a number (current culture, as the CSV reader reads it); empty or unreadable text gives 0.</summary>
        Public Function ToDouble(_Text As String) As Double
            Dim d As Double
            Return If(Double.TryParse(_Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, d), d, 0)
        End Function

        ''' <summary>A number as a CSV field (current culture, as the CSV reader reads it).</summary>
        Public Function ToText(_Value As Double) As String
            Return _Value.ToString("0.0######", Globalization.CultureInfo.CurrentCulture)
        End Function
    End Module

    ''' <summary>A point with a vector: the nominal (THEO) or target (TARG) data of a feature.</summary>
    Public Class oPoint
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Public Property I As Double
        Public Property J As Double
        Public Property K As Double

        Public Sub New()
        End Sub

        Public Sub New(_X As Double, _Y As Double, _Z As Double, _I As Double, _J As Double, _K As Double)
            X = _X : Y = _Y : Z = _Z
            I = _I : J = _J : K = _K
        End Sub

        Public Sub New(_Point As Common.Math.WAI.Point, _Vector As Vektor3)
            If _Point IsNot Nothing Then X = _Point.X : Y = _Point.Y : Z = _Point.Z
            If _Vector IsNot Nothing Then I = _Vector.I : J = _Vector.J : K = _Vector.K
        End Sub

        Public ReadOnly Property Point As Common.Math.WAI.Point
            Get
                Return New Common.Math.WAI.Point(X, Y, Z)
            End Get
        End Property

        Public ReadOnly Property Vector As Vektor3
            Get
                Return New Vektor3(I, J, K)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The reference features a feature is measured relative to (RMEAS), one per axis. With none
    ''' the feature is measured in the alignment (RMEAS_OFF); with the same feature on every axis
    ''' the reference is that feature (RMEAS_AUTO); otherwise each axis has its own (RMEAS_MULTI).
    ''' </summary>
    Public Class oRMEAS

        Public Enum RMEAS_TYPE
            RMEAS_OFF
            RMEAS_AUTO
            RMEAS_MULTI
        End Enum

        Public Enum RMEAS_UPDATECASE
            RMEASPP_NotModified
            RMEASPP_Modified
        End Enum

        Private _ID As String

        Public Property IDX As String = String.Empty
        Public Property IDY As String = String.Empty
        Public Property IDZ As String = String.Empty
        Public Property UpdateCase As RMEAS_UPDATECASE = RMEAS_UPDATECASE.RMEASPP_NotModified

        ''' <summary>
        ''' The reference as it was read (an ES feature keeps one); else the feature of the axes
        ''' when they share one; else Nothing.
        ''' </summary>
        Public Property ID As String
            Get
                If _ID IsNot Nothing Then Return _ID
                If Not String.IsNullOrEmpty(IDX) AndAlso String.Equals(IDX, IDY) AndAlso String.Equals(IDX, IDZ) Then Return IDX
                Return Nothing
            End Get
            Set(value As String)
                _ID = value
            End Set
        End Property

        ''' <summary>The referenced feature of an "ITEM[x]" expression (x), or ID itself.</summary>
        Public ReadOnly Property ShortID As String
            Get
                Dim s As String = ID
                If s IsNot Nothing AndAlso s.Contains("ITEM") AndAlso s.Contains("[") AndAlso s.Contains("]") Then
                    Return s.Split({"["c, "]"c})(1)
                End If
                Return s
            End Get
        End Property

        Public ReadOnly Property Type As RMEAS_TYPE
            Get
                If String.IsNullOrEmpty(IDX) AndAlso String.IsNullOrEmpty(IDY) AndAlso String.IsNullOrEmpty(IDZ) Then
                    Return If(String.IsNullOrEmpty(_ID), RMEAS_TYPE.RMEAS_OFF, RMEAS_TYPE.RMEAS_AUTO)
                End If
                If String.Equals(IDX, IDY) AndAlso String.Equals(IDX, IDZ) Then Return RMEAS_TYPE.RMEAS_AUTO
                Return RMEAS_TYPE.RMEAS_MULTI
            End Get
        End Property
    End Class

    ''' <summary>Tolerances of one dimension axis of a feature.</summary>
    Public Class ClsDimensionAxisTolerances
        Public Property UpTol As Double
        Public Property LoTol As Double
    End Class

    ''' <summary>
    ''' The commands of a feature written as DMIS block between its start and end label, with the
    ''' feature command (CSVFeature) and the constructed offset point (CSVFeatureConstOffPoint)
    ''' found among them.
    ''' </summary>
    Public Class DMISFeature
        Private _Commands As PCDCommandClass

        Public Property CSVFeature As Command
        Public Property CSVFeatureConstOffPoint As Command
        ''' <summary>The feature commands of the block that are no constructed offset point.</summary>
        Public ReadOnly Property ListOfVWFeature As New List(Of Command)

        Public Property Commands As PCDCommandClass
            Get
                Return _Commands
            End Get
            Set(value As PCDCommandClass)
                _Commands = value
                InitializeDMISFeature()
            End Set
        End Property

        ''' <summary>Finds the feature commands and the offset point among the commands.</summary>
        Public Sub InitializeDMISFeature()
            CSVFeature = Nothing
            CSVFeatureConstOffPoint = Nothing
            ListOfVWFeature.Clear()
            If _Commands Is Nothing Then Return
            For Each c In _Commands
                If c Is Nothing OrElse Not c.IsFeature Then Continue For
                If c.Type = OBTYPE.OBJ_CONST_POINT Then
                    If CSVFeatureConstOffPoint Is Nothing Then CSVFeatureConstOffPoint = c
                Else
                    ListOfVWFeature.Add(c)
                    If CSVFeature Is Nothing Then CSVFeature = c
                End If
            Next
        End Sub

        ''' <summary>
        ''' The feature is written flipped: its offset point lies against the direction of its
        ''' vector (nominal data).
        ''' </summary>
        Public Function IsFlipped() As Boolean
            If CSVFeature Is Nothing OrElse CSVFeatureConstOffPoint Is Nothing Then Return False
            Dim F As ClsFeatureCommandWrapper = New ClsCommandWrapper(CSVFeature).WFeature
            Dim O As ClsFeatureCommandWrapper = New ClsCommandWrapper(CSVFeatureConstOffPoint).WFeature
            Return Vektor3.Dot(O.TheoCenter - F.TheoCenter, F.TheoVector) < 0
        End Function
    End Class

    ''' <summary>A field of a command that names a feature: the command, the name, the field type and index.</summary>
    Public Class oRefID
        Public Property Cmd As Command
        Public Property RefID As String
        Public Property FieldType As ENUM_FIELD_TYPES
        Public Property Index As Integer

        Public Sub New(_Cmd As Command, _RefID As String, _FieldType As ENUM_FIELD_TYPES, _Index As Integer)
            Cmd = _Cmd
            RefID = _RefID
            FieldType = _FieldType
            Index = _Index
        End Sub
    End Class

    ''' <summary>Defaults for writing a feature as CSV row.</summary>
    Public Class oAllDefaults_TELRILIN
        ''' <summary>When set, the T1 line of the feature is written with it.</summary>
        Public Property IsT1WrittenToTheCSVFile As Boolean
    End Class

End Namespace
