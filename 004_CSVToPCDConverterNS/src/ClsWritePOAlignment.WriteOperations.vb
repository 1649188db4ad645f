' Writes an alignment into the part program's command list, using the alignment features held by
' the CSV presenter. It first loads the IPD file settings. It then checks whether any
' alignment-flagged point already exists in the part program. If one does, their IDs go into the
' message box and nothing is written. If none does, the method either writes the setup points as
' RMEAS, or builds the full alignment. The full build moves a shared cursor (i_Cmds/iCmds) to
' labelled commands of the alignment structure and inserts feature groups at each one. This method
' sets the shared fields AlignmentLabel and RPSFeaturesInX/Y/Z; currentCmd carries the insert
' position from one write step to the next.
Imports System.Windows.Threading

Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.WriteToPCD.Write_FlowControlCommands
Imports CSVConverter.Common
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_AlignmentFeatures

Partial Public Class ClsWritePOAlignment

    ''' <summary>
    ''' Runs the whole alignment write. Cancellation is checked at several points and passed on to
    ''' the caller. Any other exception is shown in a message box and is not rethrown, so the task
    ''' still completes normally.
    ''' </summary>
    Private Async Function PerformAlignmentWriteOperationsAsync(
            ByVal progress As System.IProgress(Of ClsStatusBarInfo),
            ByVal cancellationToken As System.Threading.CancellationToken
        ) As Task

        ' Used only as the caption of the exception message box in the Catch block.
        Dim funcName As String = $"{ConstClassName} - {NameOf(PerformAlignmentWriteOperationsAsync)}"

        Try
            ' Reset comes first so the count is zero even when one of the early exits below is
            ' taken.
            iFeatureCount = 0 'Reset the iFeatureCount which counts the newly written Features

            cancellationToken.ThrowIfCancellationRequested()

            'Zuerst einen Bestfit im Alignment erzeugen!
            Dim IPDFileLocation As String = CSVFeaturesPresenter.VM_CSVSettings.IPDFileName
            ' The returned value decides whether the method goes on; the IPD defaults come from
            ' the presenter's CSV features.
            Dim IPDFile = IPDDefaults.ImportIPDFileAndManageAllConditions(
                CSVFeaturesPresenter.CSVFeatures.IPDDefaults, IPDFileLocation, Avalon_Window.WindowTitle
            )

            ' With no usable IPD definition the method exits without writing anything.
            If IPDFile = IPDDefaults.ENUM_IPDFILE.NOTDEFINED Then
                Exit Function
            End If

            '20250312 Wenn eine Strukur vorhanden ist, dann nur die Punkte der benötigten Struktur ausgeben
            ' jedoch nur die der PP-Struktur zugeordneten Elemente aus dem Pointpool auch tatsächcih schreiben
            '20250718 auch nur dann schreiben, wenn es auch wirklich im pp vorhanden ist!

            '20250716 neu geschrieben, um die unnötige datenstrukturen zu umgehen
            Dim ALN_POPointList As New List(Of ICSVFeature)
            ' Keeps only points that carry an X, Y, Z or H alignment flag and already exist in the
            ' part program, either as a point or as a vector point. Points without any of these
            ' flags are skipped.
            For Each POPunkt As ViewModel_FeatureAndOperation In i_VM_AlignmentFeatures
                If POPunkt.IsAln_X OrElse POPunkt.IsAln_Y OrElse POPunkt.IsAln_Z OrElse POPunkt.IsAln_H Then
                    If POPunkt.IsAlreadyPresentInPP OrElse POPunkt.IsVectorPointAlreadyPresentInPP Then
                        ALN_POPointList.Add(POPunkt.FeatureOrOperation)
                    Else
                        Continue For
                    End If
                End If
            Next

            ' If even one flagged point already exists in the part program, no alignment is
            ' written; only the list of its IDs is shown.
            If ALN_POPointList.Count > 0 Then

                Dim msg = String.Empty
                For Each Punkt In ALN_POPointList
                    ' Every ID is followed by a line break, so IDs "P1" and "P2" give "P1" CRLF
                    ' "P2" CRLF.
                    msg &= Punkt.ID & vbCrLf
                Next

                ' The message box content is UI state, so it is changed through the dispatcher,
                ' and the call is awaited before the method returns.
                Await s_uiDispatcherService.InvokeAsync(
                    Sub()
                        ' Hier wird der Text im MessageBox-Wrapper modifiziert
                        ClsMsgBoxWrapper.MessageBox.Content = msg  'you may add any other textual information too! 
                    End Sub
                )

            Else

                ' Local name for the same command collection; the cursor moves and label lookups
                ' below use it.
                Dim iCmds = i_Cmds

                ' In RMEAS mode only the setup points are written, at the start of the insert
                ' label, and the method returns before any alignment command is created.
                If i_EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.ALS_RMEAS Then
                    Move_InsertionPointToPPLabel(CSVFeaturesPresenter.VM_CSVSettingsTELRILIN.InsertAtLabel, i_Cmds)

                    'Am 8.3. hinzugefügt - 0052
                    Dim VM_Einstellpunkte = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte
                    WritePOVectorPoints.Write_ThePOFeatures_FromBackgroundWorker(
                        VM_Einstellpunkte, ENUM_INSERT_COMMAND_AT.BEGIN
                    )

                    Exit Function
                Else
                    ' Checks for cancellation once more before the verify step and the alignment
                    ' writing, which change the part program.
                    cancellationToken.ThrowIfCancellationRequested()

                    '--------------------------------------------------------------
                    '20250305 bei der Methode fehlte der Failure required
                    WritePCDCommands.Verify_ThatAllRMEASFeaturesAreAvailable(
                            CSVFeaturesPresenter, CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder,
                            i_Cmds,
                            False,
                            ClsWritePCDCommands.ENUM_RMEAS_WRITECASE.CSV_FILE
                        )

                    '----------------------------------------------------------------------------

                    Move_InsertionPointToPPLabel(CSVFeaturesPresenter.VM_CSVSettingsTELRILIN.InsertAtLabel, iCmds)
                    ' The command at the insert label becomes the anchor for the WKS reference and
                    ' for the optional GROUP block.
                    Dim currentCmd As PCDLRN.Command = iCmds.CurrentCommand

                    'Das Alignment selber schreiben
                    If (String.IsNullOrEmpty(i_VM_AlignmentFeatures.ID)) Then
                        ' With an empty alignment ID the reference name is "WKS"; an ID of "A1"
                        ' would be used as the reference name instead.
                        AlignmentLabel = New SharedClasses.ClsAlignmentLabel(
                            "", "WKS", "TELRILIN"
                        )
                    Else
                        AlignmentLabel = New SharedClasses.ClsAlignmentLabel(
                            "", i_VM_AlignmentFeatures.ID, "TELRILIN"
                        )
                    End If

                    ' Writes the WKS reference at the anchor, using the reference name held in
                    ' AlignmentLabel.
                    ClsWriteFeaturesToPP.Schreibe_WKS_IfNotYetPresent(currentCmd, AlignmentLabel.Alignment_Reference)

                    'Die in der PP-Struktur vorhandenen POs ausgeben
                    'Die Einstellpunktekönnen auch zugewiesen sein, da es sich nur um einen Verweis aufden Point-Pool handelt!

                    Dim Aln_Checks As Integer = 0

                    ' The three RPS lists split the features flagged X, Y or Z: all of them, only
                    ' holes, and only non-holes.
                    Dim RPSFeaturesInXYZ As List(Of ViewModel_FeatureAndOperation)
                    Dim RPSFeaturesInXHoleFit As List(Of ViewModel_FeatureAndOperation)
                    Dim RpsFeaturesInXSphFeatureFit As List(Of ViewModel_FeatureAndOperation)

                    ' POX holds features flagged fx/fy/fz that lack the Neben-RPS flag; POY holds
                    ' features flagged H; POZ holds features with the Neben-RPS flag.
                    Dim POX As List(Of ViewModel_FeatureAndOperation)
                    Dim POY As List(Of ViewModel_FeatureAndOperation)
                    Dim POZ As List(Of ViewModel_FeatureAndOperation)

                    ' Only the RPS type takes this path; every other alignment type is handed to
                    ' the old path at the bottom.
                    If i_VM_AlignmentFeatures.AlignmentType =
                ENUM_ALIGNMENTTYPE.RPS Then

                        cancellationToken.ThrowIfCancellationRequested()


                        'Die Liste der RPS-Punkte holen!
                        '20250204 In der Methode "Write_VectorBestfitAlignmentCommandEx" 
                        '2025/01/29 bei den Fits wird angenommen, dass der Punkt in X gefittet wird, 
                        'Wenn der Punkt RPS X bzw. RPS XZ gefittet wird, dann müsste ein Typ.POPointPool in X gefittet werden.

                        RPSFeaturesInXYZ = GetAlignFeatureList(
                    i_VM_AlignmentFeatures.AlignmentFeaturesListCollectionView.Cast(Of ViewModel_FeatureAndOperation)().
                    Where(Function(X) X.IsAln_X Or X.IsAln_Y Or X.IsAln_Z).ToList()
                )

                        ' The hole and non-hole lists divide the XYZ list between them. A feature
                        ' flagged IsAln_X with IsHole lands in the main list and the hole list,
                        ' never in the sphere list.
                        RPSFeaturesInXHoleFit =
                    GetAlignFeatureList(
                        i_VM_AlignmentFeatures.AlignmentFeaturesListCollectionView.Cast(Of ViewModel_FeatureAndOperation)().
                            Where(Function(X) (X.IsAln_X Or X.IsAln_Y Or X.IsAln_Z) And X.IsHole).ToList()
                    )

                        RpsFeaturesInXSphFeatureFit =
                    GetAlignFeatureList(
                        i_VM_AlignmentFeatures.AlignmentFeaturesListCollectionView.Cast(Of ViewModel_FeatureAndOperation)().
                            Where(Function(X) (X.IsAln_X Or X.IsAln_Y Or X.IsAln_Z) And Not X.IsHole).ToList()
                    )

                        'Die Liste der PO-Punkte holen!
                        '20241022 POX wurde bisher nicht ausgegeben. - Das Problem löse ich nicht hier, sondern in der Class PadOS

                        POX =
                    GetAlignFeatureList(
                        i_VM_AlignmentFeatures.AlignmentFeaturesListCollectionView.Cast(Of ViewModel_FeatureAndOperation)().
                            Where(Function(X) (X.IsAln_fx OrElse X.IsAln_fy OrElse X.IsAln_fz) And Not X.IsAln_NebenRPSFeatureInSymmetriepunkt) _
                            .ToList()
                    )

                        ' POY selects only by the H flag, so a feature that is both H and X
                        ' flagged is also part of the RPS lists.
                        POY =
                    GetAlignFeatureList(
                        i_VM_AlignmentFeatures.AlignmentFeaturesListCollectionView.Cast(Of ViewModel_FeatureAndOperation)().
                            Where(Function(X) X.IsAln_H) _
                            .ToList()
                    )


                        ' Features with the Neben-RPS flag come here, and the same flag keeps them
                        ' out of POX.
                        POZ =
                    GetAlignFeatureList(
                        i_VM_AlignmentFeatures.AlignmentFeaturesListCollectionView.Cast(Of ViewModel_FeatureAndOperation)().
                            Where(Function(X) X.IsAln_NebenRPSFeatureInSymmetriepunkt) _
                            .ToList()
                    )

                        '------
                        RPSFeaturesInX = GetAlignFeatureList(
                    i_VM_AlignmentFeatures.AlignmentFeaturesListCollectionView.Cast(Of ViewModel_FeatureAndOperation)().
                            Where(Function(X) X.IsAln_X).
                            ToList
                )

                        '------
                        RPSFeaturesInY = GetAlignFeatureList(
                    i_VM_AlignmentFeatures.AlignmentFeaturesListCollectionView.Cast(Of ViewModel_FeatureAndOperation)().
                            Where(Function(X) X.IsAln_Y).
                            ToList
                )

                        '------
                        RPSFeaturesInZ = GetAlignFeatureList(
                    i_VM_AlignmentFeatures.AlignmentFeaturesListCollectionView.Cast(Of ViewModel_FeatureAndOperation)().
                            Where(Function(X) X.IsAln_Z).
                            ToList
                )

                        '20260212: Anstatt der manuellen Erstellung oder Verwendung benötigte Gruppen, werden nun
                        '          bereits in der Klasse ICSVFeatures gesammelt. Diese Liste wird mit einer einfachen
                        '          Zuweisung erzeugt.

                        Dim RPSGroups_Main = New ICSVFeatures(RPSFeaturesInXYZ.Select(Function(x) x.FeatureOrOperation).ToList())
                        ' Each group wraps the underlying feature objects, not the view models,
                        ' because the write calls below expect ICSVFeatures.
                        Dim RPSGroups_Hole = New ICSVFeatures(RPSFeaturesInXHoleFit.Select(Function(x) x.FeatureOrOperation).ToList())
                        Dim RPSGroups_Sph = New ICSVFeatures(RpsFeaturesInXSphFeatureFit.Select(Function(x) x.FeatureOrOperation).ToList())

                        Dim POXGroups = New ICSVFeatures(POX.Select(Function(x) x.FeatureOrOperation).ToList())
                        Dim POYGroups = New ICSVFeatures(POY.Select(Function(x) x.FeatureOrOperation).ToList())
                        Dim POZGroups = New ICSVFeatures(POZ.Select(Function(x) x.FeatureOrOperation).ToList())

                        ' These stay Nothing unless groups are written; they are read again only
                        ' under the same IsWriteGroups check further down.
                        Dim Gruppe_In_X As ClsUID = Nothing
                        Dim Gruppe_Out_X As ClsUID = Nothing

                        If CSVFeaturesPresenter.VM_CSVSettings.IsWriteGroups Then
                            ' The returned command replaces currentCmd, so the alignment structure
                            ' is written after the GROUP block and not before it.
                            currentCmd = Schreibe_GROUP_Block(currentCmd, AlignmentLabel.Label_Group, Gruppe_In_X, Gruppe_Out_X)

                        End If

                        ' The returned label UIDs are reused later to assign arms behind each
                        ' label.
                        Dim LabelsOfAlignment = SchreibePRSAlignmentStruktur(currentCmd)

                        'Die Einstellpunkte klappen nicht! 20241022
                        'Für POX gibt es 3 untereinander stehende Einträge, was beim Verify einen Absturz erzeugt

                        'Beginn der Alignment-Struktur
                        Dim firstcmd_InDerAlignmentStruktur = New ClsUID(iCmds.Item(AlignmentLabel.Label_Start))
                        ' Positioning above the start label places the hole-fit RPS points in
                        ' front of the alignment structure. Moving the cursor before each write
                        ' call is what decides where the commands end up.
                        currentCmd = firstcmd_InDerAlignmentStruktur.FindCommandAndPositionCursorAboveIt

                        WritePOVectorPoints.Write_ThePOVectorPointsInAlignment(
                        CSVFeaturesPresenter, RPSGroups_Hole,
                        False, ENUM_INSERT_COMMAND_AT.NOT_DEFINED, Aln_Checks, False
                    )

                        ' The same start label is used again, now with the cursor behind it, so
                        ' the non-hole RPS points go inside the structure after the label.
                        currentCmd = firstcmd_InDerAlignmentStruktur.FindCommandAndPositionCursorBehindIt
                        WritePOVectorPoints.Write_ThePOVectorPointsInAlignment(
                        CSVFeaturesPresenter, RPSGroups_Sph,
                        False, ENUM_INSERT_COMMAND_AT.NOT_DEFINED, Aln_Checks, False
                    )

                        '---------------------------------------------------------
                        currentCmd =
                    New ClsUID(iCmds.Item(AlignmentLabel.Label_HRPS)).FindCommandAndPositionCursorBehindIt

                        ' POX and then POZ are written behind the HRPS label in that call order;
                        ' both pass True as the last argument, unlike the other groups.
                        WritePOVectorPoints.Write_ThePOVectorPointsInAlignment(
                        CSVFeaturesPresenter, POXGroups,
                        False, ENUM_INSERT_COMMAND_AT.NOT_DEFINED, Aln_Checks, True
                    )
                        WritePOVectorPoints.Write_ThePOVectorPointsInAlignment(
                        CSVFeaturesPresenter, POZGroups,
                        False, ENUM_INSERT_COMMAND_AT.NOT_DEFINED, Aln_Checks, True
                    )

                        '---------------------------------------------------------

                        currentCmd =
                    New ClsUID(iCmds.Item(AlignmentLabel.Label_AllDone)
                              ).FindCommandAndPositionCursorBehindIt


                        ' POY goes behind the AllDone label, after the POX/POZ block.
                        WritePOVectorPoints.Write_ThePOVectorPointsInAlignment(
                        CSVFeaturesPresenter, POYGroups,
                        False, ENUM_INSERT_COMMAND_AT.NOT_DEFINED, Aln_Checks, False
                    )


                        ' The alignment command itself is inserted above the Done label, through
                        ' currentCmd in the Select Case below.
                        currentCmd =
                    New ClsUID(iCmds.Item(AlignmentLabel.Label_Done)
                              ).FindCommandAndPositionCursorAboveIt


                        Dim ProbeOutCommand =
                    New ClsUID(iCmds.Item(AlignmentLabel.Label_Error))


                        ' This is the last cancellation check; once past it, the arm assignment
                        ' and the alignment command are written without interruption.
                        cancellationToken.ThrowIfCancellationRequested()


                        Dim Kommandos_Write_RPSAlignmentCommandEx As New List(Of ClsUID)

                        'Arm-Zuweisung
                        Dim POForMasterArms = RPSFeaturesInXYZ.Where(Function(x) x.POPunktWrapped.MasterArm).ToList
                        ' Master and slave arms are both taken from the XYZ list through the
                        ' wrapped PO point.
                        Dim POForSlaveArms = RPSFeaturesInXYZ.Where(Function(x) x.POPunktWrapped.SlaveArm).ToList

                        Dim ArmAssignment = ENUM_ARMASSIGNMENT.NOTDEFINED
                        ' Arms are assigned only when master and slave points both exist. Three
                        ' master points with no slave leave NOTDEFINED, and then no arm commands
                        ' are written.
                        If POForMasterArms.Count > 0 AndAlso POForSlaveArms.Count > 0 Then
                            ArmAssignment = ENUM_ARMASSIGNMENT.BOTH_ARMS


                            ' Each label of the structure gets an arm assignment placed directly
                            ' behind it.
                            For Each CommandUID As ClsUID In LabelsOfAlignment
                                Dim currentCmd1 = CommandUID.FindCommandAndPositionCursorBehindIt

                                Schreibe_DMISLikeToPP.Sub_AssignArm(
                            currentCmd1, ArmAssignment, bDeleteexistingValue:=False
                        )
                            Next
                        End If

                        ' The enclosing branch already requires RPS, so the RPS command writer is
                        ' the one that runs here with the chosen arm assignment.
                        Select Case i_VM_AlignmentFeatures.AlignmentType
                            Case ENUM_ALIGNMENTTYPE.RPS
                                '12.11.2024
                                Write_RPSAlignmentCommandEx(currentCmd, ArmAssignment, Kommandos_Write_RPSAlignmentCommandEx)

                            Case ENUM_ALIGNMENTTYPE.VECTORBESTFIT
                                Write_VectorBestfitAlignmentCommandEx(currentCmd)

                        End Select


                        If CSVFeaturesPresenter.VM_CSVSettings.IsWriteGroups Then
                            ' The toggle is set on the command behind the GROUP start, after the
                            ' alignment has been written, because Gruppe_In_X only exists when
                            ' groups were written.
                            currentCmd = Gruppe_In_X.FindCommandAndPositionCursorBehindIt

                            currentCmd.SetToggleString(
                            1, CType(136, PCDLRN.ENUM_FIELD_TYPES), 0
                        ) 'Define "Sense of go to" Field in GROUP command to Defined position

                            ' Leaves the cursor behind the group end, so later insertions follow
                            ' the whole group.
                            currentCmd = Gruppe_Out_X.FindCommandAndPositionCursorBehindIt

                        End If

                        ' Runs after all writes so the check sees the finished alignment
                        ' structure.
                        ClsVerify.VerifyIsIterativeWKSAlignmentLoopPresent(CSVFeaturesPresenter, iCmds)
                    Else
                        ' Other alignment types reuse the same progress reporter and cancellation
                        ' token on the old path.
                        Await PerformAlignmentWriteOperations_OldPathAsync(progress, cancellationToken)

                    End If
                End If 'Typ.POPointPool
            End If

        Catch oce As OperationCanceledException
            ' Cancellation is rethrown unchanged so the caller can tell it apart from a failure.
            ' This catch must come before the general one, because OperationCanceledException also
            ' derives from Exception.
            Throw

        Catch ex As Exception
            ' Invoke runs synchronously on the UI thread; after the box is shown the exception is
            ' swallowed.
            s_uiDispatcherService.Invoke(
                Sub()
                    ShowMessageBoxOfUnhandledException(messageBoxCaption:=$"Exception in {funcName}", ex)
                End Sub
            )
        End Try

    End Function

End Class
