Imports System.Globalization
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports PCDLRN

Namespace Common.ProcessINSFile.VWLochmessung

    ''' <summary>
    ''' The hit pattern of a VW hole measurement of a CSV feature (ClsCSVFeature.Hitpattern): the hole
    ''' measurement with its parameters.
    ''' </summary>
    Public Class ClsHitPattern

        Public Sub New(_CSVFeature As ClsCSVFeature)
            CSVFeature = _CSVFeature
            VWLochMessung = New ClsVWLochMessung(_CSVFeature)
        End Sub

        Public ReadOnly Property CSVFeature As ClsCSVFeature
        Public ReadOnly Property VWLochMessung As ClsVWLochMessung

    End Class

    ''' <summary>
    ''' The geometry of a hole the hole measurement writes (ClsCSVFeature.MathAttibutesMTA): the line
    ''' through the hole centre in the direction of the nominal hole (the feature vector).
    ''' </summary>
    Public Class ClsMathAttibutesMTA

        Private ReadOnly CSVFeature As ClsCSVFeature

        Public Sub New(_CSVFeature As ClsCSVFeature)
            CSVFeature = _CSVFeature
        End Sub

        Public ReadOnly Property LineInSolllochRichtungCAD As Line
            Get
                Return New Line(CSVFeature.Center, CSVFeature.Vector)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The measurement of one hole. A feature that is no hole has no parameters (MP is Nothing). The
    ''' plunge direction of a plunged hole is I1, J1, K1; of any other hole its own vector.
    ''' </summary>
    Public Class ClsVWLochMessung

        ''' <summary>Two directions count as the same when their unit vectors differ by no more than this.</summary>
        Public Const VectorTolerance As Double = 0.000001

        Public Sub New(_CSVFeature As ClsCSVFeature)
            CSVFeature = _CSVFeature
            If _CSVFeature Is Nothing Then Return
            If _CSVFeature.IsHole Then MP = New ClsMP(_CSVFeature)
            IsFeatureVektorGleichDurchzugsVektor = IsSameDirection(_CSVFeature.Vector, DurchzugsVektor(_CSVFeature))
        End Sub

        Public ReadOnly Property CSVFeature As ClsCSVFeature
        ''' <summary>The measurement parameters; Nothing for a feature that is no hole.</summary>
        Public ReadOnly Property MP As ClsMP
        ''' <summary>Whether the hole information is shown in the feature row.</summary>
        Public Property IsAnzeigenImUI As Boolean
        ''' <summary>Whether the feature vector points the way the hole is plunged.</summary>
        Public ReadOnly Property IsFeatureVektorGleichDurchzugsVektor As Boolean

        ''' <summary>I1, J1, K1 of a plunged hole; the feature vector otherwise or when I1..K1 are empty.</summary>
        Public Shared Function DurchzugsVektor(_CSVFeature As ClsCSVFeature) As Vektor3
            Dim v As New Vektor3(ToDouble(_CSVFeature.I1), ToDouble(_CSVFeature.J1), ToDouble(_CSVFeature.K1))
            If Not _CSVFeature.IsVWPlungedHole OrElse v.Lenght = 0 Then Return _CSVFeature.Vector
            Return v
        End Function

        Public Shared Function IsSameDirection(_A As Vektor3, _B As Vektor3) As Boolean
            If _A Is Nothing OrElse _B Is Nothing OrElse _A.Lenght = 0 OrElse _B.Lenght = 0 Then Return False
            Return (_A.ToNormalizedVector() - _B.ToNormalizedVector()).Lenght <= VectorTolerance
        End Function

        ''' <summary>A field as the CSV reader reads it (current culture); empty or unreadable text gives 0.</summary>
        Friend Shared Function ToDouble(_Text As String) As Double
            Dim d As Double
            Return If(Double.TryParse(_Text, NumberStyles.Float, CultureInfo.CurrentCulture, d), d, 0)
        End Function

    End Class

    ''' <summary>
    ''' The measurement parameters of a hole: its coordinate system KS (origin in the hole centre, Z
    ''' along the measuring direction, which is the feature vector, reversed when the feature is
    ''' marked for flipping), the points on the hole wall found on CAD, and the moves around them.
    ''' </summary>
    Public Class ClsMP

        ''' <summary>Number of points on the hole wall.</summary>
        Public Const AnzahlMesspunkte As Integer = 4
        ''' <summary>Depth of the wall points below the hole plane, as part of the material thickness (half of it).</summary>
        Public Const TiefeAnteilMaterialstaerke As Double = 0.5
        ''' <summary>Clearance of the moves above the hole plane.</summary>
        Public Const Sicherheitsabstand As Double = 10.0

        ''' <summary>Called after each point during the long calculations, so a caller can keep its UI responsive.</summary>
        Public Shared Property UIRefreshCallback As Action

        Public Sub New(_CSVFeature As ClsCSVFeature)
            CSVFeature = _CSVFeature
            Durchmesser = ClsVWLochMessung.ToDouble(_CSVFeature.Var1)
            Zentrum = _CSVFeature.Center
            Dim v = _CSVFeature.Vector
            If v.Lenght = 0 Then v = New Vektor3(0, 0, 1)
            Messrichtung = If(_CSVFeature.IsMarkedForFlipVector, -v, v).ToNormalizedVector()
            ' X: any direction perpendicular to Z, taken from the machine axis least parallel to Z.
            Dim helper = If(System.Math.Abs(Messrichtung.I) < 0.9, New Vektor3(1, 0, 0), New Vektor3(0, 1, 0))
            AchseX = Vektor3.Cross(helper, Messrichtung).ToNormalizedVector()
            AchseY = Vektor3.Cross(Messrichtung, AchseX)
            KS = New ClsDmisMatrixWrapper()
            Dim axes = {AchseX, AchseY, Messrichtung}
            For c As Integer = 0 To 2
                KS.Matrix(0, c) = axes(c).I : KS.Matrix(1, c) = axes(c).J : KS.Matrix(2, c) = axes(c).K
            Next
            KS.Matrix(0, 3) = Zentrum.X : KS.Matrix(1, 3) = Zentrum.Y : KS.Matrix(2, 3) = Zentrum.Z
            If _CSVFeature.IsVWPlungedHole Then VWEdgePoints = New ClsVWEdgePoints(Me)
        End Sub

        Public ReadOnly Property CSVFeature As ClsCSVFeature
        Public ReadOnly Property Durchmesser As Double
        Public ReadOnly Property Zentrum As Point
        Public ReadOnly Property Messrichtung As Vektor3
        Public ReadOnly Property AchseX As Vektor3
        Public ReadOnly Property AchseY As Vektor3
        ''' <summary>The hole coordinate system (columns X, Y, Z axis and origin).</summary>
        Public ReadOnly Property KS As ClsDmisMatrixWrapper
        ''' <summary>The points on the hole wall with the direction they are touched in (towards the centre).</summary>
        Public ReadOnly Property Messpunkte As New List(Of VectorPoint)
        ''' <summary>The moves before and after the points: above the hole centre.</summary>
        Public ReadOnly Property Moves As New List(Of Point)
        ''' <summary>Set when CAD gave no wall for one of the points.</summary>
        Public Property HasErrorsDuringAccessCAD As Boolean
        ''' <summary>The collar points of a plunged hole; Nothing for any other hole.</summary>
        Public ReadOnly Property VWEdgePoints As ClsVWEdgePoints

        ''' <summary>
        ''' The nominal wall point of the given angle: on the circle of the diameter, below the hole
        ''' plane by half the material thickness, touched towards the centre.
        ''' </summary>
        Public Function NominalerMesspunkt(_Winkel As Double) As VectorPoint
            Dim radial = AchseX * System.Math.Cos(_Winkel) + AchseY * System.Math.Sin(_Winkel)
            Dim tiefe = CSVFeature.DThick * TiefeAnteilMaterialstaerke
            Return New VectorPoint(Zentrum + radial * (Durchmesser / 2) - Messrichtung * tiefe, -radial)
        End Function

        ''' <summary>
        ''' Fills Messpunkte: for each of the points evenly around the hole, the line from the hole
        ''' axis outwards is intersected with CAD (the model of the feature's program, CSVFeature.Cmds);
        ''' the CAD point and vector replace the nominal ones. A line without CAD keeps the nominal
        ''' point and sets HasErrorsDuringAccessCAD. Without a program the nominal points are taken.
        ''' </summary>
        Public Sub BerechneMesspunkte()
            Messpunkte.Clear()
            HasErrorsDuringAccessCAD = False
            Dim cad As CadModel = CSVFeature.Cmds?.Parent?.CadModel
            For n As Integer = 0 To AnzahlMesspunkte - 1
                Dim nominal = NominalerMesspunkt(2 * System.Math.PI * n / AnzahlMesspunkte)
                nominal.ID = $"{CSVFeature.CSVFeatureName}_P{n + 1}"
                If cad IsNot Nothing Then
                    Dim start = Zentrum - Messrichtung * (CSVFeature.DThick * TiefeAnteilMaterialstaerke)
                    Dim outwards = -nominal.Vector
                    Dim x, y, z, i, j, k As Double
                    Dim result = cad.CADIntersectLine(start.X, start.Y, start.Z, outwards.I, outwards.J, outwards.K,
                                                      Nothing, Nothing, Nothing, Nothing, x, y, z, i, j, k, cad.GetEmptyCadHandle())
                    If result = ENUM_CAD_RESULT.cadNoGeometry Then
                        HasErrorsDuringAccessCAD = True
                    Else
                        nominal = New VectorPoint(x, y, z, i, j, k) With {.ID = nominal.ID}
                    End If
                End If
                Messpunkte.Add(nominal)
                UIRefreshCallback?.Invoke()
            Next
        End Sub

        ''' <summary>Fills Moves: to the clearance point above the hole centre before the points and back to it after them.</summary>
        Public Sub BerechneMoves()
            Moves.Clear()
            Dim ueber = Zentrum + Messrichtung * Sicherheitsabstand
            Moves.Add(ueber)
            Moves.Add(ueber)
        End Sub

        ''' <summary>
        ''' Writes the measurement behind the current command of the feature's program: the first move,
        ''' the wall points as vector points (in the flip-dependent measuring direction computed above)
        ''' and the last move. Returns the last command written; Nothing without a program.
        ''' </summary>
        Public Function SchreibeFeatureMessungFlipDependent() As Command
            Return Schreibe(Messpunkte)
        End Function

        Friend Function Schreibe(_Punkte As List(Of VectorPoint)) As Command
            Dim cmds = CSVFeature.Cmds
            If cmds Is Nothing Then Return Nothing
            Dim after As Command = cmds.CurrentCommand
            Dim move As New ClsSchreibeMove
            Dim arm = move.ReadArmAssignmentFromCommand(after)
            If Moves.Count > 0 Then after = move.Nach(after, Moves(0), arm).Command
            For Each p In _Punkte
                after = p.SchreibeVektorpunkt(after)
                UIRefreshCallback?.Invoke()
            Next
            If Moves.Count > 1 Then after = move.Nach(after, Moves(Moves.Count - 1), arm).Command
            Return after
        End Function

    End Class

    ''' <summary>
    ''' The points on the collar of a plunged hole: on the circle of the collar radius (FlangeRadius,
    ''' the hole radius when empty) at the collar height (FlangeHeight) along the plunge direction,
    ''' touched against that direction.
    ''' </summary>
    Public Class ClsVWEdgePoints

        Private ReadOnly MP As ClsMP

        Public Sub New(_MP As ClsMP)
            MP = _MP
        End Sub

        Public ReadOnly Property Punkte As List(Of VectorPoint)
            Get
                Dim f = MP.CSVFeature
                Dim radius = ClsVWLochMessung.ToDouble(f.FlangeRadius)
                If radius <= 0 Then radius = MP.Durchmesser / 2
                Dim hoehe = ClsVWLochMessung.ToDouble(f.FlangeHeight)
                Dim durchzug = ClsVWLochMessung.DurchzugsVektor(f).ToNormalizedVector()
                Dim list As New List(Of VectorPoint)
                For n As Integer = 0 To ClsMP.AnzahlMesspunkte - 1
                    Dim w = 2 * System.Math.PI * n / ClsMP.AnzahlMesspunkte
                    Dim radial = MP.AchseX * System.Math.Cos(w) + MP.AchseY * System.Math.Sin(w)
                    list.Add(New VectorPoint(MP.Zentrum + radial * radius + durchzug * hoehe, -durchzug) With {.ID = $"{f.CSVFeatureName}_E{n + 1}"})
                Next
                Return list
            End Get
        End Property

        ''' <summary>Writes the collar points with the moves of the hole, as ClsMP.SchreibeFeatureMessungFlipDependent does with the wall points.</summary>
        Public Function SchreibeFeatureMessungFlipDependent() As Command
            Return MP.Schreibe(Punkte)
        End Function

    End Class

End Namespace
