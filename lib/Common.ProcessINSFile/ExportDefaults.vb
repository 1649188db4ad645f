Namespace Common.ProcessINSFile

    ''' <summary>The header of a FUM (function dimension) file, kept in an XML file between runs.</summary>
    Public Class Class_FUMHeader_Defaults
        Public Property Teilenummer As String = String.Empty
        Public Property Teilename As String = String.Empty
        Public Property Ersteller As String = String.Empty
        Public Property Datum As String = String.Empty
        Public Property FuMaKat As String = String.Empty

        Public Sub XMLSerialize(sFileName As String)
            XmlFile.Save(Me, sFileName)
        End Sub

        ''' <summary>The header kept in the file; Nothing when the file is missing or unreadable.</summary>
        Public Shared Function XmlDeserialize(sFileName As String) As Class_FUMHeader_Defaults
            Return XmlFile.Load(Of Class_FUMHeader_Defaults)(sFileName)
        End Function
    End Class

    ''' <summary>The settings of the IP export, kept in an XML file between runs.</summary>
    Public Class Class_IPExport_Defaults
        ''' <summary>The ID prefix of the location dimensions written.</summary>
        Public Property LocationDimensionID As String = String.Empty

        Public Sub XMLSerialize(sFileName As String)
            XmlFile.Save(Me, sFileName)
        End Sub

        ''' <summary>The settings kept in the file; Nothing when the file is missing or unreadable.</summary>
        Public Shared Function XmlDeserialize(sFileName As String) As Class_IPExport_Defaults
            Return XmlFile.Load(Of Class_IPExport_Defaults)(sFileName)
        End Function
    End Class

#Region "IP plan (EMS inspection plan): the commands of a plan"
    ''' <summary>An inspection plan: its commands in order, the header command (EMSIPlanPCDIP) first.</summary>
    Public Class EMSIPlan
        ''' <summary>
        ''' WriteIP writes this list in its order and follows every EMSIPlanPCDIP it meets with the
        ''' units line, so the header belongs at index 0 for the units to come straight after it.
        ''' The list starts empty, and an empty plan writes only ENDIP.
        ''' </summary>
        Public Property IPCommands As New List(Of EMSIPlanCommand)

        ''' <summary>
        ''' Writes the plan as an IP file: each command on a line of its own, in order, the units
        ''' (always millimetres) after the header command, and ENDIP last.
        ''' </summary>
        Public Sub WriteIP(sw As StreamWriter)
            ' The ";" is added here, so an IPLine result must not end with one.
            For Each Cmd In IPCommands
                sw.WriteLine(Cmd.IPLine() & ";")
                ' The check is by type, not by position: a second EMSIPlanPCDIP anywhere in the
                ' list would also be followed by its own UNITS/MM line.
                If TypeOf Cmd Is EMSIPlanPCDIP Then sw.WriteLine("UNITS/MM;")
            Next
            ' ENDIP is written whatever the list holds, so every file written ends with it.
            sw.WriteLine("ENDIP;")
        End Sub
    End Class

    ''' <summary>A command of an inspection plan.</summary>
    Public MustInherit Class EMSIPlanCommand
        ''' <summary>The command's line in an IP file, without the closing ";".</summary>
        Public MustOverride Function IPLine() As String
    End Class

    ''' <summary>The header of a plan: its name and version.</summary>
    Public Class EMSIPlanPCDIP
        Inherits EMSIPlanCommand
        Public Property Text As String
        Public Property Version As Integer

        Public Overrides Function IPLine() As String
            ' Each "{{" and "}}" is a literal brace around the interpolated Text. For example,
            ' Text "PART1" with Version 2 gives PCDIP/{PART1},2.
            Return $"PCDIP/{{{Text}}},{Version}"
        End Function
    End Class

    ''' <summary>A nominal feature: name, position, vector and material thickness.</summary>
    Public MustInherit Class EMSIPlanFeature
        Inherits EMSIPlanCommand
        ''' <summary>
        ''' All feature values are strings and are written verbatim, so the caller's formatting of
        ''' numbers, such as the decimal separator and the digits, goes into the file unchanged.
        ''' </summary>
        Public Property TEXT As String
        Public Property X As String
        Public Property Y As String
        Public Property Z As String
        Public Property I As String
        Public Property J As String
        Public Property K As String
        Public Property Thickness As String

        ''' <summary>
        ''' Only subclasses build features. The argument order is name, position, vector, then
        ''' thickness, and each subclass keeps that order around its own extra values.
        ''' </summary>
        Protected Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String, strThickness As String)
            TEXT = strTEXT : X = strX : Y = strY : Z = strZ : I = strI : J = strJ : K = strK : Thickness = strThickness
        End Sub

        ''' <summary>"POINT/{name},x,y,z,i,j,k,…,thickness": the type from the class name, the values of Sizes before the thickness.</summary>
        Public Overrides Function IPLine() As String
            ' Values come in a fixed order: position, vector, the values of Sizes, then thickness.
            ' A Thickness of Nothing or "" is written as "0". Any other Nothing value ends up as
            ' an empty field between commas, because String.Join treats Nothing as empty.
            Dim Values = {X, Y, Z, I, J, K}.Concat(Sizes()).Concat({If(String.IsNullOrEmpty(Thickness), "0", Thickness)})
            ' The command word is whatever follows the first 12 characters ("EMSIPlanFeat") of the
            ' runtime class name. For example, CIRCLE "C1" at 1,2,3 with vector 0,0,1, DIA 10 and
            ' an empty thickness gives CIRCLE/{C1},1,2,3,0,0,1,10,0. Renaming a subclass therefore
            ' changes the command it writes.
            Return $"{Me.GetType().Name.Substring("EMSIPlanFeat".Length)}/{{{TEXT}}},{String.Join(",", Values)}"
        End Function

        ''' <summary>The values that follow the vector: the second vector, then the sizes.</summary>
        Protected Overridable Function Sizes() As String()
            ' With no extra values, a feature writes exactly six numbers before its thickness.
            Return {}
        End Function
    End Class

    ''' <summary>A nominal feature with a second vector (I1, J1, K1).</summary>
    Public MustInherit Class EMSIPlanFeatureWithSecondVector
        Inherits EMSIPlanFeature
        Public Property I1 As String
        Public Property J1 As String
        Public Property K1 As String

        Protected Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String,
                          strI1 As String, strJ1 As String, strK1 As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strThickness)
            I1 = strI1 : J1 = strJ1 : K1 = strK1
        End Sub

        ''' <summary>
        ''' The second vector is written directly after the first. Subclasses that add sizes start
        ''' from MyBase.Sizes() so that the vector stays ahead of their own values.
        ''' </summary>
        Protected Overrides Function Sizes() As String()
            Return {I1, J1, K1}
        End Function
    End Class

    ''' <summary>
    ''' Written as POINT/{name},x,y,z,i,j,k,thickness, with no values of its own.
    ''' </summary>
    Public Class EMSIPlanFeatPOINT
        Inherits EMSIPlanFeature
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strThickness)
        End Sub
    End Class

    ''' <summary>
    ''' Same shape as POINT; only the command word PLANE differs.
    ''' </summary>
    Public Class EMSIPlanFeatPLANE
        Inherits EMSIPlanFeature
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strThickness)
        End Sub
    End Class

    ''' <summary>
    ''' Written with both vectors: EDGEPOINT/{name},x,y,z,i,j,k,i1,j1,k1,thickness.
    ''' </summary>
    Public Class EMSIPlanFeatEDGEPOINT
        Inherits EMSIPlanFeatureWithSecondVector
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String,
                       strI1 As String, strJ1 As String, strK1 As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strI1, strJ1, strK1, strThickness)
        End Sub
    End Class

    ''' <summary>
    ''' The parameters are swapped on purpose. The 5th to 7th arguments become the second vector
    ''' (I1, J1, K1) and the 8th to 10th become the first (I, J, K), so the vector passed last is
    ''' written first in the LINE line.
    ''' </summary>
    Public Class EMSIPlanFeatLINE
        Inherits EMSIPlanFeatureWithSecondVector
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI1 As String, strJ1 As String, strK1 As String,
                       strI As String, strJ As String, strK As String, strThickness As String)
            ' MyBase.New receives I, J, K in the first vector's place, which undoes the parameter
            ' order above.
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strI1, strJ1, strK1, strThickness)
        End Sub
    End Class

    ''' <summary>
    ''' The diameter follows the vector: CIRCLE/{name},x,y,z,i,j,k,dia,thickness.
    ''' </summary>
    Public Class EMSIPlanFeatCIRCLE
        Inherits EMSIPlanFeature
        Public Property DIA As String
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String, strDIA As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strThickness)
            DIA = strDIA
        End Sub

        Protected Overrides Function Sizes() As String()
            Return {DIA}
        End Function
    End Class

    ''' <summary>
    ''' Same layout as CIRCLE, under the command word SPHERE.
    ''' </summary>
    Public Class EMSIPlanFeatSPHERE
        Inherits EMSIPlanFeature
        Public Property DIA As String
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String, strDIA As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strThickness)
            DIA = strDIA
        End Sub

        Protected Overrides Function Sizes() As String()
            Return {DIA}
        End Function
    End Class

    ''' <summary>
    ''' Two values follow the vector, diameter and then height, in the order Sizes returns them.
    ''' </summary>
    Public Class EMSIPlanFeatCYLINDER
        Inherits EMSIPlanFeature
        Public Property DIA As String
        Public Property Height As String
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String, strDIA As String, strHeight As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strThickness)
            DIA = strDIA : Height = strHeight
        End Sub

        Protected Overrides Function Sizes() As String()
            Return {DIA, Height}
        End Function
    End Class

    ''' <summary>
    ''' Three values follow the vector in the order D1, D2, H; swapping the constructor arguments
    ''' swaps them in the file.
    ''' </summary>
    Public Class EMSIPlanFeatCONE
        Inherits EMSIPlanFeature
        Public Property D1 As String
        Public Property D2 As String
        Public Property H As String
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String, strD1 As String, strD2 As String, strH As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strThickness)
            D1 = strD1 : D2 = strD2 : Me.H = strH
        End Sub

        Protected Overrides Function Sizes() As String()
            Return {D1, D2, H}
        End Function
    End Class

    ''' <summary>
    ''' Values after the first vector: the second vector, then radius, then number of edges.
    ''' </summary>
    Public Class EMSIPlanFeatPOLYGON
        Inherits EMSIPlanFeatureWithSecondVector
        Public Property Radius As String
        Public Property NumbEdges As String
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String,
                       strI1 As String, strJ1 As String, strK1 As String, strRadius As String, strNumbEdges As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strI1, strJ1, strK1, strThickness)
            Radius = strRadius : NumbEdges = strNumbEdges
        End Sub

        Protected Overrides Function Sizes() As String()
            ' For example, second vector 1,0,0 with Radius 5 and NumbEdges 6 gives the values
            ' 1,0,0,5,6, which come before the thickness.
            Return MyBase.Sizes().Concat({Radius, NumbEdges}).ToArray()
        End Function
    End Class

    ''' <summary>
    ''' Values after the first vector: the second vector, then RadiusX, then RadiusY.
    ''' </summary>
    Public Class EMSIPlanFeatELLIPSE
        Inherits EMSIPlanFeatureWithSecondVector
        Public Property RadiusX As String
        Public Property RadiusY As String
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String,
                       strI1 As String, strJ1 As String, strK1 As String, strRadiusX As String, strRadiusY As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strI1, strJ1, strK1, strThickness)
            RadiusX = strRadiusX : RadiusY = strRadiusY
        End Sub

        Protected Overrides Function Sizes() As String()
            Return MyBase.Sizes().Concat({RadiusX, RadiusY}).ToArray()
        End Function
    End Class

    ''' <summary>A slot with square ends.</summary>
    Public Class EMSIPlanFeatSQSLOT
        Inherits EMSIPlanFeatureWithSecondVector
        ''' <summary>
        ''' Values after the first vector: the second vector, then width, then length.
        ''' </summary>
        Public Property Width As String
        Public Property Length As String
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String,
                       strI1 As String, strJ1 As String, strK1 As String, strWidth As String, strLength As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strI1, strJ1, strK1, strThickness)
            Width = strWidth : Length = strLength
        End Sub

        Protected Overrides Function Sizes() As String()
            Return MyBase.Sizes().Concat({Width, Length}).ToArray()
        End Function
    End Class

    ''' <summary>A slot with round ends.</summary>
    Public Class EMSIPlanFeatRDSLOT
        Inherits EMSIPlanFeatureWithSecondVector
        ''' <summary>
        ''' Same layout as EMSIPlanFeatSQSLOT; only the command word RDSLOT differs.
        ''' </summary>
        Public Property Width As String
        Public Property Length As String
        Public Sub New(strTEXT As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String,
                       strI1 As String, strJ1 As String, strK1 As String, strWidth As String, strLength As String, strThickness As String)
            MyBase.New(strTEXT, strX, strY, strZ, strI, strJ, strK, strI1, strJ1, strK1, strThickness)
            Width = strWidth : Length = strLength
        End Sub

        Protected Overrides Function Sizes() As String()
            Return MyBase.Sizes().Concat({Width, Length}).ToArray()
        End Function
    End Class

    ''' <summary>A feature of a type given by name, with a third vector (I2, J2, K2).</summary>
    Public Class EMSIPlanGenericFEATURE
        Inherits EMSIPlanCommand
        ''' <summary>
        ''' This class does not derive from EMSIPlanFeature. The command word comes from Type rather
        ''' than from the class name, and no thickness and no "0" default are written.
        ''' </summary>
        Public Property FeatureName As String
        Public Property Type As String
        Public Property X As String
        Public Property Y As String
        Public Property Z As String
        Public Property I As String
        Public Property J As String
        Public Property K As String
        Public Property I2 As String
        Public Property J2 As String
        Public Property K2 As String
        Public Sub New(strFeatureName As String, strType As String, strX As String, strY As String, strZ As String, strI As String, strJ As String, strK As String,
                       strI2 As String, strJ2 As String, strK2 As String)
            FeatureName = strFeatureName : Type = strType
            X = strX : Y = strY : Z = strZ : I = strI : J = strJ : K = strK : I2 = strI2 : J2 = strJ2 : K2 = strK2
        End Sub

        Public Overrides Function IPLine() As String
            ' For example, Type "SLOT" and name "S1" give SLOT/{S1},x,y,z,i,j,k,i2,j2,k2, always
            ' nine values. A Nothing value becomes an empty field.
            Return $"{Type}/{{{FeatureName}}},{String.Join(",", X, Y, Z, I, J, K, I2, J2, K2)}"
        End Function
    End Class

    ''' <summary>A toleranced axis of a dimension.</summary>
    Public Class EMSIPlanDimensionAxis
        ''' <summary>
        ''' The tolerances are strings written as given. The sign of NegativeTolerance is whatever
        ''' the caller passed; nothing here adds or checks one.
        ''' </summary>
        Public Property Axis As String
        Public Property PositiveTolerance As String
        Public Property NegativeTolerance As String
        Public Sub New(strAxis As String, strPositiveTolerance As String, strNegativeTolerance As String)
            Axis = strAxis : PositiveTolerance = strPositiveTolerance : NegativeTolerance = strNegativeTolerance
        End Sub
    End Class

    ''' <summary>
    ''' A location dimension of a feature. The axes come in fixed positions after the feature; a
    ''' position the dimension does not check is Nothing.
    ''' </summary>
    Public Class EMSIPlanDimensionLOCATION
        Inherits EMSIPlanCommand
        ''' <summary>
        ''' ID is written in braces before the feature name.
        ''' </summary>
        Public Property ID As String
        Public Property FeatureName As String
        ''' <summary>The axes by position; Nothing where the dimension checks none.</summary>
        Public Property AxisSlots As EMSIPlanDimensionAxis()

        ''' <summary>
        ''' Axes is rebuilt from AxisSlots on each read, so adding to or removing from the returned
        ''' list does not change the dimension.
        ''' </summary>
        Public ReadOnly Property Axes As List(Of EMSIPlanDimensionAxis)
            Get
                ' Empty positions are dropped here, so IPLine writes only checked axes and the
                ' positions themselves never show in the file.
                Return AxisSlots.Where(Function(x) x IsNot Nothing).ToList()
            End Get
        End Property

        ''' <summary>
        ''' Callers pass one argument per axis position, using Nothing for a position that is not
        ''' checked. The order of the arguments is the order of the slots.
        ''' </summary>
        Public Sub New(strID As String, strFeatureName As String, ParamArray _Axes As EMSIPlanDimensionAxis())
            ID = strID : FeatureName = strFeatureName
            ' If _Axes arrives as Nothing, AxisSlots becomes an empty array instead, so Axes never
            ' filters a Nothing array that came from the constructor.
            AxisSlots = If(_Axes, {})
        End Sub

        ''' <summary>"LOCATION/{id},{feature},axis,upper,lower,…" over the axes the dimension checks.</summary>
        Public Overrides Function IPLine() As String
            ' Each checked axis adds three values. For example, slots {X 0.5 -0.5, Nothing, Z 1
            ' -1} with ID "L1" and feature "P1" give LOCATION/{L1},{P1},X,0.5,-0.5,Z,1,-1. With no
            ' checked axis, String.Join returns "" and the line ends with "{P1},".
            Return $"LOCATION/{{{ID}}},{{{FeatureName}}},{String.Join(",", Axes.Select(Function(a) $"{a.Axis},{a.PositiveTolerance},{a.NegativeTolerance}"))}"
        End Function
    End Class
#End Region

End Namespace
