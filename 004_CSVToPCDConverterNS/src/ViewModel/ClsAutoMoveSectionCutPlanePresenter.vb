' Builds the geometry of a section cut plane for an automatic move and writes it into the
' measurement program as move lines, vector points, construction lines and a feature set that
' groups the move lines. The constructor derives the move lines from the retract, CAD and
' projected prehit lines held by the shared ClsAutoMovePresenter and stores the derived line
' presenters back on it. The write commands later read those stored presenters back. Every program
' command written is wrapped and appended to WCommands, which is the record that
' Command_DeleteSectionCutPlane removes and ClearAll forgets. The commands report busy state by
' sending cursor messages, and each command's CanExecute depends on WCommandsPCD and on IDs
' already present in the program.
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports System.Windows.Input
Imports MessageBoxButton = System.Windows.MessageBoxButton
Imports MessageBoxImage = System.Windows.MessageBoxImage

Imports CSVToPCDConverter_NS.Messages

Imports Common.BasisKlassen.RelayCommand
Imports DateHelper = Common.BasisKlassen.DateHelper
Imports Common.Math.WAI
Imports Common.Math
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib

Imports CommunityToolkit.Mvvm.Messaging

Imports System.Collections.Generic
Imports PCDLRN

Namespace ViewModel

    Public Class ClsAutoMoveSectionCutPlanePresenter
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Prefix for the titles of the warning boxes each member shows when it catches an
        ''' exception, so a message names the class and the member that failed.
        ''' </summary>
        Private Const ConstClassName As String = "ClsAutoMoveSectionCutPlanePresenter"
        ''' <summary>
        ''' Command_WritePlane executes this presenter's vector-point command first, before the
        ''' retract and prehit points, and records its wrapper in WCommands.
        ''' </summary>
        Private ReadOnly ProjHPOnMoveLine As ClsAutoMoveVectorPointPresenter

        ''' <summary>
        ''' The plane whose start point, direction vector and length
        ''' CreateVectorPointsToFindHighestPointOnCAD spaces points along; the constructor may
        ''' overwrite its ID.
        ''' </summary>
        Private _Plane As Plane

        Public ReadOnly Property Plane As Plane
            Get
                Return _Plane
            End Get
        End Property

        ''' <summary>
        ''' Label passed to the constructor; it becomes the plane's ID when the plane arrives
        ''' without one.
        ''' </summary>
        Private _LabelComment As String

        Public ReadOnly Property LabelComment As String
            Get
                Return _LabelComment
            End Get
        End Property

        ''' <summary>
        ''' Shared presenter that owns the base lines, the auto-move group and the program wrapper;
        ''' this class reads its lines and writes the derived line presenters back onto it, so other
        ''' users of that presenter see them.
        ''' </summary>
        Private ReadOnly AutoMovePresenter As ClsAutoMovePresenter

        ''' <summary>
        ''' Every wrapper written by this presenter's commands is appended here in write order;
        ''' Command_DeleteSectionCutPlane removes each one from the program, and the count of this
        ''' list helps enable that command.
        ''' </summary>
        Private _WCommands As List(Of ClsCommandWrapper)

        Public Property WCommands As List(Of ClsCommandWrapper)
            Get
                Return _WCommands
            End Get
            Set(value As List(Of ClsCommandWrapper))
                _WCommands = value
            End Set
        End Property

        ''' <summary>
        ''' Copied from the shared presenter in the constructor; while it is Nothing, the plane,
        ''' feature-set and delete commands report CanExecute False. It also supplies the ItemInPP
        ''' lookups and the AddItem call for the feature set.
        ''' </summary>
        Private _WCommandsPCD As ClsCommandsWrapperPCD

        Public Property WCommandsPCD As ClsCommandsWrapperPCD
            Get
                Return _WCommandsPCD
            End Get
            Set(value As ClsCommandsWrapperPCD)
                _WCommandsPCD = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the display list of the derived move lines built in the constructor; ClearAll
        ''' clears it.
        ''' </summary>
        Private _LinesPresenter As ClsAutoMoveLinesPresenter

        Public Property LinesPresenter As ClsAutoMoveLinesPresenter
            Get
                Return _LinesPresenter
            End Get
            Set(value As ClsAutoMoveLinesPresenter)
                _LinesPresenter = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves every field Nothing: CanExecute of the plane, feature-set and delete commands
        ''' then returns False, and ClearAll ends in its warning box because WCommands is Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Derives the move lines for the section cut in travel order: an optional up line, the CAD
        ''' move line, an optional down line, then a direct retract-to-prehit line. Each optional
        ''' line is created only when an intersection differs from the start point of its base line.
        ''' Any exception is shown in a warning box and leaves the object partly initialized, for
        ''' example with LinesPresenter still Nothing.
        ''' </summary>
        Public Sub New(_Plane As Plane, _
                       _LabelComment As String, _
                       _AutoMovePresenter As ClsAutoMovePresenter, _
                       _ProjVektor As Vektor3)
            Dim _Me As String = $"{ConstClassName} - Sub New()"
            Try
                Me._Plane = _Plane
                Me._LabelComment = _LabelComment
                AutoMovePresenter = _AutoMovePresenter
                ' A fresh list per instance, so each section cut plane tracks only the commands it
                ' wrote itself.
                WCommands = New List(Of ClsCommandWrapper)
                ' Read after AutoMovePresenter is assigned, so the shared presenter must be
                ' non-null here; a null one throws into the catch before any line is built.
                WCommandsPCD = AutoMovePresenter.WCommandsPCD

                Dim PointList As List(Of Point) = New List(Of Point)
                ' Plane must be non-null. The assignment goes through the property, so it changes
                ' the ID on the object the caller passed in; VB would reject this assignment if
                ' Plane were a structure.
                If String.IsNullOrEmpty(Plane.ID) Then
                    Plane.ID = LabelComment
                End If

                Dim Linepresenters As List(Of ClsAutoMoveLinePresenter) = New List(Of ClsAutoMoveLinePresenter)
                Dim CADMoveLine As Line = AutoMovePresenter.AutoMoveLinePresenter.Line
                Dim RetractMoveLine As Line = AutoMovePresenter.RetractLine
                Dim ProjectedPrehitLine As Line = AutoMovePresenter.ProjectedPrehitLine
                ' The intersection of the retract line with the CAD move line is where the upward
                ' travel meets the move path. If it equals the retract line's own start point, no
                ' up segment is needed. Example: a retract point (0,0,50) and an intersection
                ' (0,0,80) give an up line from (0,0,50) to (0,0,80).
                Dim IntersectPoint As Point = RetractMoveLine.IntersectLine(CADMoveLine)
                If Not IntersectPoint.Equals(RetractMoveLine.Point) Then
                    Dim FinalMoveUpLineAbovePlane As Line = New Line(RetractMoveLine.Point, _
                                                                     IntersectPoint)
                    ' This ID names the line object only; the feature-set command writes the line
                    ' to the program under sSectionCutPlaneMoveLineUp instead.
                    FinalMoveUpLineAbovePlane.ID = $"MoveLineUp"
                    ' Stored on the shared presenter because
                    ' Command_WriteSectionCutPlaneAsFeatureSet writes the up line only when this
                    ' property is not Nothing.
                    AutoMovePresenter.FinalMoveUpLinePresenter = New ClsAutoMoveLinePresenter(FinalMoveUpLineAbovePlane, _
                                                                                              String.Empty, _
                                                                                              AutoMovePresenter, _
                                                                                              False)
                    Linepresenters.Add(AutoMovePresenter.FinalMoveUpLinePresenter)
                End If

                ' Marks the CAD move line as the final move line, which the feature-set command
                ' writes unconditionally.
                AutoMovePresenter.FinalAutoMoveLinePresenter = AutoMovePresenter.AutoMoveLinePresenter
                Linepresenters.Add(AutoMovePresenter.AutoMoveLinePresenter)
                ' The same test from the other side: the down segment runs from the point where
                ' the CAD move line meets the projected prehit line to that line's start point. It
                ' is skipped when the two points are equal.
                IntersectPoint = ProjectedPrehitLine.IntersectLine(CADMoveLine)
                If Not IntersectPoint.Equals(ProjectedPrehitLine.Point) Then
                    Dim FinalMoveDownLineAbovePlane As Line = New Line(IntersectPoint, _
                                                                       ProjectedPrehitLine.Point)
                    FinalMoveDownLineAbovePlane.ID = $"MoveLineDown"
                    AutoMovePresenter.FinalMoveDownLinePresenter = New ClsAutoMoveLinePresenter(FinalMoveDownLineAbovePlane, _
                                                                                                String.Empty, _
                                                                                                AutoMovePresenter, _
                                                                                                False)
                    Linepresenters.Add(AutoMovePresenter.FinalMoveDownLinePresenter)
                End If

                ' The direct link from the retract point to the prehit point, always added last to
                ' the display list; the feature-set command writes the shared presenter's
                ' LineBetweenRetractAndPrehitMovesPresenter line rather than this one.
                Dim PrehitRetractMoveLine = New Line(RetractMoveLine.Point, _
                                                     ProjectedPrehitLine.Point)
                PrehitRetractMoveLine.ID = $"PrehitRetractLine"
                Dim AutoMoveLinePresenter = New ClsAutoMoveLinePresenter(PrehitRetractMoveLine, String.Empty, AutoMovePresenter, False)
                Linepresenters.Add(AutoMoveLinePresenter)
                ' The list order here (up, move, down, retract-to-prehit) is the order in which
                ' the lines are held for display.
                LinesPresenter = New ClsAutoMoveLinesPresenter(Linepresenters)
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _Me, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private _CFCenterPresenter As ClsAutoMoveVectorPointPresenter

        Public Property CFCenterPresenter As ClsAutoMoveVectorPointPresenter
            Get
                Return _CFCenterPresenter
            End Get
            Set(value As ClsAutoMoveVectorPointPresenter)
                _CFCenterPresenter = value
            End Set
        End Property

        Private _CFPrehitPresenter As ClsAutoMoveVectorPointPresenter

        Public Property CFPrehitPresenter As ClsAutoMoveVectorPointPresenter
            Get
                Return _CFPrehitPresenter
            End Get
            Set(value As ClsAutoMoveVectorPointPresenter)
                _CFPrehitPresenter = value
            End Set
        End Property

        Private _PFCenterPresenter As ClsAutoMoveVectorPointPresenter

        Public Property PFCenterPresenter As ClsAutoMoveVectorPointPresenter
            Get
                Return _PFCenterPresenter
            End Get
            Set(value As ClsAutoMoveVectorPointPresenter)
                _PFCenterPresenter = value
            End Set
        End Property

        ''' <summary>
        ''' The vector-point presenters in this block are assigned from outside the class.
        ''' Command_WritePlane reads PFRetract, CFPrehit, PlaneMidpoint, ProjShankVector and
        ''' MoveLineInPlaneCenter, and each must be set before it runs.
        ''' </summary>
        Private _PFRetractPresenter As ClsAutoMoveVectorPointPresenter

        Public Property PFRetractPresenter As ClsAutoMoveVectorPointPresenter
            Get
                Return _PFRetractPresenter
            End Get
            Set(value As ClsAutoMoveVectorPointPresenter)
                _PFRetractPresenter = value
            End Set
        End Property

        ''' <summary>
        ''' Its point is the start of all three 10-unit construction lines in Command_WritePlane.
        ''' Its vector is the direction of the first of those lines and of the edge point written at
        ''' the centre of MoveLine_PF_CF.
        ''' </summary>
        Private _PlaneMidpointPresenter As ClsAutoMoveVectorPointPresenter

        Public Property PlaneMidpointPresenter As ClsAutoMoveVectorPointPresenter
            Get
                Return _PlaneMidpointPresenter
            End Get
            Set(value As ClsAutoMoveVectorPointPresenter)
                _PlaneMidpointPresenter = value
            End Set
        End Property

        Private _ProjShankVectorPresenter As ClsAutoMoveVectorPointPresenter

        Public Property ProjShankVectorPresenter As ClsAutoMoveVectorPointPresenter
            Get
                Return _ProjShankVectorPresenter
            End Get
            Set(value As ClsAutoMoveVectorPointPresenter)
                _ProjShankVectorPresenter = value
            End Set
        End Property

        Private _MoveLineInPlaneCenterPresenter As ClsAutoMoveVectorPointPresenter

        Public Property MoveLineInPlaneCenterPresenter As ClsAutoMoveVectorPointPresenter
            Get
                Return _MoveLineInPlaneCenterPresenter
            End Get
            Set(value As ClsAutoMoveVectorPointPresenter)
                _MoveLineInPlaneCenterPresenter = value
            End Set
        End Property

        Private _LinePFCenterToPFRetract As Line

        Public Property LinePFCenterToPFRetract As Line
            Get
                Return _LinePFCenterToPFRetract
            End Get
            Set(value As Line)
                _LinePFCenterToPFRetract = value
            End Set
        End Property

        Private _LinePFRetractToCFPrehit As Line

        Public Property LinePFRetractToCFPrehit As Line
            Get
                Return _LinePFRetractToCFPrehit
            End Get
            Set(value As Line)
                _LinePFRetractToCFPrehit = value
            End Set
        End Property

        Private _LineCFPrehitToCFCenter As Line

        Public Property LineCFPrehitToCFCenter As Line
            Get
                Return _LineCFPrehitToCFCenter
            End Get
            Set(value As Line)
                _LineCFPrehitToCFCenter = value
            End Set
        End Property

        Private _LineCFCenterToPFCenter As Line

        Public Property LineCFCenterToPFCenter As Line
            Get
                Return _LineCFCenterToPFCenter
            End Get
            Set(value As Line)
                _LineCFCenterToPFCenter = value
            End Set
        End Property

        ''' <summary>
        ''' TriangleClosingLine, Line_PFRetract_CFPrehit and MoveLine_PF_CF are written by
        ''' Command_WritePlane under the ID each line carries, so their IDs must be set before that
        ''' command runs.
        ''' </summary>
        Private _TriangleClosingLine As Line

        Public Property TriangleClosingLine As Line
            Get
                Return _TriangleClosingLine
            End Get
            Set(value As Line)
                _TriangleClosingLine = value
            End Set
        End Property

        Private _Line_PFRetract_CFPrehit As Line

        Public Property Line_PFRetract_CFPrehit As Line
            Get
                Return _Line_PFRetract_CFPrehit
            End Get
            Set(value As Line)
                _Line_PFRetract_CFPrehit = value
            End Set
        End Property

        Private _MoveLine_PF_CF As Line

        Public Property MoveLine_PF_CF As Line
            Get
                Return _MoveLine_PF_CF
            End Get
            Set(value As Line)
                _MoveLine_PF_CF = value
            End Set
        End Property

        Private _MoveLine_PF_CF_InHigherPoint As Line

        Public Property MoveLine_PF_CF_InHigherPoint As Line
            Get
                Return _MoveLine_PF_CF_InHigherPoint
            End Get
            Set(value As Line)
                _MoveLine_PF_CF_InHigherPoint = value
            End Set
        End Property

        Private _MoveLine_PF_CF_InLowerPoint As Line

        Public Property MoveLine_PF_CF_InLowerPoint As Line
            Get
                Return _MoveLine_PF_CF_InLowerPoint
            End Get
            Set(value As Line)
                _MoveLine_PF_CF_InLowerPoint = value
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' RaiseEvent with no subscribers does nothing, so this can be called before any view
        ''' binds.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

        End Sub

        ''' <summary>
        ''' Sends a SwitchCursor message through the default weak-reference messenger instead of
        ''' touching a window. Whichever recipient registered for that message type applies the
        ''' cursor. The commands call this with Wait at their start and with Arrow at their end.
        ''' </summary>
        Public Sub SwitchTheCursor(_Cursor As Cursor)

            Dim _Me As String = $"{ConstClassName} - {NameOf(SwitchTheCursor)}"
            Try
                Dim CursorMessage As SwitchCursor = New SwitchCursor(_Cursor)

                WeakReferenceMessenger.Default.Send(CursorMessage)
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _Me, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Returns the vector points spread along the plane, all sharing _Direction, or Nothing if
        ''' an exception was caught.
        ''' </summary>
        Public Function CreateVectorPointsToFindHighestPointOnCAD(_PointNumber As Integer, _
                                                                  _Direction As Vektor3, _
                                                                  _ID As String) As List(Of VectorPoint)

            Dim VectorPointList As List(Of VectorPoint) = Nothing
            Dim _Me As String = $"{ConstClassName} - {NameOf(CreateVectorPointsToFindHighestPointOnCAD)}"

            Try

                Dim LineDistance As Double
                ' Dividing by _PointNumber + 1 keeps both ends of the plane free. With Length 100
                ' and 4 points, LineDistance is 20 and the points lie 20, 40, 60 and 80 along
                ' Plane.Vector from Plane.Point. A _PointNumber of 0 yields an empty list because
                ' the loop body never runs.
                LineDistance = Plane.Length / (_PointNumber + 1)
                Dim VectorPoints As List(Of VectorPoint) = New List(Of VectorPoint)
                For Idx = 1 To _PointNumber
                    ' The offset is Idx * LineDistance times Plane.Vector, so the points span
                    ' Plane.Length only when that vector has unit length.
                    Dim Point As Point = Plane.Point + Plane.Vector * Idx * LineDistance
                    Dim VectorPoint As VectorPoint = New VectorPoint(Point, _Direction)
                    ' Each ID appends the 1-based index to _ID; for example, "HP" gives HP1 to
                    ' HP4.
                    VectorPoint.ID = _ID & Idx
                    VectorPoints.Add(VectorPoint)

                Next
                ' Assigned only after the loop completes, so a failure midway returns Nothing
                ' instead of a partial list.
                VectorPointList = VectorPoints


            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _Me, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return VectorPointList

        End Function

        ''' <summary>
        ''' Empties the local record and the line display without removing anything from the
        ''' program. Command_DeleteSectionCutPlane, by contrast, removes each command first; after
        ''' this call it no longer knows what was written.
        ''' </summary>
        Public Sub ClearAll()

            Dim _Me As String = $"{ConstClassName} - {NameOf(ClearAll)}"
            Try
                WCommands.Clear()
                LinesPresenter.ClearAll()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _Me, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' The ID of the first construction line Command_WritePlane writes; once that line is in
        ''' the program, the command is disabled, so the plane is written only once.
        ''' </summary>
        Private sLineNormalToPlaneInMidPointId As String = "LineNormalToPlaneInMidPoint"

        Private _Command_WritePlane As RelayCommand

        Public ReadOnly Property Command_WritePlane As RelayCommand
            Get
                If _Command_WritePlane Is Nothing Then
                    _Command_WritePlane = New RelayCommand(Sub(Line As Line)

                                                               SwitchTheCursor(Cursors.Wait)
                                                               Trace.WriteLine($"{NameOf(Command_WritePlane)} : {DateHelper.GetFormattedTime()}")
                                                               'Beim ersten WriteStartPoint angelegte Group suchen
                                                               AutoMovePresenter.AddAutoMoveGroupIfNotPresentAlready()
                                                               ' Finds the end command of the auto-move group,
                                                               ' which the call above creates on demand, and places
                                                               ' the program cursor above it so that the commands
                                                               ' written next land inside the group, before its
                                                               ' end.
                                                               Dim Command As Command = AutoMovePresenter.WGroupAutoMove.EndGroupUid.FindCommandAndPositionCursorAboveIt()
                                                               Dim CMD As ClsCommandWrapper = New ClsCommandWrapper(Command, Nothing)
                                                               Dim ParentCommand = Command.Parent
                                                               'Vektorpunkt auf Line
                                                               ProjHPOnMoveLine.Command_WriteVectorPoint.Execute(Nothing)

                                                               ' The write order is: projected high point on the
                                                               ' move line, PF retract point, CF prehit point, then
                                                               ' the feature set of move lines. The feature-set
                                                               ' command adds its own wrappers to WCommands before
                                                               ' the three vector points are added below.
                                                               PFRetractPresenter.Command_WriteVectorPoint.Execute(Nothing)

                                                               CFPrehitPresenter.Command_WriteVectorPoint.Execute(Nothing)

                                                               Command_WriteSectionCutPlaneAsFeatureSet.Execute(Nothing)
                                                               ' Each presenter exposes the wrapper of what it last
                                                               ' wrote through WCommnd; recording these lets the
                                                               ' delete command remove them.
                                                               WCommands.Add(ProjHPOnMoveLine.WCommnd)
                                                               WCommands.Add(PFRetractPresenter.WCommnd)
                                                               WCommands.Add(CFPrehitPresenter.WCommnd)

                                                               'Geschlossenes Dreieck auf Plane von PFCenter nach PFRetract und CFCenter und CFPrehit und PFCenter
                                                               ' um die Ebene PlaneCenter einmessen zu können

                                                               Command = TriangleClosingLine.WriteGenericLine(Command, TriangleClosingLine.ID)
                                                               WCommands.Add(New ClsCommandWrapper(Command, Nothing))

                                                               ' Each write returns a command, which is wrapped and
                                                               ' recorded and is then passed as the anchor for the
                                                               ' next write. Reordering these calls changes what
                                                               ' each line is written relative to.
                                                               Command = Line_PFRetract_CFPrehit.WriteGenericLine(Command, Line_PFRetract_CFPrehit.ID)
                                                               WCommands.Add(New ClsCommandWrapper(Command, Nothing))

                                                               Command = MoveLine_PF_CF.WriteGenericLine(Command, MoveLine_PF_CF.ID)
                                                               WCommands.Add(New ClsCommandWrapper(Command, Nothing))

                                                               ' Writes an edge point at the centre of
                                                               ' MoveLine_PF_CF, with the plane midpoint's vector
                                                               ' as its direction.
                                                               Command = MoveLine_PF_CF.WriteEdgePointInCenterOfLine(Command, $"{MoveLine_PF_CF.ID}_EdgePoint", PlaneMidpointPresenter.VectorPoint.Vector)
                                                               WCommands.Add(New ClsCommandWrapper(Command, Nothing))

                                                               ' Three construction lines, each 10 long from the
                                                               ' plane midpoint: along the midpoint's own vector,
                                                               ' along the projected shank vector and along the
                                                               ' in-plane move-line vector. The last two take the
                                                               ' IDs of their vector points; the first uses
                                                               ' sLineNormalToPlaneInMidPointId, which CanExecute
                                                               ' checks.
                                                               Dim ConstPlaneMidpointAndUpLineAboveCenterLine = New Line(PlaneMidpointPresenter.VectorPoint.Point, PlaneMidpointPresenter.VectorPoint.Vector, 10, "")
                                                               ConstPlaneMidpointAndUpLineAboveCenterLine.ID = sLineNormalToPlaneInMidPointId

                                                               Dim ConstPlaneMidpointAndNormalToShankAndPlaneCenter = New Line(PlaneMidpointPresenter.VectorPoint.Point, ProjShankVectorPresenter.VectorPoint.Vector, 10, "")
                                                               ConstPlaneMidpointAndNormalToShankAndPlaneCenter.ID = ProjShankVectorPresenter.VectorPoint.ID

                                                               Dim ConstPlaneMidpointToMoveLineInPlaneCenterLine = New Line(PlaneMidpointPresenter.VectorPoint.Point, MoveLineInPlaneCenterPresenter.VectorPoint.Vector, 10, "")
                                                               ConstPlaneMidpointToMoveLineInPlaneCenterLine.ID = MoveLineInPlaneCenterPresenter.VectorPoint.ID

                                                               ' Each line is written through the presenter whose
                                                               ' vector it follows, and the WCommnd of those three
                                                               ' presenters is recorded after all three writes.
                                                               PlaneMidpointPresenter.Command_WriteGenericLine.Execute(ConstPlaneMidpointAndUpLineAboveCenterLine)
                                                               ProjShankVectorPresenter.Command_WriteGenericLine.Execute(ConstPlaneMidpointAndNormalToShankAndPlaneCenter)
                                                               MoveLineInPlaneCenterPresenter.Command_WriteGenericLine.Execute(ConstPlaneMidpointToMoveLineInPlaneCenterLine)
                                                               WCommands.Add(PlaneMidpointPresenter.WCommnd)
                                                               WCommands.Add(ProjShankVectorPresenter.WCommnd)
                                                               WCommands.Add(MoveLineInPlaneCenterPresenter.WCommnd)


                                                               Trace.WriteLine($"{NameOf(Command_WritePlane)} Done at : {DateHelper.GetFormattedTime()}")
                                                               SwitchTheCursor(Cursors.Arrow)


                                                           End Sub, Function()

                                                                        If (WCommandsPCD Is Nothing) Then
                                                                            Return False
                                                                        End If

                                                                        ' Enabled only while a program wrapper exists and no
                                                                        ' item carries sLineNormalToPlaneInMidPointId. That
                                                                        ' line is written near the end of a run, so a run
                                                                        ' that fails earlier leaves the command enabled.
                                                                        Return If(WCommandsPCD.ItemInPP(sLineNormalToPlaneInMidPointId) Is Nothing, True, False)
                                                                    End Function)
                End If

                Return _Command_WritePlane

            End Get
        End Property

        ''' <summary>
        ''' These are the feature IDs under which the section cut lines and their feature set appear
        ''' in the program. The feature set refers to the lines by these same names, so each line
        ''' write and its AddInputFeat call share one constant. The slot ID is read only by the
        ''' delete command's CanExecute.
        ''' </summary>
        Private ReadOnly sSectionCutPlaneSlotId As String = "SCP_SquareSlot"
        Private ReadOnly sSectionCutPlaneMoveLineUp As String = "SCP_MoveLineUp"
        Private ReadOnly sSectionCutPlaneMoveLineDown As String = "SCP_MoveLineDown"
        Private ReadOnly sSectionCutPlaneFinalMoveLine As String = "SCP_FinalMoveLine"
        Private ReadOnly sSectionCutPlanePFRetractCFPrehitLine As String = "SCP_PFRetractCFPrehitLine"
        Private ReadOnly sSectionCutPlaneConstSet As String = "SCP_ConstSet"

        Private _Command_WriteSectionCutPlaneAsFeatureSet As RelayCommand

        Public ReadOnly Property Command_WriteSectionCutPlaneAsFeatureSet As RelayCommand
            Get
                If _Command_WriteSectionCutPlaneAsFeatureSet Is Nothing Then
                    _Command_WriteSectionCutPlaneAsFeatureSet = New RelayCommand(Sub()

                                                                                     SwitchTheCursor(Cursors.Wait)
                                                                                     Trace.WriteLine($"{NameOf(Command_WriteSectionCutPlaneAsFeatureSet)} : {DateHelper.GetFormattedTime()}")
                                                                                     'Beim ersten WriteStartPoint angelegte Group suchen
                                                                                     AutoMovePresenter.AddAutoMoveGroupIfNotPresentAlready()
                                                                                     ' Same positioning as in Command_WritePlane: new
                                                                                     ' commands go above the end of the auto-move group.
                                                                                     Dim Command As Command = AutoMovePresenter.WGroupAutoMove.EndGroupUid.FindCommandAndPositionCursorAboveIt()
                                                                                     Dim CMD As ClsCommandWrapper = New ClsCommandWrapper(Command, Nothing)
                                                                                     ' The up and down lines exist only when the
                                                                                     ' constructor found a separate up or down segment.
                                                                                     ' The same Nothing checks below keep the feature set
                                                                                     ' from naming a line that was never written.
                                                                                     If AutoMovePresenter.FinalMoveUpLinePresenter IsNot Nothing Then
                                                                                         Command = AutoMovePresenter.FinalMoveUpLinePresenter.Line.WriteGenericLine(Command, sSectionCutPlaneMoveLineUp)
                                                                                         WCommands.Add(New ClsCommandWrapper(Command, Nothing))
                                                                                     End If

                                                                                     ' FinalAutoMoveLinePresenter is set by every
                                                                                     ' constructor run that gets this far, so the final
                                                                                     ' move line is written in every run.
                                                                                     Command = AutoMovePresenter.FinalAutoMoveLinePresenter.Line.WriteGenericLine(Command, sSectionCutPlaneFinalMoveLine)
                                                                                     WCommands.Add(New ClsCommandWrapper(Command, Nothing))

                                                                                     If AutoMovePresenter.FinalMoveDownLinePresenter IsNot Nothing Then
                                                                                         Command = AutoMovePresenter.FinalMoveDownLinePresenter.Line.WriteGenericLine(Command, sSectionCutPlaneMoveLineDown)
                                                                                         WCommands.Add(New ClsCommandWrapper(Command, Nothing))
                                                                                     End If

                                                                                     Command = AutoMovePresenter.LineBetweenRetractAndPrehitMovesPresenter.Line.WriteGenericLine(Command, sSectionCutPlanePFRetractCFPrehitLine)
                                                                                     WCommands.Add(New ClsCommandWrapper(Command, Nothing))

                                                                                     'Featureset as Quad Polygon for SquareSlot Size change
                                                                                     CMD = WCommandsPCD.AddItem(CType(596, PCDLRN.OBTYPE), True)
                                                                                     ' The feature set is added through the program
                                                                                     ' wrapper, marked, and given the fixed ID that
                                                                                     ' CanExecute looks for. Its inputs are then attached
                                                                                     ' by the feature IDs written above, in the same
                                                                                     ' travel order as the lines.
                                                                                     CMD.Marked = True
                                                                                     CMD.ID = sSectionCutPlaneConstSet

                                                                                     If AutoMovePresenter.FinalMoveUpLinePresenter IsNot Nothing Then
                                                                                         CMD.WFeature.AddInputFeat(sSectionCutPlaneMoveLineUp)

                                                                                     End If

                                                                                     CMD.WFeature.AddInputFeat(sSectionCutPlaneFinalMoveLine)

                                                                                     If AutoMovePresenter.FinalMoveDownLinePresenter IsNot Nothing Then

                                                                                         CMD.WFeature.AddInputFeat(sSectionCutPlaneMoveLineDown)

                                                                                     End If

                                                                                     CMD.WFeature.AddInputFeat(sSectionCutPlanePFRetractCFPrehitLine)

                                                                                     ' Redraws the feature set once all of its inputs are
                                                                                     ' attached, then records it last so that deletion
                                                                                     ' removes it along with the lines.
                                                                                     CMD.ReDraw()
                                                                                     WCommands.Add(CMD)

                                                                                     Trace.WriteLine($"{NameOf(Command_WriteSectionCutPlaneAsFeatureSet)} Done at : {DateHelper.GetFormattedTime()}")
                                                                                     SwitchTheCursor(Cursors.Arrow)


                                                                                 End Sub, Function()

                                                                                              If (WCommandsPCD Is Nothing) Then
                                                                                                  Return False
                                                                                              End If

                                                                                              ' Enabled only while no item named SCP_ConstSet is
                                                                                              ' in the program. A missing program wrapper disables
                                                                                              ' it.
                                                                                              Return If(WCommandsPCD.ItemInPP(sSectionCutPlaneConstSet) Is Nothing, True, False)


                                                                                          End Function)
                End If

                Return _Command_WriteSectionCutPlaneAsFeatureSet

            End Get
        End Property

        Private _Command_DeleteSectionCutPlane As RelayCommand

        Public ReadOnly Property Command_DeleteSectionCutPlane As RelayCommand
            Get
                If _Command_DeleteSectionCutPlane Is Nothing Then
                    _Command_DeleteSectionCutPlane = New RelayCommand(Sub(Line As Line)

                                                                          SwitchTheCursor(Cursors.Wait)
                                                                          Trace.WriteLine($"{NameOf(Command_DeleteSectionCutPlane)} : {DateHelper.GetFormattedTime()}")
                                                                          ' Removes each recorded command from the program in
                                                                          ' write order. The list is emptied only after the
                                                                          ' loop, because clearing it inside For Each would
                                                                          ' invalidate the enumerator.
                                                                          For Each WCommand In WCommands
                                                                              Call WCommand.Remove()
                                                                          Next

                                                                          WCommands.Clear()

                                                                          Trace.WriteLine($"{NameOf(Command_DeleteSectionCutPlane)} Done at : {DateHelper.GetFormattedTime()}")
                                                                          SwitchTheCursor(Cursors.Arrow)

                                                                      End Sub, Function()

                                                                                   If (WCommandsPCD Is Nothing) Then
                                                                                       Return False
                                                                                   End If

                                                                                   ' With no SCP_SquareSlot item in the program, the
                                                                                   ' command is enabled only if WCommands holds at
                                                                                   ' least one wrapper, for example after a write. With
                                                                                   ' that item present, it is enabled even when
                                                                                   ' WCommands is empty. A null program wrapper
                                                                                   ' disables it.
                                                                                   Return If(WCommandsPCD.ItemInPP(sSectionCutPlaneSlotId) Is Nothing, If(WCommands.Count > 0, True, False), True)

                                                                               End Function)
                End If

                Return _Command_DeleteSectionCutPlane
            End Get

        End Property

        Private _Command_WriteVectorPoint As RelayCommand

        Public ReadOnly Property Command_WriteVectorPoint As RelayCommand
            Get
                ' Captured by the CanExecute lambda when the command is first built; it stays
                ' False, so CanExecute returns True.
                Dim canWriteVectorPoint As Boolean = False
                If _Command_WriteVectorPoint Is Nothing Then
                    _Command_WriteVectorPoint = New RelayCommand(Sub(VectorPoint As VectorPoint)

                                                                     Trace.WriteLine($"{NameOf(Command_WritePlane)} : {DateHelper.GetFormattedTime()}")
                                                                     ' Places the program cursor above the current
                                                                     ' feature of the shared presenter, so the vector
                                                                     ' point is written before that feature.
                                                                     Dim Command = AutoMovePresenter.CurrentFeature.Uid.FindCommandAndPositionCursorAboveIt()
                                                                     ' The point is written under its own ID. The
                                                                     ' returned command is not recorded in WCommands, so
                                                                     ' the delete command does not remove it.
                                                                     Command = VectorPoint.SchreibeVektorpunkt(Command, VectorPoint.ID)

                                                                     Trace.WriteLine($"{NameOf(Command_WritePlane)} Done at : {DateHelper.GetFormattedTime()}")

                                                                 End Sub, Function()

                                                                              Return If(canWriteVectorPoint, False, True)

                                                                          End Function)
                End If

                Return _Command_WriteVectorPoint
            End Get
        End Property

    End Class

End Namespace
