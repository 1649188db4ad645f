Imports PCDLRN

Namespace Common.Math.WAI

    ''' <summary>
    ''' Vektor3 and Point3 are declared in this module: its types are reachable both as WAI.Vektor3 and as
    ''' WAI.Structures.Vektor3, so files that import Common.Math.WAI and Common.Math.WAI.Structures see one type.
    ''' </summary>
    Public Module Structures

        ''' <summary>A direction or displacement (I, J, K).</summary>
        Public Class Vektor3
            Public Property I As Double
            Public Property J As Double
            Public Property K As Double

            Public Sub New()
            End Sub

            Public Sub New(_I As Double, _J As Double, _K As Double)
                IJK(_I, _J, _K)
            End Sub

            Public Sub IJK(_I As Double, _J As Double, _K As Double)
                I = _I : J = _J : K = _K
            End Sub

            ''' <summary>Length of the vector.</summary>
            Public ReadOnly Property Lenght As Double
                Get
                    Return System.Math.Sqrt(I * I + J * J + K * K)
                End Get
            End Property

            Public Function ToNormalizedVector() As Vektor3
                Dim l = Lenght
                If l = 0 Then Throw New InvalidOperationException("A null vector has no direction.")
                Return New Vektor3(I / l, J / l, K / l)
            End Function

            ''' <summary>The unit vector of the same direction (see ToNormalizedVector); the vector itself is unchanged.</summary>
            Public Function Normalize() As Vektor3
                Return ToNormalizedVector()
            End Function

            ''' <summary>True when the vectors point against each other (angle above 90°).</summary>
            Public Function IstGegenläufig(_Other As Vektor3) As Boolean
                Return Dot(Me, _Other) < 0
            End Function

            ''' <summary>The part of this vector along <paramref name="_Direction"/>.</summary>
            Public Function ProjectedToVector(_Direction As Vektor3) As Vektor3
                Dim n = _Direction.ToNormalizedVector()
                Return n * Dot(Me, n)
            End Function

            Public Function ToPoint() As Point
                Return New Point(I, J, K)
            End Function

            Public Function ToPCDPointData() As PointData
                Return New PointData With {.X = I, .Y = J, .Z = K, .I = I, .J = J, .K = K}
            End Function

            Public Shared Function Dot(a As Vektor3, b As Vektor3) As Double
                Return a.I * b.I + a.J * b.J + a.K * b.K
            End Function

            Public Shared Function Cross(a As Vektor3, b As Vektor3) As Vektor3
                Return New Vektor3(a.J * b.K - a.K * b.J, a.K * b.I - a.I * b.K, a.I * b.J - a.J * b.I)
            End Function

            ''' <summary>Angle between the vectors in degrees (0 to 180).</summary>
            Public Shared Function WinkelZwischen(a As Vektor3, b As Vektor3) As Double
                Dim c = Dot(a, b) / (a.Lenght * b.Lenght)
                Return System.Math.Acos(System.Math.Max(-1.0, System.Math.Min(1.0, c))) * 180.0 / System.Math.PI
            End Function

            ''' <summary>Machine axis with sign (PLUSX ... MINUSZ) closest to the vector, reversed on request.</summary>
            Public Shared Function GetPCDLevelAxisForVW(_Vector As Vektor3, Optional _Reverse As Boolean = False) As ENUM_AXIS_TYPE
                Dim v = If(_Reverse, -_Vector, _Vector)
                Dim a = {System.Math.Abs(v.I), System.Math.Abs(v.J), System.Math.Abs(v.K)}
                If a(0) >= a(1) AndAlso a(0) >= a(2) Then Return If(v.I >= 0, ENUM_AXIS_TYPE.PLUSX, ENUM_AXIS_TYPE.MINUSX)
                If a(1) >= a(2) Then Return If(v.J >= 0, ENUM_AXIS_TYPE.PLUSY, ENUM_AXIS_TYPE.MINUSY)
                Return If(v.K >= 0, ENUM_AXIS_TYPE.PLUSZ, ENUM_AXIS_TYPE.MINUSZ)
            End Function

            ''' <summary>Machine axis (XAXIS, YAXIS, ZAXIS) closest to the vector, without sign.</summary>
            Public Shared Function GetPCDFeatureVectorAxisForVW(_Vector As Vektor3) As ENUM_AXIS_TYPE
                Select Case GetPCDLevelAxisForVW(_Vector)
                    Case ENUM_AXIS_TYPE.PLUSX, ENUM_AXIS_TYPE.MINUSX : Return ENUM_AXIS_TYPE.XAXIS
                    Case ENUM_AXIS_TYPE.PLUSY, ENUM_AXIS_TYPE.MINUSY : Return ENUM_AXIS_TYPE.YAXIS
                    Case Else : Return ENUM_AXIS_TYPE.ZAXIS
                End Select
            End Function

            Public Shared Operator +(a As Vektor3, b As Vektor3) As Vektor3
                Return New Vektor3(a.I + b.I, a.J + b.J, a.K + b.K)
            End Operator
            Public Shared Operator -(a As Vektor3, b As Vektor3) As Vektor3
                Return New Vektor3(a.I - b.I, a.J - b.J, a.K - b.K)
            End Operator
            Public Shared Operator -(a As Vektor3) As Vektor3
                Return New Vektor3(-a.I, -a.J, -a.K)
            End Operator
            Public Shared Operator *(a As Vektor3, f As Double) As Vektor3
                Return New Vektor3(a.I * f, a.J * f, a.K * f)
            End Operator
            Public Shared Operator *(f As Double, a As Vektor3) As Vektor3
                Return a * f
            End Operator

            ''' <summary>The point at the tip of the vector from the origin (e.g. a difference of two points as a point).</summary>
            Public Shared Narrowing Operator CType(a As Vektor3) As Point
                Return If(a Is Nothing, Nothing, a.ToPoint())
            End Operator

            Public Overrides Function ToString() As String
                Return $"({I}, {J}, {K})"
            End Function
        End Class

        ''' <summary>Point-and-plane relations.</summary>
        Public NotInheritable Class Point3
            ''' <summary>Foot of the perpendicular from the point onto the plane.</summary>
            Public Shared Function ProjectPointToPlane(_Point As Point, _Plane As Plane) As Point
                Dim n = _Plane.Vector
                Return _Point - n * Vektor3.Dot(_Point - _Plane.Point, n)
            End Function

            ''' <summary>Distance of the point from the plane (never negative).</summary>
            Public Shared Function DistancePointPlane(_Point As Point, _Plane As Plane) As Double
                Return System.Math.Abs(Vektor3.Dot(_Point - _Plane.Point, _Plane.Vector))
            End Function

            ''' <summary>
            ''' The point that lies furthest along <paramref name="_Richtung"/> (the highest one in that
            ''' direction); of equally high points the first. Nothing when there are no points.
            ''' </summary>
            Public Shared Function HoechsterPunkt(_Points As Point(), _Richtung As Vektor3) As Point
                Dim best As Point = Nothing
                Dim bestHeight As Double = Double.NegativeInfinity
                For Each p In _Points
                    If p Is Nothing Then Continue For
                    Dim height = p.X * _Richtung.I + p.Y * _Richtung.J + p.Z * _Richtung.K
                    If best Is Nothing OrElse height > bestHeight Then
                        best = p
                        bestHeight = height
                    End If
                Next
                Return best
            End Function
        End Class

        ''' <summary>The highest of the points in the direction; see Point3.HoechsterPunkt.</summary>
        Public Function HoechsterPunkt(_Points As Point(), _Richtung As Vektor3) As Point
            Return Point3.HoechsterPunkt(_Points, _Richtung)
        End Function

    End Module

    ''' <summary>A point in space.</summary>
    Public Class Point
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New()
        End Sub

        Public Sub New(_X As Double, _Y As Double, _Z As Double)
            X = _X : Y = _Y : Z = _Z
        End Sub

        Public Sub New(_PointData As PointData)
            Me.New(_PointData.X, _PointData.Y, _PointData.Z)
        End Sub

        Public Function ToPCDPointData() As PointData
            Return New PointData With {.X = X, .Y = Y, .Z = Z}
        End Function

        ''' <summary>The position vector of the point (from the origin to it).</summary>
        Public Function ToVector() As Vektor3
            Return New Vektor3(X, Y, Z)
        End Function

        ''' <summary>Foot of the perpendicular from this point onto the (endless) line.</summary>
        Public Function ProjectToLine(_Line As Line) As Point
            Return _Line.Point + _Line.Vector * Vektor3.Dot(Me - _Line.Point, _Line.Vector)
        End Function

        ''' <summary>Distance of this point from the (endless) line.</summary>
        Public Function DistanceToLine(_Line As Line) As Double
            Return (Me - ProjectToLine(_Line)).Lenght
        End Function

        ''' <summary>
        ''' True when the foot of this point on the line lies on the line's length: not behind its start
        ''' (against its direction) and at most Length from the start. The point itself may lie beside the line.
        ''' </summary>
        Public Function IsPointOnLine(_Line As Line) As Boolean
            Dim t = Vektor3.Dot(Me - _Line.Point, _Line.Vector)
            Return t >= 0 AndAlso t <= _Line.Length
        End Function

        ''' <summary>Largest distance from a line at which a point still counts as lying on it.</summary>
        Public Const OnLineTolerance As Double = 0.001

        ''' <summary>
        ''' True when this point itself lies on the line between its start point and its end point
        ''' (within OnLineTolerance of the line).
        ''' </summary>
        Public Function IsPointBetweenStartPointAndEndPoint(_Line As Line) As Boolean
            Return IsPointOnLine(_Line) AndAlso DistanceToLine(_Line) <= OnLineTolerance
        End Function

        Public Shared Operator +(p As Point, v As Vektor3) As Point
            Return New Point(p.X + v.I, p.Y + v.J, p.Z + v.K)
        End Operator
        Public Shared Operator -(p As Point, v As Vektor3) As Point
            Return New Point(p.X - v.I, p.Y - v.J, p.Z - v.K)
        End Operator
        Public Shared Operator -(a As Point, b As Point) As Vektor3
            Return New Vektor3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
        ''' <summary>The point mirrored at the origin (its position vector reversed).</summary>
        Public Shared Operator -(p As Point) As Point
            Return New Point(-p.X, -p.Y, -p.Z)
        End Operator
        ''' <summary>The sum of the two position vectors; -A + B is the vector from A to B.</summary>
        Public Shared Operator +(a As Point, b As Point) As Vektor3
            Return New Vektor3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Overrides Function ToString() As String
            Return $"({X}, {Y}, {Z})"
        End Function
    End Class

    ''' <summary>A line from Point in the unit direction Vector, Length long (EndPoint at its end).</summary>
    Public Class Line
        Public Property ID As String = String.Empty
        Public Property Point As Point
        Public Property Vector As Vektor3
        Public Property Length As Double

        ''' <summary>From <paramref name="_Start"/> to <paramref name="_End"/>.</summary>
        Public Sub New(_Start As Point, _End As Point)
            Me.New(_Start, _End - _Start)
        End Sub

        ''' <summary>From the point along the vector, as long as the vector.</summary>
        Public Sub New(_Point As Point, _Vector As Vektor3)
            Me.New(_Point, _Vector, _Vector.Lenght, String.Empty)
        End Sub

        Public Sub New(_Point As Point, _Vector As Vektor3, _Length As Double, _ID As String)
            Point = _Point
            Vector = If(_Vector.Lenght = 0, New Vektor3(), _Vector.ToNormalizedVector())
            Length = _Length
            ID = _ID
        End Sub

        Public ReadOnly Property EndPoint As Point
            Get
                Return Point + Vector * Length
            End Get
        End Property

        ''' <summary>The plane through Point with Vector as its normal.</summary>
        Public ReadOnly Property ToPlane As Plane
            Get
                Return New Plane(Point, Vector, ID) With {.Length = Length}
            End Get
        End Property

        ''' <summary>
        ''' Where the other (endless) line meets this one: the point of this line closest to the other line,
        ''' which for crossing lines is the intersection. Nothing for parallel lines.
        ''' </summary>
        Public Function IntersectLine(_Other As Line) As Point
            Dim w = Point - _Other.Point
            Dim b = Vektor3.Dot(Vector, _Other.Vector)
            Dim denom = 1 - b * b
            If System.Math.Abs(denom) < 0.000000000001 Then Return Nothing
            Dim t = (b * Vektor3.Dot(_Other.Vector, w) - Vektor3.Dot(Vector, w)) / denom
            Return Point + Vector * t
        End Function

        ''' <summary>The line with both ends dropped perpendicularly onto the plane.</summary>
        Public Function ProjectToPlane(_Plane As Plane) As Line
            Return New Line(Point3.ProjectPointToPlane(Point, _Plane), Point3.ProjectPointToPlane(EndPoint, _Plane)) With {.ID = ID}
        End Function

        ''' <summary>Writes this line as a generic line feature behind <paramref name="_After"/> and returns it.</summary>
        Public Function WriteGenericLine(_After As Command, Optional _ID As String = Nothing) As Command
            Dim cmd = AddFeature(_After, OBTYPE.LINE, If(_ID, ID), Point, Vector)
            cmd.FeatureCommand.PutData(New PointData With {.X = Length}, FDATA_TYPES.FDATA_LENGTH, FDATA_DATASET.FDATA_THEO)
            Return cmd
        End Function

        ''' <summary>Writes an edge point at the middle of this line, with the given surface vector.</summary>
        Public Function WriteEdgePointInCenterOfLine(_After As Command, _ID As String, _SurfaceVector As Vektor3) As Command
            Return AddFeature(_After, OBTYPE.EDGEPT, _ID, Point + Vector * (Length / 2), _SurfaceVector)
        End Function

        ''' <summary>Adds a feature command with the nominal point and vector behind <paramref name="_After"/>.</summary>
        Friend Shared Function AddFeature(_After As Command, _Type As OBTYPE, _ID As String, _Point As Point, _Vector As Vektor3) As Command
            Dim cmds = _After.Parent
            cmds.InsertionPointAfter(_After)
            Dim cmd = cmds.Add(_Type, True)
            If Not String.IsNullOrEmpty(_ID) Then cmd.ID = _ID
            With cmd.FeatureCommand
                .PutData(_Point.ToPCDPointData(), FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
                .PutData(_Vector.ToPCDPointData(), FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
            End With
            Return cmd
        End Function
    End Class

    ''' <summary>A plane: Point lies in it, Vector is its unit normal (as a Line from Point along the normal).</summary>
    Public Class Plane
        Inherits Line

        Public Sub New(_Point As Point, _Normal As Vektor3, _ID As String)
            MyBase.New(_Point, _Normal, _Normal.Lenght, _ID)
        End Sub

        ''' <summary>The plane through three points; the normal is (P2 - P1) × (P3 - P1).</summary>
        Public Sub New(_P1 As Point, _P2 As Point, _P3 As Point, _ID As String)
            Me.New(_P1, Vektor3.Cross(_P2 - _P1, _P3 - _P1).ToNormalizedVector(), _ID)
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return Point.X
            End Get
        End Property
        Public ReadOnly Property Y As Double
            Get
                Return Point.Y
            End Get
        End Property
        Public ReadOnly Property Z As Double
            Get
                Return Point.Z
            End Get
        End Property
        Public ReadOnly Property I As Double
            Get
                Return Vector.I
            End Get
        End Property
        Public ReadOnly Property J As Double
            Get
                Return Vector.J
            End Get
        End Property
        Public ReadOnly Property K As Double
            Get
                Return Vector.K
            End Get
        End Property
    End Class

    ''' <summary>A point with a direction, e.g. the nominal of a vector point (approach direction).</summary>
    Public Class VectorPoint
        Public Property ID As String = String.Empty
        Public Property Point As New Point
        Public Property Vector As New Vektor3

        Public Sub New()
        End Sub

        Public Sub New(_Point As Point, _Vector As Vektor3)
            Point = _Point
            Vector = _Vector
        End Sub

        Public Sub New(_X As Double, _Y As Double, _Z As Double, _I As Double, _J As Double, _K As Double)
            Me.New(New Point(_X, _Y, _Z), New Vektor3(_I, _J, _K))
        End Sub

        ''' <summary>The line from the point along its direction, as long as the direction vector.</summary>
        Public Function ToLine() As Line
            Return New Line(Point, Vector) With {.ID = ID}
        End Function

        ''' <summary>The vector point moved <paramref name="_Distance"/> along its (unit) direction.</summary>
        Public Function MoveAlongVektor(_Distance As Double) As VectorPoint
            Return New VectorPoint(Point + Vector.ToNormalizedVector() * _Distance, Vector) With {.ID = ID}
        End Function

        ''' <summary>Writes this point as a vector point feature behind <paramref name="_After"/> and returns it.</summary>
        Public Function SchreibeVektorpunkt(_After As Command, Optional _ID As String = Nothing) As Command
            Return Line.AddFeature(_After, OBTYPE.eFeatAutoVector, If(_ID, ID), Point, Vector)
        End Function

        ''' <summary>"X, Y, Z, I, J, K" with the given number formats and separator.</summary>
        Public Function GetDebugString(_FormatCoord As String, _FormatVector As String, _Separator As String) As String
            Return String.Join(_Separator, {Point.X.ToString(_FormatCoord), Point.Y.ToString(_FormatCoord), Point.Z.ToString(_FormatCoord),
                                            Vector.I.ToString(_FormatVector), Vector.J.ToString(_FormatVector), Vector.K.ToString(_FormatVector)})
        End Function
    End Class

End Namespace
