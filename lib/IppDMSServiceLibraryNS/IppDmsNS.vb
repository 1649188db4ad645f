Imports System.IO

Namespace IppDMSServiceLibraryNS.IppDmsNS

    ''' <summary>
    ''' Object model of the I++ DMS inspection plan (inspection_plan.xml) and product structure
    ''' (product_structure.xml). The XML layout follows the member names: a value (text, number,
    ''' flag) is an attribute, an object or a list is a child element of the member's name, and a
    ''' list of derived types (IPE, Part, the tolerance) uses the type's name as element name.
    ''' An optional number or flag that is missing in the file leaves its ...Specified member
    ''' False.
    ''' </summary>
    Public Module IppDmsXml
        ''' <summary>Reads an object of type T from XML text.</summary>
        Public Function Deserialize(Of T)(xml As String) As T
            ' The reader is disposed when the Using block ends, even when Deserialize throws. A
            ' Nothing xml already fails in the StringReader constructor with
            ' ArgumentNullException.
            Using sr As New StringReader(xml)
                ' A new XmlSerializer is built for GetType(T) on each call. Malformed XML or an
                ' unexpected root element surfaces as InvalidOperationException, which is not
                ' caught here.
                Return DirectCast(New XmlSerializer(GetType(T)).Deserialize(sr), T)
            End Using
        End Function

        ''' <summary>Reads an object of type T from an XML file.</summary>
        Public Function LoadFromFile(Of T)(fileName As String) As T
            ' FileMode.Open never creates the file, so a missing path throws
            ' FileNotFoundException. Read access with this constructor's default sharing lets
            ' other processes read the file meanwhile.
            Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                ' Same path as Deserialize, but the serializer reads the stream itself, so the
                ' text encoding comes from the file's byte order mark or XML declaration.
                Return DirectCast(New XmlSerializer(GetType(T)).Deserialize(fs), T)
            End Using
        End Function
    End Module

#Region "Identifiers"
    ''' <summary>
    ''' Both identifier kinds carry only this uuid. IPlan and IPEGroup use it as a dictionary key
    ''' with the default case-sensitive comparison.
    ''' </summary>
    Public Class SuperID
        ''' <summary>
        ''' A missing attribute leaves uuid Nothing. IPlan still lists such an element but keeps it
        ''' out of every uuid dictionary.
        ''' </summary>
        <XmlAttribute> Public Property uuid As String
    End Class

    ''' <summary>The own identifier of an object (element SystemID).</summary>
    Public Class ID4Objects
        Inherits SuperID
    End Class

    ''' <summary>A reference to another object by its uuid (elements ..._ref).</summary>
    Public Class ID4Referencing
        Inherits SuperID
    End Class

    ''' <summary>
    ''' XmlText maps the element's content, so &lt;DisplayID language="en"&gt;A1&lt;/DisplayID&gt;
    ''' gives language "en" and text "A1".
    ''' </summary>
    Public Class DisplayID
        <XmlAttribute> Public Property language As String
        <XmlText> Public Property text As String
    End Class

    ''' <summary>
    ''' With no members, only the presence of each History element is kept, and the serializer skips
    ''' its children and attributes.
    ''' </summary>
    Public Class History
    End Class

    Public Class Extension
    End Class

    ''' <summary>
    ''' Each coordinate is an attribute with a presence flag. &lt;Origin x="1" y="2"/&gt; gives z =
    ''' 0 with zSpecified False, so GetNominalFromAxisLetter("Z") returns 0 for it.
    ''' </summary>
    Public Class Vector3D
        <XmlAttribute> Public Property x As Double
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. The serializer sets it by the
        ''' ...Specified naming convention when the x attribute is read.
        ''' </summary>
        <XmlIgnore> Public Property xSpecified As Boolean
        <XmlAttribute> Public Property y As Double
        <XmlIgnore> Public Property ySpecified As Boolean
        <XmlAttribute> Public Property z As Double
        <XmlIgnore> Public Property zSpecified As Boolean
    End Class

    ''' <summary>
    ''' Inside this namespace the unqualified name KeyValuePair resolves to this class, not to the
    ''' generic structure of System.Collections.Generic.
    ''' </summary>
    Public Class KeyValuePair
        <XmlAttribute> Public Property key As String
        <XmlAttribute> Public Property value As String
    End Class
#End Region

#Region "Inspection plan"
    ''' <summary>
    ''' Without a Namespace argument, the root must be InspectionPlan in no XML namespace, and any
    ''' other root makes Deserialize throw.
    ''' </summary>
    <XmlRoot("InspectionPlan")>
    Public Class InspectionPlan
        ''' <summary>
        ''' The elements may come in any order and are gathered into one array in document order,
        ''' with each element name choosing the created type. IPlan relies on this order for
        ''' IppDmsFeatureList. An &lt;IPE_RoundHole&gt; becomes an IPE_RoundHole, which IPlan also
        ''' puts into IPEGeometricDict because that type derives from IPE_Geometric. A plan without
        ''' elements leaves the array Nothing.
        ''' </summary>
        <XmlElement("IPE_Group", GetType(IPE_Group)),
         XmlElement("IPE_Single", GetType(IPE_Single)),
         XmlElement("IPE_Distance", GetType(IPE_Distance)),
         XmlElement("IPE_Angle", GetType(IPE_Angle)),
         XmlElement("IPE_Geometric", GetType(IPE_Geometric)),
         XmlElement("IPE_Plane", GetType(IPE_Plane)),
         XmlElement("IPE_Line", GetType(IPE_Line)),
         XmlElement("IPE_Point", GetType(IPE_Point)),
         XmlElement("IPE_SurfacePoint", GetType(IPE_SurfacePoint)),
         XmlElement("IPE_CutPoint", GetType(IPE_CutPoint)),
         XmlElement("IPE_CurvePoint", GetType(IPE_CurvePoint)),
         XmlElement("IPE_SymmetricPoint", GetType(IPE_SymmetricPoint)),
         XmlElement("IPE_Hole", GetType(IPE_Hole)),
         XmlElement("IPE_RoundHole", GetType(IPE_RoundHole)),
         XmlElement("IPE_RectangularHole", GetType(IPE_RectangularHole)),
         XmlElement("IPE_OblongHole", GetType(IPE_OblongHole))>
        Public Property IPE As IPE()
        ''' <summary>
        ''' This is Nothing when the plan has no QC_Single. IPlan keys these by SystemID uuid, so of
        ''' two with the same uuid the later one wins.
        ''' </summary>
        <XmlElement> Public Property QC_Single As QC_Single()

        Public Shared Function Deserialize(xml As String) As InspectionPlan
            Return IppDmsXml.Deserialize(Of InspectionPlan)(xml)
        End Function
        Public Shared Function LoadFromFile(fileName As String) As InspectionPlan
            Return IppDmsXml.LoadFromFile(Of InspectionPlan)(fileName)
        End Function
    End Class

    ''' <summary>Inspection plan element: the base of every feature and group of the plan.</summary>
    Public Class IPE
        <XmlAttribute> Public Property name As String
        <XmlAttribute> Public Property Description As String
        ''' <summary>
        ''' A public property without XmlElement still maps to a child element of its name. It is
        ''' Nothing when that element is absent, which IPlan allows for with ?.uuid.
        ''' </summary>
        Public Property SystemID As ID4Objects
        ''' <summary>
        ''' XmlElement makes the DisplayID elements repeat directly under the element, with no
        ''' wrapping list element.
        ''' </summary>
        <XmlElement> Public Property DisplayID As DisplayID()
    End Class

    Public Class IPE_Group
        Inherits IPE
        ''' <summary>
        ''' IPEGroup indexes these references by uuid, so duplicate uuids keep the last reference
        ''' and references without a uuid are not indexed.
        ''' </summary>
        <XmlElement> Public Property IPE_ref As ID4Referencing()
    End Class

    Public Class IPE_Single
        Inherits IPE
        ''' <summary>
        ''' A missing attribute reads as False, and IsIPEHighestPoint needs it True before it looks
        ''' at the nominal elements.
        ''' </summary>
        <XmlAttribute> Public Property CalculatedElement As Boolean
        ''' <summary>
        ''' IPlan walks the operands of these nominal elements to fill
        ''' DependentIppFeatureInExecOrderDictionary.
        ''' </summary>
        <XmlElement> Public Property Calculation_NominalElement As Calculation_NominalElement()
        Public Property GeometricObject_ref As ID4Referencing
    End Class

    Public Class IPE_Distance
        Inherits IPE_Single
        ''' <summary>
        ''' There is no presence flag, so a missing AxisDist_A reads as 0 and cannot be told apart
        ''' from an explicit 0.
        ''' </summary>
        <XmlAttribute> Public Property AxisDist_A As Double
    End Class

    Public Class IPE_Angle
        Inherits IPE_Single
    End Class

    Public Class IPE_Geometric
        Inherits IPE_Single
        <XmlAttribute> Public Property MaterialThickness As Double
        <XmlAttribute> Public Property MoveByMaterialThickness As Boolean
        ''' <summary>
        ''' This is True only when MoveByMaterialThickness was present in the file; otherwise that
        ''' value is the default False.
        ''' </summary>
        <XmlIgnore> Public Property MoveByMaterialThicknessSpecified As Boolean
        ''' <summary>
        ''' This is Nothing when the Origin element is missing, and GetNominalFromAxisLetter then
        ''' returns 0 for X, Y and Z.
        ''' </summary>
        Public Property Origin As Vector3D
        Public Property Orientation As Vector3D
        Public Property TouchDirection As Vector3D
        Public Property MainAxis As Vector3D
        Public Property MainAxis2 As Vector3D
    End Class

    ''' <summary>
    ''' Plane, line, point and hole types all derive from IPE_Geometric, so TypeOf checks against
    ''' IPE_Geometric, as in IPlan, accept each of them.
    ''' </summary>
    Public Class IPE_Plane
        Inherits IPE_Geometric
    End Class

    Public Class IPE_Line
        Inherits IPE_Geometric
    End Class

    Public Class IPE_Point
        Inherits IPE_Geometric
    End Class

    ''' <summary>
    ''' The four point kinds add no members and differ only in element name and type, which
    ''' IsIPESymmetricPoint tests.
    ''' </summary>
    Public Class IPE_SurfacePoint
        Inherits IPE_Point
    End Class

    Public Class IPE_CutPoint
        Inherits IPE_Point
    End Class

    Public Class IPE_CurvePoint
        Inherits IPE_Point
    End Class

    Public Class IPE_SymmetricPoint
        Inherits IPE_Point
    End Class

    Public Class IPE_Hole
        Inherits IPE_Geometric
    End Class

    Public Class IPE_RoundHole
        Inherits IPE_Hole
        ''' <summary>
        ''' GetNominalFromAxisLetter reads this for axis "D", and a missing attribute gives 0.
        ''' </summary>
        <XmlAttribute> Public Property Diameter As Double
    End Class

    Public Class IPE_RectangularHole
        Inherits IPE_Hole
        ''' <summary>
        ''' This has the same members as IPE_OblongHole but is a separate type, so the element name
        ''' decides which one is created.
        ''' </summary>
        <XmlAttribute> Public Property Length As Double
        <XmlAttribute> Public Property Width As Double
    End Class

    Public Class IPE_OblongHole
        Inherits IPE_Hole
        <XmlAttribute> Public Property Length As Double
        <XmlAttribute> Public Property Width As Double
    End Class

    ''' <summary>How a calculated element is derived from other elements (its operands).</summary>
    Public Class Calculation_NominalElement
        <XmlAttribute> Public Property name As String
        ''' <summary>
        ''' IsIPEHighestPoint compares this with IPP_HIGHESTPOINT ignoring case, so
        ''' "ipp_highestpoint" matches too.
        ''' </summary>
        <XmlAttribute> Public Property Operation As String
        <XmlElement> Public Property OperationParameter As OperationParameter()
        ''' <summary>
        ''' Each operand may name several geometric elements. IPlan resolves each uuid found in the
        ''' plan and ignores the rest.
        ''' </summary>
        <XmlElement> Public Property Operand As Operand()
    End Class

    Public Class OperationParameter
        <XmlElement> Public Property KeyValuePairs As KeyValuePair()
    End Class

    Public Class Operand
        ''' <summary>
        ''' IndexSpecified tells a missing Index apart from an explicit 0.
        ''' </summary>
        <XmlAttribute> Public Property Index As Integer
        <XmlIgnore> Public Property IndexSpecified As Boolean
        <XmlAttribute> Public Property Role As String
        <XmlElement> Public Property IPE_Geometric_ref As ID4Referencing()
    End Class

    ''' <summary>A single quality characteristic: one tolerance on the referenced elements.</summary>
    Public Class QC_Single
        <XmlAttribute> Public Property name As String
        <XmlAttribute> Public Property Detail As String
        <XmlAttribute> Public Property Description As String
        Public Property SystemID As ID4Objects
        <XmlElement> Public Property IPE_ref As ID4Referencing()
        ''' <summary>
        ''' The element name decides the concrete tolerance type, and QCSingle keeps that type and
        ''' copies both limits. Without a tolerance element, Tolerance stays Nothing and QCSingle's
        ''' limits stay 0.
        ''' </summary>
        <XmlElement("Tol_AxisPos_X", GetType(Tol_AxisPos_X)),
         XmlElement("Tol_AxisPos_Y", GetType(Tol_AxisPos_Y)),
         XmlElement("Tol_AxisPos_Z", GetType(Tol_AxisPos_Z)),
         XmlElement("Tol_AxisDist_X", GetType(Tol_AxisDist_X)),
         XmlElement("Tol_AxisDist_Y", GetType(Tol_AxisDist_Y)),
         XmlElement("Tol_AxisDist_Z", GetType(Tol_AxisDist_Z)),
         XmlElement("Tol_AxisDist_A", GetType(Tol_AxisDist_A)),
         XmlElement("Tol_Diameter", GetType(Tol_Diameter)),
         XmlElement("Tol_ProfileOfPoint", GetType(Tol_ProfileOfPoint)),
         XmlElement("Tol_Distance", GetType(Tol_Distance)),
         XmlElement("Tol_Position", GetType(Tol_Position)),
         XmlElement("Tol_Circularity", GetType(Tol_Circularity)),
         XmlElement("Tol_PlaneAngle_XY", GetType(Tol_PlaneAngle_XY)),
         XmlElement("Tol_PlaneAngle_XZ", GetType(Tol_PlaneAngle_XZ)),
         XmlElement("Tol_PlaneAngle_YZ", GetType(Tol_PlaneAngle_YZ))>
        Public Property Tolerance As Tolerance
    End Class

    ''' <summary>
    ''' MustInherit, so only the listed Tol_ subclasses can be created when reading.
    ''' </summary>
    Public MustInherit Class Tolerance
        ''' <summary>
        ''' Missing limits read as 0, and there is no presence flag.
        ''' </summary>
        <XmlAttribute> Public Property LowerTolerance As Double
        <XmlAttribute> Public Property UpperTolerance As Double
    End Class
    ''' <summary>
    ''' These classes add nothing, so the type alone tells the tolerance kind, as
    ''' QCSingle.ToleranceType stores it.
    ''' </summary>
    Public Class Tol_AxisPos_X : Inherits Tolerance : End Class
    Public Class Tol_AxisPos_Y : Inherits Tolerance : End Class
    Public Class Tol_AxisPos_Z : Inherits Tolerance : End Class
    Public Class Tol_AxisDist_X : Inherits Tolerance : End Class
    Public Class Tol_AxisDist_Y : Inherits Tolerance : End Class
    Public Class Tol_AxisDist_Z : Inherits Tolerance : End Class
    Public Class Tol_AxisDist_A : Inherits Tolerance : End Class
    Public Class Tol_Diameter : Inherits Tolerance : End Class
    Public Class Tol_ProfileOfPoint : Inherits Tolerance : End Class
    Public Class Tol_Distance : Inherits Tolerance : End Class
    Public Class Tol_Position : Inherits Tolerance : End Class
    Public Class Tol_Circularity : Inherits Tolerance : End Class
    Public Class Tol_PlaneAngle_XY : Inherits Tolerance : End Class
    Public Class Tol_PlaneAngle_XZ : Inherits Tolerance : End Class
    Public Class Tol_PlaneAngle_YZ : Inherits Tolerance : End Class
#End Region

#Region "Product structure"
    ''' <summary>
    ''' The root must be ProductStructure in no XML namespace, as with InspectionPlan.
    ''' </summary>
    <XmlRoot("ProductStructure")>
    Public Class ProductStructure
        <XmlAttribute> Public Property Version As String
        ''' <summary>
        ''' Part is MustInherit, so each part is read as Part_Single or Part_Assembly by its element
        ''' name, in document order.
        ''' </summary>
        <XmlElement("Part_Single", GetType(Part_Single)),
         XmlElement("Part_Assembly", GetType(Part_Assembly))>
        Public Property Part As Part()

        Public Shared Function Deserialize(xml As String) As ProductStructure
            Return IppDmsXml.Deserialize(Of ProductStructure)(xml)
        End Function
        Public Shared Function LoadFromFile(fileName As String) As ProductStructure
            Return IppDmsXml.LoadFromFile(Of ProductStructure)(fileName)
        End Function
    End Class

    ''' <summary>A feature of a part; its SystemID is the uuid of the inspection plan element.</summary>
    Public Class Feature
        Public Property SystemID As ID4Objects
    End Class

    Public MustInherit Class Part
        <XmlAttribute> Public Property name As String
        <XmlAttribute> Public Property Description As String
        <XmlAttribute> Public Property PDMversion As String
        <XmlAttribute> Public Property PDMstructureIndicator As String
        <XmlAttribute> Public Property Symmetry As String
        ''' <summary>
        ''' A missing Boolean attribute reads as False.
        ''' </summary>
        <XmlAttribute> Public Property PartAdaptor As Boolean
        Public Property SystemID As ID4Objects
        <XmlElement> Public Property Feature As Feature()
    End Class

    Public Class Part_Single
        Inherits Part
    End Class

    Public Class Part_Assembly
        Inherits Part
        <XmlAttribute> Public Property AllComponents As Boolean
        <XmlAttribute> Public Property Location As String
        <XmlAttribute> Public Property PDMmaturity As String
        <XmlAttribute> Public Property QAmaturity As String
        <XmlAttribute> Public Property QAversion As String
        Public Property QAversionBaseInstance As ID4Referencing
        ''' <summary>
        ''' Each PDMvariant element contributes its text as one string.
        ''' </summary>
        <XmlElement> Public Property PDMvariant As String()
        <XmlElement> Public Property DisplayID As DisplayID()
        <XmlElement> Public Property History As History()
        <XmlElement> Public Property Extension As Extension()
        <XmlElement> Public Property Comment_ref As ID4Referencing()
        <XmlElement> Public Property InspectionTask_ref As ID4Referencing()
        ''' <summary>
        ''' PositionedPart elements repeat directly under the assembly, without a wrapping list
        ''' element.
        ''' </summary>
        <XmlElement> Public Property PositionedPart As PositionedPart()
    End Class

    ''' <summary>A part placed in an assembly; Part_ref names the placed part.</summary>
    Public Class PositionedPart
        <XmlAttribute> Public Property name As String
        <XmlAttribute> Public Property AssemblyIndex As String
        ''' <summary>
        ''' A missing IsMirrored reads as False.
        ''' </summary>
        <XmlAttribute> Public Property IsMirrored As Boolean
        Public Property SystemID As ID4Objects
        Public Property Part_ref As ID4Referencing
    End Class
#End Region

End Namespace
