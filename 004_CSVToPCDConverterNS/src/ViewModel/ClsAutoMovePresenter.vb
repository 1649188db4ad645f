Option Explicit On
Option Strict On
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.BasisKlassen
Imports Common.CADAccessLibrary.DataClasses
Imports Common.CADAccessLibrary.ViewModel
Imports Common.Localization
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports PCDLRN

Namespace ViewModel

    ''' <summary>
    ''' An instance of this class has to be created for each Feature Pair (PF = LastGoodCSVFeature or CF = CurrentCSFeature)
    ''' Every time a Feature (PF or CF) is being changed by the user this class has to be re-instantiated.
    ''' </summary>
    Public Class ClsAutoMovePresenter
        Implements AvalonDock.Presentation.ViewModel.IAvalonPane, INotifyPropertyChanged

        ''' <summary>
        ''' Prefix for the method names shown in warning boxes and written to the trace output.
        ''' </summary>
        Private Const ConstClassName As String = "ClsAutoMovePresenter"
        Private Const TresholdWinkel As Double = 30.0

        ''' <summary>
        ''' The second of the two wrapped features passed to the constructor; its prehit move is
        ''' where the travel path ends.
        ''' </summary>
        Public ReadOnly Property CurrentFeature As ClsFeatureCommandWrapper
            Get
                Return _CurrentFeature
            End Get
        End Property
        Private _CurrentFeature As ClsFeatureCommandWrapper
        ''' <summary>
        ''' The first of the two wrapped features passed to the constructor; its retract move is
        ''' where the travel path starts.
        ''' </summary>
        Public ReadOnly Property PreviousFeature As ClsFeatureCommandWrapper
            Get
                Return _PreviousFeature
            End Get
        End Property
        Private _PreviousFeature As ClsFeatureCommandWrapper
        ''' <summary>
        ''' Built in the constructor from the ESF match settings (number of hits, search length,
        ''' maximum distance, dialog flag) and handed on to CADAccessView.
        ''' </summary>
        Private ReadOnly CadSettingsView As CadAccessSettingsViewModel
        ''' <summary>
        ''' Taken from the CSV features presenter; only its status-bar activity text is used here.
        ''' </summary>
        Private ReadOnly Localize As CSVConverterView.ViewModel.LocalizeCSV
        ''' <summary>
        ''' The id of the group that will be created in the PCD to hold the Automoves
        ''' </summary>
        Public ReadOnly Property GroupID As String
            Get
                Return _GroupID
            End Get
        End Property
        ''' <summary>
        ''' Set once in the constructor; with feature IDs "A" and "B" it reads "GROUP_AUTOMOVE_A_B",
        ''' and this text is the key used to find the group among the commands.
        ''' </summary>
        Private _GroupID As String
        ''' <summary>
        ''' Filled only as a side effect of reading IsGroupAutoMovePresentAlready; the delete
        ''' command and AddAutoMoveGroupIfNotPresentAlready rely on that property having been read
        ''' just before.
        ''' </summary>
        Private CmdGroupStart As Command
        ''' <summary>
        ''' The command collection that holds the current feature's command, fixed in the
        ''' constructor; group UIDs and groups are built against it.
        ''' </summary>
        Private ReadOnly Cmds As Commands

        ''' <summary>
        ''' The order of steps matters: the features must be stored before InitializeViewModel
        ''' builds the title, and Retract, Prehit, TDiam and both feature presenters must be set
        ''' before ComputeAutoMoveLines runs. Any exception is shown in a warning box and swallowed,
        ''' so the instance can still exist with only part of its state set.
        ''' </summary>
        Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures, _WFeatures As List(Of ClsFeatureCommandWrapper))
            Dim methodName As String = $"{ConstClassName} - Sub New()"
            Try

                CSVFeaturesPresenter = _CSVFeaturesPresenter
                Localize = CSVFeaturesPresenter.Localize
                ' The CAD model is reached through the parent of the wrapped command collection,
                ' which is cast to the part program interface.
                WCommandsPCD = New ClsCommandsWrapperPCD(CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Commands)
                CAD = CType(WCommandsPCD.Parent, PCDLRN.IPartProgram).CadModel

                ' Exactly two features are accepted: the first becomes the previous feature and
                ' the last the current one; a list of three stops construction with "Unexpected
                ' number of input Features: 3".
                If _WFeatures.Count <> 2 Then Throw New Exception($"Unexpected number of input Features: {_WFeatures.Count}")

                _PreviousFeature = _WFeatures.First
                _CurrentFeature = _WFeatures.Last
                ' Display text for the pane, e.g. "From F1 -> F2" for feature IDs F1 and F2.
                _InputFeatures = $"From {PreviousFeature.ID} -> {CurrentFeature.ID}"
                _GroupID = $"GROUP_AUTOMOVE_{PreviousFeature.ID}_{CurrentFeature.ID}"
                ' The ESF settings view reads the CSV settings; four of its values configure the
                ' CAD access settings, which then drive the CAD access view model for the active
                ' part program.
                Dim ESFSettingsView = New SettingsESFMatchCADView(CSVFeaturesPresenter.VM_CSVSettings)
                CadSettingsView = New CadAccessSettingsViewModel(ESFSettingsView.NumberOfHits, ESFSettingsView.MaxSearchLength, ESFSettingsView.MaxDistanceESFToCAD, ESFSettingsView.OpenESFDialog)
                CADAccessView = New CadAccessViewModel(CadSettingsView, CSVFeaturesPresenter.VM_PCD.ActivePartProgramm)

                ' Sets the pane title and icon; a failure there is reported in its own warning box
                ' and does not stop the constructor.
                InitializeViewModel()

                ' Resolves the current feature's command from its Uid; the tip, retract, prehit
                ' and probe radius below are all read relative to this command.
                Dim cmd = CurrentFeature.Uid.FindCommandFromUid
                Cmds = cmd.Parent

                Dim WCurrentTip = GetCurrentTipCommand(cmd)
                Retract = GetCurrentRetract(cmd)
                Prehit = GetCurrentPrehit(cmd)
                ActiveTipPresenter = WCurrentTip.WActiveTip
                ' TDiam is twice the theoretical probe radius, e.g. radius 1.5 gives 3.0; it
                ' serves as step size and clearance in the methods below.
                TDiam = GetCurrentTheoProbeRad(cmd) * 2

                ' Presenters for the two features; ComputeAutoMoveLines later sets IsHöchsterPunkt
                ' on exactly one of them.
                PFRetractFeatureCommandPresenter = New ClsFeatureCommandPresenter(PreviousFeature)
                CFPrehitFeatureCommandPresenter = New ClsFeatureCommandPresenter(CurrentFeature)

                ' The whole geometric computation runs at construction time; Command_Recalculate
                ' runs it again on demand.
                ComputeAutoMoveLines()

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Sub

        Public Property CADAccessView As CadAccessViewModel
        Public Property ActiveTipPresenter As ClsActiveTipWrapper
        Public Property Retract As Double
        Public Property Prehit As Double
        Public Property TDiam As Double
        Public Property DirectLineBetweenFeaturesPresenter As ClsAutoMoveLinePresenter
        ''' <summary>
        ''' Set in ComputeAutoMoveLines and read by CreateMoveLineCandidatesNew, which takes its
        ''' retract guide line from here.
        ''' </summary>
        Private RetractLinePresenter As ClsAutoMoveLinePresenter
        Public Property LineBetweenRetractAndPrehitMovesPresenter As ClsAutoMoveLinePresenter
        Public Property SectionCutPlanePresenter As ClsAutoMoveSectionCutPlanePresenter
        Private PrehitLinePresenter As ClsAutoMoveLinePresenter
        ''' <summary>
        ''' Holds the prehit line projected into the section cut plane and re-anchored at the prehit
        ''' move; CreateMoveLineCandidatesNew uses it as the end guide line.
        ''' </summary>
        Private ProjectedPrehitLinePresenter As ClsAutoMoveLinePresenter
        Public Property LinePrehitHighestPointPresenter As ClsAutoMoveLinePresenter
        Public Property MoveLine_PF_CF_Presenter As ClsAutoMoveLinePresenter
        ''' <summary>
        ''' Wrapper around the CAD slice; FindFinalMovePresenters only builds it when it is still
        ''' Nothing.
        ''' </summary>
        Private WCADPolyLinesOnSurface As ClsWrapperCADPolyLinesOnSurface
        ''' <summary>
        ''' Rebuilt on every run of ComputeAutoMoveLines from the current slice; it holds the CAD
        ''' points along the lines and the final up and down points.
        ''' </summary>
        Private CADPointsPresenter As ClsCADPointsPresenter
        ''' <summary>
        ''' Result of CADSliceEx, kept between ComputeAutoMoveLines and FindFinalMovePresenters so
        ''' that the slice is taken only once per computation.
        ''' </summary>
        Private MyCadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface = Nothing
        ''' <summary>
        ''' After ComputeAutoMoveLines this is the last entry of the move lines list;
        ''' AddAutoMovesToPCD writes its start and end points and the add command is enabled only
        ''' while it is set.
        ''' </summary>
        Public Property AutoMoveLinePresenter As ClsAutoMoveLinePresenter
        Public Property FinalAutoMoveLinePresenter As ClsAutoMoveLinePresenter
        Public Property OptimizedFinalAutoMoveLinePresenter As ClsAutoMoveLinePresenter
        Public Property FinalMoveDownLinePresenter As ClsAutoMoveLinePresenter
        Public Property FinalMoveUpLinePresenter As ClsAutoMoveLinePresenter

        Public Property WGroupAutoMove As ClsGroup

        Public Property LCVAutoMoveVectorPoints As ListCollectionView
        Public Property PFRetractFeatureCommandPresenter As ClsFeatureCommandPresenter
        Public Property CFPrehitFeatureCommandPresenter As ClsFeatureCommandPresenter
        Public Property HighestPointPresenter As ClsAutoMoveVectorPointPresenter
        Public Property PrehitHighestPointPresenter As ClsAutoMoveVectorPointPresenter
        Public Property ShankVektorInSectionCutPlane As Vektor3
        Public Property MoveLineVektor As Vektor3
        Public Property HighestPointInMoveUpDirection As Point
        ''' <summary>
        ''' Starts at the previous feature's retract move and runs 200 units along that feature's
        ''' theoretical vector; its Vector is the move-up direction used throughout the computation.
        ''' </summary>
        Public Property RetractLine As Line
        ''' <summary>
        ''' The prehit line projected into the plane built from the section-cut helper line;
        ''' intersections with it give the end points of the move lines.
        ''' </summary>
        Public Property ProjectedPrehitLine As Line

        Private _MoveLinesPresenter As ClsAutoMoveLinesPresenter
        ''' <summary>
        ''' Each of these collection properties raises PropertyChanged in its setter, so the view
        ''' rebinds whenever ComputeAutoMoveLines replaces a collection.
        ''' </summary>
        Public Property MoveLinesPresenter As ClsAutoMoveLinesPresenter
            Get
                Return _MoveLinesPresenter
            End Get
            Set(value As ClsAutoMoveLinesPresenter)
                _MoveLinesPresenter = value
                OnPropertyChanged(NameOf(MoveLinesPresenter))
            End Set
        End Property

        Private _MoveDownLinesPresenter As ClsAutoMoveLinesPresenter
        Public Property MoveDownLinesPresenter As ClsAutoMoveLinesPresenter
            Get
                Return _MoveDownLinesPresenter
            End Get
            Set(value As ClsAutoMoveLinesPresenter)
                _MoveDownLinesPresenter = value
                OnPropertyChanged(NameOf(MoveDownLinesPresenter))
            End Set
        End Property

        Private _MoveUpLinesPresenter As ClsAutoMoveLinesPresenter
        Public Property MoveUpLinesPresenter As ClsAutoMoveLinesPresenter
            Get
                Return _MoveUpLinesPresenter
            End Get
            Set(value As ClsAutoMoveLinesPresenter)
                _MoveUpLinesPresenter = value
                OnPropertyChanged(NameOf(MoveUpLinesPresenter))
            End Set
        End Property

        Private _FinalMovesOnAutoLinePresenter As ClsAutoMoveLinesPresenter
        ''' <summary>
        ''' Holds the final up line, the final down line and the optimized move line, in that order,
        ''' for whichever of them were found.
        ''' </summary>
        Public Property FinalMovesOnAutoLinePresenter As ClsAutoMoveLinesPresenter
            Get
                Return _FinalMovesOnAutoLinePresenter
            End Get
            Set(value As ClsAutoMoveLinesPresenter)
                _FinalMovesOnAutoLinePresenter = value
                OnPropertyChanged(NameOf(FinalMovesOnAutoLinePresenter))
            End Set
        End Property

        Private _LinesPresenter As ClsAutoMoveLinesPresenter
        ''' <summary>
        ''' Holds every helper line drawn by ComputeAutoMoveLines: the direct line, the retract,
        ''' prehit and projected prehit lines, the section-cut helper line and the move line through
        ''' the highest point.
        ''' </summary>
        Public Property LinesPresenter As ClsAutoMoveLinesPresenter
            Get
                Return _LinesPresenter
            End Get
            Set(value As ClsAutoMoveLinesPresenter)
                _LinesPresenter = value
                OnPropertyChanged(NameOf(LinesPresenter))
            End Set
        End Property

        ''' <summary>
        ''' Looks up a command whose ID equals GroupID in the collection that holds the previous
        ''' feature's command, treating a Nothing result as no group. Returns False without a lookup
        ''' when the previous feature has no command. Each read stores the found command in
        ''' CmdGroupStart, so both the create and delete can-execute checks refresh it.
        ''' </summary>
        Public ReadOnly Property IsGroupAutoMovePresentAlready As Boolean
            Get
                If PreviousFeature.Command Is Nothing Then
                    Return False
                Else
                    Dim ParentCommands = PreviousFeature.Command.Parent
                    CmdGroupStart = ParentCommands.Item(GroupID)
                    Return CmdGroupStart IsNot Nothing
                End If
            End Get
        End Property
        Public ReadOnly Property InputFeatures As String
            Get
                Return _InputFeatures
            End Get
        End Property
        Private _InputFeatures As String
        Public WCommandsPCD As ClsCommandsWrapperPCD
        Private ReadOnly CAD As CadModel
        ''' <summary>
        ''' Rebuilt in ComputeAutoMoveLines and again inside FindFinalMovePresenters from the same
        ''' four values; its PFRetractPoint and CFPrehitPoint anchor the final up and down lines.
        ''' </summary>
        Private SectionCutPlane As ClsSectionCutPlane
        Public ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

        ''' <summary>
        ''' Returns True once title and icon are set; any exception is shown and False is returned.
        ''' </summary>
        Private Function InitializeViewModel() As Boolean
            Dim returnValue As Boolean = False
            Dim methodName As String = $"{ConstClassName} - {NameOf(InitializeViewModel)}"
            Try

                ' Default title, kept when the branch below does not apply or throws.
                Title = $"Auto Move"

                ' For the company settings listed, the title gets four characters from index 5 of
                ' each feature ID, e.g. "ABCDE1234X" gives "1234". An ID shorter than nine
                ' characters throws, which leaves the plain title and skips the icon.
                Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                    Case Common.CommonEnumerations.ENUM_COMPANIES.GROUP_NONE, Common.CommonEnumerations.ENUM_COMPANIES.BMW, Common.CommonEnumerations.ENUM_COMPANIES.VAG
                        Title = $"Auto Move {PreviousFeature.ID.Substring(5, 4)}-{CurrentFeature.ID.Substring(5, 4)}"
                End Select
                ' The icon is loaded from a pack URI resource; TryCast leaves IconSource Nothing
                ' when the converted object is not an ImageSource.
                Dim ims = New ImageSourceConverter
                Dim img = ims.ConvertFromInvariantString("pack://application:,,,/Images/AutoInsertMoves.png")
                IconSource = TryCast(img, ImageSource)

                returnValue = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function

        ''' <summary>
        ''' The returnvalue of this function is needed to compute the final moves; if a movepoint can be connected directily with the header position of the activ tip,(Retract or the Prehit)
        ''' then this class doess NOT create the move down point ! 
        ''' </summary>
        ''' <param name="_MoveLineCandidatesPresenter">The list of linepresenters; shoul be empty when the fist time called (nothing in the list)</param>
        ''' <param name="_AutoMoveLineToExaminePresenter"> The line with shortest distance to header
        ''' </param>
        ''' <returns></returns>
        Private Function CreateMoveLineCandidates(ByVal _MoveLineCandidatesPresenter As List(Of ClsAutoMoveLinePresenter),
                                                  ByVal _AutoMoveLineToExaminePresenter As ClsAutoMoveLinePresenter,
                                                  ByVal _IdInView As String, ByVal _MoveUpVektor As Vektor3) As List(Of ClsAutoMoveLinePresenter)
            ' The returned list is the same instance as the one passed in, so every candidate is
            ' also added to the caller's list. The method lifts a copy of the examined line along
            ' _MoveUpVektor in steps of Prehit until a copy has no CAD hits, steps back down by
            ' TDiam until a copy hits the CAD again, and finally adds one more Prehit step. Each
            ' stepping loop stops after 20 candidates.
            Dim returnValue As List(Of ClsAutoMoveLinePresenter) = _MoveLineCandidatesPresenter
            Dim methodName As String = $"{ConstClassName} - {NameOf(CreateMoveLineCandidates)}"
            Try
                Dim HelperLine As Line
                ' Offset in whole units along the move-up vector; CInt rounds the step sizes, so
                ' Prehit 2.5 gives steps of 2 and Prehit 3.5 steps of 4.
                Dim AddMoveDistance As Integer = 0
                Dim TresholdCounter As Integer = 0

                ' Die Weiterentwiclung dieser Prozedur ist praktisch bloss das füllen des Parameters _MoveLineCandidatesPresenter.
                Dim ResultAutoMoveLinePresenter As New ClsAutoMoveLinePresenter With {
                    .IsLineWithoutCADHits = _AutoMoveLineToExaminePresenter.IsLineWithoutCADHits
                }
                ' The examined line itself is always the first added entry.
                _MoveLineCandidatesPresenter.Add(_AutoMoveLineToExaminePresenter)

                Dim VPnt1 = _AutoMoveLineToExaminePresenter.StartVektorPunktPresenter.VectorPoint.Point
                Dim VPnt2 = _AutoMoveLineToExaminePresenter.EndVektorPunktPresenter.VectorPoint.Point


                'Solange es kein Moveline ausserhalb des Parts gibt, wird die Moveline am CAD entlang bewegt
                Do Until ResultAutoMoveLinePresenter.IsLineWithoutCADHits

                    AddMoveDistance += CInt(Prehit)

                    ' Both end points are shifted by the same offset, so each candidate stays
                    ' parallel to the examined line; its ID reads e.g. "MOVELINE_6" for _IdInView
                    ' "MoveLine" and offset 6.
                    HelperLine = New Line(VPnt1 + (_MoveUpVektor * AddMoveDistance), VPnt2 + (_MoveUpVektor * AddMoveDistance)) With {.ID = $"{_IdInView.ToUpper}_{AddMoveDistance}"}
                    ' The loop condition reads IsLineWithoutCADHits from the newly constructed
                    ' presenter, so that flag must be known as soon as the presenter exists.
                    ResultAutoMoveLinePresenter = New ClsAutoMoveLinePresenter(HelperLine, $"Moveline in Distance = {AddMoveDistance}", Me, True)
                    _MoveLineCandidatesPresenter.Add(ResultAutoMoveLinePresenter)
                    TresholdCounter += 1
                    ' After 20 lifted candidates the list is returned as it is, and the descending
                    ' and final steps are skipped.
                    If TresholdCounter = 20 Then
                        Debugger.Break()
                        Return _MoveLineCandidatesPresenter
                    End If
                Loop

                'Wir sind mit der letzten Auto Moveline um Prehit hinausgefahren: Jetzt von aussen nach innen fahren um die Moveline zu finden in der noch CADAccessLibrary.ViewModel.ClsCADPointOnLine liegen
                Dim LastOutOfPartAutoMoveLinePresenter As ClsAutoMoveLinePresenter = _MoveLineCandidatesPresenter.Last
                TresholdCounter = 0
                Do While ResultAutoMoveLinePresenter.IsLineWithoutCADHits
                    AddMoveDistance -= CInt(TDiam)
                    ' A negative offset means the descent reached below the examined line without
                    ' touching the CAD, so the last free line is re-added to end the list and
                    ' returned.
                    If AddMoveDistance < 0 Then

                        _MoveLineCandidatesPresenter.Add(LastOutOfPartAutoMoveLinePresenter)
                        Return _MoveLineCandidatesPresenter
                    End If

                    HelperLine = New Line(VPnt1 + (_MoveUpVektor * AddMoveDistance), VPnt2 + (_MoveUpVektor * AddMoveDistance)) With {.ID = $"{_IdInView.ToUpper}_{AddMoveDistance}"}
                    ResultAutoMoveLinePresenter = New ClsAutoMoveLinePresenter(HelperLine, String.Empty, Me, True)
                    _MoveLineCandidatesPresenter.Add(ResultAutoMoveLinePresenter)

                    TresholdCounter += 1
                    If TresholdCounter = 20 Then
                        Debugger.Break()
                        Return _MoveLineCandidatesPresenter
                    End If
                Loop

                'Fahren wir mit einer Auto Moveline um Prehit nach aussen um "garantiert" ausserhalm des Parts zu sein
                AddMoveDistance += CInt(Prehit)
                '--------------------------------------------------
                HelperLine = New Line(VPnt1 + (_MoveUpVektor * AddMoveDistance), VPnt2 + (_MoveUpVektor * AddMoveDistance)) With {.ID = $"{_IdInView.ToUpper}_{AddMoveDistance}"}
                ResultAutoMoveLinePresenter = New ClsAutoMoveLinePresenter(HelperLine, String.Empty, Me, True)
                _MoveLineCandidatesPresenter.Add(ResultAutoMoveLinePresenter)
                '--------------------------------------------------

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            ' Returns whatever the list holds, including a partly filled one when an exception was
            ' caught.
            Return returnValue
        End Function

        ''' <summary>
        ''' Builds a fresh candidate list starting with the given line. Each candidate is a line
        ''' through the offset start point along the start point's vector, cut off where it meets
        ''' the retract guide line and the projected prehit guide line, so every candidate spans
        ''' exactly between those two lines. Requires RetractLinePresenter and
        ''' ProjectedPrehitLinePresenter, which ComputeAutoMoveLines sets before calling.
        ''' </summary>
        Private Function CreateMoveLineCandidatesNew(ByVal _AutoMoveLineInHighestPointPresenter As ClsAutoMoveLinePresenter,
                                                     ByVal _IdInView As String, ByVal _MoveUpVektor As Vektor3) As List(Of ClsAutoMoveLinePresenter)
            Dim returnValue As New List(Of ClsAutoMoveLinePresenter)
            Dim methodName As String = $"{ConstClassName} - {NameOf(CreateMoveLineCandidatesNew)}"
            Try
                Dim NewMoveLine As Line
                Dim NewPnt1 As Point
                Dim NewPnt2 As Point
                Dim AddMoveDistance As Integer = 0
                Dim TresholdCounter As Integer = 0
                ' These locals come from the presenters: the retract line from
                ' RetractLinePresenter and the in-plane prehit line anchored at the prehit move
                ' from ProjectedPrehitLinePresenter.
                Dim RetractLine = RetractLinePresenter.Line
                Dim PrehitLine = ProjectedPrehitLinePresenter.Line


                ' Die Weiterentwiclung dieser Prozedur ist praktisch bloss das füllen des Parameters _MoveLineCandidatesPresenter.
                Dim ResultAutoMoveLinePresenter As New ClsAutoMoveLinePresenter With {
                    .IsLineWithoutCADHits = _AutoMoveLineInHighestPointPresenter.IsLineWithoutCADHits
                }
                ' The given line is always the first entry, whatever happens afterwards.
                returnValue.Add(_AutoMoveLineInHighestPointPresenter)

                ' Only the start vector point is used for stepping; its point is offset and its
                ' vector gives the direction of each candidate.
                Dim VPnt = _AutoMoveLineInHighestPointPresenter.StartVektorPunktPresenter.VectorPoint
                Dim VPnt2 = _AutoMoveLineInHighestPointPresenter.EndVektorPunktPresenter.VectorPoint.Point


                'Solange es kein Moveline ausserhalb des Parts gibt, wird die Moveline am CAD entlang bewegt
                Do Until ResultAutoMoveLinePresenter.IsLineWithoutCADHits

                    AddMoveDistance += CInt(Prehit)

                    Dim AutoMoveLine = New Line(VPnt.Point + (_MoveUpVektor * AddMoveDistance), VPnt.Vector)
                    ' The candidate's end points are the intersections of the shifted line with
                    ' the two guide lines, not shifted copies of the original end points.
                    NewPnt1 = AutoMoveLine.IntersectLine(RetractLine)
                    NewPnt2 = AutoMoveLine.IntersectLine(PrehitLine)

                    NewMoveLine = New Line(NewPnt1, NewPnt2) With {.ID = $"{_IdInView.ToUpper}_{AddMoveDistance}"}
                    ResultAutoMoveLinePresenter = New ClsAutoMoveLinePresenter(NewMoveLine, $"Moveline in Distance = {AddMoveDistance}", Me, True)
                    returnValue.Add(ResultAutoMoveLinePresenter)
                    TresholdCounter += 1
                    ' After 20 candidates in either loop the list is returned early; the debugger
                    ' only breaks when one is attached.
                    If TresholdCounter = 20 Then
                        If Debugger.IsAttached Then Debugger.Break()
                        Return returnValue
                    End If
                Loop

                'Wir sind mit der letzten Auto Moveline um Prehit hinausgefahren: Jetzt von aussen nach innen fahren um die Moveline zu finden in der noch CADAccessLibrary.ViewModel.ClsCADPointOnLine liegen
                Dim LastOutOfPartAutoMoveLinePresenter As ClsAutoMoveLinePresenter = returnValue.Last
                TresholdCounter = 0
                Do While ResultAutoMoveLinePresenter.IsLineWithoutCADHits
                    AddMoveDistance -= CInt(TDiam)
                    ' A negative offset means the descent passed below the starting line while
                    ' staying free, so the last free candidate is added again and the list
                    ' returned.
                    If AddMoveDistance < 0 Then
                        returnValue.Add(LastOutOfPartAutoMoveLinePresenter)
                        Return returnValue
                    End If
                    Dim AutoMoveLine = New Line(VPnt.Point + (_MoveUpVektor * AddMoveDistance), VPnt.Vector)
                    NewPnt1 = AutoMoveLine.IntersectLine(RetractLine)
                    NewPnt2 = AutoMoveLine.IntersectLine(PrehitLine)

                    NewMoveLine = New Line(NewPnt1, NewPnt2) With {.ID = $"{_IdInView.ToUpper}_{AddMoveDistance}"}
                    ResultAutoMoveLinePresenter = New ClsAutoMoveLinePresenter(NewMoveLine, String.Empty, Me, True)
                    returnValue.Add(ResultAutoMoveLinePresenter)

                    TresholdCounter += 1
                    If TresholdCounter = 20 Then
                        If Debugger.IsAttached Then Debugger.Break()
                        Return returnValue
                    End If
                Loop

                'Fahren wir mit einer Auto Moveline um Prehit nach aussen um "garantiert" ausserhalm des Parts zu sein
                AddMoveDistance += CInt(Prehit)
                '--------------------------------------------------
                Dim AutoMoveLine2 = New Line(VPnt.Point + (_MoveUpVektor * AddMoveDistance), VPnt.Vector)
                NewPnt1 = AutoMoveLine2.IntersectLine(RetractLine)
                NewPnt2 = AutoMoveLine2.IntersectLine(PrehitLine)
                NewMoveLine = New Line(NewPnt1, NewPnt2) With {.ID = $"{_IdInView.ToUpper}_{AddMoveDistance}"}
                ' Unlike the loop candidates, this one is built with False as last argument; no
                ' loop condition reads its flag afterwards.
                ResultAutoMoveLinePresenter = New ClsAutoMoveLinePresenter(NewMoveLine, String.Empty, Me, False)
                returnValue.Add(ResultAutoMoveLinePresenter)
                '--------------------------------------------------

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function

        ''' <summary>
        ''' Runs the full computation and returns True only when every step finished; on any
        ''' exception it shows a warning and the bound collections keep their previous content. The
        ''' status bar text of the CAD application is saved at the start and restored in Finally,
        ''' whatever the outcome.
        ''' </summary>
        Private Function ComputeAutoMoveLines() As Boolean
            Dim returnValue As Boolean = False
            Dim methodName As String = $"{ConstClassName} - {NameOf(ComputeAutoMoveLines)}"
            Dim previousStatusText = CAD.Parent.Application.StatusBar
            Dim StartTime = Now
            Try
                Trace.WriteLine($"{methodName} : {DateHelper.GetFormattedTime}")

                ' AutoMoveLines collects the move line candidates and ends with the line to be
                ' written; LinesToDraw collects helper lines for display only.
                Dim AutoMoveLines As New List(Of ClsAutoMoveLinePresenter)
                Dim DoneAutoMoveLines As New List(Of ClsAutoMoveLinePresenter)
                Dim LinesToDraw As New List(Of ClsAutoMoveLinePresenter)
                Dim HighestPointLines As New List(Of ClsAutoMoveLinePresenter)


                ' The prehit and retract moves are recomputed from the current distances and tip
                ' diameter on every run and stored on the features, where the lines below read
                ' them.
                CurrentFeature.PrehitMove = CurrentFeature.ComputePrehitMove(Prehit, TDiam)
                PreviousFeature.RetractMove = PreviousFeature.ComputeRetractMove(Retract, TDiam)

                CAD.Parent.Application.StatusBar = $"{Localize.Message.Activity_AutoInsertMovesFromCSVConverter} {NameOf(ComputeAutoMoveLines)}"
                '========================================
#Region "Lines Containing the area to examine"

                '1-. Section Cut Plane
                '---------------------
                Dim MySectionCutPlane = New Plane(CurrentFeature.PrehitMove, PreviousFeature.RetractMove, CurrentFeature.TheoCenter, "") With {.ID = "CutPlane"}

                '2-. Line von PFRetractMove bis CFPrehitMove (NormalIn onSurface start und end coords vom PF und CF sollten gleich sein, wie auch LunitVector
                Dim PFRetractCFPrehitLine = New Line(PreviousFeature.RetractMove, CurrentFeature.PrehitMove)
                PFRetractCFPrehitLine.ID = $"PFRetractCFPrehit"
                LineBetweenRetractAndPrehitMovesPresenter = New ClsAutoMoveLinePresenter(PFRetractCFPrehitLine, $"Line between PF RetractMove and CF PrehitMove", Me, True)
                LinesToDraw.Add(LineBetweenRetractAndPrehitMovesPresenter)

                ' A direct line free of CAD hits becomes the first move line; the list keeps it
                ' unless CreateMoveLineCandidatesNew replaces the whole list further down.
                If LineBetweenRetractAndPrehitMovesPresenter.IsLineWithoutCADHits Then
                    'Die Line im Part: Sie geht vom Retract über den höchsten Punkt am Shank bis zum Prehit (bezogen auf den für RetractVektor und PrehitVektor in normaler Lage
                    AutoMoveLinePresenter = LineBetweenRetractAndPrehitMovesPresenter
                    AutoMoveLines.Add(LineBetweenRetractAndPrehitMovesPresenter)
                End If

                'Wir bestimmen den Höchsten Punkt in der Move-up-Direction
                '2.a.-. Line RetractLine
                '-----------------------
                RetractLine = New Line(PreviousFeature.RetractMove, PreviousFeature.RetractMove + (200 * PreviousFeature.TheoVector))
                RetractLine.ID = $"RetractLine"
                RetractLinePresenter = New ClsAutoMoveLinePresenter(RetractLine, "", Me, False)
                LinesToDraw.Add(RetractLinePresenter)

                '2.b.-. Point HighestPointInMoveUpDirection
                '-----------------------
                'Um zu bestimmen ob der MoveVektor für den Highest Point der PF RetractVector und für die CurrentFeature dessen PrehitVector ist, wird
                'jetzt bestimmt welcher der höchste ist
                HighestPointInMoveUpDirection = HoechsterPunkt({CurrentFeature.PrehitMove, PreviousFeature.RetractMove}, RetractLine.Vector)
                If HighestPointInMoveUpDirection.Equals(CurrentFeature.PrehitMove) Then
                    CFPrehitFeatureCommandPresenter.IsHöchsterPunkt = True
                Else
                    PFRetractFeatureCommandPresenter.IsHöchsterPunkt = True
                End If


                '2.c.-. Line MoveToLastGoodPositionLine
                '-----------------------------------------------------------------------------------
                'Bestimme die Lage der Section Cut Plane (mit Hilfe einer Linie darin) welche sowohl vom RetractMove also auch vom PrehitMove aus nach oben
                'zeigt, jeodch senkrecht zu LineBetweenFeatures ist( Line zwischen den Moves)
                Dim ShankVektor = Vektor3.Cross(RetractLine.Vector, PFRetractCFPrehitLine.Vector)
                ' Helper line from the retract move along that perpendicular; ToPlane turns it
                ' into the plane onto which the prehit line is projected.
                Dim SectionCutPLaneHelperLine = New Line(PreviousFeature.RetractMove, ShankVektor, 200, "SectionCutPlaneLine")
                LinesToDraw.Add(New ClsAutoMoveLinePresenter(SectionCutPLaneHelperLine, "", Me, False))

                '2.c.-. Line PrehitLine
                '-------------------------------------------
                'Die Suche nach Punkten auf dem Shank macht NickKipp der PrehitLine wichtig. Daher zeichnen wir eine PrehitLine die
                'NK der PrehitMove hat
                Dim PrehitLine = New Line(CurrentFeature.PrehitMove, CurrentFeature.PrehitMove + (200 * CurrentFeature.TheoVector))
                PrehitLine.ID = $"PrehitLine"
                PrehitLinePresenter = New ClsAutoMoveLinePresenter(PrehitLine, "", Me, False)
                LinesToDraw.Add(PrehitLinePresenter)

                '2.d.-. Line ProjectedPrehitLine
                '-------------------------------------------
                'Weil wir mit einem Scan 160 rechts vom Shank in Richtung Shank suchen, ziehen wir die PrehitLine in die Section Cut Plane
                'Bezeichnung: ProjectedPrehitLine
                ProjectedPrehitLine = PrehitLine.ProjectToPlane(SectionCutPLaneHelperLine.ToPlane)
                Dim ProjectedPrehitLineInPlane = New Line(CurrentFeature.PrehitMove, CurrentFeature.PrehitMove + (200 * ProjectedPrehitLine.Vector))
                ProjectedPrehitLineInPlane.ID = $"PrehitLineProjectedToSectionCutPlane"
                ProjectedPrehitLinePresenter = New ClsAutoMoveLinePresenter(ProjectedPrehitLineInPlane, "", Me, False)
                LinesToDraw.Add(ProjectedPrehitLinePresenter)

                '2. e.- Line MoveLineInHighestPointCandidatesPresenter
                '---------------------------
                'Wir zeichnen eine Linie die vom Highest point vergleichbar mit einem Refitt zwischen erster und letzter moveline zieht
                Dim HelperVector = Vektor3.Cross(RetractLine.Vector, SectionCutPLaneHelperLine.Vector)
                Dim HelperLine = New Line(HighestPointInMoveUpDirection, HelperVector)
                ' The move line through the highest point starts where that sideways line meets
                ' the retract line and ends where it meets the projected prehit line.
                Dim StartPKt = RetractLine.IntersectLine(HelperLine)
                Dim EndPKt = ProjectedPrehitLine.IntersectLine(HelperLine)
                HelperVector = PFRetractCFPrehitLine.Vector.ProjectedToVector(HelperVector)
                ' Built from start point, normalised direction and length, so its end coincides
                ' with EndPKt.
                Dim MoveLineInHighestPoint = New Line(StartPKt, (EndPKt - StartPKt).ToNormalizedVector, (EndPKt - StartPKt).Lenght, "AutoMoveLine")
                AutoMoveLinePresenter = New ClsAutoMoveLinePresenter(MoveLineInHighestPoint, "", Me, True)
                LinesToDraw.Add(AutoMoveLinePresenter)

                '3-. CADSlide Ohne alles
                '-----------------------
                '---
                Dim Status222 = $"{Localize.Message.Activity_AutoInsertMovesFromCSVConverter} - CADSliceEx"
                ' Each long step first puts its text into both the CAD application's status bar
                ' and the own status bar, then calls PumpEvents before the work starts.
                CAD.Parent.Application.StatusBar = Status222
                CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = Status222
                CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()

                ' The plane's point (X, Y, Z) and normal (I, J, K) are passed; the remaining
                ' arguments are the same as in the slice call of FindFinalMovePresenters.
                MyCadPolyLinesOnSurface = CAD.CADSliceEx(MySectionCutPlane.X, MySectionCutPlane.Y, MySectionCutPlane.Z,
                MySectionCutPlane.I, MySectionCutPlane.J, MySectionCutPlane.K, 1000, True, True, 4000, 1000)

                ' Without a slice nothing below can run; the exception ends the computation with a
                ' warning.
                If MyCadPolyLinesOnSurface Is Nothing Then Throw New Exception($"MyCadPolyLinesOnSurface Is Nothing")

                '---

                Dim Status223 = $"{Localize.Message.Activity_AutoInsertMovesFromCSVConverter} - {"Creating the wrapped CAD points..."}"
                CAD.Parent.Application.StatusBar = Status223
                CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = Status223
                CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()

                ' New wrappers on every run, so the CAD points always belong to the current slice.
                WCADPolyLinesOnSurface = New ClsWrapperCADPolyLinesOnSurface(MyCadPolyLinesOnSurface, Nothing)
                CADPointsPresenter = New ClsCADPointsPresenter(WCADPolyLinesOnSurface)

                Dim Status224 = $"{Localize.Message.Activity_AutoInsertMovesFromCSVConverter} - {"Computimg the distances to the Prehit point..."}"
                CAD.Parent.Application.StatusBar = Status224
                CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = Status224
                CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()

                ' Prepares the CAD points on the line relative to the move line through the
                ' highest point, the direct line and the move-up direction; the next step searches
                ' LCVCADPointsOnLine.
                CADPointsPresenter.ComputeAutoMoveDistancesToStartPoint(MoveLineInHighestPoint, PFRetractCFPrehitLine, RetractLine.Vector, CAD)

                Dim Status225 = $"{Localize.Message.Activity_AutoInsertMovesFromCSVConverter} - {"Searching the highest point in retract direction..."}"
                CAD.Parent.Application.StatusBar = Status225
                CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = Status225
                CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()
#End Region

                '5.-Finding the CADPoints having the greatest distance to the Start Point of AutoMoveLine
                '----------------------------------------------------------------------------
                Dim HighestCADPointInMoveUpDirection = CADPointsPresenter.FindHighestCADPoint(CADPointsPresenter.LCVCADPointsOnLine, RetractLine.Vector)
                If HighestCADPointInMoveUpDirection Is Nothing Then
                    ' Without a highest CAD point the whole list is replaced by stepped
                    ' candidates, which also discards a direct line added earlier.
                    AutoMoveLines = CreateMoveLineCandidatesNew(AutoMoveLinePresenter, "MoveLine", RetractLine.Vector)
                Else
                    'Wir haben einen Gemeinsamen Punkt: Wir erstellen eine Moveline auf dem 'Schnittpunkt zweiter Linien: Erst nach diesem Move kommt die Moveline
                    'in der Richtung des RetractVectors
                    '2017.06.30 : Wenn eine Moveline herausgekommen ist, dann anscheinen ist der Schritt oben mit Suchen nach einem höchsten Punkt in
                    'Retractvektor Richtung OK. So wie wir es jetzt machen geht es um die Position wo dort die Retractvektor -Richtung geändert werden sollte.
                    ' Die sollte mit einem zusätzliches Kriterium bestimmt werden: Ein Halbdurchmesser Höher als der Höchste Punkt in Move Up Direction

                    'Hier gehst du als Anfang der Move un den Früchsten Pkt und als Ende der Move wieder den Früchsten Pkt  ()wird die Move verschoben; zB Verschiebst du
                    'am Ende um einen Prehit.
                    'Du bereschtinest den schnitpunkt der so verschobenen Linien mit dem RetractLine und mit dem ProjectedPrehitLine wie oben,
                    'Du hast die Moveline die einmal eine Prehitdistanz verschoben ist. Wichter: du bestimmt die MoveLine mit der Moveline zuvor verglichen werden
                    'muss um den Gefundenen Pkt zu bestimmen die um einen Prehit höher ist. : Hilfsfunktion....

                    Dim HighestCADPointPointOnAutoMovePresenter = HighestCADPointInMoveUpDirection.Point.ProjectToLine(RetractLine)
                    Dim AddPrehitValue As Integer = CInt(Me.Prehit)
                    Dim PlusOneParallelLine = New Line(HighestCADPointPointOnAutoMovePresenter + (RetractLine.Vector * AddPrehitValue), MoveLineInHighestPoint.Vector)
                    Dim StartPKtPlusOne = PlusOneParallelLine.IntersectLine(RetractLine)
                    Dim EndPKtPlusOne = PlusOneParallelLine.IntersectLine(ProjectedPrehitLine)

                    ' When the start intersection lies on the side of the retract move opposite to
                    ' the retract direction, the start is clamped to the retract move itself; an
                    ' intersection 4 units below it therefore starts the line at the retract move.
                    Dim StartPntAutoMoveLine As Point = If((StartPKtPlusOne - RetractLine.Point).ToNormalizedVector.IstGegenläufig(RetractLine.Vector), RetractLine.Point, StartPKtPlusOne)

                    ' ID such as "MOVELINE_HIGHESTPOINT_3" for Prehit 3.
                    Dim HighestPointLine = New Line(StartPntAutoMoveLine, EndPKtPlusOne) With {.ID = $"{"MoveLine_HighestPoint".ToUpper}_{AddPrehitValue}"}
                    Dim HighestPointLinePresenter = New ClsAutoMoveLinePresenter(HighestPointLine, String.Empty, Me, False)
                    AutoMoveLines.Add(HighestPointLinePresenter)

                End If


                ' The last entry is the line the final moves are computed against.
                AutoMoveLinePresenter = AutoMoveLines.Last

                SectionCutPlanePresenter = New ClsAutoMoveSectionCutPlanePresenter(MySectionCutPlane, "Section Cut Plane", Me, RetractLine.Vector)
                Dim FinalMoveLinesPresenter As New List(Of ClsAutoMoveLinePresenter)
                Dim FinalMovePointUpPresenter As Point = Nothing
                Dim FinalMovePointDownPresenter As Point = Nothing

                ' The same four values are set again inside FindFinalMovePresenters; the up vector
                ' stays the retract direction.
                SectionCutPlane = New ClsSectionCutPlane With {
                    .AutoMoveLine = AutoMoveLinePresenter.Line,
                    .PFRetractCFPrehitLine = LineBetweenRetractAndPrehitMovesPresenter.Line,
                    .MoveLineUpVector = RetractLine.Vector,
                    .Prehit = Prehit
                }

                'Final Moves
                If FindFinalMovePresenters(FinalMovePointUpPresenter, FinalMovePointDownPresenter) Then

                    Dim StartPntAutoMoveLine = AutoMoveLinePresenter.StartVektorPunktPresenter.VectorPoint.Point
                    Dim EndPntAutoMoveLine = AutoMoveLinePresenter.EndVektorPunktPresenter.VectorPoint.Point

                    ' With an up point, a line from the retract point to it is added and the
                    ' optimized line starts there instead of at the move line's start.
                    If FinalMovePointUpPresenter IsNot Nothing Then
                        Dim FinalMoveRetractMoveToAutoMoveLine = New Line(SectionCutPlane.PFRetractPoint, FinalMovePointUpPresenter) With {.ID = $"FinalMoveLineUpOnAutoLine"}
                        FinalMoveLinesPresenter.Add(New ClsAutoMoveLinePresenter(FinalMoveRetractMoveToAutoMoveLine, "", Me, False))
                        StartPntAutoMoveLine = FinalMovePointUpPresenter
                    End If

                    ' With a down point, a line from it to the prehit point is added and the
                    ' optimized line ends there instead of at the move line's end.
                    If FinalMovePointDownPresenter IsNot Nothing Then
                        Dim FinalMovePrehitMoveToAutoMoveLine = New Line(FinalMovePointDownPresenter, SectionCutPlane.CFPrehitPoint) With {.ID = $"FinalMoveLineDownOnAutoLine"}
                        FinalMoveLinesPresenter.Add(New ClsAutoMoveLinePresenter(FinalMovePrehitMoveToAutoMoveLine, "", Me, False))
                        EndPntAutoMoveLine = FinalMovePointDownPresenter
                    End If

                    ' The optimized line is added to both lists; being last in AutoMoveLines, it
                    ' becomes the line that AddAutoMovesToPCD writes.
                    Dim FinalAutoMoveLine = New Line(StartPntAutoMoveLine, EndPntAutoMoveLine) With {.ID = $"OptimizedFinalAutoMoveLine"}
                    OptimizedFinalAutoMoveLinePresenter = New ClsAutoMoveLinePresenter(FinalAutoMoveLine, "", Me, False)
                    FinalMoveLinesPresenter.Add(OptimizedFinalAutoMoveLinePresenter)
                    AutoMoveLines.Add(OptimizedFinalAutoMoveLinePresenter)

                End If

                ' Replacing the three collections raises PropertyChanged for each, so the view
                ' shows the new result.
                LinesPresenter = New ClsAutoMoveLinesPresenter(LinesToDraw)
                MoveLinesPresenter = New ClsAutoMoveLinesPresenter(AutoMoveLines)
                FinalMovesOnAutoLinePresenter = New ClsAutoMoveLinesPresenter(FinalMoveLinesPresenter)
                ' Picked again because the optimized line may have been appended after the earlier
                ' assignment.
                AutoMoveLinePresenter = AutoMoveLines.Last

                returnValue = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Finally
                Trace.WriteLine($"{methodName} : Time it takes to the method : {DateHelper.GetFormattedTimeSpan(StartTime)}")
                Trace.WriteLine($"{methodName} Done at : {DateHelper.GetFormattedTime}")
                ' Restored in Finally so an aborted computation does not leave the progress text
                ' behind.
                CAD.Parent.Application.StatusBar = previousStatusText
            End Try
            Return returnValue
        End Function

        ''' <summary>
        ''' Parameter : _FinalMovePointUp : Lot von der CFPrehitPoint auf die Autoline knapp vor dem ersten CADSchnittPkt über den FinalMovePoint kommend
        ''' Parameter : _FinalMovePointDown : Lot von der PFRetractPoint auf die Autoline knapp vor dem letzten CADSchnittpkt nach dem FinalMovePoint
        ''' </summary>
        ''' <param name="_FinalMovePointUp"></param>
        ''' <param name="_FinalMovePointDown"></param>
        ''' <returns></returns>
        Private Function FindFinalMovePresenters(ByRef _FinalMovePointUp As Point, ByRef _FinalMovePointDown As Point) As Boolean
            ' Depends on SectionCutPlanePresenter, RetractLine, AutoMoveLinePresenter and
            ' LineBetweenRetractAndPrehitMovesPresenter, all set by ComputeAutoMoveLines before
            ' the call. It reuses the cached slice and its wrapper, evaluates the CAD points, and
            ' copies the found up and down points into the ByRef parameters. Returns True when it
            ' reaches the end, False after a caught exception.
            Dim returnValue As Boolean = False
            Dim methodName As String = $"{ConstClassName} - {NameOf(FindFinalMovePresenters)}"
            Try

                Trace.WriteLine($"{methodName} : {DateHelper.GetFormattedTime}")

                CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = $"Compute FindFinalMovePresenters ...."
                CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()

                'Make sure the CAD section data is existing.....--------------------------------------------------
                CAD.Parent.Application.StatusBar = $"Compute FindFinalMovePresenters ..."
                Dim StartMakingFinalPresenters = Now()
                Dim MySectionCutPlane = SectionCutPlanePresenter.Plane
                ' The slice is taken again only when none is cached, using the plane stored in
                ' SectionCutPlanePresenter.
                If MyCadPolyLinesOnSurface Is Nothing Then
                    MyCadPolyLinesOnSurface = CAD.CADSliceEx(MySectionCutPlane.X, MySectionCutPlane.Y, MySectionCutPlane.Z,
                    MySectionCutPlane.I, MySectionCutPlane.J, MySectionCutPlane.K, 1000, True, True, 4000, 1000)
                End If

                If MyCadPolyLinesOnSurface Is Nothing Then Throw New Exception($"MyCadPolyLinesOnSurface Is Nothing")

                If WCADPolyLinesOnSurface Is Nothing Then
                    WCADPolyLinesOnSurface = New ClsWrapperCADPolyLinesOnSurface(MyCadPolyLinesOnSurface, Nothing)
                End If

                If CADPointsPresenter Is Nothing Then
                    Dim NewCADPointsPresenter As New ClsCADPointsPresenter(WCADPolyLinesOnSurface)
                End If

                SectionCutPlane = New ClsSectionCutPlane With {
                    .MoveLineUpVector = RetractLine.Vector,
                    .AutoMoveLine = AutoMoveLinePresenter.Line,
                    .PFRetractCFPrehitLine = LineBetweenRetractAndPrehitMovesPresenter.Line,
                    .Prehit = Prehit
                }
                'Die nachfolgenden werden gleich als Schnittpunkte der Section Cut Plane mit der Autoline berechnet: Gleich im Anschluss
                Dim FinalMovePointToFilter = SectionCutPlane.PFRetractCFPrehitLine.Point - (2 * Prehit * SectionCutPlane.MoveLineUpVector)
                Dim FinalMovePointLine = New Line(FinalMovePointToFilter, SectionCutPlane.PFRetractCFPrehitLine.Vector, SectionCutPlane.PFRetractCFPrehitLine.Length, "")

                ' When no CAD points on the line exist yet, the distances are computed from the
                ' section cut plane; otherwise every point on the line is examined against the
                ' filter line, the points of interest become a new view, and the line is examined
                ' for final moves.
                If CADPointsPresenter.LCVCADPointsOnLine Is Nothing Then
                    CADPointsPresenter.ComputeAutoMoveDistances(SectionCutPlane, CAD)
                Else
                    Dim CADPointsOfInterestPresenter As New List(Of ClsWrapperCadPointOnSurface)

                    For Each CADPointPresenter As ClsWrapperCadPointOnSurface In CADPointsPresenter.LCVCADPointsOnLine
                        CADPointsPresenter.ExamineCADPointDepper(CADPointPresenter, SectionCutPlane.MoveLineUpVector, SectionCutPlane.AutoMoveLine, FinalMovePointLine, CADPointsOfInterestPresenter)
                    Next
                    CADPointsPresenter.LCVCADPointsOfInterest = New ListCollectionView(CADPointsOfInterestPresenter)
                    CADPointsPresenter.ExamineLineForFinalMoves(SectionCutPlane)
                End If

                ' The ByRef parameters are only written when a point was found, so the caller
                ' keeps Nothing otherwise; the point taken is each point's OnAutoLine point.
                If CADPointsPresenter.WFinalMovePointUp IsNot Nothing Then _FinalMovePointUp = CADPointsPresenter.WFinalMovePointUp.OnAutoLine.Point
                If CADPointsPresenter.WFinalMovePointDown IsNot Nothing Then _FinalMovePointDown = CADPointsPresenter.WFinalMovePointDown.OnAutoLine.Point

                ' Hands all CAD points to the CAD access view for display.
                CADAccessView.LCV_AllCADPoints = CADPointsPresenter.LCV_AllCADPoints

                Trace.WriteLine($"{methodName} : Time it takes to wrapp the {CADPointsPresenter.LCV_AllCADPoints.Count} CAD points = {DateHelper.GetFormattedTimeSpan(StartMakingFinalPresenters)}")


                Trace.WriteLine($"{methodName} Done at : {DateHelper.GetFormattedTime}")


                returnValue = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function

        ''' <summary>
        ''' Writes at most two move points, the start and end of AutoMoveLinePresenter, each only
        ''' when it lies clearly beyond the retract or prehit distance. Returns True when it reaches
        ''' the end and False after a caught exception.
        ''' </summary>
        Public Function AddAutoMovesToPCD() As Boolean
            Dim returnValue As Boolean = False
            Dim methodName As String = $"{ConstClassName} - {NameOf(AddAutoMovesToPCD)}"
            Try

                Trace.WriteLine($"{NameOf(AddAutoMovesToPCD)} : {DateHelper.GetFormattedTime}")

                If AutoMoveLinePresenter Is Nothing Then
                    Trace.WriteLine($"{NameOf(AddAutoMovesToPCD)} : {NameOf(FinalAutoMoveLinePresenter)} Is Nothing")
                    Throw New Exception($"{NameOf(FinalAutoMoveLinePresenter)} Is Nothing")
                End If

                Trace.WriteLine($"FinalAutoMoveLineStart : {AutoMoveLinePresenter.StartVektorPunktPresenter.ToString}")
                Trace.WriteLine($"FinalAutoMoveLineEnd : {AutoMoveLinePresenter.EndVektorPunktPresenter.ToString}")

                Dim AddedValuePreviousFeature = TDiam
                Dim AddedValue As Double = TDiam
                ' The command found for the current feature is passed to each AddMovePointToPCD
                ' call as its reference.
                Dim CFCmd = CurrentFeature.Uid.FindCommandAndPositionCursorAboveIt
                ' Lines from each feature's theoretical centre along its theoretical vector, with
                ' lengths Retract and Prehit, used to measure how far out the move points lie.
                Dim RetractMoveLine = New Line(PreviousFeature.TheoCenter, PreviousFeature.TheoCenter + (Retract * PreviousFeature.TheoVector))
                Dim PrehitMoveLine = New Line(CurrentFeature.TheoCenter, CurrentFeature.TheoCenter + (Prehit * CurrentFeature.TheoVector))
                ' Distance of the projected start point from the previous theoretical centre;
                ' Lenght is a magnitude, so a projection below the centre also gives a positive
                ' value.
                Dim DistanceStartMovePointToRetract = (AutoMoveLinePresenter.StartVektorPunktPresenter.VectorPoint.Point.ProjectToLine(RetractMoveLine) - PreviousFeature.TheoCenter).Lenght
                Dim DistanceEndMovePointToPrehit = (AutoMoveLinePresenter.EndVektorPunktPresenter.VectorPoint.Point.ProjectToLine(PrehitMoveLine) - CurrentFeature.TheoCenter).Lenght
                ' A point is written only when it lies more than TDiam beyond the retract (or
                ' prehit) distance; with Retract 5 and TDiam 3, a distance of 9 (excess 4) writes
                ' the point and 7 (excess 2) does not.
                If DistanceStartMovePointToRetract - Retract > AddedValue Then AutoMoveLinePresenter.StartVektorPunktPresenter.AddMovePointToPCD(CFCmd)
                If DistanceEndMovePointToPrehit - Prehit > AddedValue Then AutoMoveLinePresenter.EndVektorPunktPresenter.AddMovePointToPCD(CFCmd)

                Trace.WriteLine($"{NameOf(AddAutoMovesToPCD)} Done at : {DateHelper.GetFormattedTime}")

                returnValue = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function


#Region "Commands"
        ''' <summary>
        ''' Every command below follows the same pattern: a lazily created RelayCommand, a handler
        ''' that switches the cursor and traces start and end, and a can-execute function.
        ''' </summary>
        Private _Command_ResetAllCADPointsList As RelayCommand.RelayCommand

        Public ReadOnly Property Command_ResetAllCADPointsList As RelayCommand.RelayCommand
            Get
                If _Command_ResetAllCADPointsList Is Nothing Then
                    _Command_ResetAllCADPointsList = New RelayCommand.RelayCommand(AddressOf __Command_ResetAllCADPointsList, AddressOf CanCommand_ResetAllCADPointsList)
                End If
                Return _Command_ResetAllCADPointsList
            End Get
        End Property
        ''' <summary>
        ''' Replaces LCVAutoMoveVectorPoints with a view over a collection copied from an empty one,
        ''' so the new view is always empty.
        ''' </summary>
        Private Sub __Command_ResetAllCADPointsList(ByVal obj As Object)
            SwitchTheCursor(Cursors.Wait)
            Trace.WriteLine($"{NameOf(Command_ResetAllCADPointsList)} : {DateHelper.GetFormattedTime}")

            Dim VPoints As New ObservableCollection(Of ClsAutoMoveVectorPointsPresenter)
            Dim VPointsObservable As New ObservableCollection(Of ClsAutoMoveVectorPointsPresenter)(VPoints)
            LCVAutoMoveVectorPoints = New ListCollectionView(VPointsObservable)
            LCVAutoMoveVectorPoints.Refresh()

            Trace.WriteLine($"{NameOf(Command_ResetAllCADPointsList)} Done at : {DateHelper.GetFormattedTime}")
            SwitchTheCursor(Cursors.Arrow)
        End Sub

        Private Function CanCommand_ResetAllCADPointsList(ByVal obj As Object) As Boolean
            Return True
        End Function

        Private _Command_CreateAutoMoveGroup As RelayCommand.RelayCommand

        Public ReadOnly Property Command_CreateAutoMoveGroup As RelayCommand.RelayCommand
            Get
                If _Command_CreateAutoMoveGroup Is Nothing Then
                    _Command_CreateAutoMoveGroup = New RelayCommand.RelayCommand(AddressOf __Command_CreateAutoMoveGroup, AddressOf CanCommand_CreateAutoMoveGroup)
                End If
                Return _Command_CreateAutoMoveGroup
            End Get
        End Property

        Private Sub __Command_CreateAutoMoveGroup(ByVal obj As Object)
            SwitchTheCursor(Cursors.Wait)
            Trace.WriteLine($"{NameOf(Command_CreateAutoMoveGroup)} : {DateHelper.GetFormattedTime}")

            ' Wraps the existing group or creates a new one; see
            ' AddAutoMoveGroupIfNotPresentAlready.
            AddAutoMoveGroupIfNotPresentAlready()

            Trace.WriteLine($"{NameOf(Command_CreateAutoMoveGroup)} Done at : {DateHelper.GetFormattedTime}")
            SwitchTheCursor(Cursors.Arrow)
        End Sub

        Private Function CanCommand_CreateAutoMoveGroup(ByVal obj As Object) As Boolean
            ' Enabled only when no command named GroupID exists; reading the property also
            ' refreshes CmdGroupStart.
            Return Not IsGroupAutoMovePresentAlready
        End Function

        Private _Command_CreateAutoMoves As RelayCommand.RelayCommand

        Public ReadOnly Property Command_CreateAutoMoves As RelayCommand.RelayCommand
            Get
                If _Command_CreateAutoMoves Is Nothing Then
                    _Command_CreateAutoMoves = New RelayCommand.RelayCommand(AddressOf __Command_CreateAutoMoves, AddressOf CanCommand_CreateAutoMoves)
                End If
                Return _Command_CreateAutoMoves
            End Get
        End Property

        Private Sub __Command_CreateAutoMoves(ByVal obj As Object)
            SwitchTheCursor(Cursors.Wait)
            Trace.WriteLine($"{NameOf(Command_CreateAutoMoves)} : {DateHelper.GetFormattedTime}")

            ' The moves are written only when the highest point is at least TDiam away from the
            ' direct line; with TDiam 3, a distance of 2.9 writes nothing. Both writes go against
            ' the current feature's command.
            Dim cmd = CurrentFeature.Uid.FindCommandAndPositionCursorAboveIt
            If HighestPointPresenter.VectorPoint.Point.DistanceToLine(DirectLineBetweenFeaturesPresenter.Line) >= TDiam Then
                LinePrehitHighestPointPresenter.StartVektorPunktPresenter.Command_WriteMoveCommand.Execute(cmd)
                LinePrehitHighestPointPresenter.EndVektorPunktPresenter.Command_WriteMoveCommand.Execute(cmd)
            End If

            Trace.WriteLine($"{NameOf(Command_CreateAutoMoves)} Done at : {DateHelper.GetFormattedTime}")
            SwitchTheCursor(Cursors.Arrow)
        End Sub

        Private Function CanCommand_CreateAutoMoves(ByVal obj As Object) As Boolean
            ' Enabled only while LinePrehitHighestPointPresenter is set.
            Return LinePrehitHighestPointPresenter IsNot Nothing
        End Function
        Private _Command_Recalculate As RelayCommand.RelayCommand

        Public ReadOnly Property Command_Recalculate As RelayCommand.RelayCommand
            Get
                If _Command_Recalculate Is Nothing Then
                    _Command_Recalculate = New RelayCommand.RelayCommand(AddressOf __Command_Recalculate, AddressOf CanCommand_Recalculate)
                End If
                Return _Command_Recalculate
            End Get
        End Property

        Private Sub __Command_Recalculate(ByVal obj As Object)
            SwitchTheCursor(Cursors.Wait)
            Trace.WriteLine($"{NameOf(Command_Recalculate)} : {DateHelper.GetFormattedTime}")

            ' Reruns the full computation with the unchanged features, distances and tip diameter.
            ComputeAutoMoveLines()

            Trace.WriteLine($"{NameOf(Command_Recalculate)} Done at : {DateHelper.GetFormattedTime}")
            SwitchTheCursor(Cursors.Arrow)
        End Sub

        Private Function CanCommand_Recalculate(ByVal obj As Object) As Boolean
            Return True
        End Function

        Private _Command_Command_AddAutoMovesToPCD As RelayCommand.RelayCommand

        Public ReadOnly Property Command_AddAutoMovesToPCD As RelayCommand.RelayCommand
            Get
                If _Command_Command_AddAutoMovesToPCD Is Nothing Then
                    _Command_Command_AddAutoMovesToPCD = New RelayCommand.RelayCommand(AddressOf __Command_AddAutoMovesToPCD, AddressOf CanCommand_AddAutoMovesToPCD)
                End If
                Return _Command_Command_AddAutoMovesToPCD
            End Get
        End Property

        Private Sub __Command_AddAutoMovesToPCD(ByVal obj As Object)
            SwitchTheCursor(Cursors.Wait)
            Trace.WriteLine($"{NameOf(Command_AddAutoMovesToPCD)} : {DateHelper.GetFormattedTime}")

            AddAutoMovesToPCD()

            Trace.WriteLine($"{NameOf(Command_AddAutoMovesToPCD)} Done at : {DateHelper.GetFormattedTime}")
            SwitchTheCursor(Cursors.Arrow)
        End Sub

        Private Function CanCommand_AddAutoMovesToPCD(ByVal obj As Object) As Boolean
            ' Enabled only after a computation has left a move line.
            Return AutoMoveLinePresenter IsNot Nothing
        End Function

        Private _Command_DeleteAutoMoveGroup As RelayCommand.RelayCommand

        Public ReadOnly Property Command_DeleteAutoMoveGroup As RelayCommand.RelayCommand
            Get
                If _Command_DeleteAutoMoveGroup Is Nothing Then
                    _Command_DeleteAutoMoveGroup = New RelayCommand.RelayCommand(AddressOf __Command_DeleteAutoMoveGroup, AddressOf CanCommand_DeleteAutoMoveGroup)
                End If
                Return _Command_DeleteAutoMoveGroup
            End Get
        End Property

        Private Sub __Command_DeleteAutoMoveGroup(ByVal obj As Object)
            SwitchTheCursor(Cursors.Wait)
            Trace.WriteLine($"{NameOf(Command_DeleteAutoMoveGroup)} : {DateHelper.GetFormattedTime}")

            ' Uses CmdGroupStart as refreshed by the can-execute check, which requires the group
            ' to exist; after deleting the group the move lines and the section cut plane are
            ' cleared where present.
            Dim GroupStartUID = New ClsUID(CmdGroupStart, Cmds)
            Dim GroupToDelete = New ClsGroup(GroupStartUID, Cmds)
            GroupToDelete.Delete()
            MoveLinesPresenter?.ClearAll()
            SectionCutPlanePresenter?.ClearAll()

            Trace.WriteLine($"{NameOf(Command_DeleteAutoMoveGroup)} Done at : {DateHelper.GetFormattedTime}")
            SwitchTheCursor(Cursors.Arrow)
        End Sub

        Private Function CanCommand_DeleteAutoMoveGroup(ByVal obj As Object) As Boolean
            Return IsGroupAutoMovePresentAlready
        End Function

        Private _Command_WriteGenericLine As RelayCommand.RelayCommand

        Public ReadOnly Property Command_WriteGenericLine As RelayCommand.RelayCommand
            Get
                ' IsBusy is a local captured by the can-execute lambda and never changes, so the
                ' command is always enabled.
                Dim IsBusy As Boolean = False
                If _Command_WriteGenericLine Is Nothing Then
                    ' The command parameter is cast to a Line; a parameter of another type makes
                    ' CType throw.
                    _Command_WriteGenericLine = New RelayCommand.RelayCommand(Sub(obj) __Command_WriteGenericLine(CType(obj, Common.Math.WAI.Line)),
                                                                             Function(obj) Not IsBusy)
                End If
                Return _Command_WriteGenericLine
            End Get
        End Property

        Private Sub __Command_WriteGenericLine(ByVal Line As Common.Math.WAI.Line)
            SwitchTheCursor(Cursors.Wait)
            Trace.WriteLine($"{NameOf(Command_WriteGenericLine)} : {DateHelper.GetFormattedTime}")

            ' The line is written relative to the current feature's command, with the line's ID as
            ' its name.
            Dim ApplicationCommand = CurrentFeature.Uid.FindCommandAndPositionCursorAboveIt
            ApplicationCommand = Line.WriteGenericLine(ApplicationCommand, Line.ID)

            Trace.WriteLine($"{NameOf(Command_WriteGenericLine)} Done at : {DateHelper.GetFormattedTime}")
            SwitchTheCursor(Cursors.Arrow)
        End Sub
#End Region

#Region "Workarounde erase As soon as Threading Is fixed"
        ''' <summary>
        ''' The cursor is not changed here: a SwitchCursor message is sent through the default
        ''' weak-reference messenger, and with no recipient registered nothing changes.
        ''' </summary>
        Public Sub SwitchTheCursor(_Cursor As Cursor)
            Dim methodName As String = $"{ConstClassName} - {NameOf(SwitchTheCursor)}"
            Try
                Dim Mess = New Messages.SwitchCursor(_Cursor)
                'Send the message to the CSVFeaturesView which knows how to switch the Cursors
                CommunityToolkit.Mvvm.Messaging.WeakReferenceMessenger.Default.Send(Mess)
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Returns True both when the group already exists and when a new one is created; False
        ''' only after a caught exception.
        ''' </summary>
        Public Function AddAutoMoveGroupIfNotPresentAlready() As Boolean
            Dim returnValue As Boolean = False
            Dim methodName As String = $"{ConstClassName} - {NameOf(AddAutoMoveGroupIfNotPresentAlready)}"
            Try
                returnValue = IsGroupAutoMovePresentAlready ' True if already present

                ' Reading the property again refreshes CmdGroupStart before the existing group is
                ' wrapped.
                If IsGroupAutoMovePresentAlready Then
                    Dim GroupStartUID = New ClsUID(CmdGroupStart, Cmds)
                    WGroupAutoMove = New ClsGroup(CType(GroupStartUID, Command), Cmds, GroupID)
                    Return True
                Else
                    ' A new group starts at the current feature's command and is named GroupID.
                    Dim GroupStart = CurrentFeature.Uid.FindCommandAndPositionCursorAboveIt
                    WGroupAutoMove = New ClsGroup(GroupStart, Cmds, GroupID)
                    returnValue = True
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return returnValue
        End Function

#Region "IAvalonDockImplementation"
        ''' <summary>
        ''' Plain auto-property for the docking framework; nothing in this class sets it.
        ''' </summary>
        Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId
        Protected _IconSource As ImageSource

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Every pane property setter below, and the collection setters above, raise
        ''' PropertyChanged through this method.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Set by InitializeViewModel; stays Nothing when the image conversion fails.
        ''' </summary>
        Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource
            Set(value As ImageSource)
                _IconSource = value
                OnPropertyChanged(NameOf(IconSource))
            End Set
            Get
                Return _IconSource
            End Get
        End Property
        Protected _IsSelected As Boolean

        Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged(NameOf(IsSelected))
            End Set
            Get
                Return _IsSelected
            End Get
        End Property

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsActive As Boolean

        Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged(NameOf(IsActive))
            End Set
            Get
                Return _IsActive
            End Get
        End Property

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Title As String = "Auto Move"

        ''' <summary>
        ''' Starts as "Auto Move" and is replaced by InitializeViewModel.
        ''' </summary>
        Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
            Set(value As String)
                _Title = value
                OnPropertyChanged(NameOf(Title))
            End Set
            Get
                Return _Title
            End Get
        End Property

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = True

        ''' <summary>
        ''' Starts as True, so the pane can be closed unless a caller changes it.
        ''' </summary>
        Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged(NameOf(CanClose))
            End Set
            Get
                Return _CanClose
            End Get
        End Property

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False

        ''' <summary>
        ''' Starts as False; nothing in this class sets it to True.
        ''' </summary>
        Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged(NameOf(IsVisible))
            End Set
            Get
                Return _IsVisible
            End Get
        End Property
#End Region

    End Class

End Namespace
