' Implements the measuring, mapping and alignment command handlers of a feature-and-operation view
' model, each Execute handler paired with a CanExecute predicate, many of which simply require
' IsSingleFeatureSelected. The handlers take the Commands collection of the active part program
' from VM_PCD, position the insertion cursor and then write hit patterns, coordinate-system panes
' or vector points for a feature, with most of them turning any exception into a warning box.
' Flipped variants set IsMarkedForFlipVector before the shared write path runs, so that flag has
' to be in place first. The window cursor and progress bar two are shared UI state; they are reset
' in Finally blocks and made visible with PresenterServices.PumpEvents.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports CSVConverter.Common
Imports Common.CSVFeatures.Interfaces
Imports Common.CSVFeatures.Validation
Imports Common.Math

Imports CSVToPCDConverter.ViewModel.Messages
Imports Common.PCDWrapper.SharedClasses
Imports Common.BasisKlassen
Imports GongSolutions.Wpf.DragDrop
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVConverter.Viewmodel.Base
Imports Common.Helper.UIBehaviours.ExpanderBehaviors
Imports CSVToPCDConverter_NS.ViewModel.LCV
Imports Common.BasisKlassen.RelayCommand
Imports CSVToPCDConverter_NS.ViewModel.IPP_DMS
Imports Common.Localization
Imports CSVToPCDConverter.ViewModel.IPP_DMS
Imports Common.ProcessThePPMR
Imports CSVToPCDConverter_NS.ViewModel.DXFElementsList
Imports Common.MessageWriterToLogAndDebug
Imports Common.WpfCustomControlLib
Imports Common.ProcessINSFile


Namespace ViewModel



Partial Public Class ViewModel_FeatureAndOperation
    Inherits ViewModelBase_Feature

    Implements IViewModel_CSVFeature
    Implements Common.BasisKlassen.Interfaces.Interface_AlignmentStatus
    Implements Common.SerializableCommentClasses.Interfaces.IMappenItem
    Implements IDropTarget
    Implements IHasIsExpanded

#Region "Fields"

#End Region ' Fields

#Region "Properties"



#End Region

#Region "Commands"

#Region "Command_RemoveFeatureFromPCD"


    ''' <summary>
    ''' Clears the feature's mapping link, then removes the feature. The mapping entry whose PCD UID
    ''' pair (hi, lo) matches this feature's IPEUidMappen pair is reset to -1/-1 and the mapping
    ''' comment in the active part program is rewritten. Only after that is the feature removed and
    ''' the ordered list views refreshed. A value of -1 in either half means not mapped, so a
    ''' feature that is already unmapped goes straight to removal.
    ''' </summary>
    Private Sub OnClickExecute_Command_RemoveFeatureFromPCD(ByVal SelectedFeaturePresenter As ViewModel_FeatureAndOperation)
        Dim caption As String = String.Format("{0} - {1}", ConstClassName, "Command_RemoveFeatureFromPCD")
        Try
            ResetChangeStatus()

            'Find the corresponding mappen part to the ipe feature
            If IPEUidMappen IsNot Nothing AndAlso IPEUidMappen.PCDUidHi <> -1 AndAlso IPEUidMappen.PCDUidLo <> -1 Then
                If Not CSVFeaturesPresenter Is Nothing AndAlso Not CSVFeaturesPresenter.MappenItems Is Nothing Then
                    Dim MappenItemList = CSVFeaturesPresenter.MappenItems.IPEMappedItemList
                    ' SingleOrDefault throws if two entries share the same UID pair; that ends in
                    ' the warning box and the feature is not removed. When nothing matches, the
                    ' result is Nothing and only the mapping update is skipped.
                    Dim MappenItemFound = (From feat In MappenItemList Where feat.PCDUidHi = IPEUidMappen.PCDUidHi AndAlso feat.PCDUidLo = IPEUidMappen.PCDUidLo).SingleOrDefault
                    If Not MappenItemFound Is Nothing Then
                        Dim indexOfFeatureFound = MappenItemList.IndexOf(MappenItemFound)

                        With CSVFeaturesPresenter.MappenItems.IPEMappedItemList(indexOfFeatureFound)
                            .PCDUidHi = -1
                            .PCDUidLo = -1
                        End With
                        ' The mapping comment is rebuilt from the whole MappenItems object, so the
                        ' entry has to be reset before this call for the comment to stop linking
                        ' the feature.
                        ClsInspectionPlanMappen.UpdateMappenComment(CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Commands, CSVFeaturesPresenter.MappenItems)
                    End If
                End If
            End If

            RemoveFeatureFromPCD()
            VM_FeaturesAndOperationsInExecutionOrder.UpdateAll_ListCollectionViews()

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' Runs whether the removal succeeded or failed, so the cursor never stays in a busy
            ' state.
            VM_CSVFeatures.VM_MainWindow.Cursor = Input.Cursors.Arrow
            PresenterServices.PumpEvents()
        End Try
    End Sub

    Private Function OnCanExecute_Command_RemoveFeatureFromPCD(
                    ByVal SelectedFeaturePresenter As ViewModel_FeatureAndOperation) As Boolean

        ' A Nothing argument disables the command, as does a feature that is not found in the
        ' active measurement routine, even when exactly one feature is selected.
        Return IsSingleFeatureSelected() AndAlso (SelectedFeaturePresenter IsNot Nothing AndAlso SelectedFeaturePresenter.IsPresentInTheActiveMessurementRoutine())
    End Function

#End Region 'Remove_FeatureFromPCD

#Region "Command_GIVectorPointToPCD"


    ''' <summary>
    ''' An argument whose text is "Flipped" marks the currently selected item in execution order for
    ''' vector flip, which is not necessarily Me. The features are then marked and the writing is
    ''' left to the shared Command_WritePOVectorPoints, which is executed with Nothing.
    ''' </summary>
    Private Sub OnClickExecute_Command_VectorPointToPCD(ByVal obj As Object)
        Dim caption As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Command_VectorPointToPCD")
        Try
            If obj IsNot Nothing AndAlso String.Equals(obj.ToString, "Flipped") Then
                VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.SelectedItem.IsMarkedForFlipVector = True
            End If

            Me.MarkSelectedAndUnmarkFeaturesThatAreAlreadyPresentInMR()
            Me.VM_CSVFeatures.VM_Commands.Command_WritePOVectorPoints.Execute(Nothing)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Line presenters are never allowed. A feature with an LCV calculation view is allowed only
    ''' when it is the highest point, and every other feature falls back to the single-selection
    ''' rule. Example: IPESingleView is present, there is no line presenter, the LCV view is set and
    ''' IsIPEHighestPoint is False, so the result is False even with one feature selected.
    ''' </summary>
    Private Function OnCanExecute_Command_GIVectorPointToPCD() As Boolean

        If Me.IppDmsFeatureView IsNot Nothing AndAlso Me.IppDmsFeatureView.IPESingleView IsNot Nothing Then
            If Me.IppDmsFeatureView.IPELinePresenter IsNot Nothing Then
                Return False
            End If

            If Me.IppDmsFeatureView.IPESingleView.LCVCalculationNominalElementsView IsNot Nothing Then
                If Me.IppDmsFeatureView.IppDMSFeature.IsIPEHighestPoint Then
                    Return True
                End If
                Return False
            End If
        End If

        Return IsSingleFeatureSelected()

    End Function

#End Region 'Command_GIVectorPointToPCD
#Region "Command_VWMPToPCD"


    ''' <summary>
    ''' Prepares the same way as the vector point command. The writing is then done by a new
    ''' ClsWritePCDCommands built over CSVFeaturesPresenter, with False passed to
    ''' WritePCDCommandsAsync.
    ''' </summary>
    Private Sub OnClickExecute_Command_VWMPToPCD(ByVal obj As Object)
        Dim caption As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Command_VWMPToPCD")
        Try
            If obj IsNot Nothing AndAlso String.Equals(obj.ToString, "Flipped") Then
                VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.SelectedItem.IsMarkedForFlipVector = True
            End If

            Me.MarkSelectedAndUnmarkFeaturesThatAreAlreadyPresentInMR()

            Dim WriteToPCD = New ClsWritePCDCommands(Me.CSVFeaturesPresenter)
            ' The write runs on a pool thread and the task is not awaited, so exceptions from
            ' WritePCDCommandsAsync never reach this Catch; the Catch covers only the marking
            ' steps.
            Task.Run(Function() WriteToPCD.WritePCDCommandsAsync(False))

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' The "Flipped" variant is disabled for features that have an LCV calculation nominal view.
    ''' The unflipped variant, and features without that view, need only a single selection.
    ''' </summary>
    Private Function OnCanExecute_Command_VWMPToPCD(ByVal obj As Object) As Boolean

        If obj IsNot Nothing AndAlso String.Equals(obj.ToString, "Flipped") _
            AndAlso Me.IppDmsFeatureView IsNot Nothing AndAlso Me.IppDmsFeatureView.IPESingleView IsNot Nothing _
            AndAlso Me.IppDmsFeatureView.IPESingleView.LCVCalculationNominalElementsView IsNot Nothing Then

            Return False
        End If

        Return IsSingleFeatureSelected()

    End Function

#End Region 'Command_VWMPToPCD
#Region "Command_CreateFeatureCoordinateSystem"


    ''' <summary>
    ''' Builds a hit pattern for the passed feature view to obtain its hole parameters, then adds an
    ''' alignment matrix pane for their KS to the workspace. Without an active part program, or when
    ''' MP is Nothing, the handler returns silently without showing a pane.
    ''' </summary>
    Private Sub OnClickExecute_Command_CreateFeatureCoordinateSystem(ByVal obj As Object)
        Dim caption As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Command_CreateFeatureCoordinateSystem")
        Try

            ' A missing argument breaks into an attached debugger and then still fails the null
            ' check below, ending in the warning box.
            If obj Is Nothing AndAlso System.Diagnostics.Debugger.IsAttached Then
                System.Diagnostics.Debugger.Break()
            End If

            Dim FeatureAndOprView = TryCast(obj, ViewModel_FeatureAndOperation)

            ' TryCast returns Nothing for any argument that is not a
            ' ViewModel_FeatureAndOperation. With the ?. operator, a missing view and a missing
            ' CSVFeature both throw here.
            ArgumentNullException.ThrowIfNull(FeatureAndOprView?.CSVFeature, NameOf(FeatureAndOprView) & "?." & NameOf(FeatureAndOprView.CSVFeature))

            If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then Exit Sub

            Dim oCommands As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands

            ArgumentNullException.ThrowIfNull(FeatureAndOprView.CSVFeature, NameOf(FeatureAndOprView) & "." & NameOf(FeatureAndOprView.CSVFeature))
            ' The feature receives the active Commands before the cursor is positioned and the hit
            ' pattern is built from it.
            FeatureAndOprView.CSVFeature.Cmds = oCommands

            ' Moves the insertion point according to the settings for an alignment; the command
            ' this returns is not used by this handler.
            ProcessINSFile.PositionCursor.BasedOnSettings(oCommands, VM_CSVFeatures.VM_CSVSettings.CSVSettings, ProcessINSFile.PositionCursor.ENUM_FOR.Alignment)

            ' obj has already passed the cast to ViewModel_FeatureAndOperation, so this branch
            ' runs only when that object's ToString returns "Flipped".
            If obj IsNot Nothing AndAlso
                String.Equals(obj.ToString, "Flipped") Then
                Me.IsMarkedForFlipVector = True

                If VM_Operation IsNot Nothing AndAlso VM_Operation.VM_CSVFeature IsNot Nothing Then
                    ' Boolean CompareTo is nonzero whenever the two flags differ. The operation's
                    ' feature must therefore already carry the same flip flag, or the handler
                    ' aborts before anything is built.
                    If Me.IsMarkedForFlipVector.CompareTo(VM_Operation.VM_CSVFeature.CSVFeature.IsMarkedForFlipVector) <> 0 Then
                        Throw New Exception("Me.IsMarkedForFlipVector.CompareTo(VM_Operation.VM_CSVFeature.CSVFeature.IsMarkedForFlipVector) <> 0")
                    End If
                End If
            End If

            ' The pattern is built from Me.CSVFeature but stored on the argument's feature; the
            ' two are the same object when the command is invoked with Me.
            FeatureAndOprView.CSVFeature.Hitpattern = New VWLochmessung.ClsHitPattern(Me.CSVFeature)

            Dim oVWLochMessung = FeatureAndOprView.CSVFeature.Hitpattern.VWLochMessung
            Dim NewHoleParameters = oVWLochMessung.MP
            If NewHoleParameters Is Nothing Then Exit Sub

            Dim alignmentMatrixPanePresenter = New ClsAlignmentMatrixPanePresenter(Me.CSVFeaturesPresenter, NewHoleParameters.KS, FeatureAndOprView.CSVFeature.CSVFeatureName)
            Me.CSVFeaturesPresenter.VM_AvalonWorkspace._files.Add(alignmentMatrixPanePresenter)
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    Private Function OnCanExecute_Command_CreateFeatureCoordinateSystem() As Boolean

        Return IsSingleFeatureSelected()

    End Function

#End Region 'Command_CreateFeatureCoordinateSystem
#Region "Command_CreateHitPattern"


    ''' <summary>
    ''' Writes a complete hit pattern for the feature into the active part program. It positions the
    ''' cursor, writes the probe, the structure labels and the nominal feature, then calculates the
    ''' measurement points and moves and writes the measurement. Progress bar two and the ClsMP
    ''' refresh callback stay active for the whole run and are reset in Finally.
    ''' </summary>
    Private Sub OnClickExecute_Command_CreateHitPattern(ByVal obj As Object)
        Dim caption As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Command_CreateHitPattern")
        Try

            If obj Is Nothing AndAlso System.Diagnostics.Debugger.IsAttached Then
                System.Diagnostics.Debugger.Break()
            End If

            Dim FeatureAndOprView = TryCast(obj, ViewModel_FeatureAndOperation)

            ArgumentNullException.ThrowIfNull(FeatureAndOprView?.CSVFeature, NameOf(FeatureAndOprView) & "?." & NameOf(FeatureAndOprView.CSVFeature))

            If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then Exit Sub

            VM_CSVFeatures.VM_MainWindow.Cursor = Input.Cursors.AppStarting

            Me.ShowProgressBarTwo("Calculating measurement points ...")
            ' ClsMP's shared callback lets the long point calculation pump UI events. It is
            ' cleared in Finally so that later calculations do not call back into this window.
            VWLochmessung.ClsMP.UIRefreshCallback = AddressOf PresenterServices.PumpEvents
            PresenterServices.PumpEvents()

            Dim oCommands As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands

            ArgumentNullException.ThrowIfNull(FeatureAndOprView.CSVFeature, NameOf(FeatureAndOprView) & "." & NameOf(FeatureAndOprView.CSVFeature))
            FeatureAndOprView.CSVFeature.Cmds = oCommands

            ' Unlike the coordinate-system command, this handler keeps the returned current
            ' command and uses it as the anchor for every write step below.
            Dim oCCCMD = ProcessINSFile.PositionCursor.BasedOnSettings(oCommands, VM_CSVFeatures.VM_CSVSettings.CSVSettings, ProcessINSFile.PositionCursor.ENUM_FOR.Alignment)

            If obj IsNot Nothing AndAlso
                String.Equals(obj.ToString, "Flipped") Then
                Me.IsMarkedForFlipVector = True

                If VM_Operation IsNot Nothing AndAlso VM_Operation.VM_CSVFeature IsNot Nothing Then
                    If Me.IsMarkedForFlipVector.CompareTo(VM_Operation.VM_CSVFeature.CSVFeature.IsMarkedForFlipVector) <> 0 Then
                        Throw New Exception("Me.IsMarkedForFlipVector.CompareTo(VM_Operation.VM_CSVFeature.CSVFeature.IsMarkedForFlipVector) <> 0")
                    End If
                End If
            End If

            FeatureAndOprView.CSVFeature.Hitpattern = New VWLochmessung.ClsHitPattern(Me.CSVFeature)

            Dim oVWLochMessung = FeatureAndOprView.CSVFeature.Hitpattern.VWLochMessung
            Dim NewHoleParameters = oVWLochMessung.MP
            If NewHoleParameters Is Nothing Then Exit Sub

            ' Write order at oCCCMD: the probe from the element vector, then VierStrukturLabel,
            ' then the nominal feature with the CAD line in nominal-hole direction.
            FeatureAndOprView.CSVFeature.Schreibe = New ProcessINSFile.ClsSchreibeNachPCD(FeatureAndOprView.CSVFeature)
            FeatureAndOprView.CSVFeature.Schreibe.Taster.VomElementvektor(oCCCMD)
            FeatureAndOprView.CSVFeature.Schreibe.Struktur.VierStrukturLabel(oCCCMD)
            FeatureAndOprView.CSVFeature.Schreibe.Feature.WriteNominalFeatureWithLineInFeatureDirection(
                oCCCMD, Me.CSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD)

            ' Set before the calculation, so the feature stays marked as partially present even if
            ' a later step throws, because the nominal part is already written by then.
            Me.IsAlreadyPresentPartially = True

            PresenterServices.PumpEvents()

            ' Points are calculated and checked for CAD access errors before BerechneMoves runs. A
            ' CAD error aborts with a localized message that names the feature.
            NewHoleParameters.BerechneMesspunkte()
            If NewHoleParameters.HasErrorsDuringAccessCAD Then
                Throw New Exception(String.Format("{0}:{1}{1}{2}", Localize.Message.Error_FeatureCannotBeWritten, Environment.NewLine, Me.CSVFeature.CSVFeatureName))
            End If
            NewHoleParameters.BerechneMoves()


            ' For plunged holes, the IsFeatureVektorGleichDurchzugsVektor flag computed by the
            ' hole measurement is copied to the operation's CSV feature view. This happens only
            ' when VM is a ViewModel_CSV_OPR.
            If FeatureAndOprView.CSVFeature.IsVWPlungedHole Then
                Dim x = TryCast(FeatureAndOprView.VM, ViewModel_CSV_OPR)
                If x IsNot Nothing Then x.VM_CSVFeature.IsFeatureVektorGleichDurchzugsVektor = oVWLochMessung.IsFeatureVektorGleichDurchzugsVektor
            End If

            ' When edge points exist, they write the measurement; otherwise the hole parameters
            ' write it. Both use their FlipDependent writer, so the flip flag set earlier decides
            ' the output.
            If NewHoleParameters.VWEdgePoints IsNot Nothing Then
                NewHoleParameters.VWEdgePoints.SchreibeFeatureMessungFlipDependent()
            Else
                NewHoleParameters.SchreibeFeatureMessungFlipDependent()
            End If

        Catch ex As Exception
            ' The cursor is reset before the modal box so the arrow already shows while the
            ' message is open; Finally resets it again afterwards.
            VM_CSVFeatures.VM_MainWindow.Cursor = Input.Cursors.Arrow
            PresenterServices.PumpEvents()
            CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            VWLochmessung.ClsMP.UIRefreshCallback = Nothing
            HideProgressBarTwo()
            VM_CSVFeatures.VM_MainWindow.Cursor = Input.Cursors.Arrow
            PresenterServices.PumpEvents()
        End Try
    End Sub
    Private Function OnCanExecute_Command_CreateHitPattern() As Boolean

        Return IsSingleFeatureSelected()

    End Function

#End Region 'Command_CreateHitPattern
#Region "Command_CreateHitPatternFlipped"


    ''' <summary>
    ''' Sets the flip flag on the passed view and then executes Command_CreateHitPattern with that
    ''' same view. The argument check here fails first when obj is missing or has no CSVFeature.
    ''' </summary>
    Private Sub OnClickExecute_Command_CreateHitPatternFlipped(ByVal obj As Object)
        Dim caption As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Command_CreateHitPatternFlipped")

        Try
            If obj Is Nothing AndAlso System.Diagnostics.Debugger.IsAttached Then
                System.Diagnostics.Debugger.Break()
            End If

            Dim FeatureAndOprView = TryCast(obj, ViewModel_FeatureAndOperation)
            ArgumentNullException.ThrowIfNull(FeatureAndOprView?.CSVFeature, NameOf(FeatureAndOprView) & "?." & NameOf(FeatureAndOprView.CSVFeature))
            FeatureAndOprView.IsMarkedForFlipVector = True

            Me.Command_CreateHitPattern.Execute(FeatureAndOprView)

        Catch ex As Exception
            VM_CSVFeatures.VM_MainWindow.Cursor = Input.Cursors.Arrow
            PresenterServices.PumpEvents()
            CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            VM_CSVFeatures.VM_MainWindow.Cursor = Input.Cursors.Arrow
            PresenterServices.PumpEvents()
        End Try

    End Sub
    Private Function OnCanExecute_Command_CreateHitPatternFlipped() As Boolean

        Return IsSingleFeatureSelected()

    End Function

#End Region 'Command_CreateHitPatternFlipped

#End Region ' Commands

#Region "Command_AlignFeaturesForFlip"


    ''' <summary>
    ''' Sets the flip flag on Me and then awaits the mapped-feature alignment. There is no Catch
    ''' here, so any failure surfaces through the returned task.
    ''' </summary>
    Private Async Function Command_AlignFeaturesForFlip(SelectedFeatAndOprView As ViewModel_FeatureAndOperation) As Task

        Me.IsMarkedForFlipVector = True

        Await Me.Command_AlignMappedFeatures(SelectedFeatAndOprView)

    End Function
    Private Function CanExecute_Command_AlignFeaturesForFlip(ByVal SelectedFeatAndOprView As ViewModel_FeatureAndOperation) As Boolean

        Return IsSingleFeatureSelected()

    End Function

#End Region ' Command_AlignFeaturesForFlip

    ''' <summary>
    ''' Uses a LocateFirstFeature to create a PCD-Command (if not exists) which contains a matrix.
    ''' The matrix is expression based on measured values during program executio. 
    ''' </summary>
    Private Async Function Command_AlignMappedFeatures(featAndOpr As ViewModel_FeatureAndOperation) As Task
        ' The alignment always runs on Me, whichever feature is passed in.
        Await AlignFeaturesAsync(FeatureAndOprView:=Me)
    End Function
    ''' <summary>
    ''' Every check stores the cast argument in TestFeatureAndOprView as a side effect. Arguments
    ''' that are not a view return False, and so does a view that is incompletely defined.
    ''' </summary>
    Private Function CanExecute_Command_AlignMappedFeatures(obj As Object) As Boolean

        TestFeatureAndOprView = TryCast(obj, ViewModel_FeatureAndOperation)
        If TestFeatureAndOprView Is Nothing Then
            Return False
        ElseIf TestFeatureAndOprView IsNot Nothing AndAlso TestFeatureAndOprView.IsIncompletlyDefined Then
            Return False
        Else
            Return True

        End If

    End Function ' Command_AlignMappedFeatures

    ''' <summary>
    ''' Reverts the mapping state of this view only: the mapped feature, the mapping flags and the
    ''' image. Unlike the remove command, it leaves the entries in MappenItems and the mapping
    ''' comment untouched.
    ''' </summary>
    Private Sub OnClickExecute_Command_UndoMappen()

        Try
            Trace.WriteLine("Command_UndoMappen")
            Me.VM_MappedFeature = Nothing
            Me.IsMarkedForMapping = False
            Me.IsMappedFully = False
            Me.Image = New BitmapImage(Common.Resources.GlobalImageSourceUriClass.remove)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Command_UndoMappen" & CStr(0), MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' The result is True exactly when IsAlreadyPresentInPP or IsVectorPointAlreadyPresentInPP is
    ''' set, whatever the part-program lookup finds.
    ''' </summary>
    Private Function CanExecute_CmdExecuteNonPresentFeature1() As Boolean

        If IsAlreadyPresentInPP OrElse IsVectorPointAlreadyPresentInPP Then
            If FileInfoPP IsNot Nothing AndAlso VM_PCD IsNot Nothing AndAlso VM_PCD.PartPrograms IsNot Nothing Then
                Dim partProgram As PCDLRN.PartProgram = VM_PCD.PartPrograms.Item(FileInfoPP.FullName)
                If partProgram IsNot Nothing Then
                    Dim isVisible As Boolean = partProgram.Visible
                    Return True
                End If
            End If
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Finds this feature's command in the active part program, scrolls to it and sets the
    ''' execution block after it. Example: a feature that is not VA and whose ID is not an item
    ''' falls back to ClsGiveMe.VectorPointCommandFromPP; if that also gives Nothing, the handler
    ''' returns without changes.
    ''' </summary>
    Private Sub CmdExecuteNonPresentFeature1(ByVal obj As Object)

        Try
            Dim commands As PCDLRN.Commands = Nothing

            If VM_PCD IsNot Nothing Then
                ' Needs a visible application with an active part program; otherwise nothing
                ' happens and no message is shown.
                If VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then
                    Exit Sub
                ElseIf Not VM_PCD.PCD.Visible Then
                    Exit Sub
                End If

                commands = VM_PCD.PCD.ActivePartProgram.Commands
            End If

            If commands Is Nothing Then
                Exit Sub
            End If

            Dim firma = VM_CSVFeatures.VM_CSVSettings.Firma

            Dim pccmd As PCDLRN.Command = Nothing

            ' For VA features the command comes from the dimension-command check in ClsVerify. A
            ' positive check that returns no command ends the handler.
            If Me.IsVA Then
                If ClsVerify.IsBMWDimensionCommandPresent(commands.Application, firma, Me, pccmd) Then
                    If pccmd Is Nothing Then
                        Exit Sub
                    End If
                End If
            Else
                pccmd = commands.Item(Me.ID)

                If pccmd Is Nothing Then
                    Dim pcdCmdWrapper = ClsGiveMe.VectorPointCommandFromPP(commands, Me.ID, firma)
                    If pcdCmdWrapper IsNot Nothing Then
                        pccmd = pcdCmdWrapper.Command
                    End If
                End If

                If pccmd Is Nothing Then Exit Sub
            End If

            Select Case Me.VM_Settings.Firma
                Case Common.CommonEnumerations.ENUM_COMPANIES.Hexagon
                    Dim vw_mpp = commands.Item(Me.ID & "_GROUP")
                Case Common.CommonEnumerations.ENUM_COMPANIES.BYD_CN, Common.CommonEnumerations.ENUM_COMPANIES.VW, Common.CommonEnumerations.ENUM_COMPANIES.BMW
                    Dim vw_mpp = commands.Item(Me.ID & "_TELRILIN")
            End Select

            Dim uid As New Common.PCDWrapper.ClsUID(pccmd)
            ' The found command is brought into view, with the cursor placed behind it, before the
            ' execution block is set.
            uid.ScrollCommandIntoViewAndPositionCursorBehindIt()

            Dim featList As New List(Of PCDLRN.Command)({pccmd})
            If featList IsNot Nothing AndAlso featList(0) IsNot Nothing Then
                ' Switches to the command's own Parent collection, so the insertion point moves
                ' inside the collection that actually holds the command.
                commands = featList(0).Parent
                commands.InsertionPointAfter(featList(0))
                Dim ccmd As PCDLRN.Command = commands.CurrentCommand
                ' The block starts and ends on the same command, so only the current command after
                ' the insertion point is marked for execution.
                commands.Parent.SetExecutionBlock(ccmd, ccmd)
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "OnClickExecute_F9",
                    MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Both alignment predicates delegate to IsCSVFeatureUseableInAlignment, so the two commands
    ''' are enabled for exactly the same CSV features.
    ''' </summary>
    Private Function CanExecute_IsCSVFeaturesInAlignmentViewThatCanBeMappedOnThatFeatureAndOprView(x As ViewModel_CSVFeature) As Boolean

        Return IsCSVFeatureUseableInAlignment(x)
    End Function

    Private Function CanExecute_Command_SendX(x As ViewModel_CSVFeature) As Boolean

        Return IsCSVFeatureUseableInAlignment(x)
    End Function

#Region "IsTemplateName"


    ''' <summary>
    ''' Ordinal, case-sensitive comparison of the alignment view's ID with this feature's ID;
    ''' Nothing on both sides also counts as a match.
    ''' </summary>
    Private Function IsTemplateName(x As ClsFeatureAndOprInAlignmentView) As Boolean

        If String.Equals(x.ID, Me.ID) Then
            Return True
        End If

        Return False
    End Function

#End Region '

#Region "IsIPEMappedItemViewsName"


    ''' <summary>
    ''' Compares the item's IPESystemID with this feature's mapped system ID; it throws if
    ''' IPEUidMappen is Nothing.
    ''' </summary>
    Private Function IsIPEMappedItemViewsName(x As Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem) As Boolean

        If String.Equals(x.IPESystemID, Me.IPEUidMappen.IPESystemID) Then
            Return True
        End If

        Return False
    End Function

#End Region '

#Region "IsIPEMappedItemViewsSystemID"


    ''' <summary>
    ''' Matches the item's IPEName against this feature's ID, using an ordinal and case-sensitive
    ''' comparison.
    ''' </summary>
    Private Function IsIPEMappedItemViewsSystemID(x As Common.SerializableCommentClasses.IPP_DMS.ClsIPEMappenItem) As Boolean

        If String.Equals(x.IPEName, Me.ID) Then
            Return True
        End If

        Return False
    End Function

#End Region ' 

    Private Function IsCommentCommandContainingID(x As Common.PCDWrapper.ClsCommandWrapper) As Boolean

        ' A plain substring test, so an ID of "P1" also matches a comment that contains "P10".
        Return x.CommentCommand.Comment.Contains(Me.ID)
    End Function

End Class ' ViewModel_FeatureAndOperation


End Namespace
