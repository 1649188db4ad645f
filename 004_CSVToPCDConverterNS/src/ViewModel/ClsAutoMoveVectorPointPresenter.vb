' Wraps one vector point (a position plus a direction) with a label so a WPF list can show it and
' act on it. The parent ClsAutoMovePresenter passed to the constructor supplies the auto-move
' group, the command list and the CAD view that every write and intersect step uses. The write
' commands insert PCDLRN commands just above the end command of that group. The UID of a written
' vector point is kept, and it decides whether the write or the delete command is enabled.
' IntersectCAD casts a line from the point against the CAD model, sorts the outcome into
' ENUM_RESULT_CICO and stores any hit as a nested presenter. Cursor changes are broadcast through
' the default WeakReferenceMessenger.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen.DateHelper
Imports Common.CADAccessLibrary
Imports Common.Math.WAI
Imports Math = Common.Math
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.Messaging

Namespace ViewModel
Public Class ClsAutoMoveVectorPointPresenter
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Joined with each method's name into the caption "Class - Method" of the warning boxes shown
    ''' on exceptions.
    ''' </summary>
    Private Const ConstClassName As String = "ClsAutoMoveVectorPointPresenter"

    ''' <summary>
    ''' Set only by the full constructor. A presenter built with the parameterless constructor has
    ''' no point, so X through K, GetLine, IsPointOnLine and the write commands all depend on the
    ''' other constructor.
    ''' </summary>
    Private _VectorPoint As Math.WAI.VectorPoint
    Public ReadOnly Property VectorPoint() As Math.WAI.VectorPoint
        Get
            Return _VectorPoint
        End Get
    End Property

    ''' <summary>
    ''' Also returned as ID, and it is the base name given to a written vector point.
    ''' </summary>
    Private _LabelComment As String
    Public ReadOnly Property LabelComment As String
        Get
            Return _LabelComment
        End Get
    End Property

    ''' <summary>
    ''' Taken from the parent presenter at construction, so it reflects the parent's feature at that
    ''' moment only.
    ''' </summary>
    Private ReadOnly CurrentFeature As ClsFeatureCommandWrapper
    Private ReadOnly AutoMovePresenter As ClsAutoMovePresenter

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the arguments in order. An exception is shown in a message box instead of
    ''' propagating, so a failure at the CurrentFeature read (for example, a Nothing parent) leaves
    ''' the length and result fields at their defaults.
    ''' </summary>
    Public Sub New(_VectorPoint As Math.WAI.VectorPoint, _LabelComment As String, _AutoMovePresenter As ClsAutoMovePresenter,
                   _LineLenght As Double,
                   _ResultOfCICO As ENUM_RESULT_CICO)
        Const ConstMethodName As String = "Sub New()"

        Dim Methode As String = $"{ConstClassName} - {ConstMethodName}"

        Try
            Me._VectorPoint = _VectorPoint
            Me._LabelComment = _LabelComment
            AutoMovePresenter = _AutoMovePresenter
            CurrentFeature = AutoMovePresenter.CurrentFeature

            ' For presenters created by IntersectCAD this is the cast length, or 0 when the cast
            ' had no length.
            LineLengthForCADIntersection = _LineLenght
            ResultOfCICO = _ResultOfCICO

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub


    ''' <summary>
    ''' Records how IntersectCAD classified the hit that produced this presenter.
    ''' </summary>
    Private _ResultOfCICO As ENUM_RESULT_CICO
    Public Property ResultOfCICO As ENUM_RESULT_CICO
        Get
            Return _ResultOfCICO
        End Get
        Set(value As ENUM_RESULT_CICO)
            _ResultOfCICO = value
        End Set
    End Property

    Private _IsHoechsterPunkt As Boolean
    Public Property IsHoechsterPunkt As Boolean
        Get
            Return _IsHoechsterPunkt
        End Get
        Set(value As Boolean)
            _IsHoechsterPunkt = value
        End Set
    End Property

    ''' <summary>
    ''' Wrapper of the last command written by the generic-line or vector-point command. It raises
    ''' no change notification.
    ''' </summary>
    Private _WCommnd As ClsCommandWrapper
    Public Property WCommnd As ClsCommandWrapper
        Get
            Return _WCommnd
        End Get
        Set(value As ClsCommandWrapper)
            _WCommnd = value
        End Set
    End Property

    Private _LineLengthForCADIntersection As Double
    Public Property LineLengthForCADIntersection As Double
        Get
            Return _LineLengthForCADIntersection
        End Get
        Set(value As Double)
            _LineLengthForCADIntersection = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the hit from the last IntersectCAD call that produced one. Calls that end in any other
    ''' result leave the previous value in place.
    ''' </summary>
    Private _ResultCADIntersectPointPresenter_CICO As ClsAutoMoveVectorPointPresenter

    Public Property ResultCADIntersectPointPresenter_CICO As ClsAutoMoveVectorPointPresenter
        Get
            Return _ResultCADIntersectPointPresenter_CICO
        End Get
        Set(value As ClsAutoMoveVectorPointPresenter)
            _ResultCADIntersectPointPresenter_CICO = value
            ' Notifies bindings so a view can show the nested hit presenter.
            Me.OnPropertyChanged("ResultCADIntersectPointPresenter_CICO")
        End Set
    End Property

    Public ReadOnly Property ID As String
        Get
            Return LabelComment
        End Get
    End Property

    ''' <summary>
    ''' The coordinate and vector getters return String, so the numeric parts are converted
    ''' implicitly with the current culture.
    ''' </summary>
    Public ReadOnly Property X As String
        Get
            Return VectorPoint.Point.X
        End Get
    End Property

    Public ReadOnly Property Y As String
        Get
            Return VectorPoint.Point.Y
        End Get
    End Property

    Public ReadOnly Property Z As String
        Get
            Return VectorPoint.Point.Z
        End Get
    End Property

    Public ReadOnly Property I As String
        Get
            Return VectorPoint.Vector.I
        End Get
    End Property

    Public ReadOnly Property J As String
        Get
            Return VectorPoint.Vector.J
        End Get
    End Property

    Public ReadOnly Property K As String
        Get
            Return VectorPoint.Vector.K
        End Get
    End Property

    ''' <summary>
    ''' Central state for the write and delete commands: Nothing means nothing is written, and a
    ''' value means a command was written and may still exist.
    ''' </summary>
    Private _UidWrittenCommand As ClsUID

    Public Property UidWrittenCommand As ClsUID
        Get
            Return _UidWrittenCommand
        End Get
        Set(value As ClsUID)
            _UidWrittenCommand = value
            ' The notification lets bound views update, and the enable checks below read this
            ' value.
            OnPropertyChanged("UidWrittenCommand")
        End Set
    End Property

    ''' <summary>
    ''' Builds an unbounded line from the point and its direction and carries over the point's ID.
    ''' Unlike IntersectCAD, it sets no length.
    ''' </summary>
    Public Function GetLine() As Math.WAI.Line
        Dim _Line As New Math.WAI.Line(VectorPoint.Point, VectorPoint.Vector) With {
            .ID = VectorPoint.ID
        }
        Return _Line
    End Function

    Public Overrides Function ToString() As String
        Try
            ' Fails if VectorPoint is Nothing, and then falls back to the type name.
            Return $"{VectorPoint.ID} - {VectorPoint.Point} {VectorPoint.Vector}"
        Catch ex As Exception
            Return MyBase.ToString
        End Try
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises the event with the name passed by the caller, so callers must pass the exact property
    ''' name for bindings to update.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Does not touch the UI itself. The SwitchCursor message goes to whatever recipient is
    ''' registered on the default messenger, which must then apply the cursor.
    ''' </summary>
    Public Sub SwitchTheCursor(_Cursor As Cursor)
        Const ConstMethodName As String = "SwitchTheCursor"
        Dim Methode As String = $"{ConstClassName} - {ConstMethodName}"
        Try
            Dim switchCursor As New Messages.SwitchCursor(_Cursor)
            WeakReferenceMessenger.Default.Send(Of Messages.SwitchCursor)(switchCursor)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Projects the point onto the line and measures the distance from the line's start to that
    ''' foot. The point passes only if the foot lies forward along the line's vector, within Length.
    ''' Example: a line from (0,0,0) along (1,0,0) with length 10 accepts (4,3,0), whose foot is 4
    ''' away. It rejects (-2,1,0) because the direction is opposite, and it rejects (12,0,0) because
    ''' 12 &gt; 10.
    ''' </summary>
    Public Function IsPointOnLine(_Line As Math.WAI.Line) As Boolean
        Dim _Result As Boolean = False
        Const ConstMethodName As String = "IsPointOnLine"
        Dim Methode As String = $"{ConstClassName} - {ConstMethodName}"

        Try
            Dim _Punkt As Math.WAI.Point = VectorPoint.Point.ProjectToLine(_Line)
            Dim _Abstand = -_Line.Point + _Punkt
            Dim Abstand As Double = _Abstand.Lenght
            _Abstand.ToNormalizedVector()
            Dim Testvector = _Abstand.ToNormalizedVector()
            ' A foot behind the start gives a vector opposite to the line direction, so the point
            ' is rejected whatever its distance.
            If Testvector.IstGegenläufig(_Line.Vector) Then
                _Result = False
                Exit Try
            End If
            _Result = Abstand <= _Line.Length
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
Return_Label:
        Return _Result
    End Function


    ''' <summary>
    ''' Returns False when _cmd is Nothing or when any step throws. The move point is added through
    ''' the collection that owns _cmd and placed at this presenter's point.
    ''' </summary>
    Function AddMovePointToPCD(_cmd As PCDLRN.Command) As Boolean
        Dim _Result As Boolean = False
        Const ConstMethodName As String = "AddMovePointToPCD"
        Dim Methode As String = $"{ConstClassName} - {ConstMethodName}"

        Try
            Dim msg As String = $"AddMovePointToPCD : {GetFormattedTime()}"
            Trace.WriteLine($"{msg}")
            If _cmd Is Nothing Then
                _Result = False
                Exit Try
            End If

            Dim _Cmds As PCDLRN.Commands
            _Cmds = _cmd.Parent
            Dim move As PCDLRN.Command = _Cmds.Add(PCDLRN.OBTYPE.MOVE_POINT, True)
            move.MoveCommand.XYZ = VectorPoint.Point.ToPCDPointData()

            ' Moves the insertion point past the new move, so commands added afterwards follow it.
            _Cmds.InsertionPointAfter(move)
            msg = $"AddMovePointToPCD Done at : {GetFormattedTime()}"
            Trace.WriteLine($"{msg}")
            _Result = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
Return_Label:
        Return _Result
    End Function

    ''' <summary>
    ''' Outcomes of IntersectCAD. OUT_OF_BOUNCE means the hit lies on the cast line but outside the
    ''' segment, and IS_VALID means it lies inside. WITHOUT_CHECK means a hit was found with no
    ''' length to check against. NOT_OF_INTEREST means the hit equals the start point. GEOMETRY_MISS
    ''' means CAD returned a nearest point away from the origin.
    ''' </summary>
    Public Enum ENUM_RESULT_CICO
        RESULT_ISUNKNOWN
        HIT_FOUND_OUT_OF_BOUNCE
        HIT_FOUND_IS_VALID
        HIT_FOUND_BUT_WITHOUT_CHECK
        HIT_FOUND_BUT_NOT_OF_INTEREST
        HIT_FOUND_BUT_GEOMETRY_MISS
    End Enum


    ''' <summary>
    ''' The VectorPoint parameter shadows the property, so the cast starts from the argument. The
    ''' nested result presenter still shares this presenter's parent.
    ''' </summary>
    Public Function IntersectCAD(VectorPoint As Math.WAI.VectorPoint, _Lenght As Double?) As ENUM_RESULT_CICO
        Dim _Result As ENUM_RESULT_CICO = ENUM_RESULT_CICO.RESULT_ISUNKNOWN
        Const ConstMethodName As String = "IntersectCAD"
        Dim Methode As String = $"{ConstClassName} - {ConstMethodName}"

        Try
            Dim _Line As Math.WAI.Line = VectorPoint.ToLine
            _Line.ID = VectorPoint.ID
            If _Lenght IsNot Nothing AndAlso Not _Lenght = Double.NaN Then
                ' A given length bounds the cast line. Without one, the line keeps the length set
                ' by ToLine.
                _Line.Length = _Lenght
            End If

            Dim msg As String = $"{ConstMethodName} - {_Line.ToString} : {GetFormattedTime()}"
            Trace.WriteLine($"{msg}")

            Dim _Settings As New Common.CADAccessLibrary.ViewModel.CadAccessSettingsViewModel

            ' Every call uses the feature name P1, built from the point and the vector of the
            ' argument.
            Dim _PCDFeature As New Common.CADAccessLibrary.ClsPCDFeature($"P{1}", VectorPoint.Point, VectorPoint.Vector)
            _Settings.CadAccessSettings = New Common.CADAccessLibrary.ClsCADAccessSettings With {
                .PCDFeature = _PCDFeature
            }

            ' Casts lines only, intersects in both directions and suppresses the library's own
            ' message boxes, so the result must be read from ProjectedPointView.
            Dim _CadAccessViewModel As New Common.CADAccessLibrary.ViewModel.CadAccessViewModel(_Settings, AutoMovePresenter.CADAccessView.PP) With {
                .SelectedGeometryFilter = PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.cadGeomFltLine,
                .SelectedCadVectorOption = PCDLRN.ENUM_CAD_VECTOR_OPTION.annMiddle,
                .SelectedCadSurfaceBoundaryOption = PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.annEnclosedByEntities,
                .SelectedCadLineIntersectFlag = PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS.cadIntersectBoth,
                .IsShowMessage = False
            }
            _CadAccessViewModel.PCDFeatureView = New Common.CADAccessLibrary.ViewModel.PCDFeatureView(_Settings, _CadAccessViewModel.PP, _PCDFeature)
            ' The result is read right after Execute returns.
            _CadAccessViewModel.Command_CADIntersectLine.Execute(Nothing)
            If _CadAccessViewModel.ProjectedPointView.CADResult = PCDLRN.ENUM_CAD_RESULT.cadHit Then
                'berechneter schnittpunkt
                Dim _PointAfterCADIntersection As Math.WAI.VectorPoint = _CadAccessViewModel.ProjectedPointView.VektorPunkt
                Dim _Comment As String = $"{VectorPoint.ID}_CICO"
                ' With no length there is nothing to check the hit against. It is stored as is,
                ' and the nested presenter gets length 0 from GetValueOrDefault.
                If _Lenght Is Nothing Then
                    ResultCADIntersectPointPresenter_CICO = New ClsAutoMoveVectorPointPresenter(_PointAfterCADIntersection,
                                                                                                _Comment, AutoMovePresenter,
                                                                                                _Lenght.GetValueOrDefault(),
                                                                                                ENUM_RESULT_CICO.HIT_FOUND_BUT_WITHOUT_CHECK)
                    Trace.WriteLine($"Result = {ENUM_RESULT_CICO.HIT_FOUND_BUT_WITHOUT_CHECK.ToString}")

                    _Result = ENUM_RESULT_CICO.HIT_FOUND_BUT_WITHOUT_CHECK
                    Exit Try
                End If

                If _Lenght IsNot Nothing Then
                    ' Rebuilds the line from the argument with the requested length so the hit can
                    ' be checked against that segment.
                    Dim RealLine As New Math.WAI.Line(VectorPoint.Point, VectorPoint.Vector, _Lenght, "")
                    ' A hit that is not on the line falls through the next check, since that check
                    ' needs cadNearestPointReturned, and ends as RESULT_ISUNKNOWN.
                    If _PointAfterCADIntersection.Point.IsPointOnLine(RealLine) Then
                        ' A hit equal to the start means the cast found the point's own position.
                        If _PointAfterCADIntersection.Point.Equals(RealLine.Point) Then
                            'schnittpunkt ist gefunden wurden aber nicht von interresse
                            msg = $"Result = {ENUM_RESULT_CICO.HIT_FOUND_BUT_NOT_OF_INTEREST.ToString}"
                            Trace.WriteLine($"{msg}")
                            _Result = ENUM_RESULT_CICO.HIT_FOUND_BUT_NOT_OF_INTEREST
                            Exit Try
                        End If

                        ' Only this branch replaces ResultCADIntersectPointPresenter_CICO in the
                        ' bounded case. Its length is the requested segment length.
                        If _PointAfterCADIntersection.Point.IsPointBetweenStartPointAndEndPoint(RealLine) Then
                            'echte CAD intersection Punkt gefunden
                            ResultCADIntersectPointPresenter_CICO = New ClsAutoMoveVectorPointPresenter(_PointAfterCADIntersection, _Comment, AutoMovePresenter,
                                                                                                        RealLine.Length,
                                                                                                        ENUM_RESULT_CICO.HIT_FOUND_IS_VALID)
                            msg = $"Result = {ENUM_RESULT_CICO.HIT_FOUND_IS_VALID.ToString}"
                            Trace.WriteLine($"{msg}")
                            _Result = ENUM_RESULT_CICO.HIT_FOUND_IS_VALID
                            Exit Try
                        Else
                            'schnittpunkt ist in der Cad intersection gefunden wurden aber nicht im sichtbaren bereich
                            msg = $"Result = {ENUM_RESULT_CICO.HIT_FOUND_OUT_OF_BOUNCE.ToString}"
                            Trace.WriteLine($"{msg}")
                            _Result = ENUM_RESULT_CICO.HIT_FOUND_OUT_OF_BOUNCE
                            Exit Try
                        End If
                    End If
                End If
            End If

            ' Reached only when there was no hit, or a hit that matched none of the branches
            ' above.
            If _CadAccessViewModel.ProjectedPointView.CADResult = PCDLRN.ENUM_CAD_RESULT.cadNearestPointReturned Then
                ' dFlange is the distance of the returned nearest point from the origin. A nearest
                ' point of exactly (0,0,0) is not counted as a geometry miss.
                Dim dFlange As Double = _CadAccessViewModel.ProjectedPointView.VektorPunkt.Point.ToVector.Lenght
                If dFlange > 0D Then
                    'kein zielpunkt gefunden sondern Geometry Miss
                    msg = $"Result = {ENUM_RESULT_CICO.HIT_FOUND_BUT_GEOMETRY_MISS.ToString}"
                    Trace.WriteLine($"{msg}")
                    _Result = ENUM_RESULT_CICO.HIT_FOUND_BUT_GEOMETRY_MISS
                    Exit Try
                End If
            End If

            ' Any path that gets here ends as RESULT_ISUNKNOWN, and so does an exception, because
            ' the result starts at that value.
            msg = $"{ConstMethodName} Done at : {GetFormattedTime()}"
            Trace.WriteLine($"{msg}")
            _Result = ENUM_RESULT_CICO.RESULT_ISUNKNOWN

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
Return_Label:
        Return _Result
    End Function

    Private _Command_WriteGenericLine As Common.BasisKlassen.RelayCommand.RelayCommand

    ''' <summary>
    ''' Created on the first get and reused afterwards, so bindings share one instance. The enable
    ''' check always returns True.
    ''' </summary>
    Public ReadOnly Property Command_WriteGenericLine As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            Dim _Command_WriteGenericLine_IsActive As Boolean = False
            If _Command_WriteGenericLine Is Nothing Then

                _Command_WriteGenericLine = New Common.BasisKlassen.RelayCommand.RelayCommand(
                    AddressOf Write_WriteGenericLine,
                    Function()
                        If _Command_WriteGenericLine_IsActive Then
                            Return False
                        End If
                        Return True
                    End Function
                    )
            End If
            Return _Command_WriteGenericLine
        End Get
    End Property

    ''' <summary>
    ''' The command parameter must be a Line. The generic line is written just above the end command
    ''' of the auto-move group, and the group is created first if it is missing.
    ''' </summary>
    Private Sub Write_WriteGenericLine(Line As Line)
        SwitchTheCursor(Cursors.Wait)
        Dim msg As String = $"Command_WriteGenericLine : {GetFormattedTime()}"
        Trace.WriteLine($"{msg}")

        AutoMovePresenter.AddAutoMoveGroupIfNotPresentAlready()
        Dim startCmd As PCDLRN.Command = AutoMovePresenter.WGroupAutoMove.EndGroupUid.FindCommandAndPositionCursorAboveIt

        ' Later steps use the command returned here, not the one found above.
        startCmd = Line.WriteGenericLine(startCmd, Line.ID)
        WCommnd = New ClsCommandWrapper(startCmd, Nothing)
        msg = $"Command_WriteGenericLine Done at : {GetFormattedTime()}"
        Trace.WriteLine($"{msg}")
        SwitchTheCursor(Cursors.Arrow)
    End Sub

    Private _Command_WriteVectorPoint As Common.BasisKlassen.RelayCommand.RelayCommand

    ''' <summary>
    ''' Created once. Writes this presenter's point as a vector point, and its enable check keeps
    ''' write and delete exclusive.
    ''' </summary>
    Public ReadOnly Property Command_WriteVectorPoint As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If _Command_WriteVectorPoint Is Nothing Then

                _Command_WriteVectorPoint = New Common.BasisKlassen.RelayCommand.RelayCommand(
                    Sub(obj)
                        SwitchTheCursor(Cursors.Wait)
                        Dim msg As String = $"Command_WriteVectorPoint : {GetFormattedTime()}"
                        Trace.WriteLine($"{msg}")

                        Dim _Id As String = ID
                        Dim _Point = VectorPoint

                        ' When the parameter is a line presenter, its list index is appended to
                        ' the name. For example, P5 with index 2 becomes P5_2.
                        If TypeOf obj Is ClsAutoMoveLinePresenter Then
                            Dim _LinePresenter As ClsAutoMoveLinePresenter = DirectCast(obj, ClsAutoMoveLinePresenter)
                            If _LinePresenter IsNot Nothing Then
                                _Id += $"_{_LinePresenter.IndexInList}"
                            End If
                        End If

                        If TypeOf obj Is Math.WAI.VectorPoint Then
                            Dim _VectorPoint As Math.WAI.VectorPoint
                            _VectorPoint = DirectCast(obj, Math.WAI.VectorPoint)

                        End If

                        Dim LastCommand As PCDLRN.Command
                        Dim _Command As PCDLRN.Command

                        AutoMovePresenter.AddAutoMoveGroupIfNotPresentAlready()

                        LastCommand = AutoMovePresenter.WGroupAutoMove.EndGroupUid.FindCommandAndPositionCursorAboveIt

                        ' Makes the name unique in the command list. The result may differ from
                        ' the name built above.
                        _Id = AutoMovePresenter.WCommandsPCD.GetNextAvailableID(_Id)

                        ' Writes this presenter's own VectorPoint whatever the parameter is, just
                        ' above the auto-move group's end command.
                        _Command = VectorPoint.SchreibeVektorpunkt(LastCommand, _Id)
                        WCommnd = New ClsCommandWrapper(_Command, Nothing)
                        ' Storing the UID disables this command and enables delete on the next
                        ' enable check.
                        UidWrittenCommand = New ClsUID(_Command)

                        msg = $"Command_WriteVectorPoint Done at : {GetFormattedTime()}"
                        Trace.WriteLine($"{msg}")
                        SwitchTheCursor(Cursors.Arrow)
                    End Sub,
                    Function()
                        ' Writing is enabled while nothing is written, or once the written command
                        ' can no longer be found from its UID. In that case the UID is cleared so the
                        ' delete command disables again. Write and delete are therefore never
                        ' enabled together.
                        If UidWrittenCommand Is Nothing Then Return True
                        ' A UID that still resolves means the written command exists, so writing
                        ' again is blocked.
                        If UidWrittenCommand.FindCommandFromUid() IsNot Nothing Then
                            Return False
                        Else
                            ' Clearing the UID raises PropertyChanged from inside the enable
                            ' check.
                            UidWrittenCommand = Nothing
                            Return True
                        End If
                    End Function
                    )
            End If
            Return _Command_WriteVectorPoint
        End Get
    End Property

    Private _Command_WriteMoveCommand As Common.BasisKlassen.RelayCommand.RelayCommand

    ''' <summary>
    ''' The parameter must be a PCDLRN.Command. The command is always enabled, and a Nothing
    ''' parameter only resets the cursor.
    ''' </summary>
    Public ReadOnly Property Command_WriteMoveCommand As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If _Command_WriteMoveCommand Is Nothing Then

                _Command_WriteMoveCommand = New Common.BasisKlassen.RelayCommand.RelayCommand(
                AddressOf Write_Command_WriteMoveCommand,
                Function() True
                )
            End If
            Return _Command_WriteMoveCommand
        End Get
    End Property

    Private Sub Write_Command_WriteMoveCommand(_cmd As PCDLRN.Command)
        SwitchTheCursor(Cursors.Wait)
        Dim msg As String = $"Command_WriteMoveCommand : {GetFormattedTime()}"
        Trace.WriteLine($"{msg}")
        If _cmd Is Nothing Then
            SwitchTheCursor(Cursors.Arrow)
            Exit Sub
        End If

        ' The Boolean result is ignored. AddMovePointToPCD already reports exceptions itself.
        AddMovePointToPCD(_cmd)

        msg = $"Command_WriteMoveCommand Done at : {GetFormattedTime()}"
        Trace.WriteLine($"{msg}")
        SwitchTheCursor(Cursors.Arrow)
    End Sub


    Private _Command_DeleteVectorPoint As Common.BasisKlassen.RelayCommand.RelayCommand

    ''' <summary>
    ''' Created once on the first get. Removes the vector point written by Command_WriteVectorPoint.
    ''' </summary>
    Public ReadOnly Property Command_DeleteVectorPoint As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If _Command_DeleteVectorPoint Is Nothing Then

                _Command_DeleteVectorPoint = New Common.BasisKlassen.RelayCommand.RelayCommand(
                AddressOf Write_Command_DeleteVectorPoint,
                Function()
                    ' Mirror of the write check. Delete is enabled only while the written command
                    ' is still found from its UID.
                    If UidWrittenCommand Is Nothing Then Return False
                    ' Both enable checks clear a UID that no longer resolves, so whichever runs
                    ' first re-enables writing.
                    If UidWrittenCommand.FindCommandFromUid() IsNot Nothing Then
                        Return True
                    Else
                        UidWrittenCommand = Nothing
                        Return False
                    End If
                End Function
                )
            End If
            Return _Command_DeleteVectorPoint
        End Get
    End Property

    ''' <summary>
    ''' Removes the command recorded in UidWrittenCommand, which the CanExecute check requires to be
    ''' set. When its UID no longer resolves, nothing is removed and the cursor is still restored.
    ''' </summary>
    Private Sub Write_Command_DeleteVectorPoint(VectorPoint As Math.WAI.VectorPoint)
        SwitchTheCursor(Cursors.Wait)
        Dim msg As String = $"Command_DeleteVectorPoint : {GetFormattedTime()}"
        Trace.WriteLine($"{msg}")

        ' The parameter is not used. The target comes only from the stored UID.
        Dim _cmd = UidWrittenCommand.FindCommandFromUid()
        ' The UID stays set after removal. The next enable check finds it unresolved, clears it
        ' and so re-enables writing.
        If _cmd IsNot Nothing Then _cmd.Remove()

        msg = $"Command_DeleteVectorPoint Done at : {GetFormattedTime()}"
        Trace.WriteLine($"{msg}")
        SwitchTheCursor(Cursors.Arrow)
    End Sub

    Private _Command_IntersectCAD As Common.BasisKlassen.RelayCommand.RelayCommand

    ''' <summary>
    ''' The parameter must be a Line. Its Length bounds the cast from this presenter's point, and
    ''' the command is always enabled.
    ''' </summary>
    Public ReadOnly Property Command_IntersectCAD As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If _Command_IntersectCAD Is Nothing Then

                _Command_IntersectCAD = New Common.BasisKlassen.RelayCommand.RelayCommand(
                AddressOf Write_ControlleObject_EditObject_LenghtChanged,
                Function() True
                )
            End If
            Return _Command_IntersectCAD
        End Get
    End Property

    Private Sub Write_ControlleObject_EditObject_LenghtChanged(_Line As Line)
        SwitchTheCursor(Cursors.Wait)
        Dim msg As String = $"Command_IntersectCAD : {GetFormattedTime()}"
        Trace.WriteLine($"{msg}")
        ' The returned classification is discarded here. A valid or unchecked hit is still
        ' published through ResultCADIntersectPointPresenter_CICO.
        Dim Result = IntersectCAD(VectorPoint, _Line.Length)

        msg = $"Command_IntersectCAD Done at : {GetFormattedTime()}"
        Trace.WriteLine($"{msg}")
        ' Restores the normal cursor even when IntersectCAD caught and showed an exception.
        SwitchTheCursor(Cursors.Arrow)

    End Sub

End Class
End Namespace
