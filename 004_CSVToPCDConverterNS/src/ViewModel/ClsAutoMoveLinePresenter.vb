' Wraps one line from the imported features as a bindable view model that checks both ends of the
' line against the CAD model and writes the line and its related points into the measurement
' program. The constructor turns the line's start and end into vector points that face into the
' line. On request it runs FindCICOPoints, which intersects both ends with the CAD and, when an
' end's hit is out of bounds or misses geometry, steps inward along the line to look for a valid
' hit. Command_WriteMoveLine writes the line inside the auto-move group, followed by the end
' points and any valid step points, and collects every written command in WCommands.
' Command_DeleteMoveLine removes those commands, and the search commands are enabled only while
' WCommands is empty. The current feature, the program command list and the auto-move group all
' come from the owning ClsAutoMovePresenter.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen.DateHelper
Imports Common.Math.WAI
Imports Common.PCDmis.ProbeData
Imports Common.Presentation.ViewModel
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel
Public Class ClsAutoMoveLinePresenter
    Inherits ViewModelBaseCommon
    Private Const ConstClassName As String = "ClsAutoMoveLinePresenter"

    Public ReadOnly Property Line As Line
    Public ReadOnly Property LabelComment As String
    ''' <summary>
    ''' Anchor for Command_WriteVectorPoint: single vector points are written directly above this
    ''' feature's command.
    ''' </summary>
    Private ReadOnly CurrentFeature As ClsFeatureCommandWrapper
    Private ReadOnly PreviousFeature As ClsFeatureCommandWrapper
    Private ReadOnly AutoMovePresenter As ClsAutoMovePresenter
    ''' <summary>
    ''' Every command this presenter writes is added here, and Command_DeleteMoveLine removes
    ''' exactly these. Its count also gates the two search commands, which are enabled only while it
    ''' is empty.
    ''' </summary>
    Public WCommands As List(Of ClsCommandWrapper)
    ''' <summary>
    ''' Shared program command list from the owning presenter, used to look up the line by its ID.
    ''' This decides whether writing or deleting is allowed.
    ''' </summary>
    Private WCommandsPCD As ClsCommandsWrapperPCD

    ''' <summary>
    ''' Leaves Line, the end presenters and the shared references unset, so FindCICOPoints and the
    ''' commands need the parameterised constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(_Line As Line, _LabelComment As String, _AutoMovePresenter As ClsAutoMovePresenter, _IsCheckForCICOPointsRequested As Boolean)
        MyBase.New()
        Const MethodName As String = "Sub New()"
        Dim MethodPath As String = $"{ConstClassName} - {MethodName}"
        Try
            Me._Line = _Line
            Me._LabelComment = _LabelComment
            Me.AutoMovePresenter = _AutoMovePresenter

            ' These references are taken from the owning presenter once and are not refreshed, so
            ' later changes there are not seen by this instance.
            Me.CurrentFeature = AutoMovePresenter.CurrentFeature
            Me.PreviousFeature = AutoMovePresenter.PreviousFeature
            Me.WCommands = New List(Of ClsCommandWrapper)()
            Me.WCommandsPCD = AutoMovePresenter.WCommandsPCD

            ' The start faces along the line and the end faces against it, so moving either point
            ' along its own vector goes inward. For a line from (0,0,0) to (100,0,0), the end
            ' point sits at x=100 and faces -X.
            Dim _StartVectorPoint As New VectorPoint(Line.Point, Line.Vector)
            Dim _EndVectorPoint As New VectorPoint(Line.EndPoint, -Line.Vector)
            _StartVectorPoint.ID = "Startline"
            _EndVectorPoint.ID = "Endline"
            ' A line without an ID takes the label text, because the write and delete checks look
            ' the line up in the program by this ID.
            If String.IsNullOrEmpty(Me.Line.ID) = True Then Me.Line.ID = Me.LabelComment

            Dim _Status As String = $"Examine AutoMoveLine {Me.Line.ID}"
            AutoMovePresenter.CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = _Status
            ' Processes pending UI messages so the status text appears before the possibly slow
            ' CAD checks that follow.
            CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()

            ' The full line length is the search range for each end, and each result starts as
            ' unknown until an intersection is made.
            Me.StartVektorPunktPresenter = New ClsAutoMoveVectorPointPresenter(_StartVectorPoint, "Startline", AutoMovePresenter, Line.Length, ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.RESULT_ISUNKNOWN)
            Me.EndVektorPunktPresenter = New ClsAutoMoveVectorPointPresenter(_EndVectorPoint, "Endline", AutoMovePresenter, Line.Length, ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.RESULT_ISUNKNOWN)

            ' Without this call the step lists stay Nothing and IsLineWithoutCADHits keeps its
            ' default True.
            If _IsCheckForCICOPointsRequested = True Then FindCICOPoints()

        Catch ex As Exception
            ' An exception here is only shown, so any fields after the failing step stay unset.
            CustomMessageBox.Show(ex.Message, MethodPath, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    Private _IndexInList As Integer
    Public Property IndexInList As Integer
        Get
            Return _IndexInList
        End Get
        Set(ByVal _IndexInList As Integer)
            Me._IndexInList = _IndexInList
        End Set
    End Property
#Region "Properties"
    Private _StartVektorPunktPresenter As ClsAutoMoveVectorPointPresenter
    Public Property StartVektorPunktPresenter As ClsAutoMoveVectorPointPresenter
        Get
            Return _StartVektorPunktPresenter
        End Get
        Set(ByVal _StartVektorPunkt As ClsAutoMoveVectorPointPresenter)
            _StartVektorPunktPresenter = _StartVektorPunkt
            OnPropertyChanged("StartVektorPunktPresenter")
        End Set
    End Property

    Private _EndVektorPunktPresenter As ClsAutoMoveVectorPointPresenter
    Public Property EndVektorPunktPresenter() As ClsAutoMoveVectorPointPresenter
        Get
            Return _EndVektorPunktPresenter
        End Get
        Set(ByVal _EndVektorPunkt As ClsAutoMoveVectorPointPresenter)
            _EndVektorPunktPresenter = _EndVektorPunkt
            OnPropertyChanged("EndVektorPunktPresenter")
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing unless the end point's own hit was out of bounds or missed geometry.
    ''' WriteCICOPointsWhenPresent accepts Nothing.
    ''' </summary>
    Private _EndpointStepOnLineCICOList As List(Of ClsAutoMoveVectorPointPresenter)
    Public Property EndpointStepOnLineCICOList() As List(Of ClsAutoMoveVectorPointPresenter)
        Get
            Return _EndpointStepOnLineCICOList
        End Get
        Set(ByVal _EndpointStepOnLineCICOList As List(Of ClsAutoMoveVectorPointPresenter))
            Me._EndpointStepOnLineCICOList = _EndpointStepOnLineCICOList
        End Set
    End Property
    Private _StartpointStepOnLineCICOList As List(Of ClsAutoMoveVectorPointPresenter)
    Public Property StartpointStepOnLineCICOList() As List(Of ClsAutoMoveVectorPointPresenter)
        Get
            Return _StartpointStepOnLineCICOList
        End Get
        Set(ByVal _StartpointStepOnLineCICOList As List(Of ClsAutoMoveVectorPointPresenter))
            Me._StartpointStepOnLineCICOList = _StartpointStepOnLineCICOList
        End Set
    End Property
    Private _VectorPointsToFindHighestPointOnCAD As List(Of VectorPoint)
    Public Property VectorPointsToFindHighestPointOnCAD() As List(Of VectorPoint)
        Get
            Return _VectorPointsToFindHighestPointOnCAD
        End Get
        Set(ByVal _VectorPointsToFindHighestPointOnCAD As List(Of VectorPoint))
            Me._VectorPointsToFindHighestPointOnCAD = _VectorPointsToFindHighestPointOnCAD
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True, so a line whose search was never run reports no CAD hits.
    ''' </summary>
    Private _IsLineWithoutCADHits As Boolean = True
    Public Property IsLineWithoutCADHits As Boolean
        Get
            Return _IsLineWithoutCADHits
        End Get
        Set(ByVal value As Boolean)
            _IsLineWithoutCADHits = value
            OnPropertyChanged("IsLineWithoutCADHits")
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Probes up to three points between an end and the opposite end, each checked against the CAD
    ''' up to the remaining length. It stops at the first valid hit, so the last entry is either
    ''' that valid point or the final failed probe.
    ''' </summary>
    Private Function FindCICOWithStepsOnLine(_VektorPunkt As VectorPoint, _StepsID As String) As List(Of ClsAutoMoveVectorPointPresenter)
        Const NumberOfSteps As Integer = 4
        Dim RetVal = New List(Of ClsAutoMoveVectorPointPresenter)()
        Const MethodName As String = NameOf(FindCICOWithStepsOnLine)
        Dim MethodPath As String = $"{ConstClassName} - {MethodName}"

        'Find Points on Line 
        Try
            'lookup Length (max) from line and step by length/steps
            For Indx As Integer = 1 To NumberOfSteps - 1
                Dim _StringID = $"{_StepsID}_{Indx}"
                ' With Length 100 the probes sit 25, 50 and 75 along the vector, with remaining
                ' ranges of 75, 50 and 25. The fourth step would be the opposite end itself, so
                ' the loop stops at 3.
                Dim _current_position = Indx * Line.Length / NumberOfSteps
                Dim _FoundPoint = _VektorPunkt.MoveAlongVektor(_current_position)
                Dim _max_length = Line.Length - _current_position
                Dim _CICOSearchPoint = New ClsAutoMoveVectorPointPresenter(_FoundPoint, _StringID, AutoMovePresenter, _max_length, ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.RESULT_ISUNKNOWN)
                _CICOSearchPoint.ResultOfCICO = _CICOSearchPoint.IntersectCAD(_CICOSearchPoint.VectorPoint, _max_length)
                RetVal.Add(_CICOSearchPoint)
                ' Leaving early keeps the valid point as the last entry, which FindCICOPoints
                ' reads with Last().
                If _CICOSearchPoint.ResultOfCICO = ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.HIT_FOUND_IS_VALID Then Exit For
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodPath, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        ' If an exception occurs, the probes collected so far are still returned.
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns True when the search finishes and False only when an exception was shown. The flag
    ''' is cleared first, so an interrupted run leaves it False.
    ''' </summary>
    Public Function FindCICOPoints() As Boolean
        Const MethodName As String = NameOf(FindCICOPoints)
        Dim MethodPath As String = $"{ConstClassName} - {MethodName}"
        Dim RetVal = False
        Try
            'iterate throu lines
            '       1. Check if startpoint have cad-hit
            '       2. Check if endpoint have cad-hit
            '       3. if neither startpoint and endpoint do have hits find Steps with CICO
            Me.IsLineWithoutCADHits = False
            ' The results are kept in locals only and decide whether stepping is needed. Other
            ' results, including unknown, cause no stepping.
            Dim _StartResultOfCICO = StartVektorPunktPresenter.IntersectCAD(StartVektorPunktPresenter.VectorPoint, Line.Length)
            Dim _EndResultOfCICO = EndVektorPunktPresenter.IntersectCAD(EndVektorPunktPresenter.VectorPoint, Line.Length)
            If _StartResultOfCICO = ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.HIT_FOUND_OUT_OF_BOUNCE _
                OrElse _StartResultOfCICO = ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.HIT_FOUND_BUT_GEOMETRY_MISS Then
                Me.StartpointStepOnLineCICOList = Me.FindCICOWithStepsOnLine(StartVektorPunktPresenter.VectorPoint, "StartlineStep")
                ' Only a valid last probe is linked as the end's CAD result. Otherwise the full
                ' failed list is kept but the end gets no result from it.
                If Me.StartpointStepOnLineCICOList.Last().ResultOfCICO = ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.HIT_FOUND_IS_VALID Then
                    StartVektorPunktPresenter.ResultCADIntersectPointPresenter_CICO = Me.StartpointStepOnLineCICOList.Last()
                End If
            End If
            ' The end point steps inward when its hit is out of bounds or misses the geometry.
            If _EndResultOfCICO = ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.HIT_FOUND_OUT_OF_BOUNCE _
                OrElse _EndResultOfCICO = ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.HIT_FOUND_BUT_GEOMETRY_MISS Then

                Me.EndpointStepOnLineCICOList = Me.FindCICOWithStepsOnLine(EndVektorPunktPresenter.VectorPoint, "EndlineStep")
                If Me.EndpointStepOnLineCICOList.Last().ResultOfCICO = ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.HIT_FOUND_IS_VALID Then
                    EndVektorPunktPresenter.ResultCADIntersectPointPresenter_CICO = Me.EndpointStepOnLineCICOList.Last()
                End If
            End If

            ' A line counts as without hits only when neither end holds a result presenter,
            ' whatever the local results were.
            If (StartVektorPunktPresenter.ResultCADIntersectPointPresenter_CICO Is Nothing _
                AndAlso EndVektorPunktPresenter.ResultCADIntersectPointPresenter_CICO Is Nothing) Then
                Me.IsLineWithoutCADHits = True
            End If
            Return True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodPath, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Writes one end point and its linked CAD result, then its valid step points, and records each
    ''' written command in WCommands. A Nothing presenter writes nothing and still returns True.
    ''' False comes back only after a shown exception.
    ''' </summary>
    Private Function WriteCICOPointsWhenPresent(_PointPresenter As ClsAutoMoveVectorPointPresenter, _CICOPointPresenterList As List(Of ClsAutoMoveVectorPointPresenter)) As Boolean
        Const MethodName As String = NameOf(WriteCICOPointsWhenPresent)
        Dim MethodPath As String = $"{ConstClassName} - {MethodName}"
        Dim RetVal = False
        Try
            If _PointPresenter IsNot Nothing Then
                Dim _WrittenResult As ClsAutoMoveVectorPointPresenter = Nothing
                ' The end point itself is always written, whatever its CAD result.
                _PointPresenter.Command_WriteVectorPoint.Execute(Me)
                Me.WCommands.Add(_PointPresenter.WCommnd)
                If _PointPresenter.ResultCADIntersectPointPresenter_CICO IsNot Nothing Then
                    ' A result that does not lie on the line is skipped here, and _WrittenResult
                    ' stays Nothing. If that result came from the step list, the loop below writes
                    ' it as a step point instead.
                    If _PointPresenter.ResultCADIntersectPointPresenter_CICO.IsPointOnLine(Line) = True Then
                        _PointPresenter.ResultCADIntersectPointPresenter_CICO.Command_WriteVectorPoint.Execute(Me)
                        Me.WCommands.Add(_PointPresenter.ResultCADIntersectPointPresenter_CICO.WCommnd)
                        _WrittenResult = _PointPresenter.ResultCADIntersectPointPresenter_CICO
                    End If
                End If

                If _CICOPointPresenterList IsNot Nothing Then
                    For Each CICOPointPresenter In _CICOPointPresenterList
                        ' Only valid step points are written, each one together with its CAD
                        ' intersection point; a step point already written as the end's result
                        ' is not written again.
                        If CICOPointPresenter.ResultOfCICO = ClsAutoMoveVectorPointPresenter.ENUM_RESULT_CICO.HIT_FOUND_IS_VALID Then
                            If CICOPointPresenter IsNot _WrittenResult Then
                                CICOPointPresenter.Command_WriteVectorPoint.Execute(Me)
                                Me.WCommands.Add(CICOPointPresenter.WCommnd)
                            End If
                            CICOPointPresenter.ResultCADIntersectPointPresenter_CICO.Command_WriteVectorPoint.Execute(Me)
                            Me.WCommands.Add(CICOPointPresenter.ResultCADIntersectPointPresenter_CICO.WCommnd)
                        End If
                    Next
                End If
            End If
            RetVal = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodPath, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Spreads _PointNumber points evenly over the inside of the line, leaving out both ends. All
    ''' points share the given direction, not the line's. With Length 100 and 4 points the step is
    ''' 20, giving points at 20, 40, 60 and 80 with IDs such as "P1" to "P4" for _ID "P".
    ''' </summary>
    Public Function CreateVectorPointsToFindHighestPointOnCAD(_PointNumber As Integer, _Direction As Vektor3, _ID As String) As List(Of VectorPoint)
        Dim RetVal As List(Of VectorPoint) = Nothing
        Const MethodName As String = NameOf(CreateVectorPointsToFindHighestPointOnCAD)
        Dim MethodPath As String = $"{ConstClassName} - {MethodName}"
        Try
            Dim Stepwidth = Line.Length / (_PointNumber + 1)
            Dim resVectorPoints = New List(Of VectorPoint)()
            ' A count of zero returns an empty list. Nothing is returned only when an exception
            ' was shown.
            For Indx = 1 To _PointNumber
                Dim _Point = Line.Point + Line.Vector * Indx * Stepwidth
                Dim _VectorPoint = New VectorPoint(_Point, _Direction)
                _VectorPoint.ID = $"{_ID}{Indx}"
                resVectorPoints.Add(_VectorPoint)
            Next
            RetVal = resVectorPoints
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodPath, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return RetVal
    End Function


    Private _Command_WriteMoveLine As Common.BasisKlassen.RelayCommand.RelayCommand
    Public ReadOnly Property Command_WriteMoveLine() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If Me._Command_WriteMoveLine Is Nothing Then
                Me._Command_WriteMoveLine = New Common.BasisKlassen.RelayCommand.RelayCommand(
                    Sub(a)
                        Trace.WriteLine($"{NameOf(Command_WriteMoveLine)} : {GetFormattedTime()}")
                        SwitchCursorInBase(Cursors.Wait)

                        ' The group must exist first, because the insert position is taken from
                        ' the group's end command.
                        Me.AutoMovePresenter.AddAutoMoveGroupIfNotPresentAlready()
                        Dim LastCommand_in_Group As PCDLRN.Command
                        ' Placing the cursor above the group's end makes the following writes land
                        ' inside the group, before its end marker.
                        LastCommand_in_Group = Me.AutoMovePresenter.WGroupAutoMove.EndGroupUid.FindCommandAndPositionCursorAboveIt()
                        Dim CommandWrapper As ClsCommandWrapper
                        CommandWrapper = New ClsCommandWrapper(LastCommand_in_Group, Nothing)
                        Dim parent = LastCommand_in_Group.Parent
                        Dim Found = Me.WCommandsPCD.ItemInPP(Me.Line.ID)
                        ' Repeats the CanExecute check so a line already in the program is not
                        ' written twice. In that case nothing is written and the second trace and
                        ' cursor reset are not reached.
                        If Found Is Nothing Then
                            Dim Neu = Me.Line.WriteGenericLine(LastCommand_in_Group, Me.Line.ID)
                            Me.WCommands.Add(New ClsCommandWrapper(Neu, Nothing))
                            'auch dahin schrieben..
                            Me.WriteCICOPointsWhenPresent(Me.StartVektorPunktPresenter, Me.StartpointStepOnLineCICOList)
                            Me.WriteCICOPointsWhenPresent(Me.EndVektorPunktPresenter, Me.EndpointStepOnLineCICOList)
                            Dim StartVectorPointPresenter = Me.StartVektorPunktPresenter
                            Dim EndVectorPointPresenter = Me.EndVektorPunktPresenter
                            Trace.WriteLine($"{NameOf(Command_WriteMoveLine)} Done at : {GetFormattedTime()}")
                            SwitchCursorInBase(Cursors.Arrow)

                        End If
                    End Sub,
                    Function(a)
                        ' Writing is enabled only while no program command carries the line's ID.
                        ' Delete uses the opposite test, so at most one of the two is enabled.
                        Dim Found = Me.WCommandsPCD.ItemInPP(Me.Line.ID)
                        If Found Is Nothing Then
                            Return True
                        Else
                            Return False
                        End If
                    End Function)

            End If
            Return Me._Command_WriteMoveLine
        End Get
    End Property


    Private _Command_DeleteMoveLine As Common.BasisKlassen.RelayCommand.RelayCommand
    Public ReadOnly Property Command_DeleteMoveLine() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If Me._Command_DeleteMoveLine Is Nothing Then
                Me._Command_DeleteMoveLine = New Common.BasisKlassen.RelayCommand.RelayCommand(
                    Sub(obj)
                        Me.SwitchCursorInBase(Cursors.Wait)
                        Trace.WriteLine($"{NameOf(Command_DeleteMoveLine)} : {GetFormattedTime()}")
                        ' Only commands recorded by this instance are removed, so matching
                        ' commands written elsewhere stay in the program.
                        For Each _Command In Me.WCommands
                            _Command.Remove()
                        Next
                        ' Emptying the list enables Command_FindCADIntersections and
                        ' Command_CICOEndVektorPunkt again.
                        Me.WCommands.Clear()
                        Trace.WriteLine($"{NameOf(Command_DeleteMoveLine)} Done at : {GetFormattedTime()}")
                        Me.SwitchCursorInBase(Cursors.Arrow)


                    End Sub,
                    Function(a)
                        Dim Found = Me.WCommandsPCD.ItemInPP(Me.Line.ID)
                        If Found IsNot Nothing Then
                            Return True
                        Else
                            Return False
                        End If
                    End Function)

            End If
            Return Me._Command_DeleteMoveLine
        End Get
    End Property

    Private _Command_WriteVectorPoint As Common.BasisKlassen.RelayCommand.RelayCommand
    Public ReadOnly Property Command_WriteVectorPoint() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If Me._Command_WriteVectorPoint Is Nothing Then
                Me._Command_WriteVectorPoint = New Common.BasisKlassen.RelayCommand.RelayCommand(
                    Sub(VectorPoint As VectorPoint)
                        Me.SwitchCursorInBase(Cursors.Wait)
                        Trace.WriteLine($"{NameOf(Command_WriteMoveLine)} : {GetFormattedTime()}")

                        ' The cursor goes above the current feature, so the vector point is
                        ' written just before it, under the point's own ID.
                        Dim FirstMeasuredCurrentFeature = Me.CurrentFeature.Uid.FindCommandAndPositionCursorAboveIt()
                        FirstMeasuredCurrentFeature = VectorPoint.SchreibeVektorpunkt(FirstMeasuredCurrentFeature, VectorPoint.ID)
                        Trace.WriteLine($"{NameOf(Command_WriteMoveLine)} Done at : {GetFormattedTime()}")
                        Me.SwitchCursorInBase(Cursors.Arrow)

                    End Sub,
                    Function(a)
                        Dim Found As Boolean
                        If Found Then
                            Return False
                        Else
                            Return True
                        End If
                    End Function)

            End If
            Return Me._Command_WriteVectorPoint
        End Get
    End Property
    Private _Command_FindCADIntersections As Common.BasisKlassen.RelayCommand.RelayCommand
    Public ReadOnly Property Command_FindCADIntersections() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If Me._Command_FindCADIntersections Is Nothing Then
                Me._Command_FindCADIntersections = New Common.BasisKlassen.RelayCommand.RelayCommand(
                    Sub(a)
                        Trace.WriteLine($"{NameOf(Command_FindCADIntersections)} : {GetFormattedTime()}")
                        Me.SwitchCursorInBase(Cursors.Wait)

                        ' Its Boolean result is ignored; failures appear only as the message box
                        ' inside FindCICOPoints.
                        Me.FindCICOPoints()

                        Trace.WriteLine($"{NameOf(Command_FindCADIntersections)} Done at : {GetFormattedTime()}")
                        Me.SwitchCursorInBase(Cursors.Arrow)

                    End Sub,
                    Function(a)
                        ' Searching is enabled only before anything is written or after a delete,
                        ' so the recorded points cannot change under commands already in the
                        ' program.
                        If Me.WCommands.Count = 0 Then
                            Return True
                        Else
                            Return False
                        End If
                    End Function)

            End If
            Return Me._Command_FindCADIntersections
        End Get
    End Property

    Private _Command_CICOEndVektorPunkt As Common.BasisKlassen.RelayCommand.RelayCommand
    Public ReadOnly Property Command_CICOEndVektorPunkt() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If Me._Command_CICOEndVektorPunkt Is Nothing Then
                Me._Command_CICOEndVektorPunkt = New Common.BasisKlassen.RelayCommand.RelayCommand(
                    Sub(a)
                        Me.SwitchCursorInBase(Cursors.Wait)
                        Trace.WriteLine($"{NameOf(Command_CICOEndVektorPunkt)} : {GetFormattedTime()}")
                        'Check if theres a measured Hit at the EndVektorPunkt  CAD....CheckIfWithinBreaklines() on EndVektorPunkt
                        If Me.EndVektorPunktPresenter IsNot Nothing Then
                            ' The end point is searched over the full line length, the same range
                            ' FindCICOPoints uses for it.
                            Me.EndVektorPunktPresenter.LineLengthForCADIntersection = Me.Line.Length
                            Me.EndVektorPunktPresenter.Command_IntersectCAD.Execute(Me.Line)
                        End If
                        Trace.WriteLine($"{NameOf(Command_CICOEndVektorPunkt)} Done at : {GetFormattedTime()}")
                        Me.SwitchCursorInBase(Cursors.Arrow)

                    End Sub,
                    Function(a)
                        If Me.WCommands.Count = 0 Then
                            Return True
                        Else
                            Return False
                        End If
                    End Function)

            End If
            Return Me._Command_CICOEndVektorPunkt
        End Get
    End Property

End Class
End Namespace
