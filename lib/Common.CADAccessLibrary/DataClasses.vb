Imports System.Windows.Data
Imports Common.Math.WAI
Imports Common.PCDWrapper

Namespace Common.CADAccessLibrary.DataClasses

    ''' <summary>
    ''' A point of a CAD surface with its normal, and where it lies relative to the auto move line:
    ''' its foot on the line (OnAutoLine), how far along the line that foot is (PositionOnLine) and
    ''' how high the point is above the line in the move-up direction (Height).
    ''' </summary>
    Public Class ClsWrapperCadPointOnSurface
        Public Property Point As Point
        Public Property Vector As Vektor3
        Public Property OnAutoLine As VectorPoint
        Public Property PositionOnLine As Double
        Public Property Height As Double

        Public Sub New(_Point As Point, _Vector As Vektor3)
            Point = _Point
            Vector = _Vector
        End Sub

        ''' <summary>Sets OnAutoLine, PositionOnLine and Height for the line and the move-up direction.</summary>
        Public Sub ComputeRelativeTo(_Line As Line, _UpVector As Vektor3)
            Dim foot = Point.ProjectToLine(_Line)
            PositionOnLine = Vektor3.Dot(foot - _Line.Point, _Line.Vector)
            Height = Vektor3.Dot(Point - foot, _UpVector.ToNormalizedVector)
            OnAutoLine = New VectorPoint(foot, _Line.Vector)
        End Sub

        ''' <summary>True when the foot of the point lies between the start and the end of the line.</summary>
        Public Function IsOnLine(_Line As Line) As Boolean
            Return PositionOnLine >= 0 AndAlso PositionOnLine <= _Line.Length
        End Function
    End Class

    ''' <summary>
    ''' The points of a CAD section cut (the host's poly lines on the surface). The host object is
    ''' read as a list of poly lines, each a list of points with X, Y, Z and normal I, J, K.
    ''' </summary>
    Public Class ClsWrapperCADPolyLinesOnSurface
        Public ReadOnly Property CADPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface
        Public ReadOnly Property CADPoints As New List(Of ClsWrapperCadPointOnSurface)

        ''' <param name="_Filter">Keeps only the points it accepts; Nothing keeps all.</param>
        Public Sub New(_CADPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface, _Filter As Predicate(Of ClsWrapperCadPointOnSurface))
            CADPolyLinesOnSurface = _CADPolyLinesOnSurface
            Dim polyLines = TryCast(CObj(_CADPolyLinesOnSurface), IEnumerable)
            If polyLines Is Nothing Then Return
            For Each polyLine As Object In polyLines
                Dim points = TryCast(polyLine, IEnumerable)
                If points Is Nothing Then Continue For
                For Each p As Object In points
                    Dim w As New ClsWrapperCadPointOnSurface(New Point(p.X, p.Y, p.Z), New Vektor3(p.I, p.J, p.K))
                    If _Filter Is Nothing OrElse _Filter(w) Then CADPoints.Add(w)
                Next
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The section cut plane between the retract move of the previous feature and the prehit move
    ''' of the current one, with the auto move line that is to pass above the CAD surface.
    ''' </summary>
    Public Class ClsSectionCutPlane
        Public Property AutoMoveLine As Line
        ''' <summary>From the retract point of the previous feature to the prehit point of the current one.</summary>
        Public Property PFRetractCFPrehitLine As Line
        Public Property MoveLineUpVector As Vektor3
        Public Property Prehit As Double

        Public ReadOnly Property PFRetractPoint As Point
            Get
                Return PFRetractCFPrehitLine?.Point
            End Get
        End Property

        Public ReadOnly Property CFPrehitPoint As Point
            Get
                Return PFRetractCFPrehitLine?.EndPoint
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Finds, among the points of a section cut, those below the auto move line, the highest one and
    ''' the points where the move has to go up onto the auto line and down from it again.
    ''' </summary>
    Public Class ClsCADPointsPresenter
        Private ReadOnly CADPoints As List(Of ClsWrapperCadPointOnSurface)

        Public ReadOnly Property LCV_AllCADPoints As ListCollectionView
        ''' <summary>The points whose foot lies on the auto move line; Nothing until computed.</summary>
        Public Property LCVCADPointsOnLine As ListCollectionView
        Public Property LCVCADPointsOfInterest As ListCollectionView
        ''' <summary>Where the move goes up onto the auto line (a prehit before the first point of interest).</summary>
        Public Property WFinalMovePointUp As ClsWrapperCadPointOnSurface
        ''' <summary>Where the move leaves the auto line again (a prehit behind the last point of interest).</summary>
        Public Property WFinalMovePointDown As ClsWrapperCadPointOnSurface

        Public Sub New(_PolyLines As ClsWrapperCADPolyLinesOnSurface)
            CADPoints = If(_PolyLines?.CADPoints, New List(Of ClsWrapperCadPointOnSurface))
            LCV_AllCADPoints = New ListCollectionView(CADPoints)
        End Sub

        ''' <summary>Relates every point to the move line and keeps those whose foot lies on it.</summary>
        Public Sub ComputeAutoMoveDistancesToStartPoint(_MoveLine As Line, _PFRetractCFPrehitLine As Line, _UpVector As Vektor3, _CAD As PCDLRN.CadModel)
            For Each p In CADPoints
                p.ComputeRelativeTo(_MoveLine, _UpVector)
            Next
            LCVCADPointsOnLine = New ListCollectionView(CADPoints.Where(Function(p) p.IsOnLine(_MoveLine)).ToList)
        End Sub

        ''' <summary>The point that lies highest in the up direction; Nothing when there is none.</summary>
        Public Function FindHighestCADPoint(_Points As IEnumerable, _UpVector As Vektor3) As ClsWrapperCadPointOnSurface
            If _Points Is Nothing Then Return Nothing
            Dim up = _UpVector.ToNormalizedVector
            Return _Points.Cast(Of ClsWrapperCadPointOnSurface).OrderByDescending(Function(p) Vektor3.Dot(New Vektor3(p.Point.X, p.Point.Y, p.Point.Z), up)).FirstOrDefault
        End Function

        ''' <summary>Relates the points to the auto move line of the plane and looks for the final moves.</summary>
        Public Sub ComputeAutoMoveDistances(_SectionCutPlane As ClsSectionCutPlane, _CAD As PCDLRN.CadModel)
            ComputeAutoMoveDistancesToStartPoint(_SectionCutPlane.AutoMoveLine, _SectionCutPlane.PFRetractCFPrehitLine, _SectionCutPlane.MoveLineUpVector, _CAD)
            LCVCADPointsOfInterest = LCVCADPointsOnLine
            ExamineLineForFinalMoves(_SectionCutPlane)
        End Sub

        ''' <summary>
        ''' Adds the point to the points of interest when its foot lies on the auto move line and it
        ''' rises above the line the final moves start from (the direct line lowered by two prehits).
        ''' </summary>
        Public Sub ExamineCADPointDepper(_Point As ClsWrapperCadPointOnSurface, _UpVector As Vektor3, _AutoMoveLine As Line, _FinalMovePointLine As Line, _PointsOfInterest As List(Of ClsWrapperCadPointOnSurface))
            _Point.ComputeRelativeTo(_AutoMoveLine, _UpVector)
            If Not _Point.IsOnLine(_AutoMoveLine) Then Return
            Dim aboveFinal = Vektor3.Dot(_Point.Point - _Point.Point.ProjectToLine(_FinalMovePointLine), _UpVector.ToNormalizedVector)
            If aboveFinal > 0 Then _PointsOfInterest.Add(_Point)
        End Sub

        ''' <summary>
        ''' Takes the first and the last point of interest along the auto move line: the move goes up
        ''' onto the line one prehit before the first and down again one prehit behind the last.
        ''' </summary>
        Public Sub ExamineLineForFinalMoves(_SectionCutPlane As ClsSectionCutPlane)
            WFinalMovePointUp = Nothing
            WFinalMovePointDown = Nothing
            Dim line = _SectionCutPlane.AutoMoveLine
            Dim points = If(LCVCADPointsOfInterest?.Cast(Of ClsWrapperCadPointOnSurface).OrderBy(Function(p) p.PositionOnLine).ToList, New List(Of ClsWrapperCadPointOnSurface))
            If points.Count = 0 Then Return
            WFinalMovePointUp = FinalPoint(line, points.First.PositionOnLine - _SectionCutPlane.Prehit)
            WFinalMovePointDown = FinalPoint(line, points.Last.PositionOnLine + _SectionCutPlane.Prehit)
        End Sub

        Private Shared Function FinalPoint(_Line As Line, _Position As Double) As ClsWrapperCadPointOnSurface
            Dim position = System.Math.Max(0, System.Math.Min(_Line.Length, _Position))
            Dim p = _Line.Point + _Line.Vector * position
            Return New ClsWrapperCadPointOnSurface(p, _Line.Vector) With {
                .OnAutoLine = New VectorPoint(p, _Line.Vector), .PositionOnLine = position}
        End Function
    End Class

    ''' <summary>A group of the part program (begin group … end group) that holds generated commands.</summary>
    Public Class ClsGroup
        Public ReadOnly Property Cmds As PCDLRN.Commands
        Public ReadOnly Property StartGroupUid As ClsUID

        ''' <summary>The group that starts with the command of the identity.</summary>
        Public Sub New(_StartGroupUid As ClsUID, _Cmds As PCDLRN.Commands)
            Cmds = _Cmds
            StartGroupUid = _StartGroupUid
            If StartGroupUid.Cmds Is Nothing Then StartGroupUid.Cmds = _Cmds
        End Sub

        ''' <summary>
        ''' The group that starts with the command when it is a begin group; otherwise a new group
        ''' with the ID, inserted at the insertion point of the command list.
        ''' </summary>
        Public Sub New(_Cmd As PCDLRN.Command, _Cmds As PCDLRN.Commands, _GroupID As String)
            Cmds = _Cmds
            If Not ClsGroupWrapper.IsBeginGroup(_Cmd) Then
                _Cmd = _Cmds.Add(PCDLRN.OBTYPE.CMD_EDIT_BEGIN_GROUP, True)
                _Cmd.ID = _GroupID
                _Cmds.Add(PCDLRN.OBTYPE.CMD_EDIT_END_GROUP, True)
            End If
            StartGroupUid = New ClsUID(_Cmd, _Cmds)
        End Sub

        ''' <summary>The end group command that closes the group; Nothing when there is none.</summary>
        Public ReadOnly Property EndGroupUid As ClsUID
            Get
                Return StartGroupUid.Group.FindEndGroupUid()
            End Get
        End Property

        ''' <summary>Removes the group with its content.</summary>
        Public Function Delete() As Boolean
            Return StartGroupUid.DeleteGroup()
        End Function
    End Class

End Namespace
