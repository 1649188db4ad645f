Option Compare Text

Imports System.Windows
Imports System.Windows.Input
Imports Common.CommonEnumerations
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.WpfCustomControlLib
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports CSVConverter.Viewmodel
Imports CSVConverter.Viewmodel.Base

Namespace ViewModel
Partial Public Class ViewModel_FeatureAndOperation
    Inherits ViewModelBase_Feature
    Implements IViewModel_CSVFeature
    Implements Common.BasisKlassen.Interfaces.Interface_AlignmentStatus
    Implements Common.SerializableCommentClasses.Interfaces.IMappenItem
    Implements GongSolutions.Wpf.DragDrop.IDropTarget
    Implements Common.Helper.UIBehaviours.ExpanderBehaviors.IHasIsExpanded

    ''' <summary>
    ''' Prüft, ob das Feature sich noch in der Aktiven Mr befindet, ggf. ist es schon in der geschaddelt
    ''' </summary>
    Public Function IsPresentInTheActiveMessurementRoutine() As Boolean
        Dim functionReturnValue As Boolean = False
        Dim strFunctionName As String = $"{ConstClassName} - IsPresentInTheActiveMessurementRoutine"

        Try

            ' Reading the active part program can throw. That case counts as not present instead
            ' of showing a message.
            Try
                If VM_PCD.ActivePartProgramm Is Nothing Then
                    Return False
                End If
            Catch exInner As Exception
                Return False
            End Try
            If VM_PCD Is Nothing OrElse VM_PCD.ActiveMessprogrammPresenter Is Nothing Then
                Return False
            End If
            Dim PP As PCDLRN.PartProgram = VM_PCD.ActiveMessprogrammPresenter.Messprogramm

            If PP Is Nothing OrElse String.IsNullOrEmpty(PP.EditWindowTextAll) Then
                Return False
            End If

            ' Um zu unterscheiden, ob es die Mr im PP wirklich nicht gibt, oder gerade ein fehler aufgetreten ist.
            ' Es kann sein, das die Datenübergabe zur aktiven PP nicht fktioniert hat.
            If VM_FileInfo_MeasurementRoutine IsNot Nothing Then
                ' If the program registered under the routine's full file name has no edit text,
                ' the feature is reported as absent without consulting the presence flags.
                Dim tmpPP As PCDLRN.PartProgram = PP.Parent?.Item(VM_FileInfo_MeasurementRoutine.FullName)
                If tmpPP IsNot Nothing AndAlso String.IsNullOrEmpty(tmpPP.EditWindowTextAll) Then
                    Return False
                End If
            End If
            ' A full, vector point or partial presence each counts as present.
            If Me.IsAlreadyPresentInPP OrElse Me.IsVectorPointAlreadyPresentInPP OrElse Me.IsAlreadyPresentPartially Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        ' Reached only after an exception; the result is then False.
        Return functionReturnValue
    End Function
    Public Overloads Shared Function ComputeAutoMove(_PrevPO As ViewModel_FeatureAndOperation, _CurrPO As ViewModel_FeatureAndOperation) As Common.Math.WAI.Point
        Dim functionReturnValue As Common.Math.WAI.Point = Nothing
        Dim strFunctionName As String = $"{ConstClassName} - ComputeAutoMove"

        Try
            ' The cursor is placed above the current feature's command first, so the retract read
            ' next is the one in effect at that point in the routine.
            Dim AppendCmdsAtCursor As PCDLRN.Command = _CurrPO.UidPCDCmd.FindCommandAndPositionCursorAboveIt()
            Dim IncRetract As Double = Schreibe_DMISLikeToPP.GetCurrentRetract(AppendCmdsAtCursor)
            ' Messpunkt auf der vorherigen RPS liegend 
            Dim _OnPlanePointPrev As Common.Math.WAI.Point = _PrevPO.FeatureCommandWrapped.WFeature.TheoCenter + IncRetract * _PrevPO.FeatureCommandWrapped.WFeature.TheoVector

            ' The plane through the lifted point keeps the previous feature's vector as its
            ' normal, so both start points end up at the same clearance height.
            Dim _OnPlanePrev As Common.Math.WAI.Plane = New Common.Math.WAI.Plane(_OnPlanePointPrev, _PrevPO.FeatureCommandWrapped.WFeature.TheoVector, "")
            ' The current feature's start point is lifted by the same retract and projected onto
            ' the previous plane. Example: a current center of (150,20,0) with vector (1,0,0) and
            ' a retract of 5 lifts to (155,20,0), which projects onto the plane z=5 as (155,20,5).
            Dim _OnPlaneFStartPointInCurrROS As Common.Math.WAI.Point = Common.Math.WAI.Structures.Point3.ProjectPointToPlane(_CurrPO.FeatureCommandWrapped.WFeature.TheoCenter + IncRetract * _CurrPO.FeatureCommandWrapped.WFeature.TheoVector, _OnPlanePrev)

            Dim APtCmds As PCDLRN.Command = Schreibe_DMISLikeToPP.GetCurrentTipCommand(AppendCmdsAtCursor)
            functionReturnValue = _OnPlaneFStartPointInCurrROS
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strFunctionName, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        ' Nothing is returned if any step throws.
        Return functionReturnValue
    End Function

    Public Overloads Function RemoveFeatureFromPCD() As Boolean
        Dim functionReturnValue As Boolean = False

        Dim strFunctionName As String = $"{ConstClassName} - RemoveFeatureFromPCD"
        Dim waitCursorShown As Boolean = False

        Try
            If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then
                Return False
            End If
            '########################################
            Dim Cmds As PCDLRN.Commands = VM_PCD.PCD.ActivePartProgram.Commands

            Dim FirstFeatureCmdOfPPWhichContainsTheFeature As PCDLRN.Command = Nothing
            Dim csvFeatureLabel = Me.CSVFeature.FeatureLabel
            Select Case VM_Settings.Firma
                Case Common.CommonEnumerations.ENUM_COMPANIES.BMW
                    Dim wrappedCmds As Common.PCDWrapper.ClsCommandsWrapper = VM_CSVFeatures.WrappedCommands
                    If wrappedCmds IsNot Nothing Then

                        ' The cached lists are built lazily. The feature list is also rebuilt when
                        ' it is empty, while the other lists are rebuilt only when they are null.
                        If wrappedCmds.FeatureListWrapped Is Nothing OrElse wrappedCmds.FeatureListWrapped.Count = 0 Then
                            wrappedCmds.FeatureListWrapped = wrappedCmds.Where(Function(x) (x.IsFeature = True)).ToList
                        End If
                        If wrappedCmds.DimensionListWrapped Is Nothing Then
                            wrappedCmds.DimensionListWrapped = wrappedCmds.Where(Function(x) (x.IsDimension)).ToList
                        End If
                        If wrappedCmds.CommentListWrapped Is Nothing Then
                            wrappedCmds.CommentListWrapped = wrappedCmds.Where(Function(x) (x.IsComment)).ToList
                        End If
                        ' The FIDES list is built from the comment list whenever it is missing.
                        If wrappedCmds.FidesCommentListWrapped Is Nothing Then
                            wrappedCmds.FidesCommentListWrapped = wrappedCmds.CommentListWrapped.Where(Function(x) (x.CommentCommand.Comment).Contains("FIDES")).ToList

                        End If
                        ' The first FIDES comment containing this ID is taken.
                        Dim cmmt = wrappedCmds.FidesCommentListWrapped.Where(Function(x) (x.CommentCommand.Comment).Contains(Me.ID)).FirstOrDefault
                    End If
                Case Common.CommonEnumerations.ENUM_COMPANIES.VW
                    Dim wrappedCmds As Common.PCDWrapper.ClsCommandsWrapper = VM_CSVFeatures.WrappedCommands
                    If wrappedCmds IsNot Nothing Then

                        If wrappedCmds.FeatureListWrapped Is Nothing OrElse wrappedCmds.FeatureListWrapped.Count = 0 Then
                            wrappedCmds.FeatureListWrapped = wrappedCmds.Where(Function(x) (x.IsFeature = True)).ToList
                        End If
                        If wrappedCmds.DimensionListWrapped Is Nothing Then
                            wrappedCmds.DimensionListWrapped = wrappedCmds.Where(Function(x) (x.IsDimension)).ToList
                        End If

                    End If
            End Select


            ' Löschen aller Befehle incl. Maßdefinitionen und Kommentaren. Vorher im PP zur Löschstelle springen.
            If Me.FeatureLabel IsNot Nothing Then
                ' The label is refreshed from the routine first, so the label names looked up
                ' below match the current program.
                Me.FeatureLabel.ReadFromMeasurementRoutine(Cmds)
            ElseIf Me.IsDeletionCandidate Then
                ' A deletion candidate without a label gets one built from its ID, so the label
                ' lookups below can run.
                Me.FeatureLabel = New Common.PCDWrapper.SharedClasses.ClsFeatureLabel("", Me.ID, "TELRILIN")
            End If
            ' The wait cursor is reset to the arrow when the method ends.
            VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Wait
            waitCursorShown = True


            ' The feature command is looked up before anything is deleted.
            FirstFeatureCmdOfPPWhichContainsTheFeature = Cmds.Item(Me.ID)
            CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()

            ' Definitionen löschen
            Dim DefID As String = "DEFINITION_" & Me.ID
            ' The definition group for this ID is deleted first.
            Dim DefnitionsCommand As PCDLRN.Command = Cmds.Item(DefID)
            If Not DefnitionsCommand Is Nothing Then
                Dim UIDDef As ClsUID = New ClsUID(DefnitionsCommand)
                UIDDef.DeleteGroup()
            End If


            Dim startLabelLogicCommand As PCDLRN.Command = Nothing ' "FBGRENZESTART_0"
            Dim endLabelLogicCommand As PCDLRN.Command = Nothing ' "FBGRENZESTEND_400"

            If Me.FeatureLabel IsNot Nothing Then ' Löschen des Label
                Dim labelStartString As String = Me.FeatureLabel.Label_S
                Dim labelEndString As String = Me.FeatureLabel.Label_E ' "FBGRENZESTEND_400"
                Dim FeatureCenterLblString As String = Me.FeatureLabel.Label_Group

                startLabelLogicCommand = Cmds.Item(Me.FeatureLabel.Label_S) ' "FBGRENZESTART_0"
                endLabelLogicCommand = Cmds.Item(Me.FeatureLabel.Label_E) ' "FBGRENZESTEND_400"

            End If

            ' When a BMW IPP label exists, every branch below returns early, so none of the later
            ' cleanup in this method, apart from the cursor reset, runs for that case.
            If Me.FeatureLabel IsNot Nothing AndAlso Me.FeatureLabel.uidLabel_BMWIppFeature IsNot Nothing Then
                If Me.FeatureLabel.uidGroupStart IsNot Nothing Then
                    ' The group is opened before it is deleted.
                    Me.FeatureLabel.uidGroupStart.OpenGroup()
                    Me.FeatureLabel.uidGroupStart.DeleteGroup()
                    Me.IsAlreadyPresentInPP = False ' false da in Aktive PP geschaddelt
                    Return True
                Else

                    If Me.VM_CSV.CSVFeature.CSVFeatureType = "DIST" AndAlso Me.VM_CSV.CSVFeature.BMWAttributes.QualityCriteria.IsDefinedWithTolerances = False Then
                        'Need this measurement, if features in ippfile but no dimensions with the same tolerances for all positions in bmw inspection file
                        Me.FeatureLabel.uidLabel_BMWIppFeature.Remove()

                        Me.IsAlreadyPresentInPP = False ' false da in Aktive PP geschaddelt
                        Return True
                    Else
                        ' Unlike the two branches above, this one leaves IsAlreadyPresentInPP
                        ' unchanged.
                        Me.FeatureLabel.uidLabel_BMWIppFeature.DeleteBMWIppFeatureFromLabelCommand(Me.ID)
                        Return True
                    End If
                End If


            ElseIf startLabelLogicCommand IsNot Nothing AndAlso endLabelLogicCommand IsNot Nothing Then
                ' The label range is removed only when both the start and end commands are found.
                Cmds.RemoveCommandRange(startLabelLogicCommand, endLabelLogicCommand)


            ElseIf FirstFeatureCmdOfPPWhichContainsTheFeature IsNot Nothing Then
                Cmds.InsertionPointAfter(FirstFeatureCmdOfPPWhichContainsTheFeature)
                ' Es bleibt ein IF FB5010 == state(2001) übrig, wenn das letzte Feature gelöscht wird, für keinen Dummy mehr übrig!
                ' auch Erstmaß muss gelöscht werden
                If VerifyIf.IsESFeatureForVW(FirstFeatureCmdOfPPWhichContainsTheFeature) Then
                    ' For an ES feature the range covers a single command, so only that command is
                    ' removed.
                    Cmds.RemoveCommandRange(FirstFeatureCmdOfPPWhichContainsTheFeature, FirstFeatureCmdOfPPWhichContainsTheFeature)
                End If
            End If

            ' The group is deleted after the range removals above.
            If Me.FeatureLabel IsNot Nothing AndAlso Me.FeatureLabel.uidGroupStart IsNot Nothing Then
                Me.FeatureLabel.uidGroupStart.DeleteGroup()
            End If

            '===========================================================
            ' Check removal of a features measurements temp cmds from a MR PP
            ' Are there temp cmds for the mearurement of the feature still present in the pp?
            Dim tmpGrpStartString As String = "TMP_GROUPSTART"
            Dim tmpGrpEndString As String = "TMP_GROUPEND"
            Dim tmpGrpStartCmd As PCDLRN.Command = Cmds.Item(tmpGrpStartString)
            Dim tmpGrpEndCmd As PCDLRN.Command = Cmds.Item(tmpGrpEndString)
            ' The temporary group is removed only when both markers are found; a single orphaned
            ' marker stays in place.
            If Not tmpGrpStartCmd Is Nothing AndAlso Not tmpGrpEndCmd Is Nothing Then
                Cmds.RemoveCommandRange(tmpGrpStartCmd, tmpGrpEndCmd)
            End If
            '===========================================================

            If Me.FeatureLabel IsNot Nothing AndAlso Me.FeatureLabel.uidLabel_Do IsNot Nothing Then
                Dim posDO As PCDLRN.Command = Me.FeatureLabel.uidLabel_Do.FindCommandFromUid
                Dim pos As PCDLRN.Command = Nothing
                ' The loop is removed up to its END, or, if there is none, up to the last END_IF
                ' of the ESP dimension.
                If Me.FeatureLabel.uidLabel_DoEnd IsNot Nothing Then
                    pos = (Me.FeatureLabel.uidLabel_DoEnd.FindCommandFromUid)
                ElseIf Me.FeatureLabel.uidLabel_ESPDimension_LastEndIf IsNot Nothing Then
                    pos = (Me.FeatureLabel.uidLabel_ESPDimension_LastEndIf.FindCommandFromUid)

                End If
                ' The removal happens only when both ends resolve to commands.
                If Not posDO Is Nothing AndAlso Not pos Is Nothing Then
                    Cmds.RemoveCommandRange(posDO, pos)
                End If

            End If

            ' löschen des PunktVektor wenn vorhanden
            Dim wrappedFeatureCmd As Common.PCDWrapper.ClsCommandWrapper = Nothing


#Region "Find and Remove subsequent MR Parts Vector Point ?"

            If IsVectorPointAlreadyPresentInPP Then
                ' is so found in EditWindowXPos in methode FindCommandInAttachedPP
                Dim UidPOPunkt As ClsUID = Nothing
                ' The UID source is chosen in this order of priority: the wrapped point, the
                ' wrapped command, then the vector point UID.
                If POPunktWrapped IsNot Nothing Then
                    UidPOPunkt = POPunktWrapped.Uid
                ElseIf WrappedCmd IsNot Nothing Then
                    UidPOPunkt = WrappedCmd.Uid
                ElseIf UidPOVektorPunkt IsNot Nothing Then
                    UidPOPunkt = UidPOVektorPunkt
                Else
                    If Debugger.IsAttached Then Debugger.Break()
                End If

                ' PoPunkte können im Norm als std teile zugewiesen werden. Damit bleibt immer ein Pointer im Norm übrig.
                If Not UidPOPunkt Is Nothing Then
                    ' Die Norm hat nur aus einem Featur der verwendet wird Std Teile
                    ' AbhängigkeitsPointer löschen: Das Unwiderrufliche is.... löschen des UID im std Teil. Danach kann es im Norm keine Fehler mehr geben.
                    ' ab V11.xx
                    RemoveStandardPartAssignment(UidPOPunkt, Cmds)

                    UidPOPunkt.Remove()
                End If
            End If

#End Region

            If TypeOf Me.VM Is ViewModel_CSV_OPR Then
                Dim OPRViewModel As ViewModel_CSV_OPR = TryCast(Me.VM, ViewModel_CSV_OPR)
                ' Delete also the OPR's Commands
                Dim CmdsWrapped() As Common.PCDWrapper.ClsCommandWrapper = Nothing
                CmdsWrapped = OPRViewModel.OPR.GetCommandRange(Cmds)
                If CmdsWrapped IsNot Nothing AndAlso CmdsWrapped(0) IsNot Nothing AndAlso CmdsWrapped(1) IsNot Nothing Then Cmds.RemoveCommandRange(CmdsWrapped(0).Command, CmdsWrapped(1).Command)

                ' what about the correspondeing Feature and Operstions, if Me is an OPR ? Es kann sein, das das angezeigte Feature schon in der PP geschaddelt ist,
                ' aber andere Featute welche zu dem OPT gehörenmich noch in der PP zu finden sind, weshalb der OPT nicht aus der Anzeige verschwinden darf.
                Dim allFeaturesInPPAndOPR As Boolean = True
                ' If any feature of the operation is still found in an attached program, the
                ' operation row stays visible.
                For Each _Feature As ClsCSVFeature In OPRViewModel.OPR.FeatureInExecutionOrder
                    FirstFeatureCmdOfPPWhichContainsTheFeature = ClsGiveMe.FeatureCmdFromAnyAttachedPP(Me, _Feature.ID, Cmds.Application)
                    If FirstFeatureCmdOfPPWhichContainsTheFeature IsNot Nothing Then
                        allFeaturesInPPAndOPR = False

                    End If
                Next
                ' The operation row is removed only when it is also a deletion candidate.
                If allFeaturesInPPAndOPR Then
                    If Me.IsDeletionCandidate Then
                        Me.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Remove(Me)
                    End If
                End If


            End If

            If Me.IsDeletionCandidate AndAlso TypeOf Me.VM Is ViewModel_CSVFeature Then
                ' what about the correspondeing Feature and Operstions, if Me is an Feature and not Operation which groups other Featurss ?
                ' das das angezeigte feature bereits in der ppgelöscht ist üvs wegen VerifyIfFeatureIsCompletelyInThisPartProgramm
                ' Es sollen alle Features einer Oper oder ein Feature einer Operation geschadelt wenn es zu löschendende operationen existieren
                Dim csvFeatureView As ViewModel_CSVFeature = TryCast(Me.VM, ViewModel_CSVFeature)
                Dim CmdsWrapped() As Common.PCDWrapper.ClsCommandWrapper = Nothing
                CmdsWrapped = csvFeatureView.CSVFeature.GetCommandRange(Cmds)
                If CmdsWrapped IsNot Nothing AndAlso CmdsWrapped(0) IsNot Nothing AndAlso CmdsWrapped(1) IsNot Nothing Then
                    ' The execution block is set to the same range before that range is removed.
                    Me.CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.SetExecutionBlock(CmdsWrapped(0).Command, CmdsWrapped(1).Command)
                    Cmds.RemoveCommandRange(CmdsWrapped(0).Command, CmdsWrapped(1).Command)
                End If
                ' The row leaves the view only when no attached program still contains this
                ' feature's ID.
                FirstFeatureCmdOfPPWhichContainsTheFeature = ClsGiveMe.FeatureCmdFromAnyAttachedPP(Me, csvFeatureView.ID, Cmds.Application)
                If FirstFeatureCmdOfPPWhichContainsTheFeature Is Nothing Then
                    Me.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Remove(Me)
                End If

            End If

            '-------------------------------------------------------------------------------------------
            Dim WrappedCommand2 As Common.PCDWrapper.ClsCommandWrapper = Nothing

            FirstFeatureCmdOfPPWhichContainsTheFeature = ClsGiveMe.FeatureCmdFromAnyAttachedPP(Me, Me.ID, Cmds.Application)
            If FirstFeatureCmdOfPPWhichContainsTheFeature IsNot Nothing Then
                wrappedFeatureCmd = New Common.PCDWrapper.ClsCommandWrapper(FirstFeatureCmdOfPPWhichContainsTheFeature, Nothing)
                Dim WrappedCmdToRemove As Common.PCDWrapper.ClsCommandWrapper = wrappedFeatureCmd
                If wrappedFeatureCmd.Cmd IsNot Nothing Then
                    Dim FestLgcAfterMacroCmd As PCDLRN.Command
                    If VM_CSVFeatures.VM_CSVSettings.Firma = Common.CommonEnumerations.ENUM_COMPANIES.BMW Then

                        ' For BMW the removal starts at the FIDES comment when one exists, so the
                        ' comment is removed together with the feature.
                        WrappedCommand2 = wrappedFeatureCmd.Uid.FindFidesCommentCommand
                        If WrappedCommand2 IsNot Nothing Then
                            WrappedCmdToRemove = WrappedCommand2
                        End If
                    End If
                    FestLgcAfterMacroCmd = wrappedFeatureCmd.WFeature.FindFeatureLocationEndDimensionCommand
                    ' Without a closing location dimension command, only the feature command
                    ' itself is removed through its UID.
                    If FestLgcAfterMacroCmd Is Nothing Then
                        wrappedFeatureCmd.Uid.Remove()
                    Else
                        Dim FestLgcAfterMacro As New ClsCommandWrapper(FestLgcAfterMacroCmd, Nothing)
                        Cmds.RemoveCommandRange(WrappedCmdToRemove.Command, FestLgcAfterMacro.Command)

                    End If

                End If
            End If


            'Remove Attributes from ID in Realationsship Collection
            Me.ResetFeatureInRoutineStatus()

            FirstFeatureCmdOfPPWhichContainsTheFeature = ClsGiveMe.FeatureCmdFromAnyAttachedPP(Me, Me.ID, Cmds.Application)
            If FirstFeatureCmdOfPPWhichContainsTheFeature IsNot Nothing Then
                wrappedFeatureCmd = New Common.PCDWrapper.ClsCommandWrapper(FirstFeatureCmdOfPPWhichContainsTheFeature, Nothing)
                If wrappedFeatureCmd.Cmd IsNot Nothing Then
                    Me.IsAlreadyPresentInPP = True
                End If
            Else
                Me.IsMarkedForWriteIt = False
                Me.IsMarkedForFlipVector = False
                ' 45 Min after a Into The Attached PPs ReadStatusFromComment-> ReadCommandsInMeasurementRoutine functions Me.Set_() is called, The Index is set
                Me.IndexInPP = INDEX_Int32MaxValue
            End If

            VerifyAndAssignNormteilIfRequested()

            VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Arrow

            CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()
            functionReturnValue = True

            ' The stored UID pair is set to -1 so the mapping no longer points at the command that
            ' was just removed.
            If Me.IPEUidMappen IsNot Nothing Then
                'RPX 28, H Deleting a Feature Causes Access Violationm Fehler from the FidesUIDItr.UID.Remove of RemoveFromAttachedPP -> By calling  Cmds.Item(Me.ID)  Was FirstFeatureCmdOfPPWhichContainsTheFeature one ofe the was deleted -> Damit 
                Me.IPEUidMappen.PCDUidHi = -1
                Me.IPEUidMappen.PCDUidLo = -1
            End If
            Me.UidPCDCmd = Nothing

            ' The mapping comment is refreshed only when inspection files are loaded.
            If CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles IsNot Nothing Then
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.UpdateMappenComment()
            End If
            '#####################################################################
        Catch ex As Exception
            ' Nach Löschen ein Feature das in Festpunkte.pp enthalten ist immer mit STOP rechnen!!!
            CustomMessageBox.Show(ex.Message, strFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            If waitCursorShown Then VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Arrow
        End Try

        ' True only when every step up to the cursor reset has run; an exception yields False.
        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Die Funktion entfernt alle Std Parts -Abhängigkeiten  VW_STANDARDPART  aus der Normteil PP!
    ''' </summary>
    Private Function RemoveStandardPartAssignment(_Uid As ClsUID, _Cmds As PCDLRN.Commands) As Boolean
        Dim functionReturnValue As Boolean
        Dim strFunctionName As String = $"{ConstClassName} - RemoveStandardPartAssignment"
        functionReturnValue = False
        Try
            ' If the UID is not found, the null command throws, the message is shown and the
            ' method returns False.
            Dim cmd As PCDLRN.Command = _Cmds.FindByUniqueID(_Uid.Hi, _Uid.Lo)
            ' Only the command directly before the point is inspected, because a standard part
            ' call sits in front of the point it assigns.
            cmd.Prev()
            If cmd.Type = PCDLRN.ENUM_CMD_TYPE.ENUM_CMD_TYPE_CATIACALL Then
                Dim cmdname As String = TryCast(cmd.GetFieldValue(PCDLRN.ENUM_FIELD_TYPES.ENUM_FIELD_TYPE_CATIA_OPTION, 1), String)
                ' String.Equals compares exactly and is case-sensitive. Option Compare Text does
                ' not apply here, so only this exact spelling is removed.
                If cmdname IsNot Nothing AndAlso String.Equals(cmdname, "TELRILIN_STANDARDPART") Then
                    cmd.Remove()
                End If
            End If
            functionReturnValue = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return functionReturnValue
    End Function
    Public Overloads Function IsCSVFeatureUseableInAlignment(CSVFeatureView As ViewModel_CSVFeature) As Boolean
        Dim functionReturnValue As Boolean = False
        Try
            ' A feature is excluded only when it is measured inside a contour point and its role
            ' starts with TELRILIN_PRE. A null role throws, shows a message and returns False.
            If CSVFeatureView.CSVFeature.IsMeasuredAsFeatureInsideAContourPoint AndAlso CSVFeatureView.RoleName.StartsWith("TELRILIN_PRE") Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Dim strFunctionName As String = $"{ConstClassName} - IsCSVFeatureUseableInAlignment"
            CustomMessageBox.Show(ex.Message, strFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return functionReturnValue

    End Function
    Public Overloads Function UpdateAlignmentStatusWithInformationFromFeatureMR(_AlignmentFeatureInMRItem As ClsAlignmentFeatureFromMeasurementRoutine) As Boolean
        Dim functionReturnValue As Boolean = False
        Dim strFunctionName As String = $"{ConstClassName} - UpdateAlignmentStatusWithInformationFromFeatureMR"
        functionReturnValue = False
        Try

            ' An empty comment leaves the existing alignment comment untouched.
            If Not String.IsNullOrEmpty(_AlignmentFeatureInMRItem.CommentOnFeature) Then
                AusrichtKommentarAufPOPunkt = _AlignmentFeatureInMRItem.CommentOnFeature
            End If

            If Me.VWFeature IsNot Nothing Then
                If Me.VWFeature.PCDCmd IsNot Nothing Then
                    Dim tmp As ClsUID = New ClsUID(Me.VWFeature.PCDCmd)
                    Me.IndexInPP = tmp.IndexInPP
                End If
            End If
            Me.IndexInPP = CInt(_AlignmentFeatureInMRItem.IndexInPP)
            ' The axis flags are only ever set to True here. Flags that are already set stay set.
            If _AlignmentFeatureInMRItem.IsRPS_Fx Then Me.IsAln_X = True
            If _AlignmentFeatureInMRItem.IsRPS_Fy Then Me.IsAln_Y = True
            If _AlignmentFeatureInMRItem.IsRPS_Fz Then Me.IsAln_Z = True

            If _AlignmentFeatureInMRItem.IsNebenRPS OrElse _AlignmentFeatureInMRItem.IsPunktZurBerechnungDerSymmetrie Then
                ' Hole Ausrichtstatus aus dem Kommentar des Features
                Call _AlignmentFeatureInMRItem.ReadStatusFromComment()
                Select Case _AlignmentFeatureInMRItem.NebenRPSAxis
                    Case ClsAlignmentFeatureFromMeasurementRoutine.ENUM_NEBENRPS_AXIS.fx
                        Me.IsAln_fx = True
                    Case ClsAlignmentFeatureFromMeasurementRoutine.ENUM_NEBENRPS_AXIS.fy
                        Me.IsAln_fy = True
                    Case ClsAlignmentFeatureFromMeasurementRoutine.ENUM_NEBENRPS_AXIS.fz
                        Me.IsAln_fz = True
                End Select

            End If
            functionReturnValue = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return functionReturnValue
    End Function

End Class
End Namespace
