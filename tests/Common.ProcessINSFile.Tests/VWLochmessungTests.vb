Imports System.Globalization
Imports System.Threading
Imports Common.Math.WAI
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.VWLochmessung

''' <summary>The hit pattern of a hole (command "create hit pattern" of a feature row) and the measuring principle of a name.</summary>
Public Class VWLochmessungTests

    ''' <summary>
    ''' Sets the invariant culture, so the hole's text values "10", "8" and "2" are parsed with "."
    ''' as the decimal separator.
    ''' </summary>
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Builds a hole at (10, 20, 30) with normal +Z, diameter 8 and thickness 2. The flip mark can
    ''' be set optionally.
    ''' </summary>
    Private Shared Function Hole(Optional _Flipped As Boolean = False) As ClsCSVFeature
        Return New ClsCSVFeature With {.CSVFeatureType = "CIR", .CSVFeatureName = "L1_CA", .X = "10", .Y = "20", .Z = "30",
                                       .I = "0", .J = "0", .K = "1", .Var1 = "8", .Thick = "2", .IsMarkedForFlipVector = _Flipped}
    End Function

    <Fact>
    Public Sub HitPattern_OfAHole_PutsTheWallPointsOnTheDiameterTouchedTowardsTheCentre()
        ' The moves are computed after the measuring points, in the same order the tests use.
        Dim MP = New ClsHitPattern(Hole()).VWLochMessung.MP
        MP.BerechneMesspunkte()
        MP.BerechneMoves()

        Assert.Equal(ClsMP.AnzahlMesspunkte, MP.Messpunkte.Count)
        Assert.False(MP.HasErrorsDuringAccessCAD)
        ' Each point lies 4 (half of the diameter 8) from the hole axis, at Z 29 (half of the
        ' thickness 2 below 30). Its vector points opposite to the outward radial, so the dot
        ' product is -1.
        For Each p In MP.Messpunkte
            Dim radial = New Vektor3(p.Point.X - 10, p.Point.Y - 20, 0)
            Assert.Equal(4.0, radial.Lenght, 6)
            Assert.Equal(29.0, p.Point.Z, 6)
            Assert.Equal(-1.0, Vektor3.Dot(p.Vector, radial.ToNormalizedVector()), 6)
        Next
        ' The first move lies at Z 40, which is 10 above the centre Z of 30.
        Assert.Equal(40.0, MP.Moves(0).Z, 6)
        ' The third column of the frame is the hole axis (0, 0, 1), and the fourth column is its
        ' origin (10, 20, 30).
        Assert.Equal({0.0, 0.0, 1.0, 10.0, 20.0, 30.0}, {MP.KS.Matrix(0, 2), MP.KS.Matrix(1, 2), MP.KS.Matrix(2, 2), MP.KS.Matrix(0, 3), MP.KS.Matrix(1, 3), MP.KS.Matrix(2, 3)})
    End Sub

    <Fact>
    Public Sub HitPattern_FollowsTheFlipMark_AndOnlyHolesHaveParameters()
        Dim MP = New ClsHitPattern(Hole(True)).VWLochMessung.MP
        ' With the flip mark set, the frame's Z axis points along -Z.
        Assert.Equal(-1.0, MP.KS.Matrix(2, 2), 6)
        Assert.Equal(20.0, MP.Zentrum.Z + MP.Messrichtung.K * ClsMP.Sicherheitsabstand, 6)
        ' A PT feature gets no hit pattern parameters, so its MP is Nothing.
        Assert.Null(New ClsHitPattern(New ClsCSVFeature With {.CSVFeatureType = "PT", .CSVFeatureName = "P1_AA"}).VWLochMessung.MP)
    End Sub

    <Fact>
    Public Sub EnumVWMP_IsThePrincipleOfTheName_OrNone()
        ' The suffix "cf" matches TELRILIN_CF despite its lower case. The unknown suffix QQ gives
        ' NONE, and a PLN gives NONE even with a known suffix.
        Assert.Equal(ENUM_VWMP.TELRILIN_CF, New ClsCSVFeature With {.CSVFeatureName = "X1_cf"}.EnumVWMP)
        Assert.Equal(ENUM_VWMP.NONE, New ClsCSVFeature With {.CSVFeatureName = "X1_QQ"}.EnumVWMP)
        Assert.Equal(ENUM_VWMP.NONE, New ClsCSVFeature With {.CSVFeatureType = "PLN", .CSVFeatureName = "E1_CF"}.EnumVWMP)
    End Sub

End Class
