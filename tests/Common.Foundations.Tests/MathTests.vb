Imports Common.Math.WAI
Imports PCDLRN

Public Class MathTests

    ''' <summary>
    ''' Assert.Equal with a precision of 9 rounds both values to 9 decimals, so rounding noise in
    ''' computed angles, lengths and coordinates does not fail these tests; the Point overload
    ''' applies it to each coordinate.
    ''' </summary>
    Private Shared Sub Near(expected As Double, actual As Double)
        Assert.Equal(expected, actual, 9)
    End Sub

    Private Shared Sub Near(expected As Point, actual As Point)
        Near(expected.X, actual.X) : Near(expected.Y, actual.Y) : Near(expected.Z, actual.Z)
    End Sub

    <Fact>
    Public Sub Vectors_CrossAngleLengthAndDirection()
        Dim x As New Vektor3(1, 0, 0), y As New Vektor3(0, 1, 0)
        Dim z = Vektor3.Cross(x, y)
        Assert.Equal({0.0, 0.0, 1.0}, {z.I, z.J, z.K})
        Near(90, Vektor3.WinkelZwischen(x, y))
        Near(180, Vektor3.WinkelZwischen(x, -x))
        Near(5, New Vektor3(3, 4, 0).Lenght)
        ' (1,1,0) and (-1,0,0) are 135 degrees apart and count as opposing, while with Y the angle
        ' is 45 degrees and they do not, so exactly reversed vectors are not the only opposing
        ' ones.
        Assert.True(New Vektor3(1, 1, 0).IstGegenläufig(New Vektor3(-1, 0, 0)))
        Assert.False(New Vektor3(1, 1, 0).IstGegenläufig(y))
        ' Projecting onto (5,0,0): the dot product 10 over the squared length 25 gives 0.4, and
        ' 0.4 times (5,0,0) is (2,0,0), so the target's length cancels out.
        Dim p = New Vektor3(2, 3, 0).ProjectedToVector(New Vektor3(5, 0, 0))
        Assert.Equal({2.0, 0.0, 0.0}, {p.I, p.J, p.K})
        ' K has the largest magnitude, 0.9, and is negative, so the level axis is minus Z; passing
        ' True gives the opposite sign.
        Assert.Equal(ENUM_AXIS_TYPE.MINUSZ, Structures.Vektor3.GetPCDLevelAxisForVW(New Vektor3(-0.2, 0.1, -0.9)))
        Assert.Equal(ENUM_AXIS_TYPE.PLUSZ, Vektor3.GetPCDLevelAxisForVW(New Vektor3(-0.2, 0.1, -0.9), True))
    End Sub

    <Fact>
    Public Sub Lines_EndPointIntersectionAndProjection()
        Dim l As New Line(New Point(0, 0, 0), New Point(10, 0, 0))
        Near(10, l.Length)
        Near(New Point(10, 0, 0), l.EndPoint)
        ' Crossing lines meet in (5,0,0); for skew lines the nearest point of this line is returned.
        Near(New Point(5, 0, 0), l.IntersectLine(New Line(New Point(5, -3, 0), New Vektor3(0, 1, 0))))
        Near(New Point(5, 0, 0), l.IntersectLine(New Line(New Point(5, -3, 7), New Vektor3(0, 1, 0))))
        ' A parallel line offset by 1 in Y has no single intersection point, and the result is
        ' Nothing.
        Assert.Null(l.IntersectLine(New Line(New Point(0, 1, 0), New Vektor3(2, 0, 0))))
        Near(New Point(3, 0, 0), New Point(3, 4, 5).ProjectToLine(l))
        ' The direction (0,0,2) is taken as a unit vector: the end is the start plus 7 times
        ' (0,0,1), giving Z 8 and not 1 + 14.
        Dim lengthened As New Line(New Point(1, 1, 1), New Vektor3(0, 0, 2), 7, "L")
        Near(New Point(1, 1, 8), lengthened.EndPoint)
    End Sub

    <Fact>
    Public Sub Planes_NormalDistanceAndProjection()
        Dim pl As New Plane(New Point(0, 0, 2), New Point(1, 0, 2), New Point(0, 1, 2), "P")
        Assert.Equal({0.0, 0.0, 1.0}, {pl.I, pl.J, pl.K})
        ' The point lies 3 below the plane, on the side away from the normal +Z, and the distance
        ' is still 3, not -3.
        Near(3, Structures.Point3.DistancePointPlane(New Point(4, 4, -1), pl))
        Near(New Point(4, 4, 2), Structures.Point3.ProjectPointToPlane(New Point(4, 4, -1), pl))
        Dim slanted = New Line(New Point(0, 0, 0), New Point(3, 0, 4)).ProjectToPlane(pl)
        Near(New Point(0, 0, 2), slanted.Point)
        Near(New Point(3, 0, 2), slanted.EndPoint)
        ' A line's plane has the line's direction as its normal.
        Near(4, Structures.Point3.DistancePointPlane(New Point(4, 9, 9), New Line(New Point(0, 0, 0), New Vektor3(1, 0, 0)).ToPlane))
    End Sub

    <Fact>
    Public Sub AutoMoveRules_HighestPointAndPositionOnALine()
        Dim a As New Point(0, 0, 5), b As New Point(9, 9, 7), c As New Point(1, 1, 7)
        ' Highest along the direction; of equally high points the first.
        Assert.Same(b, Structures.Point3.HoechsterPunkt({a, b, c}, New Vektor3(0, 0, 1)))
        ' With the direction reversed, the point lowest in Z, a at 5, counts as the highest.
        Assert.Same(a, Structures.HoechsterPunkt({a, b, c}, New Vektor3(0, 0, -1)))
        Dim l As New Line(New Point(0, 0, 0), New Vektor3(0, 0, 1), 10, "")
        Near(3, New Point(3, 0, 5).DistanceToLine(l))
        ' On the line: foot within the length; between start and end: the point itself on it.
        Assert.True(New Point(3, 0, 5).IsPointOnLine(l))
        Assert.False(New Point(3, 0, 5).IsPointBetweenStartPointAndEndPoint(l))
        Assert.True(New Point(0, 0, 5).IsPointBetweenStartPointAndEndPoint(l))
        ' The feet at Z -1 and Z 11 lie before the start and past the end of the length 10, so
        ' these points are not on the line.
        Assert.False(New Point(0, 0, -1).IsPointOnLine(l))
        Assert.False(New Point(0, 0, 11).IsPointOnLine(l))
    End Sub

    <Fact>
    Public Sub VectorPoint_MovesAlongItsDirection()
        ' The vector (0,0,2) is not of unit length, yet a move of 5 raises Z from 3 to 8, so the
        ' move runs along the unit direction.
        Dim vp As New VectorPoint(1, 2, 3, 0, 0, 2) With {.ID = "VP"}
        Dim moved = vp.MoveAlongVektor(5)
        Near(New Point(1, 2, 8), moved.Point)
        Assert.Equal("VP", moved.ID)
        ' vp still shows Z 3.0 and the vector (0,0,2) as given; Replace turns a decimal comma into
        ' a point so the check holds under any culture.
        Assert.Equal("1.0;2.0;3.0;0.00;0.00;2.00", vp.GetDebugString("0.0", "0.00", ";").Replace(",", "."))
    End Sub

    <Fact>
    Public Sub WriteGenericLine_AddsTheLineBehindTheGivenCommand()
        Dim app As New Application
        Dim cmds = app.PartPrograms.Add("test.prg").Commands
        ' Two commands are added, so a write appended at the end would not land right after first.
        Dim first = cmds.Add(OBTYPE.OBTYPE_COMMENT, True)
        Dim last = cmds.Add(OBTYPE.OBTYPE_COMMENT, True)
        Dim l As New Line(New Point(1, 2, 3), New Point(1, 2, 13)) With {.ID = "ML1"}
        Dim written = l.WriteGenericLine(first, l.ID)
        Assert.Equal("ML1", written.ID)
        Assert.Equal(cmds.IndexOf(first) + 1, cmds.IndexOf(written))
        Dim centroid As New PointData, vector As New PointData, length As New PointData
        written.FeatureCommand.GetData(centroid, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
        written.FeatureCommand.GetData(vector, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
        written.FeatureCommand.GetData(length, FDATA_TYPES.FDATA_LENGTH, FDATA_DATASET.FDATA_THEO)
        ' The line from (1,2,3) to (1,2,13) is stored with its start point as the centroid, the
        ' unit vector (0,0,1) and the length 10.
        Assert.Equal({1.0, 2.0, 3.0, 0.0, 0.0, 1.0, 10.0}, {centroid.X, centroid.Y, centroid.Z, vector.I, vector.J, vector.K, length.X})
    End Sub

End Class
