Imports IppDMSServiceLibraryNS.IppDmsNS

Namespace IppDMSServiceLibraryNS.IppDMSwh

    ''' <summary>
    ''' An imported inspection plan with its product structure, indexed by uuid. Setting
    ''' InspectionPlan rebuilds the dictionaries and the feature list.
    ''' </summary>
    Public Class IPlan
        Private _InspectionPlan As InspectionPlan

        Public Property ProductStructure As ProductStructure
        ''' <summary>Geometric elements by SystemID uuid.</summary>
        Public ReadOnly Property IPEGeometricDict As New Dictionary(Of String, IPE_Geometric)
        ''' <summary>Groups by SystemID uuid.</summary>
        Public ReadOnly Property IPEGroupDict As New Dictionary(Of String, IPEGroup)
        ''' <summary>Quality characteristics by SystemID uuid.</summary>
        Public ReadOnly Property QCSingleDict As New Dictionary(Of String, QC_Single)
        ''' <summary>One feature per element of the plan, in the plan's order.</summary>
        Public ReadOnly Property IppDmsFeatureList As New List(Of IppDmsFeature)
        ''' <summary>The features by SystemID uuid.</summary>
        Public ReadOnly Property IppDmsFeatureDict As New Dictionary(Of String, IppDmsFeature)

        Public Property InspectionPlan As InspectionPlan
            Get
                Return _InspectionPlan
            End Get
            Set(value As InspectionPlan)
                _InspectionPlan = value
                IPEGeometricDict.Clear() : IPEGroupDict.Clear() : QCSingleDict.Clear()
                IppDmsFeatureList.Clear() : IppDmsFeatureDict.Clear()
                If value Is Nothing Then Return
                For Each ipe In If(value.IPE, {})
                    Dim uuid = ipe.SystemID?.uuid
                    Dim feature As New IppDmsFeature(ipe, Me)
                    IppDmsFeatureList.Add(feature)
                    If String.IsNullOrEmpty(uuid) Then Continue For
                    IppDmsFeatureDict(uuid) = feature
                    If TypeOf ipe Is IPE_Geometric Then IPEGeometricDict(uuid) = DirectCast(ipe, IPE_Geometric)
                    If TypeOf ipe Is IPE_Group Then IPEGroupDict(uuid) = New IPEGroup(DirectCast(ipe, IPE_Group))
                Next
                For Each qc In If(value.QC_Single, {})
                    If Not String.IsNullOrEmpty(qc.SystemID?.uuid) Then QCSingleDict(qc.SystemID.uuid) = qc
                Next
                ' The operands of a calculated element must be measured before it.
                For Each feature In IppDmsFeatureList
                    For Each nominal In If(feature.IPESingle?.Calculation_NominalElement, {})
                        For Each op In If(nominal.Operand, {})
                            For Each ref In If(op.IPE_Geometric_ref, {})
                                Dim dependent As IppDmsFeature = Nothing
                                If ref.uuid IsNot Nothing AndAlso IppDmsFeatureDict.TryGetValue(ref.uuid, dependent) Then
                                    If feature.DependentIppFeatureInExecOrderDictionary Is Nothing Then
                                        feature.DependentIppFeatureInExecOrderDictionary = New Dictionary(Of String, IppDmsFeature)
                                    End If
                                    feature.DependentIppFeatureInExecOrderDictionary(ref.uuid) = dependent
                                End If
                            Next
                        Next
                    Next
                Next
            End Set
        End Property
    End Class

    ''' <summary>A group of the plan with its references indexed by uuid.</summary>
    Public Class IPEGroup
        Inherits IPE_Group

        Public ReadOnly Property ID4ReferencingDict As New Dictionary(Of String, ID4Referencing)

        Public Sub New()
        End Sub

        Public Sub New(group As IPE_Group)
            name = group.name : Description = group.Description
            SystemID = group.SystemID : DisplayID = group.DisplayID : IPE_ref = group.IPE_ref
            For Each ref In If(IPE_ref, {})
                If ref.uuid IsNot Nothing Then ID4ReferencingDict(ref.uuid) = ref
            Next
        End Sub
    End Class

    ''' <summary>
    ''' One element of the plan as the converter handles it: the element itself (IPE) and the
    ''' same element seen as each of its types (IPEGeometric, IPEHole, IPERoundHole, ...), which
    ''' are Nothing where the element is not of that type.
    ''' </summary>
    Public Class IppDmsFeature
        Inherits IPE

        ''' <summary>Operation of a calculated element that yields the highest point of its operands.</summary>
        Public Const OperationHighestPoint As String = "IPP_HIGHESTPOINT"

        Public ReadOnly Property IPE As IPE
        Public ReadOnly Property Plan As IPlan
        ''' <summary>The features this one is calculated from, by uuid; Nothing when there are none.</summary>
        Public Property DependentIppFeatureInExecOrderDictionary As Dictionary(Of String, IppDmsFeature)
        Public Property QCSingles As QCSingles
        Public Property UidPCDCommand As Common.PCDWrapper.ClsUID

        Public Sub New(_IPE As IPE, _Plan As IPlan)
            IPE = _IPE : Plan = _Plan
            name = _IPE.name : Description = _IPE.Description
            SystemID = _IPE.SystemID : DisplayID = _IPE.DisplayID
        End Sub

        Public ReadOnly Property Type As Type
            Get
                Return IPE.GetType
            End Get
        End Property

        Public ReadOnly Property IPEGroup As IPE_Group
            Get
                Return TryCast(IPE, IPE_Group)
            End Get
        End Property
        Public ReadOnly Property IPESingle As IPE_Single
            Get
                Return TryCast(IPE, IPE_Single)
            End Get
        End Property
        Public ReadOnly Property IPEDistance As IPE_Distance
            Get
                Return TryCast(IPE, IPE_Distance)
            End Get
        End Property
        Public ReadOnly Property IPEAngle As IPE_Angle
            Get
                Return TryCast(IPE, IPE_Angle)
            End Get
        End Property
        Public ReadOnly Property IPEGeometric As IPE_Geometric
            Get
                Return TryCast(IPE, IPE_Geometric)
            End Get
        End Property
        Public ReadOnly Property IPEPlane As IPE_Plane
            Get
                Return TryCast(IPE, IPE_Plane)
            End Get
        End Property
        Public ReadOnly Property IPELine As IPE_Line
            Get
                Return TryCast(IPE, IPE_Line)
            End Get
        End Property
        Public ReadOnly Property IPEPoint As IPE_Point
            Get
                Return TryCast(IPE, IPE_Point)
            End Get
        End Property
        Public ReadOnly Property IPESurfacePoint As IPE_SurfacePoint
            Get
                Return TryCast(IPE, IPE_SurfacePoint)
            End Get
        End Property
        Public ReadOnly Property IPECutPoint As IPE_CutPoint
            Get
                Return TryCast(IPE, IPE_CutPoint)
            End Get
        End Property
        Public ReadOnly Property IPECurvePoint As IPE_CurvePoint
            Get
                Return TryCast(IPE, IPE_CurvePoint)
            End Get
        End Property
        Public ReadOnly Property IPESymmetricPoint As IPE_SymmetricPoint
            Get
                Return TryCast(IPE, IPE_SymmetricPoint)
            End Get
        End Property
        Public ReadOnly Property IPEHole As IPE_Hole
            Get
                Return TryCast(IPE, IPE_Hole)
            End Get
        End Property
        Public ReadOnly Property IPERoundHole As IPE_RoundHole
            Get
                Return TryCast(IPE, IPE_RoundHole)
            End Get
        End Property
        Public ReadOnly Property IPERectangularHole As IPE_RectangularHole
            Get
                Return TryCast(IPE, IPE_RectangularHole)
            End Get
        End Property
        Public ReadOnly Property IPEOblongHole As IPE_OblongHole
            Get
                Return TryCast(IPE, IPE_OblongHole)
            End Get
        End Property

        Public ReadOnly Property IsIPEGroup As Boolean
            Get
                Return TypeOf IPE Is IPE_Group
            End Get
        End Property
        Public ReadOnly Property IsIPEPlane As Boolean
            Get
                Return TypeOf IPE Is IPE_Plane
            End Get
        End Property
        Public ReadOnly Property IsIPESymmetricPoint As Boolean
            Get
                Return TypeOf IPE Is IPE_SymmetricPoint
            End Get
        End Property
        ''' <summary>A calculated element whose nominal element is the highest point of its operands.</summary>
        Public ReadOnly Property IsIPEHighestPoint As Boolean
            Get
                Dim s = IPESingle
                Return s IsNot Nothing AndAlso s.CalculatedElement AndAlso
                    If(s.Calculation_NominalElement, {}).Any(Function(n) String.Equals(n?.Operation, OperationHighestPoint, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        ''' <summary>
        ''' The nominal value of an axis: X, Y or Z give the origin's coordinate, D the diameter of a
        ''' round hole. Anything else, or a missing value, gives 0.
        ''' </summary>
        Public Function GetNominalFromAxisLetter(sAxis As String) As Double
            Select Case If(sAxis, String.Empty).ToUpperInvariant
                Case "X" : Return If(IPEGeometric?.Origin?.x, 0.0)
                Case "Y" : Return If(IPEGeometric?.Origin?.y, 0.0)
                Case "Z" : Return If(IPEGeometric?.Origin?.z, 0.0)
                Case "D" : Return If(IPERoundHole?.Diameter, 0.0)
            End Select
            Return 0.0
        End Function
    End Class

    ''' <summary>A quality characteristic of the plan with its tolerance values.</summary>
    Public Class QCSingle
        Inherits QC_Single

        Public ReadOnly Property Plan As IPlan
        ''' <summary>The type of the tolerance (Tol_AxisPos_X, Tol_Diameter, ...); Nothing without one.</summary>
        Public ReadOnly Property ToleranceType As Type
        Public Property LowerTolerance As Double
        Public Property UpperTolerance As Double
        ''' <summary>Set when the characteristic differs from the measurement routine.</summary>
        Public Property IsChanged As Boolean

        Public Sub New()
        End Sub

        Public Sub New(_QCSingle As QC_Single, _Plan As IPlan)
            Plan = _Plan
            name = _QCSingle.name : Detail = _QCSingle.Detail : Description = _QCSingle.Description
            SystemID = _QCSingle.SystemID : IPE_ref = _QCSingle.IPE_ref : Tolerance = _QCSingle.Tolerance
            If Tolerance IsNot Nothing Then
                ToleranceType = Tolerance.GetType
                LowerTolerance = Tolerance.LowerTolerance
                UpperTolerance = Tolerance.UpperTolerance
            End If
        End Sub
    End Class

    Public Class QCSingles
        Inherits List(Of QCSingle)

        ''' <summary>The characteristics grouped by the dimension they belong to.</summary>
        Public ReadOnly Property QCSingleSortedByDimensionDictionary As New Dictionary(Of String, List(Of QCSingle))

        Public Function GetChangeStatus() As Boolean
            Return Me.Any(Function(q) q.IsChanged)
        End Function

        Public Sub ResetChangeStatus()
            For Each q In Me
                q.IsChanged = False
            Next
        End Sub
    End Class

End Namespace
