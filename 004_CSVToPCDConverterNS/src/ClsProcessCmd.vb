' Turns the PCDLRN commands of a part program, handed over one at a time in program order, into
' ClsVWFeature records and attaches the change-manager objects gathered before each feature. Each
' GetVWFeature* call first decides whether the command is a feature of interest. It then records
' the command in the presenters' shared collections, copies its theoretical data and links the
' matching CSV feature or operation. The pending alignment, thickness offsets, contour moves and
' last auto command live in the caller's ByRef arguments and lists, and a matched feature consumes
' them, so the caller must pass the same variables on every call. The dimension handlers attach
' distance and profile dimensions to parent features through the same collections.
Option Compare Text

Imports System.Collections.Concurrent
Imports System.Text.RegularExpressions
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Math.StandardMath
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.SharedPattern

Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.SharedPattern.SharedStrings
Imports Common.ProcessThePPCommands.SharedRegex

Imports Common.WriteToPCD.WriteFeature

Imports Common.PCDWrapper
Imports PCDLRN
Imports Common.Math.WAI.Structures
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices

''' <summary>
''' Apart from its three presenters the class keeps no state. Everything carried from one command to
''' the next is owned by the caller and passed in, and the Shared members work only on their
''' arguments.
''' </summary>
Public Class ClsProcessCmd

    ''' <summary>
    ''' Prefix for the dialog titles built by the instance methods, e.g. "ClsProcessCmd -
    ''' DimensionCommand". The Shared methods pass their own literal titles instead.
    ''' </summary>
    Private Const ConstClassName As String = "ClsProcessCmd"

    ''' <summary>
    ''' Supplies the CSV settings (IppDms flag and Firma). It owns the shared UpdateCandidates list,
    ''' UpdateCandidatesDictionary, FeaturesFoundMoreThanOnce and VWFeaturesForCSVExportToMTA
    ''' collections, which every matched feature and distance parent is written into.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    ''' <summary>
    ''' Taken from CSVFeaturesPresenter in the constructor. It holds VWFeaturesInPP, which also
    ''' serves as the repeat-ID check, the ID lookups FindByID and Find_VM_FeatOrOPR_ByID, and
    ''' ListOfFeaturesAndOperationFoundInPP.
    ''' </summary>
    Private ReadOnly FeaturesAndOPRsPresenter As ViewModel_FeaturesAndOperationsInExecutionOrder
    Private ReadOnly PCDPresenter As Common.PCDConnect.ViewModel.ViewModel_PCDConnect


    ''' <summary>
    ''' Unpacks a ClsAnalyzeContext into the long argument list. Because ctx members go to ByRef
    ''' parameters, the resets made inside are written back into ctx when those members are writable
    ''' fields or properties. These are the counter increment, the dropped alignment, the consumed
    ''' auto commands and IsDmisFeature = False.
    ''' </summary>
    Public Function GetVWFeatureNew(ctx As ClsAnalyzeContext) As ClsVWFeature

        Return GetVWFeatureNew(ctx.WCmd, ctx.ListOfCommandsForDMISFeature, ctx.cmdAutoConeCylinderSphere, ctx.cmdAutoAlignPlane, ctx.i_CounterFeatureAndOPRInPP, ctx.LocCM_AlgnCmd, ctx.IsDmisFeature, ctx.IsCommandBehindStartLabelAndBeforeFeature, ctx.ReadPoint, ctx.LocCM_ThicknessAlgnCmd, ctx.LocCM_ThicknessTransOffset, ctx.LocCM_Moves)

    End Function


    ''' <summary>
    ''' Variant of GetVWFeatureNewKI with the match test inline. For several Firma values a CSV
    ''' entry with the command's ID also counts as a match, and a matched view model's IndexInPP
    ''' comes from the running counter. It returns the new ClsVWFeature for a match. For a
    ''' non-match, or after an exception that is shown in a dialog and not rethrown, it returns
    ''' Nothing.
    ''' </summary>
    Public Function GetVWFeatureNew(wCmd As Common.PCDWrapper.ClsCommandWrapper,
                                    ListOfCommandsForDMISFeature As ProcessThePPCommands.PCDCommandClass,
                                    ByRef cmdAutoConeCylinderSphere As Command,
                                    ByRef cmdAutoAlignPlane As Command,
                                    ByRef i_CounterFeatureAndOPRInPP As Integer,
                                    ByRef CMAlgnCmd As ChangeManager_AlignmentCommand,
                                    ByRef IsDmisFeature As Boolean,
                                    IsCommandBehindStartLabelAndBeforeFeature As Boolean,
                                    ReadPoint As Command,
                                    CMThicknessAlgnCmd As List(Of ChangeManager_ThicknessAlignmentCommand),
                                    CMThicknessTransOffset As List(Of ChangeManager_ThicknessAlignmentCommand),
                                    CMMovesList As List(Of Command)) As ClsVWFeature

        Dim CurrentClsVWFeature As ClsVWFeature = Nothing
        Dim ThisMethod As String = $"{ConstClassName} - {NameOf(GetVWFeatureNew)}"

        Try

            Dim ListOfVWFeaturesInPP As ProcessThePPCommands.PCDCommandClass = FeaturesAndOPRsPresenter.VWFeaturesInPP
            Dim ListOfVMAttachPPs2 = CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs
            ' The command collection is needed only to resolve ".ITEM" expressions of constructed
            ' mid points further down.
            Dim PCDCommands As PCDLRN.Commands = wCmd.Parent

            ' Runs before the match test. An auto-feature or auto-align-plane command that is not
            ' itself a feature of interest is still kept through the ByRef argument. The next
            ' matched feature then takes it as PCDAutoFeatCmd or PCDConstAlignPlane and clears it.
            Select Case wCmd.Type

                Case (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOCONCYLSPHCEN),
                        (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AFEATURE),
                        (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOPLANE),
                        (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOLINE)

                    cmdAutoConeCylinderSphere = wCmd

                Case (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOPLANEALIGN)

                    cmdAutoAlignPlane = wCmd

            End Select

            'New: 15.02.2013
            Dim strFeatureUID As String = wCmd.ID
            Dim IsVWFeature As Boolean = False

            ' In IppDms mode only the imported list decides, whatever Firma says: the command is
            ' of interest exactly when a feature or operation view model with the same ID exists.
            If (CSVFeaturesPresenter.VM_CSVSettings.IsLastImportIPPDms) Then
                Dim tmpResult = FeaturesAndOPRsPresenter.Find_VM_FeatOrOPR_ByID(wCmd.ID)
                If (Not tmpResult Is Nothing) Then
                    IsVWFeature = True
                End If
            Else
                ' Per Firma: VOLKSWAGEN, IAT and Quality_Press match by naming rule or by a
                ' CSV entry with the same ID. Lanromex matches by naming rule only, EVLELIX_AG and
                ' GM by CSV entry only, and BMW by CSV entry first, then naming rule.
                Select Case CSVFeaturesPresenter.CSVFeatures.CSVSettings.Firma
                    Case ENUM_COMPANIES.VOLKSWAGEN,
                         ENUM_COMPANIES.IAT,
                         ENUM_COMPANIES.Quality_Press
                        'Original Code
                        IsVWFeature = VerifyIf.IsFeatureWithVWName(wCmd)
                        ' Neu
                        Dim ResultDictionary = FeaturesAndOPRsPresenter.Find_VM_FeatOrOPR_ByID(wCmd.ID)
                        If (ResultDictionary IsNot Nothing) Then
                            IsVWFeature = True
                        End If
                    Case ENUM_COMPANIES.Lanromex
                        IsVWFeature = VerifyIf.IsFeatureWithLanromexName(wCmd)
                    Case ENUM_COMPANIES.EVLELIX_AG,
                         ENUM_COMPANIES.GM
                        Dim ResultDictionary = FeaturesAndOPRsPresenter.Find_VM_FeatOrOPR_ByID(wCmd.ID)
                        If (ResultDictionary IsNot Nothing) Then
                            IsVWFeature = True
                        End If
                    Case ENUM_COMPANIES.BMW
                        Dim ResultDictionary = FeaturesAndOPRsPresenter.Find_VM_FeatOrOPR_ByID(wCmd.ID)
                        If (ResultDictionary IsNot Nothing) Then
                            IsVWFeature = True
                        Else
                            IsVWFeature = VerifyIf.IsFeatureWithBMWName(wCmd)
                        End If
                    ' An unsupported Firma leaves IsVWFeature False. The method then returns
                    ' Nothing for every command and shows this dialog once per command passed in.
                    Case Else

                        Dim strCompany As String = [Enum].GetName(GetType(ENUM_COMPANIES), CSVFeaturesPresenter.CSVFeatures.CSVSettings.Firma)
                        DialogService.ShowError($"Not yet supported company: {strCompany}", ThisMethod)

                End Select
            End If

            ' Everything below runs only for a matched command and ends in Return. An exception
            ' part-way through is caught, so Nothing is returned, but entries already added to the
            ' shared collections stay in place.
            If (IsVWFeature = True) Then

                ' IppDms features may have "Pos_N" names for robot explicit points. This is to be excluded from hashdictionary. 
                If wCmd.ID.Contains("_PO_N") Then
                    ' Derives the key used only for the view-model search further down; the raw ID
                    ' is still used for the repeat check and the CSV lookup. "_PO_N" is tested
                    ' first because "_PO" is its prefix: "HOLE1_PO_N" becomes "HOLE1", whereas
                    ' testing "_PO" first would leave "HOLE1_N". Replace removes every occurrence,
                    ' and both tests are case-sensitive.
                    strFeatureUID = wCmd.ID.Replace("_PO_N", "")
                Else
                    If wCmd.ID.Contains("_PO") Then
                        strFeatureUID = wCmd.ID.Replace("_PO", "")
                    End If
                End If

                ' VW-Merkmal
                CurrentClsVWFeature = New ClsVWFeature(wCmd)

                ' Erste Existenz-Prueng:
                Dim tmpCmd As PCDLRN.Command = ListOfVWFeaturesInPP.FindByFeatureID(wCmd.ID)
                ' The add comes after the lookup, so the first command with a given ID finds
                ' nothing and becomes an update candidate. Every later command with that ID finds
                ' an earlier one, which is put into FeaturesFoundMoreThanOnce. The later command
                ' is still built and returned, but it is not offered as an update candidate.
                FeaturesAndOPRsPresenter.VWFeaturesInPP.Add(wCmd)

                ' Update-Schlüsselliste (wenn "IppDms", sonsten immer VW-Merkmale, die noch nicht mit PPs verbunden sind)
                ' Zweite Existenz-Prüfung:
                If (Not tmpCmd Is Nothing) Then
                    CSVFeaturesPresenter.FeaturesFoundMoreThanOnce.Add(tmpCmd)
                Else
                    ' Every first occurrence joins the candidate list and the export list, and the
                    ' feature keeps a reference to that same export list. TryAdd keeps the first
                    ' feature stored under a key and ignores a later one with the same key.
                    CSVFeaturesPresenter.UpdateCandidates.Add(CurrentClsVWFeature)
                    CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA.Add(CurrentClsVWFeature)
                    CurrentClsVWFeature.VWFeaturesForCSVExportToMTA = CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA
                    CSVFeaturesPresenter.UpdateCandidatesDictionary.TryAdd(CurrentClsVWFeature.ID, CurrentClsVWFeature)
                End If


                ' DCC-Feature?
                If wCmd.IsDCCFeature = True Then
                    CurrentClsVWFeature.IsCmdIsDCCFeature = True
                End If

                ' Fuer die schon angelegten VWFeatures in VWFeaturesInPP:
                Dim tmpVMFeatOrOPR = FeaturesAndOPRsPresenter.FindByID(strFeatureUID)

                ' The stripped key found a view model, so the counter is bumped and written to it.
                ' Example: the counter enters at 4, the view model gets IndexInPP 5, and the
                ' caller sees 5 afterwards.
                If (Not tmpVMFeatOrOPR Is Nothing) Then

                    ' DMIS-Feature:
                    i_CounterFeatureAndOPRInPP += 1
                    tmpVMFeatOrOPR.IndexInPP = i_CounterFeatureAndOPRInPP

                    ' Check if PCD Auto Feature by User

                    tmpVMFeatOrOPR.ToolTipPCDAutoFeature = wCmd.Type.ToString()

                    '   Tag zu den SVWFeaturesInPP:
                    FeaturesAndOPRsPresenter.ListOfFeaturesAndOperationFoundInPP.Add(CurrentClsVWFeature)

                    If wCmd.IsDCCFeature Then
                        tmpVMFeatOrOPR.IsCmdIsDCCFeature = True
                    Else
                        tmpVMFeatOrOPR.IsCmdIsDCCFeature = False
                    End If

                    ' Decides whether the feature counts as auto by user. A DCC command with no
                    ' pending alignment gives True, unless its type is PCD_CMD_LPRBOR. A DCC
                    ' command with a pending alignment gives False, a non-DCC laser feature gives
                    ' True, and anything else gives False. The second test reads
                    ' IsCmdIsDCCFeature, which was copied from wCmd.IsDCCFeature above.
                    If (wCmd.IsDCCFeature = True AndAlso (CMAlgnCmd Is Nothing)) Then
                        ' DCC FEATURE
                        Select Case wCmd.Type
                            Case (Common.PCDWrapper.CMD_TYPE.PCD_CMD_LPRBOR)
                                tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = False

                            Case Else
                                '   VW-Feature?
                                CurrentClsVWFeature.IsPCDAutoElementByUser = True
                                tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = True

                        End Select

                    ElseIf (CurrentClsVWFeature.IsCmdIsDCCFeature = True AndAlso (Not CMAlgnCmd Is Nothing)) Then
                        'Lanromex
                        '   VW-Feature?
                        tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = False
                    ElseIf VerifyIf.IsLaserFeature(wCmd) Then
                        tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = True
                    Else

                        tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = False
                    End If

                Else
                    ' The stripped key found no view model. The feature is still listed as found,
                    ' unless some CSV feature view model carries the raw ID. Its index then comes
                    ' from the command's Uid. The counter is bumped anyway, so the next view model
                    ' positioned by the counter skips one value.
                    Dim tmpVMCSVFeature = FeaturesAndOPRsPresenter.FindAny_VMCSVFeat_ById(wCmd.ID)
                    If (tmpVMCSVFeature Is Nothing) Then
                        i_CounterFeatureAndOPRInPP += 1
                        CurrentClsVWFeature.IndexInPP = wCmd.Uid.IndexInPP

                        '   Tag zu den SVWFeaturesInPP:
                        FeaturesAndOPRsPresenter.ListOfFeaturesAndOperationFoundInPP.Add(CurrentClsVWFeature)
                    End If
                End If

                ' New:
                '   VW-Feature aus .PCD einlesen:
                With wCmd.WFeature
                    '    ' VW-ID:
                    CurrentClsVWFeature.ID = .ID

                    ' Original Command:
                    CurrentClsVWFeature.PCDCmd = wCmd

                    ' PCD.Wrapper.ClsFeatureCommandWrapper
                    CurrentClsVWFeature.PCDFeatCmd = CurrentClsVWFeature.WPCDFeatCmd

                    If (CurrentClsVWFeature.WPCDCmd Is Nothing) Then
                        Stop
                        CurrentClsVWFeature.WPCDCmd = New Common.PCDWrapper.ClsCommandWrapper(wCmd, Nothing)
                    End If

                    '   Die Theo-Daten werden noch durch die Analyse der Astroskript-Erweiterungen überschrieben:
                    CurrentClsVWFeature.Var1 = .TheoDiam
                    CurrentClsVWFeature.THEO = New oPoint(.TheoCenter, .TheoVector)

                    '    ' Länge:
                    Select Case wCmd.Type
                        ' A constructed mid point reads at most three REFID texts (slots 1 to 3)
                        ' and stops at the first empty one. Each referenced ID that is already an
                        ' update candidate gets an oRefID naming this command and slot. A
                        ' reference to a feature not yet among the candidates is skipped, so only
                        ' features that come earlier in the program record the mid point.
                        Case CMD_TYPE.PCD_CMD_MID_POINT
                            CurrentClsVWFeature.CSVExportCase = ClsVWFeature.ENUM_CSVEXPORTCASE.MIDDLE
                            ' 13 Nov 2019 - Check for Const Mid Point
                            Dim IdxRefs As Integer = 1
                            Dim RefId As String

                            Do
                                RefId = wCmd.GetText(ENUM_FIELD_TYPES.REFID, IdxRefs)

                                If String.IsNullOrEmpty(RefId) Then Exit Do
                                ' Find VW feature in UpdateCandidates and add 
                                Dim RefVWFeature = TryCast(CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(RefId), ClsVWFeature)
                                RefVWFeature?.PCDCommandsWithReferences.Add(New oRefID(wCmd, RefId, ENUM_FIELD_TYPES.REFID, IdxRefs))
                                IdxRefs += 1
                            Loop While (IdxRefs < 4)
                            ' Second pass over the same slots, this time through GetExpression. Up
                            ' to three entries go into FeatureListForCSVExport, and an expression
                            ' containing ".ITEM" is replaced by the ID that GiveMe.ESFInfo
                            ' resolves from the program's commands. Both loops end at the first
                            ' empty slot, so a gap at slot 2 hides slot 3.
                            Dim ItemsIndex = 1
                            Dim ItemExpression As String
                            Do
                                ItemExpression = wCmd.GetExpression(ENUM_FIELD_TYPES.REFID, ItemsIndex)
                                If String.IsNullOrEmpty(ItemExpression) Then Exit Do
                                ' Check if expression is .ITEM, then its the Internal Features ItemId
                                If ItemExpression.Contains(".ITEM") Then
                                    ' We need to convert to the fully resolved feature ID
                                    ItemExpression = New GiveMe.ESFInfo(ItemExpression, PCDCommands).InternalFeatureID
                                End If
                                CurrentClsVWFeature.FeatureListForCSVExport.Add(ItemExpression)
                                ItemsIndex += 1
                            Loop While (ItemsIndex < 4)
                        Case CMD_TYPE.PCD_CMD_CIRCLE
                            ' Var2 = Var1 * 2 / √3, rounded to three decimals; e.g. Var1 = 10
                            ' gives 11.54700 and then 11.547. The CStr/CDbl round trip turns the
                            ' rounded value back into a Double. Circles and spheres take this
                            ' instead of the theoretical length used for every other type.
                            CurrentClsVWFeature.Var2 = CDbl(CStr(Math.Round(((CurrentClsVWFeature.Var1) * 2.0# / Math.Sqrt(3#)), 3)))

                        Case CMD_TYPE.PCD_CMD_SPHERE
                            CurrentClsVWFeature.Var2 = CDbl(CStr(Math.Round(((CurrentClsVWFeature.Var1) * 2.0# / Math.Sqrt(3#)), 3)))

                        Case Else
                            '    ' VW-Merkmal: L steht für die Zeichnungslänge:
                            CurrentClsVWFeature.Var2 = .TheoLength
                    End Select

                    '    ' special rMeasPoint:
                    '    '   X:
                    CurrentClsVWFeature.RMeas.IDX = wCmd.GetText(ENUM_FIELD_TYPES.RRX, 0)
                    '    '   Y:
                    CurrentClsVWFeature.RMeas.IDY = wCmd.GetText(ENUM_FIELD_TYPES.RRY, 1)
                    '    '   Z:
                    CurrentClsVWFeature.RMeas.IDZ = wCmd.GetText(ENUM_FIELD_TYPES.RRZ, 2)
                End With


                '   Change Manager: in INSAnalyze

                If (IsDmisFeature = True) Then
                    ' Commands:
                    CurrentClsVWFeature.IsDMISElement = True
                    ' Hands the caller's DMIS command list to the feature and clears the caller's
                    ' flag through ByRef. The next feature is therefore not marked as DMIS unless
                    ' the caller sets the flag again. The list itself is passed on as is and is
                    ' not cleared here.
                    CurrentClsVWFeature.DMISFeature.Commands = ListOfCommandsForDMISFeature

                    ' Reset:
                    IsDmisFeature = False
                End If

                ' A pending alignment is attached to this feature only. Further down, the caller's
                ' reference is set to Nothing, so it cannot carry over to the next matched
                ' feature.
                If Not IsNothing(CMAlgnCmd) Then

                    '    ' Aus dem Alignment Online Change Manager (hier ab "CALC" bis einschließlich "Finally" durchbricht mit bis zu drei Round-Points):
                    '    '   Im Case "RMEAS-Section" wird bereits ein entsprechender "Linked-Round-Point" (evtl. aus "AUXRDS") vorgebucht:  
                    If (IsCommandBehindStartLabelAndBeforeFeature = True) Then
                        ' Bezug: Durchbruch CALC:

                        ' Reset:
                        IsCommandBehindStartLabelAndBeforeFeature = False

                        If Not ReadPoint Is Nothing Then
                            CMAlgnCmd.READ_POINT = ReadPoint
                        End If

                    End If

                    ' Attached before the reset call so that call can take it back. It is removed
                    ' again when the alignment's CadToPartMatrix offset is zero on all three axes
                    ' and this feature is a DMIS element.
                    CurrentClsVWFeature.ChangeManagerAlignmentCommand = CMAlgnCmd

                    ' Zurücksetzen des Alignments Online Change Manager's für dmisFeature==True:
                    Reset_ChangeManagerAlignmentCommand_ForIsDMISElement(CMAlgnCmd.START_ALIGN, CurrentClsVWFeature)
                End If

                ' Find by ID:
                Dim tmpViewModel_FeatureAndOperation = FeaturesAndOPRsPresenter.FindByID(CurrentClsVWFeature.ID)

                ' Add CSVFeature / VM_CSVFeature to CurrentClsVWFeature
                If Not tmpViewModel_FeatureAndOperation Is Nothing Then

                    ' A view model wraps either a CSV feature or an operation. These TryCasts pick
                    ' whichever applies, and the other cast yields Nothing and its block is
                    ' skipped.
                    Dim tmpVM_CSVFeature = TryCast(tmpViewModel_FeatureAndOperation.VM, ViewModel_CSVFeature)

                    If Not tmpVM_CSVFeature Is Nothing Then
                        ' Standard connection ClsVWFeature with CSVFeature:
                        CurrentClsVWFeature.CSVFeature = tmpVM_CSVFeature.CSVFeature

                        ' Option Compare Text makes this Select Case case-insensitive. For the
                        ' listed strategies, a thickness offset is attached when its
                        ' TRANSOFF_ALIGN axis equals the axis derived from the CSV feature's
                        ' unflipped IJK vector. Offsets on other axes are left out. The offset
                        ' list is not cleared, so one offset can be attached to several later
                        ' features.
                        Select Case tmpVM_CSVFeature.CSVFeature.GetMessStrategyName

                            Case "TELRILIN_CA", ' Kreis
                                 "TELRILIN_CB", ' Achse
                                 "TELRILIN_CD", ' Keil
                                 "TELRILIN_DG", '	DiaGau
                                 "TELRILIN_DH", '	DiaHyd
                                 "TELRILIN_DI", '	DiaInd
                                 "TELRILIN_EH", ' Ebene-HyscanXY
                                 "TELRILIN_EI", ' Ebene-IntistaXY
                                 "TELRILIN_IH", '	InnfHyd
                                 "TELRILIN_II", '	InnfInd
                                 "TELRILIN_LD" ' Linie

                                For Each CMThicknessCmd In CMThicknessTransOffset
                                    If Not CMThicknessCmd.TRANSOFF_ALIGN Is Nothing Then

                                        Dim tmpAlignCmd As PCDLRN.AlignCmnd = CMThicknessCmd.TRANSOFF_ALIGN

                                        '   Aus der PCD-Achse muss eine Vektor-Achse ermittelt werden:
                                        Dim VecAxis As PCDLRN.ENUM_AXIS_TYPE = Vektor3.GetPCDLevelAxisForVW(New Common.Math.WAI.Vektor3(tmpVM_CSVFeature.CSVFeature.IUnflipped, tmpVM_CSVFeature.CSVFeature.JUnflipped, tmpVM_CSVFeature.CSVFeature.KUnflipped), False)

                                        If tmpAlignCmd.AXIS = VecAxis Then
                                            CurrentClsVWFeature.ChangeManager_ThicknessAlignmentCommand.Add(CMThicknessCmd)
                                        End If
                                    End If
                                Next

                        End Select
                    End If

                    ' Find by ID:
                    Dim tmpVM_OPR = TryCast(tmpViewModel_FeatureAndOperation.VM, ViewModel_CSV_OPR)

                    ' Add FormPoint 1 of CSV to CurrentClsVWFeature
                    If Not tmpVM_OPR Is Nothing Then

                        ' For an operation, the CSV feature of its "TELRILIN_FORM_PT1" role member
                        ' is linked; without that member no CSVFeature is set.
                        Dim tmpVM_CSV_OPR = tmpVM_OPR.Find_VM_CSVFeature_ByRoleName("TELRILIN_FORM_PT1")

                        If Not tmpVM_CSV_OPR Is Nothing Then
                            ' Standard connection ClsVWFeature with CSVFeature:
                            CurrentClsVWFeature.CSVFeature = tmpVM_CSV_OPR.CSVFeature
                        End If

                        ' 07.06.2017: New when an OPR of type Edge, these parameters should be updated
                        If tmpVM_OPR.OPR.OperationType = "TELRILIN_EDGE" Then
                            ' Add the contour point moves to CurrentClsVWFeature
                            CurrentClsVWFeature.ChangeManager_KonturPunktMoves = New List(Of PCDLRN.Command)
                            ' The moves are copied and the caller's list is then cleared. Moves
                            ' collected before an edge operation therefore go to that operation
                            ' only. Moves collected before any other kind of feature stay in the
                            ' list until the next edge operation takes them.
                            For Each Move As PCDLRN.Command In CMMovesList
                                CurrentClsVWFeature.ChangeManager_KonturPunktMoves.Add(Move)
                            Next
                            ' clear the content
                            CMMovesList.Clear()
                        End If
                    End If
                End If

                ' After every matched feature, whether it used them or not, the
                ' thickness-alignment list is emptied and the alignment reference is dropped. The
                ' separate thickness-offset list is left as it is.
                CMThicknessAlgnCmd.Clear()
                CMAlgnCmd = Nothing

                ' PCDTree:
                If Not cmdAutoConeCylinderSphere Is Nothing Then
                    ' Consumes the remembered auto commands. Their FeatureCommand becomes the
                    ' feature's PCD tree link, and the ByRef variable is set to Nothing, so an
                    ' auto command is not attached to a second feature.
                    CurrentClsVWFeature.PCDAutoFeatCmd = cmdAutoConeCylinderSphere.FeatureCommand
                    cmdAutoConeCylinderSphere = Nothing
                End If
                If Not cmdAutoAlignPlane Is Nothing Then
                    CurrentClsVWFeature.PCDConstAlignPlane = cmdAutoAlignPlane.FeatureCommand
                    cmdAutoAlignPlane = Nothing
                End If

                ' return ClsVWFeature object:
                Return CurrentClsVWFeature

            End If

        Catch ex As System.Exception

            ' Fehlermeldung ausgeben:
            DialogService.ShowError(ex.Message, ThisMethod)

        End Try

        ' return Nothing;
        Return Nothing

    End Function


    ''' <summary>
    ''' Same ClsAnalyzeContext unpacking as for GetVWFeatureNew, plus the optional timing callback.
    ''' </summary>
    Public Function GetVWFeatureNewKI(ctx As ClsAnalyzeContext) As ClsVWFeature

        Return GetVWFeatureNewKI(ctx.WCmd, ctx.ListOfCommandsForDMISFeature, ctx.cmdAutoConeCylinderSphere, ctx.cmdAutoAlignPlane, ctx.i_CounterFeatureAndOPRInPP, ctx.LocCM_AlgnCmd, ctx.IsDmisFeature, ctx.IsCommandBehindStartLabelAndBeforeFeature, ctx.ReadPoint, ctx.LocCM_ThicknessAlgnCmd, ctx.LocCM_ThicknessTransOffset, ctx.LocCM_Moves, ctx.TimingAction)

    End Function

    ''' <summary>
    ''' Variant of GetVWFeatureNew that takes the match decision from IsFeatureOfInterestPresentNew
    ''' and looks up mid-point references in UpdateCandidatesDictionary when it exists. It copies
    ''' contour moves only when there are some and reports per-step times through TimingAction. A
    ''' matched view model's IndexInPP comes from the command's Uid rather than from the counter.
    ''' </summary>
    Public Function GetVWFeatureNewKI(wCmd As Common.PCDWrapper.ClsCommandWrapper,
                                    ListOfCommandsForDMISFeature As ProcessThePPCommands.PCDCommandClass,
                                    ByRef cmdAutoConeCylinderSphere As Command,
                                    ByRef cmdAutoAlignPlane As Command,
                                    ByRef i_CounterFeatureAndOPRInPP As Integer,
                                    ByRef CMAlgnCmd As ChangeManager_AlignmentCommand,
                                    ByRef IsDmisFeature As Boolean,
                                    IsCommandBehindStartLabelAndBeforeFeature As Boolean,
                                    ReadPoint As Command,
                                    CMThicknessAlgnCmd As List(Of ChangeManager_ThicknessAlignmentCommand),
                                    CMThicknessTransOffset As List(Of ChangeManager_ThicknessAlignmentCommand),
                                    CMMovesList As List(Of Command),
                                    TimingAction As Action(Of String, Long)) As ClsVWFeature

        Dim CurrentClsVWFeature As ClsVWFeature = Nothing
        Dim ThisMethod As String = $"{ConstClassName} - {NameOf(GetVWFeatureNewKI)}"

        Dim t0 As Long = Stopwatch.GetTimestamp()

        ' Mark reports the milliseconds since the previous mark, or since the start, under
        ' "GetVWFeatureNewKI.<key>", then moves t0 on. The values are therefore per step, not
        ' cumulative: marks at 3 ms and 8 ms report 3 and 5. Exceptions from the callback are
        ' swallowed, and with TimingAction Nothing, Mark does nothing.
        Dim Mark As Action(Of String) = Sub(key As String)

                                            ' Invokes the timing action with the segment name
                                            If Not TimingAction Is Nothing Then
                                                Dim t1 As Long = Stopwatch.GetTimestamp()
                                                Dim dt As Long = CLng((t1 - t0) * 1000 / Stopwatch.Frequency)

                                                Try
                                                    TimingAction($"{NameOf(GetVWFeatureNewKI)}.{key}", dt)
                                                Catch
                                                    ' ignore
                                                End Try

                                                ' Re-start the timer, for next segment totalling     
                                                t0 = t1

                                            End If

                                        End Sub

        ' A separate total stopwatch, reported once in Finally as "GetVWFeatureNewKI.Total", also
        ' for calls that return Nothing or fail.
        Dim SW_Total As Stopwatch = Nothing
        If Not TimingAction Is Nothing Then
            SW_Total = Stopwatch.StartNew()
        End If

        Try

            Dim ListOfVWFeaturesInPP As ProcessThePPCommands.PCDCommandClass = FeaturesAndOPRsPresenter.VWFeaturesInPP
            ' The ?. yields Nothing when CSVFeaturesPresenter is Nothing. Further down, the TryAdd
            ' is then skipped and mid-point lookups fall back to the UpdateCandidates list.
            Dim UpdateCandidateDict As ConcurrentDictionary(Of String, IVWFeature) = CSVFeaturesPresenter?.UpdateCandidatesDictionary
            Dim PCDCommands As PCDLRN.Commands = wCmd.Parent

            Select Case wCmd.Type

                Case (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOCONCYLSPHCEN),
                        (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AFEATURE),
                        (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOPLANE),
                        (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOLINE)

                    cmdAutoConeCylinderSphere = wCmd

                Case (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOPLANEALIGN)

                    cmdAutoAlignPlane = wCmd

            End Select

            'New: 15.02.2013
            Dim strFeatureUID As String = wCmd.ID

            ' The whole match test is timed as one step by the Mark that follows it.
            Dim IsVWFeature = IsFeatureOfInterestPresentNew(wCmd, Mark)
            Mark($"IsFeatureOfInterestPresentNew()")

            If (IsVWFeature = True) Then

                ' IppDms features may have "Pos_N" names for robot explicit points. This is to be excluded from hashdictionary. 
                If strFeatureUID.IndexOf("_PO_N", StringComparison.Ordinal) <> -1 Then
                    strFeatureUID = strFeatureUID.Replace("_PO_N", "")
                Else
                    If strFeatureUID.IndexOf("_PO", StringComparison.Ordinal) <> -1 Then
                        strFeatureUID = strFeatureUID.Replace("_PO", "")
                    End If
                End If

                ' VW-Merkmal ---> IVWFeature etc.
                CurrentClsVWFeature = New ClsVWFeature(wCmd)

                ' Erste Existenz-Pruefung: Falls vorhanden, ist aktueller Command bereits ein VW Merkmal (und waere ins Ergebnis aufgenommen worden)
                Dim tmpCmd As PCDLRN.Command = ListOfVWFeaturesInPP.FindByFeatureID(wCmd.ID)
                ' The same place where a repeated ID shows up: the tmpCmd found before this add is
                ' the earlier command with the same ID.
                FeaturesAndOPRsPresenter.VWFeaturesInPP.Add(wCmd)
                Mark($"AddToVWFeaturesInPP")

                ' Update-Schlüsselliste (wenn "IppDms", sonsten immer VW-Merkmale, die noch nicht mit PPs verbunden sind)
                ' Zweite Existenz-Prüfung:
                If Not tmpCmd Is Nothing Then
                    CSVFeaturesPresenter.FeaturesFoundMoreThanOnce.Add(tmpCmd)
                    Mark($"FeaturesFoundMoreThanOnce.Add")
                Else
                    CSVFeaturesPresenter.UpdateCandidates.Add(CurrentClsVWFeature)
                    Mark($"UpdateCandidates.Add")
                    CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA.Add(CurrentClsVWFeature)
                    CurrentClsVWFeature.VWFeaturesForCSVExportToMTA = CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA
                    ' Without the dictionary the feature is still an update candidate in the list.
                    ' Only the keyed entry is skipped.
                    If Not UpdateCandidateDict Is Nothing Then
                        UpdateCandidateDict.TryAdd(CurrentClsVWFeature.ID, CurrentClsVWFeature)
                        Mark($"UpdateCandidatesDict.TryAdd")
                    End If
                End If


                ' DCC-Feature?
                If wCmd.IsDCCFeature = True Then
                    CurrentClsVWFeature.IsCmdIsDCCFeature = True
                End If

                ' Für die schon angelegten VWFeatures in VWFeaturesInPP: holt sich den Eltern oder aus dem Dictionary
                Dim tmpVMFeatOrOPR = FeaturesAndOPRsPresenter.FindByID(strFeatureUID)
                Mark($"FindByID")

                If (Not tmpVMFeatOrOPR Is Nothing) Then

                    ' DMIS-Feature:
                    i_CounterFeatureAndOPRInPP += 1
                    ' The Uid's position is used here. The counter is still incremented, so it
                    ' keeps counting matched features for callers that read it.
                    tmpVMFeatOrOPR.IndexInPP = wCmd.Uid.IndexInPP

                    ' Check if PCD Auto Feature by User

                    tmpVMFeatOrOPR.ToolTipPCDAutoFeature = wCmd.Type.ToString()

                    '   Tag zu den SVWFeaturesInPP:
                    FeaturesAndOPRsPresenter.ListOfFeaturesAndOperationFoundInPP.Add(CurrentClsVWFeature)

                    If wCmd.IsDCCFeature Then
                        tmpVMFeatOrOPR.IsCmdIsDCCFeature = True
                    Else
                        tmpVMFeatOrOPR.IsCmdIsDCCFeature = False
                    End If

                    ' Same auto-by-user rules as in GetVWFeatureNew; e.g. a DCC command of type
                    ' PCD_CMD_LPRBOR with no pending alignment gives False and leaves
                    ' IsPCDAutoElementByUser unset on the feature.
                    If (wCmd.IsDCCFeature = True AndAlso (CMAlgnCmd Is Nothing)) Then
                        ' DCC FEATURE
                        Select Case wCmd.Type
                            Case (Common.PCDWrapper.CMD_TYPE.PCD_CMD_LPRBOR)
                                tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = False

                            Case Else
                                '   VW-Feature?
                                CurrentClsVWFeature.IsPCDAutoElementByUser = True
                                tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = True

                        End Select

                    ElseIf (CurrentClsVWFeature.IsCmdIsDCCFeature = True AndAlso (Not CMAlgnCmd Is Nothing)) Then
                        'Lanromex
                        '   VW-Feature?
                        tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = False
                    ElseIf VerifyIf.IsLaserFeature(wCmd) Then
                        tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = True
                    Else

                        tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = False
                    End If

                Else
                    Dim tmpVMCSVFeature = FeaturesAndOPRsPresenter.FindAny_VMCSVFeat_ById(wCmd.ID)
                    If (tmpVMCSVFeature Is Nothing) Then
                        i_CounterFeatureAndOPRInPP += 1
                        CurrentClsVWFeature.IndexInPP = wCmd.Uid.IndexInPP

                        '   Tag zu den SVWFeaturesInPP:
                        FeaturesAndOPRsPresenter.ListOfFeaturesAndOperationFoundInPP.Add(CurrentClsVWFeature)
                    End If
                End If

                ' New:
                '   VW-Feature aus .PCD einlesen:
                With wCmd.WFeature
                    '    ' VW-ID:
                    CurrentClsVWFeature.ID = .ID

                    ' Original Command:
                    CurrentClsVWFeature.PCDCmd = wCmd

                    ' PCD.Wrapper.ClsFeatureCommandWrapper
                    CurrentClsVWFeature.PCDFeatCmd = CurrentClsVWFeature.WPCDFeatCmd

                    If (CurrentClsVWFeature.WPCDCmd Is Nothing) Then
                        Stop
                        CurrentClsVWFeature.WPCDCmd = New Common.PCDWrapper.ClsCommandWrapper(wCmd, Nothing)
                    End If

                    '   Die Theo-Daten werden noch durch die Analyse der Astroskript-Erweiterungen überschrieben:
                    CurrentClsVWFeature.Var1 = .TheoDiam
                    CurrentClsVWFeature.THEO = New oPoint(.TheoCenter, .TheoVector)
                    ' Marks the time spent from the lookups up to the theoretical values as one
                    ' step.
                    Mark($"TheoAssign")

                    '    ' Länge:
                    Select Case wCmd.Type
                        Case CMD_TYPE.PCD_CMD_MID_POINT
                            CurrentClsVWFeature.CSVExportCase = ClsVWFeature.ENUM_CSVEXPORTCASE.MIDDLE
                            ' 13 Nov 2019 - Check for Const Mid Point
                            Dim IdxRefs As Integer = 1
                            Dim RefId As String

                            Do
                                RefId = wCmd.GetText(ENUM_FIELD_TYPES.REFID, IdxRefs)

                                If String.IsNullOrEmpty(RefId) Then Exit Do
                                ' Find VW feature in UpdateCandidates and add - (prefer UpdateCandidatesDictionary when available)
                                Dim RefVWFeature As ClsVWFeature = Nothing
                                ' Yields Nothing for a missing key, for a missing list entry, or
                                ' for a stored value that is not a ClsVWFeature, and the ?. then
                                ' skips the add. The dictionary and the list hold the same
                                ' candidates, so either path finds features registered earlier.
                                If UpdateCandidateDict IsNot Nothing Then
                                    Dim tmpRef As IVWFeature = Nothing
                                    If UpdateCandidateDict.TryGetValue(RefId, tmpRef) Then
                                        RefVWFeature = TryCast(tmpRef, ClsVWFeature)
                                    End If
                                Else
                                    RefVWFeature = TryCast(CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(RefId), ClsVWFeature)
                                End If
                                RefVWFeature?.PCDCommandsWithReferences.Add(New oRefID(wCmd, RefId, ENUM_FIELD_TYPES.REFID, IdxRefs))
                                IdxRefs += 1
                            Loop While (IdxRefs < 4)
                            Mark($"CONST_MID_POINT.RefsLoop")
                            Dim ItemsIndex = 1
                            Dim ItemExpression As String
                            Do
                                ItemExpression = wCmd.GetExpression(ENUM_FIELD_TYPES.REFID, ItemsIndex)
                                If String.IsNullOrEmpty(ItemExpression) Then Exit Do
                                ' Check if expression is .ITEM, then its the Internal Features ItemId
                                If ItemExpression.Contains(".ITEM") Then
                                    ' We need to convert to the fully resolved feature ID
                                    ItemExpression = New GiveMe.ESFInfo(ItemExpression, PCDCommands).InternalFeatureID
                                End If
                                CurrentClsVWFeature.FeatureListForCSVExport.Add(ItemExpression)
                                ItemsIndex += 1
                            Loop While (ItemsIndex < 4)
                            Mark($"CONST_MID_POINT.FeatureListLoop")
                        Case CMD_TYPE.PCD_CMD_CIRCLE
                            ' Same diameter-derived Var2 as in GetVWFeatureNew; e.g. Var1 = 6
                            ' gives 6.92820, stored as 6.928.
                            CurrentClsVWFeature.Var2 = CDbl(CStr(Math.Round(((CurrentClsVWFeature.Var1) * 2.0# / Math.Sqrt(3#)), 3)))

                        Case CMD_TYPE.PCD_CMD_SPHERE
                            CurrentClsVWFeature.Var2 = CDbl(CStr(Math.Round(((CurrentClsVWFeature.Var1) * 2.0# / Math.Sqrt(3#)), 3)))

                        Case Else
                            '    ' VW-Merkmal: L steht für die Zeichnungslänge:
                            CurrentClsVWFeature.Var2 = .TheoLength
                    End Select

                    '    ' special rMeasPoint:
                    '    '   X:
                    CurrentClsVWFeature.RMeas.IDX = wCmd.GetText(ENUM_FIELD_TYPES.RRX, 0)
                    '    '   Y:
                    CurrentClsVWFeature.RMeas.IDY = wCmd.GetText(ENUM_FIELD_TYPES.RRY, 1)
                    '    '   Z:
                    CurrentClsVWFeature.RMeas.IDZ = wCmd.GetText(ENUM_FIELD_TYPES.RRZ, 2)
                End With


                '   Change Manager: in INSAnalyze

                If (IsDmisFeature = True) Then
                    ' Commands:
                    CurrentClsVWFeature.IsDMISElement = True
                    CurrentClsVWFeature.DMISFeature.Commands = ListOfCommandsForDMISFeature

                    ' Reset:
                    IsDmisFeature = False
                End If

                If Not IsNothing(CMAlgnCmd) Then

                    '    ' Aus dem Alignment Online Change Manager (hier ab "CALC" bis einschließlich "Finally" durchbricht mit bis zu drei Round-Points):
                    '    '   Im Case "RMEAS-Section" wird bereits ein entsprechender "Linked-Round-Point" (evtl. aus "AUXRDS") vorgebucht:  
                    If (IsCommandBehindStartLabelAndBeforeFeature = True) Then
                        ' Bezug: Durchbruch CALC:

                        ' Reset:
                        IsCommandBehindStartLabelAndBeforeFeature = False

                        If Not ReadPoint Is Nothing Then
                            CMAlgnCmd.READ_POINT = ReadPoint
                        End If

                    End If

                    CurrentClsVWFeature.ChangeManagerAlignmentCommand = CMAlgnCmd

                    ' Zurücksetzen des Alignments Online Change Manager's für dmisFeature==True:
                    Reset_ChangeManagerAlignmentCommand_ForIsDMISElement(CMAlgnCmd.START_ALIGN, CurrentClsVWFeature)
                End If

                ' Find by ID:
                Dim tmpViewModel_FeatureAndOperation = FeaturesAndOPRsPresenter.FindByID(CurrentClsVWFeature.ID)

                ' Add CSVFeature / VM_CSVFeature to CurrentClsVWFeature
                If Not tmpViewModel_FeatureAndOperation Is Nothing Then

                    Dim tmpVM_CSVFeature = TryCast(tmpViewModel_FeatureAndOperation.VM, ViewModel_CSVFeature)

                    If Not tmpVM_CSVFeature Is Nothing Then
                        ' Standard connection ClsVWFeature with CSVFeature:
                        CurrentClsVWFeature.CSVFeature = tmpVM_CSVFeature.CSVFeature

                        Select Case tmpVM_CSVFeature.CSVFeature.GetMessStrategyName

                            Case "TELRILIN_CA", ' Kreis
                                 "TELRILIN_CB", ' Achse
                                 "TELRILIN_CD", ' Keil
                                 "TELRILIN_DG", '	DiaGau
                                 "TELRILIN_DH", '	DiaHyd
                                 "TELRILIN_DI", '	DiaInd
                                 "TELRILIN_EH", ' Ebene-HyscanXY
                                 "TELRILIN_EI", ' Ebene-IntistaXY
                                 "TELRILIN_IH", '	InnfHyd
                                 "TELRILIN_II", '	InnfInd
                                 "TELRILIN_LD" ' Linie

                                ' The axis depends only on the CSV feature, so it is computed once
                                ' for all offsets instead of inside the loop.
                                Dim VecAxis As PCDLRN.ENUM_AXIS_TYPE
                                If Not tmpVM_CSVFeature.CSVFeature Is Nothing Then
                                    VecAxis = Vektor3.GetPCDLevelAxisForVW(New Common.Math.WAI.Vektor3(tmpVM_CSVFeature.CSVFeature.IUnflipped, tmpVM_CSVFeature.CSVFeature.JUnflipped, tmpVM_CSVFeature.CSVFeature.KUnflipped), False)
                                End If

                                For Each CMThicknessCmd In CMThicknessTransOffset
                                    If Not CMThicknessCmd.TRANSOFF_ALIGN Is Nothing Then

                                        If CMThicknessCmd.TRANSOFF_ALIGN.AXIS = VecAxis Then
                                            CurrentClsVWFeature.ChangeManager_ThicknessAlignmentCommand.Add(CMThicknessCmd)
                                        End If
                                    End If
                                Next

                        End Select
                    End If

                    ' Find by ID:
                    Dim tmpVM_OPR = TryCast(tmpViewModel_FeatureAndOperation.VM, ViewModel_CSV_OPR)

                    ' Add FormPoint 1 of CSV to CurrentClsVWFeature
                    If Not tmpVM_OPR Is Nothing Then

                        Dim tmpVM_CSV_OPR = tmpVM_OPR.Find_VM_CSVFeature_ByRoleName("TELRILIN_FORM_PT1")

                        If Not tmpVM_CSV_OPR Is Nothing Then
                            ' Standard connection ClsVWFeature with CSVFeature:
                            CurrentClsVWFeature.CSVFeature = tmpVM_CSV_OPR.CSVFeature
                        End If

                        ' 07.06.2017: New when an OPR of type Edge, these parameters should be updated
                        If tmpVM_OPR.OPR.OperationType = "TELRILIN_EDGE" AndAlso Not CMMovesList Is Nothing AndAlso CMMovesList.Count > 0 Then
                            ' Add the contour point moves to CurrentClsVWFeature
                            CurrentClsVWFeature.ChangeManager_KonturPunktMoves = New List(Of PCDLRN.Command)(CMMovesList)
                            ' clear the content
                            CMMovesList.Clear()
                            Mark($"BulkCopyMoves")
                        End If
                    End If
                End If

                CMThicknessAlgnCmd.Clear()
                CMAlgnCmd = Nothing

                ' PCDTree:
                If Not cmdAutoConeCylinderSphere Is Nothing Then
                    CurrentClsVWFeature.PCDAutoFeatCmd = cmdAutoConeCylinderSphere.FeatureCommand
                    cmdAutoConeCylinderSphere = Nothing
                End If
                If Not cmdAutoAlignPlane Is Nothing Then
                    CurrentClsVWFeature.PCDConstAlignPlane = cmdAutoAlignPlane.FeatureCommand
                    cmdAutoAlignPlane = Nothing
                End If

                ' return ClsVWFeature object:
                Return CurrentClsVWFeature

            End If

        Catch ex As System.Exception

            ' Fehlermeldung ausgeben:
            DialogService.ShowError(ex.Message, ThisMethod)

        Finally

            ' Runs on every exit (return, non-match or exception), so each call reports exactly
            ' one total when timing is on.
            If Not SW_Total Is Nothing Then
                SW_Total.Stop()
                Try
                    TimingAction?.Invoke($"{NameOf(GetVWFeatureNewKI)}.Total", SW_Total.ElapsedMilliseconds)
                Catch
                    ' ignore
                End Try
            End If

        End Try

        ' Reached for a non-match or after an exception. The Finally block has already reported
        ' the total time by then.
        Return Nothing

    End Function

    ''' <summary>
    ''' Match test used by GetVWFeatureNewKI. Unlike GetVWFeatureNew, it never looks up CSV
    ''' entries outside IppDms mode: VOLKSWAGEN, IAT and Quality_Press, Lanromex, GM, EVLELIX_AG and
    ''' BMW each use only their naming rule. Returns False for an IppDms miss, an unsupported
    ''' company (after a dialog) or an exception.
    ''' </summary>
    Private Function IsFeatureOfInterestPresentNew(wCmd As Common.PCDWrapper.ClsCommandWrapper,
                                                   Mark As Action(Of String)) As Boolean

        ' Result is never set to True. Only the Return statements inside the branches can give
        ' True, so an IppDms miss or any other fall-through returns False.
        Dim Result As Boolean = False
        Dim ThisMethod As String = $"{ConstClassName} - {NameOf(IsFeatureOfInterestPresentNew)}"

        Try
            If (CSVFeaturesPresenter.VM_CSVSettings.IsLastImportIPPDms) Then
                ' New ***************************
                If Debugger.IsAttached Then Stop
                Dim tmpResult = FeaturesAndOPRsPresenter.Find_VM_FeatOrOPR_ByID(wCmd.ID)
                If (Not tmpResult Is Nothing) Then
                    Return True
                End If
            Else
                Dim CompanyCode = CSVFeaturesPresenter.CSVFeatures.CSVSettings.Firma
                ' Each supported Firma maps to one naming check on the command, which alone gives
                ' the answer.
                Select Case CompanyCode

                    Case ENUM_COMPANIES.VOLKSWAGEN,
                            ENUM_COMPANIES.IAT,
                            ENUM_COMPANIES.Quality_Press
                        Return VerifyIf.IsFeatureWithVWName(wCmd)

                    Case ENUM_COMPANIES.Lanromex
                        Return VerifyIf.IsFeatureWithLanromexName(wCmd)

                    Case ENUM_COMPANIES.GM
                        Return VerifyIf.IsFeatureWithTorlaRiaName(wCmd)

                    Case ENUM_COMPANIES.EVLELIX_AG
                        Return VerifyIf.IsFeatureWithEvlelixName(wCmd)

                    Case ENUM_COMPANIES.BMW
                        Return VerifyIf.IsFeatureWithBMWName(wCmd)

                    Case Else
                        Dim strCompany As String = [Enum].GetName(GetType(ENUM_COMPANIES), CSVFeaturesPresenter.CSVFeatures.CSVSettings.Firma)
                        DialogService.ShowError($"Not yet supported company: {strCompany}", ThisMethod)
                End Select

            End If


        Catch ex As System.Exception

            DialogService.ShowError(ex.Message, ThisMethod)

        End Try

        Return Result

    End Function


    ''' <summary>
    ''' The other two presenters are derived from the one passed in, so all three refer to the same
    ''' workspace. With a Nothing argument the derivation throws: the error is shown and the
    ''' presenters stay Nothing, so later calls fail inside their own Try blocks and return Nothing
    ''' or False.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

        Dim ThisMethod As String = $"{ConstClassName} - Sub New()"

        Try

            Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            Me.FeaturesAndOPRsPresenter = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            Me.PCDPresenter = CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD

        Catch ex As System.Exception

            DialogService.ShowError(ex.Message, ThisMethod)

        End Try

    End Sub


    ''' <summary>
    ''' Same matching and recording flow as GetVWFeatureNew, with the pending alignment and the
    ''' collected lists named LocCM_*. It returns the new feature for a match and Nothing otherwise.
    ''' </summary>
    Public Function GetVWFeature(wCmd As Common.PCDWrapper.ClsCommandWrapper,
                                 ListOfCommandsForDMISFeature As ProcessThePPCommands.PCDCommandClass,
                                 ByRef cmdAutoConeCylinderSphere As Command,
                                 ByRef cmdAutoAlignPlane As Command,
                                 ByRef i_CounterFeatureAndOPRInPP As Integer,
                                 ByRef LocCM_AlgnCmd As ChangeManager_AlignmentCommand,
                                 ByRef THEO_FDATA_CENTROID As PointData,
                                 ByRef THEO_FDATA_VECTOR As PointData,
                                 ByRef THEO_FDATA_DIAMETER As PointData,
                                 ByRef THEO_FDATA_LENGTH As PointData,
                                 ByRef IsDmisFeature As Boolean,
                                 IsCommandBehindStartLabelAndBeforeFeature As Boolean,
                                 ReadPoint As Command,
                                 LocCM_ThicknessAlgnCmd As List(Of ChangeManager_ThicknessAlignmentCommand),
                                 LocCM_ThicknessTransOffset As List(Of ChangeManager_ThicknessAlignmentCommand),
                                 LocCM_Moves As List(Of Command)) As ClsVWFeature


        Dim CurrentClsVWFeature As ClsVWFeature = Nothing
        Dim ThisMethod As String = $"{ConstClassName} - {NameOf(GetVWFeature)}"

        Try

            Dim ListOfVWFeaturesInPP As ProcessThePPCommands.PCDCommandClass = FeaturesAndOPRsPresenter.VWFeaturesInPP
            Dim ListOfVMAttachPPs2 = CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs
            Dim PCDCommands As PCDLRN.Commands = wCmd.Parent

            Select Case wCmd.Type

                Case (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOCONCYLSPHCEN),
                        (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AFEATURE),
                        (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOPLANE),
                        (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOLINE)

                    ' A later auto command of the same kind overwrites an earlier one that was
                    ' never consumed, so only the most recent one before a matched feature is
                    ' attached.
                    cmdAutoConeCylinderSphere = wCmd

                Case (Common.PCDWrapper.CMD_TYPE.PCD_CMD_AUTOPLANEALIGN)

                    cmdAutoAlignPlane = wCmd

            End Select

            'New: 15.02.2013
            Dim strFeatureUID As String = wCmd.ID
            Dim IsVWFeature As Boolean = False

            If (CSVFeaturesPresenter.VM_CSVSettings.IsLastImportIPPDms) Then
                Dim tmpResult = FeaturesAndOPRsPresenter.Find_VM_FeatOrOPR_ByID(wCmd.ID)
                If (Not tmpResult Is Nothing) Then
                    IsVWFeature = True
                End If
            Else
                ' Firma is read on every call, so a settings change between two commands changes
                ' the rule for the later one.
                Select Case CSVFeaturesPresenter.CSVFeatures.CSVSettings.Firma
                    Case ENUM_COMPANIES.VOLKSWAGEN,
                         ENUM_COMPANIES.IAT,
                         ENUM_COMPANIES.Quality_Press
                        'Original Code
                        IsVWFeature = VerifyIf.IsFeatureWithVWName(wCmd)
                        ' Neu
                        Dim tmpResult = FeaturesAndOPRsPresenter.Find_VM_FeatOrOPR_ByID(wCmd.ID)
                        If (Not tmpResult Is Nothing) Then
                            IsVWFeature = True
                        End If
                    Case ENUM_COMPANIES.Lanromex
                        IsVWFeature = VerifyIf.IsFeatureWithLanromexName(wCmd)
                    Case ENUM_COMPANIES.EVLELIX_AG,
                         ENUM_COMPANIES.GM
                        Dim tmpResult = FeaturesAndOPRsPresenter.Find_VM_FeatOrOPR_ByID(wCmd.ID)
                        If (Not tmpResult Is Nothing) Then
                            IsVWFeature = True
                        End If
                    Case ENUM_COMPANIES.BMW
                        Dim tmpResult = FeaturesAndOPRsPresenter.Find_VM_FeatOrOPR_ByID(wCmd.ID)
                        If (Not tmpResult Is Nothing) Then
                            IsVWFeature = True
                        Else
                            IsVWFeature = VerifyIf.IsFeatureWithBMWName(wCmd)
                        End If
                    Case Else

                        Dim strCompany As String = [Enum].GetName(GetType(ENUM_COMPANIES), CSVFeaturesPresenter.CSVFeatures.CSVSettings.Firma)
                        DialogService.ShowError($"Not yet supported company: {strCompany}", ThisMethod)

                End Select
            End If

            If (IsVWFeature = True) Then

                ' IppDms features may have "Pos_N" names for robot explicit points. This is to be excluded from hashdictionary. 
                If (wCmd.ID.Contains("_PO_N")) Then
                    strFeatureUID = wCmd.ID.Replace("_PO_N", "")
                Else
                    If (wCmd.ID.Contains("_PO")) Then
                        strFeatureUID = wCmd.ID.Replace("_PO", "")
                    End If
                End If

                ' VW-Merkmal
                CurrentClsVWFeature = New ClsVWFeature(wCmd)

                ' Erste Existenz-Prueng:
                Dim tmpCmd As PCDLRN.Command = ListOfVWFeaturesInPP.FindByFeatureID(wCmd.ID)
                ' Every matched command is appended, repeats included, so the list holds all
                ' occurrences of an ID.
                FeaturesAndOPRsPresenter.VWFeaturesInPP.Add(wCmd)

                ' Update-Schlüsselliste (wenn "IppDms", sonsten immer VW-Merkmale, die noch nicht mit PPs verbunden sind)
                ' Zweite Existenz-Prüfung:
                If (Not tmpCmd Is Nothing) Then
                    CSVFeaturesPresenter.FeaturesFoundMoreThanOnce.Add(tmpCmd)
                Else
                    ' Only first occurrences reach the candidate list, the export list and the
                    ' dictionary.
                    CSVFeaturesPresenter.UpdateCandidates.Add(CurrentClsVWFeature)
                    CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA.Add(CurrentClsVWFeature)
                    CurrentClsVWFeature.VWFeaturesForCSVExportToMTA = CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA
                    CSVFeaturesPresenter.UpdateCandidatesDictionary.TryAdd(CurrentClsVWFeature.ID, CurrentClsVWFeature)
                End If


                ' DCC-Feature?
                If wCmd.IsDCCFeature = True Then
                    CurrentClsVWFeature.IsCmdIsDCCFeature = True
                End If

                ' Für die schon angelegten VWFeatures in VWFeaturesInPP:
                Dim tmpVMFeatOrOPR = FeaturesAndOPRsPresenter.FindByID(strFeatureUID)

                If (Not tmpVMFeatOrOPR Is Nothing) Then

                    ' DMIS-Feature:
                    i_CounterFeatureAndOPRInPP += 1
                    ' The view model's position is the counter value after the increment; e.g. a
                    ' counter entering at 7 leaves it, and the caller, at 8.
                    tmpVMFeatOrOPR.IndexInPP = i_CounterFeatureAndOPRInPP

                    ' Check if PCD Auto Feature by User

                    tmpVMFeatOrOPR.ToolTipPCDAutoFeature = wCmd.Type.ToString()

                    '   Tag zu den SVWFeaturesInPP:
                    FeaturesAndOPRsPresenter.ListOfFeaturesAndOperationFoundInPP.Add(CurrentClsVWFeature)

                    If wCmd.IsDCCFeature Then
                        tmpVMFeatOrOPR.IsCmdIsDCCFeature = True
                    Else
                        tmpVMFeatOrOPR.IsCmdIsDCCFeature = False
                    End If

                    ' A pending alignment switches a DCC feature from auto by user to not auto by
                    ' user. Without one, only PCD_CMD_LPRBOR stays False.
                    If (wCmd.IsDCCFeature = True AndAlso (LocCM_AlgnCmd Is Nothing)) Then
                        ' DCC FEATURE
                        Select Case wCmd.Type
                            Case (Common.PCDWrapper.CMD_TYPE.PCD_CMD_LPRBOR)
                                tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = False

                            Case Else
                                '   VW-Feature?
                                CurrentClsVWFeature.IsPCDAutoElementByUser = True
                                tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = True

                        End Select

                    ElseIf (CurrentClsVWFeature.IsCmdIsDCCFeature = True AndAlso (Not LocCM_AlgnCmd Is Nothing)) Then
                        'Lanromex
                        '   VW-Feature?
                        tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = False

                    ElseIf VerifyIf.IsLaserFeature(wCmd) Then
                        tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = True
                    Else

                        tmpVMFeatOrOPR.IsPCDAutoFeatureByUser = False
                    End If

                Else
                    Dim tmpVMCSVFeature = FeaturesAndOPRsPresenter.FindAny_VMCSVFeat_ById(wCmd.ID)
                    If (tmpVMCSVFeature Is Nothing) Then
                        i_CounterFeatureAndOPRInPP += 1
                        ' Fallback position taken from the command itself, used when no view model
                        ' holds the stripped key.
                        CurrentClsVWFeature.IndexInPP = wCmd.Uid.IndexInPP

                        '   Tag zu den SVWFeaturesInPP:
                        FeaturesAndOPRsPresenter.ListOfFeaturesAndOperationFoundInPP.Add(CurrentClsVWFeature)
                    End If
                End If

                ' New:
                '   VW-Feature aus .PCD einlesen:
                With wCmd.WFeature
                    '    ' VW-ID:
                    CurrentClsVWFeature.ID = .ID

                    ' Original Command:
                    CurrentClsVWFeature.PCDCmd = wCmd

                    ' PCD.Wrapper.ClsFeatureCommandWrapper
                    CurrentClsVWFeature.PCDFeatCmd = CurrentClsVWFeature.WPCDFeatCmd

                    If (CurrentClsVWFeature.WPCDCmd Is Nothing) Then
                        Stop
                        CurrentClsVWFeature.WPCDCmd = New Common.PCDWrapper.ClsCommandWrapper(wCmd, Nothing)
                    End If

                    '   Die Theo-Daten werden noch durch die Analyse der Astroskript-Erweiterungen überschrieben:
                    CurrentClsVWFeature.Var1 = .TheoDiam
                    CurrentClsVWFeature.THEO = New oPoint(.TheoCenter, .TheoVector)

                    '    ' Länge:
                    Select Case wCmd.Type
                        ' Example: REFID texts "A", "B" and "" give at most two oRefID entries,
                        ' with slots 1 and 2; the loop then stops at the empty third slot.
                        Case CMD_TYPE.PCD_CMD_MID_POINT
                            CurrentClsVWFeature.CSVExportCase = ClsVWFeature.ENUM_CSVEXPORTCASE.MIDDLE
                            ' 13 Nov 2019 - Check for Const Mid Point
                            Dim IdxRefs As Integer = 1
                            Dim RefId As String

                            Do
                                RefId = wCmd.GetText(ENUM_FIELD_TYPES.REFID, IdxRefs)

                                If String.IsNullOrEmpty(RefId) Then Exit Do
                                ' Find VW feature in UpdateCandidates and add 
                                Dim RefVWFeature = TryCast(CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(RefId), ClsVWFeature)
                                RefVWFeature?.PCDCommandsWithReferences.Add(New oRefID(wCmd, RefId, ENUM_FIELD_TYPES.REFID, IdxRefs))
                                IdxRefs += 1
                            Loop While (IdxRefs < 4)

                            Dim ItemsIndex = 1
                            Dim ItemExpression As String
                            Do
                                ItemExpression = wCmd.GetExpression(ENUM_FIELD_TYPES.REFID, ItemsIndex)
                                If String.IsNullOrEmpty(ItemExpression) Then Exit Do
                                ' Check if expression is .ITEM, then its the Internal Features ItemId
                                If ItemExpression.Contains(".ITEM") Then
                                    ' We need to convert to the fully resolved feature ID
                                    ItemExpression = New GiveMe.ESFInfo(ItemExpression, PCDCommands).InternalFeatureID
                                End If
                                CurrentClsVWFeature.FeatureListForCSVExport.Add(ItemExpression)
                                ItemsIndex += 1
                            Loop While (ItemsIndex < 4)
                        Case CMD_TYPE.PCD_CMD_CIRCLE
                            ' Example: Var1 = 4 gives 4 * 2 / 1.7320508 = 4.6188, stored as 4.619.
                            CurrentClsVWFeature.Var2 = CDbl(CStr(Math.Round(((CurrentClsVWFeature.Var1) * 2.0# / Math.Sqrt(3#)), 3)))

                        Case CMD_TYPE.PCD_CMD_SPHERE
                            CurrentClsVWFeature.Var2 = CDbl(CStr(Math.Round(((CurrentClsVWFeature.Var1) * 2.0# / Math.Sqrt(3#)), 3)))

                        Case Else
                            '    ' VW-Merkmal: L steht für die Zeichnungslänge:
                            CurrentClsVWFeature.Var2 = .TheoLength
                    End Select

                    '    ' special rMeasPoint:
                    '    '   X:
                    CurrentClsVWFeature.RMeas.IDX = wCmd.GetText(ENUM_FIELD_TYPES.RRX, 0)
                    '    '   Y:
                    CurrentClsVWFeature.RMeas.IDY = wCmd.GetText(ENUM_FIELD_TYPES.RRY, 1)
                    '    '   Z:
                    CurrentClsVWFeature.RMeas.IDZ = wCmd.GetText(ENUM_FIELD_TYPES.RRZ, 2)
                End With


                '   Change Manager: in INSAnalyze

                If (IsDmisFeature = True) Then
                    ' Commands:
                    CurrentClsVWFeature.IsDMISElement = True
                    ' Only a matched feature takes the DMIS list; for a non-match the caller's
                    ' flag stays set until the next matched feature.
                    CurrentClsVWFeature.DMISFeature.Commands = ListOfCommandsForDMISFeature

                    ' Reset:
                    IsDmisFeature = False
                End If

                If Not IsNothing(LocCM_AlgnCmd) Then

                    '    ' Aus dem Alignment Online Change Manager (hier ab "CALC" bis einschließlich "Finally" durchbricht mit bis zu drei Round-Points):
                    '    '   Im Case "RMEAS-Section" wird bereits ein entsprechender "Linked-Round-Point" (evtl. aus "AUXRDS") vorgebucht:  
                    If (IsCommandBehindStartLabelAndBeforeFeature = True) Then
                        ' Bezug: Durchbruch CALC:

                        ' Reset:
                        IsCommandBehindStartLabelAndBeforeFeature = False

                        If Not ReadPoint Is Nothing Then
                            LocCM_AlgnCmd.READ_POINT = ReadPoint
                        End If

                    End If

                    ' The reset call may clear this again, for DMIS elements whose alignment has a
                    ' zero offset.
                    CurrentClsVWFeature.ChangeManagerAlignmentCommand = LocCM_AlgnCmd

                    ' Zurücksetzen des Alignments Online Change Manager's für dmisFeature==True:
                    Reset_ChangeManagerAlignmentCommand_ForIsDMISElement(LocCM_AlgnCmd.START_ALIGN, CurrentClsVWFeature)
                End If

                ' Find by ID:
                Dim tmpViewModel_FeatureAndOperation = FeaturesAndOPRsPresenter.FindByID(CurrentClsVWFeature.ID)

                ' Add CSVFeature / VM_CSVFeature to CurrentClsVWFeature
                If Not tmpViewModel_FeatureAndOperation Is Nothing Then

                    Dim tmpVM_CSVFeature = TryCast(tmpViewModel_FeatureAndOperation.VM, ViewModel_CSVFeature)

                    If Not tmpVM_CSVFeature Is Nothing Then
                        ' Standard connection ClsVWFeature with CSVFeature:
                        CurrentClsVWFeature.CSVFeature = tmpVM_CSVFeature.CSVFeature

                        ' Example: for a CSV feature with strategy "TELRILIN_LD", each collected
                        ' offset with a TRANSOFF_ALIGN is compared with the axis derived from the
                        ' feature's vector, and the equal ones are appended in list order.
                        Select Case tmpVM_CSVFeature.CSVFeature.GetMessStrategyName

                            Case "TELRILIN_CA", ' Kreis
                                 "TELRILIN_CB", ' Achse
                                 "TELRILIN_CD", ' Keil
                                 "TELRILIN_DG", '	DiaGau
                                 "TELRILIN_DH", '	DiaHyd
                                 "TELRILIN_DI", '	DiaInd
                                 "TELRILIN_EH", ' Ebene-HyscanXY
                                 "TELRILIN_EI", ' Ebene-IntistaXY
                                 "TELRILIN_IH", '	InnfHyd
                                 "TELRILIN_II", '	InnfInd
                                 "TELRILIN_LD" ' Linie

                                For Each CMThicknessCmd In LocCM_ThicknessTransOffset
                                    If Not CMThicknessCmd.TRANSOFF_ALIGN Is Nothing Then

                                        Dim tmpAlignCmd As PCDLRN.AlignCmnd = CMThicknessCmd.TRANSOFF_ALIGN

                                        '   Aus der PCD-Achse muss eine Vektor-Achse ermittelt werden:
                                        Dim VecAxis As PCDLRN.ENUM_AXIS_TYPE = Vektor3.GetPCDLevelAxisForVW(New Common.Math.WAI.Vektor3(tmpVM_CSVFeature.CSVFeature.IUnflipped, tmpVM_CSVFeature.CSVFeature.JUnflipped, tmpVM_CSVFeature.CSVFeature.KUnflipped), False)

                                        If tmpAlignCmd.AXIS = VecAxis Then
                                            CurrentClsVWFeature.ChangeManager_ThicknessAlignmentCommand.Add(CMThicknessCmd)
                                        End If
                                    End If
                                Next

                        End Select
                    End If

                    ' Find by ID:
                    Dim tmpVM_OPR = TryCast(tmpViewModel_FeatureAndOperation.VM, ViewModel_CSV_OPR)

                    ' Add FormPoint 1 of CSV to CurrentClsVWFeature
                    If Not tmpVM_OPR Is Nothing Then

                        Dim tmpVM_CSV_OPR = tmpVM_OPR.Find_VM_CSVFeature_ByRoleName("TELRILIN_FORM_PT1")

                        If Not tmpVM_CSV_OPR Is Nothing Then
                            ' Standard connection ClsVWFeature with CSVFeature:
                            CurrentClsVWFeature.CSVFeature = tmpVM_CSV_OPR.CSVFeature
                        End If

                        ' 07.06.2017: New when an OPR of type Edge, these parameters should be updated
                        If tmpVM_OPR.OPR.OperationType = "TELRILIN_EDGE" Then
                            ' Add the contour point moves to CurrentClsVWFeature
                            CurrentClsVWFeature.ChangeManager_KonturPunktMoves = New List(Of PCDLRN.Command)
                            ' Every collected move is copied in order; the caller's list is then
                            ' emptied for the next edge operation.
                            For Each Move As PCDLRN.Command In LocCM_Moves
                                CurrentClsVWFeature.ChangeManager_KonturPunktMoves.Add(Move)
                            Next
                            ' clear the content
                            LocCM_Moves.Clear()
                        End If
                    End If
                End If

                ' These resets happen for every matched feature, including those whose view model
                ' was not found.
                LocCM_ThicknessAlgnCmd.Clear()
                LocCM_AlgnCmd = Nothing

                ' PCDTree:
                If Not cmdAutoConeCylinderSphere Is Nothing Then
                    ' Each auto command is attached at most once, because the ByRef variable is
                    ' cleared right after.
                    CurrentClsVWFeature.PCDAutoFeatCmd = cmdAutoConeCylinderSphere.FeatureCommand
                    cmdAutoConeCylinderSphere = Nothing
                End If
                If Not cmdAutoAlignPlane Is Nothing Then
                    CurrentClsVWFeature.PCDConstAlignPlane = cmdAutoAlignPlane.FeatureCommand
                    cmdAutoAlignPlane = Nothing
                End If

                ' return ClsVWFeature object:
                Return CurrentClsVWFeature

            End If

        Catch ex As System.Exception

            ' Fehlermeldung ausgeben:
            DialogService.ShowError(ex.Message, ThisMethod)

        End Try

        ' return Nothing;
        Return Nothing

    End Function


    ''' <summary>
    ''' Drops the alignment from a DMIS element when the alignment's CadToPartMatrix offset is
    ''' exactly 0 in X, Y and Z. Any nonzero component, such as (0, 0, 0.001), or a non-DMIS feature
    ''' keeps it. An error, e.g. from a Nothing alignment, is shown and swallowed.
    ''' </summary>
    Public Shared Sub Reset_ChangeManagerAlignmentCommand_ForIsDMISElement(CurAln As AlignCmnd, ByRef VWFeature As ClsVWFeature)

        Try

            '   Zurueckstellen von: 
            ' ClsVWFeature.ChangeManagerAlignmentCommand.START_ALIGN.CadToPartMatrix.????:
            If (CurAln.CadToPartMatrix.Offset.X = 0.0 AndAlso CurAln.CadToPartMatrix.Offset.Y = 0.0 AndAlso CurAln.CadToPartMatrix.Offset.Z = 0.0 AndAlso VWFeature.IsDMISElement = True) Then
                VWFeature.ChangeManagerAlignmentCommand = Nothing
            End If

        Catch ex As System.Exception

            ' Fehlermeldung ausgeben:
            DialogService.ShowError(ex.Message, "Module_ReadFromFeature - Reset_ChangeManagerAlignmentCommand_ForIsDMISElement()")

        End Try
    End Sub

    ''' <summary>
    ''' Prepares a feature's DMIS data and copies its results to the view model: the flip mark, the
    ''' duplicate and change-on-ID marks when more than one command belongs to the feature, and
    ''' IsAlreadyPresentInPP when a CSV feature is linked. Returns False when there is no DMIS data
    ''' or after a shown exception.
    ''' </summary>
    Public Shared Function DMISFeature(ByRef VM_FeatureAndOPR As ViewModel_FeatureAndOperation) As Boolean

        Dim Result As Boolean = False

        Try

            Dim VWFeature As ClsVWFeature = VM_FeatureAndOPR.VWFeature

            ' Without DMIS data the view model is left untouched; the GoTo jumps to the shared
            ' Return.
            If VWFeature.DMISFeature Is Nothing Then
                Result = False
                GoTo myExit
            End If

            With VWFeature.DMISFeature

                ' Must run before IsFlipped and ListOfVWFeature are read, since those results come
                ' from the initialized DMIS data.
                .InitializeDMISFeature()
                VM_FeatureAndOPR.IsMarkedForFlipVector = .IsFlipped()

                If .ListOfVWFeature.Count > 1 Then
                    ' Get the Viewmodel for the Feature
                    Dim VM_CSVFeature As ViewModel_CSVFeature = TryCast(VM_FeatureAndOPR.VM, ViewModel_CSVFeature)
                    If Not VM_CSVFeature Is Nothing Then
                        ' DMIS feature
                        VM_CSVFeature.IsDuplicateFeature = True
                        ' Every command sets the same two properties, so after the loop
                        ' IsChangeOn_ID_Reason names the type of the last command. It is Nothing
                        ' if that value has no OBTYPE name.
                        For Each Cmd As Command In .ListOfVWFeature
                            Dim cmdType As CMD_TYPE = Cmd.Type
                            ' Add to Chance on ID list
                            VM_CSVFeature.IsChangeOn_ID = True
                            VM_CSVFeature.IsChangeOn_ID_Reason = [Enum].GetName(GetType(OBTYPE), Cmd.Type)
                        Next
                    End If
                End If

                If (Not .CSVFeature Is Nothing) Then
                    VM_FeatureAndOPR.IsAlreadyPresentInPP = True
                End If
            End With

            ' True means the DMIS data was processed, not that a duplicate or a CSV link was
            ' found.
            Result = True

        Catch ex As System.Exception

            DialogService.ShowError(ex.Message, "ProcessCmd - DMISFeature()")

        End Try

myExit:
        Return Result
    End Function

    ''' <summary>
    ''' Appends the profile dimension to the update candidate named by RefId1 only. A dimension
    ''' whose first reference is not yet a candidate is dropped, and True is still returned.
    ''' Repeated calls for the same feature append, so several profile dimensions can stay on one
    ''' feature.
    ''' </summary>
    Public Shared Function ProfileDimensionCommand(VM_CSVFeatures As ViewModel_CSVFeatures,
                                                   _ChangeManagerProfileDimension As ChangeManager_ProfileDimensionCommand) As Boolean

        Dim Result As Boolean = False

        Try

            Dim tmpVWFeature As ClsVWFeature = VM_CSVFeatures.UpdateCandidates.FindByFeatureID(_ChangeManagerProfileDimension.RefId1)

            If (Not tmpVWFeature Is Nothing) Then

                tmpVWFeature.ChangeManagerProfileDimensions.Add(_ChangeManagerProfileDimension)

            End If

            Result = True

        Catch ex As System.Exception

            DialogService.ShowError(ex.Message, "ProcessCmd - ProfileDimensionCommand()")

        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Gives a feature's view model its position in the program from a dimension command that names
    ''' it. The counter advances only when the view model still has no position.
    ''' </summary>
    Public Function DimensionCommand(Cmd As PCDLRN.ICommand, ByRef i_CounterFeatureAndOPRInPP As Integer) As Boolean

        Dim Result As Boolean = False
        Dim ThisMethod As String = $"{ConstClassName} - {NameOf(DimensionCommand)}"

        Try
            'Match with Cmd.ID
            Dim tmpMatch As Match = SharedCompiledRegex.RegexVW.Match(Cmd.ID)
            If (tmpMatch.Success = True) Then
                If (tmpMatch.Index = 0) Then
                    Dim VM_FeatureAndOperation As ViewModel_FeatureAndOperation = FeaturesAndOPRsPresenter.FindByID(tmpMatch.Value)
                    If Not VM_FeatureAndOperation Is Nothing Then
                        ' Here assign Dimension Index
                        ' Added if Condition for solving bug No-4745
                        If VM_FeatureAndOperation.IndexInPP = ViewModel_FeatureAndOperation.INDEX_Int32MaxValue Then
                            i_CounterFeatureAndOPRInPP += 1
                            VM_FeatureAndOperation.IndexInPP = i_CounterFeatureAndOPRInPP
                            VM_FeatureAndOperation.ToolTipPCDAutoFeature = Cmd.Type.ToString()
                            VM_FeatureAndOperation.UpdateCase = ENUM_UPDATE_CASE.CASE19_FILL_CELL
                            VM_FeatureAndOperation.ToolTipAufCMType = VM_FeatureAndOperation.UpdateCase.ToString()
                        End If
                    End If
                End If
            End If

            Result = True

        Catch ex As System.Exception

            DialogService.ShowError(ex.Message, ThisMethod)

        End Try

        Return Result

    End Function


    ''' <summary>
    ''' Attaches a distance dimension to its parent feature. The ID must start with the indicator
    ''' and is split on "_": part 2 is the axis and parts 3 onward, rejoined with "_", are the
    ''' parent. Example: parts P, X, HOLE and 12 give axis "X" and parent "HOLE_12". A missing
    ''' prefix, fewer than three parts or an empty parent returns False before anything changes.
    ''' </summary>
    Public Function DistanceDimensionCommandBMW(Cmd As PCDLRN.ICommand, _Cmds As PCDLRN.ICommands,
                                             ByRef i_CounterFeatureAndOPRInPP As Integer,
                                             ByRef LocCM_DistanceDimCmd As ChangeManager_DistanceDimensionCommand,
                                             ByRef ListOfReportCommentCommands As List(Of PCDLRN.Comment),
                                             CurrentWorkplane As ENUM_WORKPLANE,
                                             ByRef _VWFeature As ClsVWFeature,
                                             ByRef ListOfVWFeatureCommands As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandsClass,
                                             ByRef PCDCommands As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass) As Boolean

        Dim Result As Boolean = False
        Dim ThisMethod As String = $"{ConstClassName} - {NameOf(DistanceDimensionCommandBMW)}"

        Try

            Dim BMWSep As Char = "_"c
            Dim ParentFeatStr As String = String.Empty
            Dim DimAxisStr As String = String.Empty

            Dim cmdIDStr = Cmd.ID

            If (cmdIDStr.StartsWith(SharedStrings.BMWIppFeatureLabelIndicator) = False) Then
                Return False
            End If
            ' Get Parent Cylinder
            Dim strArr() As String

            strArr = cmdIDStr.Split(BMWSep)

            Dim CommentLines = New List(Of String)()
            If strArr.Length >= 3 Then

                ' Get Axis
                DimAxisStr = strArr(1)

                For i As Int32 = 2 To strArr.Length - 1
                    CommentLines.Add(strArr(i))
                Next

                ' Rejoining restores underscores inside the parent name. With parts A, X and an
                ' empty last part (ID "A_X_"), the parent is empty and the check below returns
                ' False.
                ParentFeatStr = String.Join("_", CommentLines.ToArray())
            End If

            If String.IsNullOrEmpty(ParentFeatStr) Then
                Return False
            End If

            ' Initialize Distance Dim object
            LocCM_DistanceDimCmd = New ChangeManager_DistanceDimensionCommand(Cmd, _Cmds, CurrentWorkplane)
            With LocCM_DistanceDimCmd

                For Each VM_Comment As PCDLRN.Comment In ListOfReportCommentCommands
                    .Comments.Add(VM_Comment)
                Next
            End With
            ' Checked by the dimension's own ID before that ID is added further down. On a repeat,
            ' no parent is looked up and _VWFeature keeps the value the caller passed in; the
            ' steps after this use that value.
            Dim FoundVWFeat = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.FindByFeatureID(Cmd.ID)

            If (Not FoundVWFeat Is Nothing) Then
                CSVFeaturesPresenter.FeaturesFoundMoreThanOnce.Add(FoundVWFeat)
            Else
                ' Could be Reference Button logic
                _VWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(ParentFeatStr)
                ' A parent missing from the candidates is created as a distance-only feature with
                ' the DISTANCE export case and registered in the list and the dictionary. A later
                ' dimension naming the same parent then finds it and fills another axis slot.
                If (_VWFeature Is Nothing) Then ' If no parent found
                    _VWFeature = New ClsVWFeature With {.ID = ParentFeatStr, .IsDistanceDimension = True, .CSVExportCase = ClsVWFeature.ENUM_CSVEXPORTCASE.DISTANCE}
                    'Add Parent Feature 
                    CSVFeaturesPresenter.UpdateCandidates.Add(_VWFeature)
                    CSVFeaturesPresenter.UpdateCandidatesDictionary.TryAdd(_VWFeature.ID, _VWFeature)
                End If
            End If

            ' Add to VWFreaturesInPP
            FeaturesAndOPRsPresenter.VWFeaturesInPP.Add(Cmd)

            If (_VWFeature.ChangeManagerDistanceDimensions Is Nothing) Then
                _VWFeature.ChangeManagerDistanceDimensions = New ChangeManager_DistanceDimensions With {.ID = ParentFeatStr}
            End If

            ' With Option Compare Text, "x" also selects the X slot. An axis string not listed
            ' here, such as "R", fills no slot, but the method still continues and returns True. A
            ' second dimension on the same axis replaces the first in its slot.
            Select Case DimAxisStr
                Case "X"
                    _VWFeature.ChangeManagerDistanceDimensions.DistanceAlongXAxis = LocCM_DistanceDimCmd
                Case "Y"
                    _VWFeature.ChangeManagerDistanceDimensions.DistanceAlongYAxis = LocCM_DistanceDimCmd
                Case "Z"
                    _VWFeature.ChangeManagerDistanceDimensions.DistanceAlongZAxis = LocCM_DistanceDimCmd
                Case "3D"
                    _VWFeature.ChangeManagerDistanceDimensions.Distance3D = LocCM_DistanceDimCmd
                Case "DA"
                    _VWFeature.ChangeManagerDistanceDimensions.DistanceDA = LocCM_DistanceDimCmd
                Case "DB"
                    _VWFeature.ChangeManagerDistanceDimensions.DistanceDB = LocCM_DistanceDimCmd
            End Select

            Dim VM_FeatureAndOperation = FeaturesAndOPRsPresenter.FindByID(ParentFeatStr)

            If Not VM_FeatureAndOperation Is Nothing Then
                ' Here assign Dimension Index
                ' Added if Condition for solving bug No-4745
                If VM_FeatureAndOperation.IndexInPP = ViewModel_FeatureAndOperation.INDEX_Int32MaxValue Then
                    i_CounterFeatureAndOPRInPP += 1
                    VM_FeatureAndOperation.IndexInPP = i_CounterFeatureAndOPRInPP

                End If
            End If

            ' Only the first dimension of a newly created parent sets PCDCmd. A parent built by a
            ' GetVWFeature* call already has its feature command.
            If (_VWFeature.PCDCmd Is Nothing) Then
                _VWFeature.PCDCmd = Cmd

            End If

            Dim CMDS As PCDLRN.Commands = Cmd.Parent

            ' A change manager is built only while the feature has none, from the commands
            ' collected so far. The caller's ListOfVWFeatureCommands is then replaced through
            ' ByRef with a new empty collection, so the next feature starts from an empty list.
            If Not _VWFeature Is Nothing AndAlso _VWFeature.CM_VWFeatureInPCD Is Nothing Then
                ' Change Manager für VWFeature:
                Dim TMP_CM_VWFeatureInPCD = New ChangeManager_VWFeatureInPCD(_VWFeature, PCDCommands, ListOfVWFeatureCommands)
                TMP_CM_VWFeatureInPCD.PCDCurrentCommand = CMDS.CurrentCommand
                ' Reset:
                ListOfVWFeatureCommands = New ProcessThePPCommands.PCDCommandsClass()

            End If

            Result = True

        Catch ex As System.Exception

            DialogService.ShowError(ex.Message, ThisMethod)

        End Try

        Return Result

    End Function


    ''' <summary>
    ''' Attaches a dimension whose ID is &lt;axis&gt;_&lt;parent&gt;; no prefix is checked. The text
    ''' before the first "_" is the axis and everything after it is the parent: "X_HOLE_12" gives
    ''' Substring(2, 9 - 1 - 1) = "HOLE_12". An ID without "_", or one ending right after it such as
    ''' "X_", returns False before anything changes.
    ''' </summary>
    Public Function DimensionCommandEvlelix(Cmd As PCDLRN.ICommand,
                             _Cmds As PCDLRN.ICommands,
                             ByRef i_CounterFeatureAndOPRInPP As Integer,
                             ByRef LocCM_DistanceDimCmd As ChangeManager_DistanceDimensionCommand,
                             ByRef ListOfReportCommentCommands As List(Of PCDLRN.Comment),
                             CurrentWorkplane As ENUM_WORKPLANE,
                             ByRef _VWFeature As ClsVWFeature,
                             ByRef ListOfVWFeatureCommands As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandsClass,
                             ByRef PCDCommands As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass) As Boolean

        Dim Result As Boolean = False
        Dim ThisMethod As String = $"{ConstClassName} - {NameOf(DimensionCommandEvlelix)}"

        Try
            Dim BMWSep As Char = "_"c
            Dim ParentFeatStr As String = String.Empty
            Dim DimAxisStr As String = String.Empty

            Dim cmdIDStr = Cmd.ID

            ' Get Parent Cylinder
            Dim strArr() As String

            strArr = cmdIDStr.Split(BMWSep)
            If strArr.Length >= 2 Then
                DimAxisStr = strArr(0)
                ' The parent is taken with Substring rather than by rejoining the parts, so every
                ' character after the first separator is kept as is.
                ParentFeatStr = cmdIDStr.Substring(DimAxisStr.Length + 1, (cmdIDStr.Length - DimAxisStr.Length - 1))
            Else
                Return False
            End If

            If String.IsNullOrEmpty(ParentFeatStr) Then
                Return False
            End If

            ' Initialize Distance Dim object
            LocCM_DistanceDimCmd = New ChangeManager_DistanceDimensionCommand(Cmd, _Cmds, CurrentWorkplane)
            With LocCM_DistanceDimCmd

                For Each VM_Comment As PCDLRN.Comment In ListOfReportCommentCommands
                    .Comments.Add(VM_Comment)
                Next
            End With
            ' Same repeat check as in the previous handler. For a repeated ID, _VWFeature stays as
            ' the caller passed it in.
            Dim FoundVWFeat = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.FindByFeatureID(Cmd.ID)

            If (Not FoundVWFeat Is Nothing) Then
                CSVFeaturesPresenter.FeaturesFoundMoreThanOnce.Add(FoundVWFeat)
            Else

                ' Could be Reference Button logic
                _VWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(ParentFeatStr)

                If (_VWFeature Is Nothing) Then ' If no parent found

                    ' The parent is built field by field with the same values as in the previous
                    ' handler: distance-only, with the DISTANCE export case.
                    _VWFeature = New ClsVWFeature()
                    _VWFeature.ID = ParentFeatStr
                    _VWFeature.IsDistanceDimension = True
                    _VWFeature.CSVExportCase = ClsVWFeature.ENUM_CSVEXPORTCASE.DISTANCE

                    CSVFeaturesPresenter.UpdateCandidates.Add(_VWFeature)
                    CSVFeaturesPresenter.UpdateCandidatesDictionary.TryAdd(_VWFeature.ID, _VWFeature)

                End If
            End If

            ' Add to VWFreaturesInPP
            FeaturesAndOPRsPresenter.VWFeaturesInPP.Add(Cmd)

            If (_VWFeature.ChangeManagerDistanceDimensions Is Nothing) Then
                _VWFeature.ChangeManagerDistanceDimensions = New ChangeManager_DistanceDimensions With {.ID = ParentFeatStr}
            End If

            ' Besides the slot, each axis sets its IsDimension flag and copies UpTol and LoTol
            ' into DimAxis_X, _Y, _Z or _D ("3D" maps to D). A later dimension on the same axis
            ' overwrites the slot, the flag and both tolerances. "DA" and "DB" have no branch
            ' here, so they fill nothing.
            Select Case DimAxisStr
                Case "X"
                    _VWFeature.ChangeManagerDistanceDimensions.DistanceAlongXAxis = LocCM_DistanceDimCmd
                    _VWFeature.IsDimensionX = True
                    _VWFeature.DimAxis_X.UpTol = LocCM_DistanceDimCmd.UpTol
                    _VWFeature.DimAxis_X.LoTol = LocCM_DistanceDimCmd.LoTol
                Case "Y"
                    _VWFeature.ChangeManagerDistanceDimensions.DistanceAlongYAxis = LocCM_DistanceDimCmd
                    _VWFeature.IsDimensionY = True
                    _VWFeature.DimAxis_Y.UpTol = LocCM_DistanceDimCmd.UpTol
                    _VWFeature.DimAxis_Y.LoTol = LocCM_DistanceDimCmd.LoTol
                Case "Z"
                    _VWFeature.ChangeManagerDistanceDimensions.DistanceAlongZAxis = LocCM_DistanceDimCmd
                    _VWFeature.IsDimensionZ = True
                    _VWFeature.DimAxis_Z.UpTol = LocCM_DistanceDimCmd.UpTol
                    _VWFeature.DimAxis_Z.LoTol = LocCM_DistanceDimCmd.LoTol
                Case "3D"
                    _VWFeature.ChangeManagerDistanceDimensions.Distance3D = LocCM_DistanceDimCmd
                    _VWFeature.IsDimensionD = True
                    _VWFeature.DimAxis_D.UpTol = LocCM_DistanceDimCmd.UpTol
                    _VWFeature.DimAxis_D.LoTol = LocCM_DistanceDimCmd.LoTol
            End Select

            Dim VM_FeatureAndOperation = FeaturesAndOPRsPresenter.FindByID(ParentFeatStr)

            If Not VM_FeatureAndOperation Is Nothing Then
                ' Here assign Dimension Index
                ' Added if Condition for solving bug No-4745
                If VM_FeatureAndOperation.IndexInPP = ViewModel_FeatureAndOperation.INDEX_Int32MaxValue Then
                    i_CounterFeatureAndOPRInPP += 1
                    VM_FeatureAndOperation.IndexInPP = i_CounterFeatureAndOPRInPP

                End If
            End If

            If (_VWFeature.PCDCmd Is Nothing) Then
                _VWFeature.PCDCmd = Cmd

            End If

            Dim CMDS As PCDLRN.Commands = Cmd.Parent

            ' As in the previous handler, the collected feature commands are handed to a new
            ' change manager when the feature has none. The caller's collection is then replaced
            ' by an empty one.
            If Not _VWFeature Is Nothing AndAlso _VWFeature.CM_VWFeatureInPCD Is Nothing Then
                ' Change Manager für VWFeature:
                Dim TMP_CM_VWFeatureInPCD = New ChangeManager_VWFeatureInPCD(_VWFeature, PCDCommands, ListOfVWFeatureCommands)
                TMP_CM_VWFeatureInPCD.PCDCurrentCommand = CMDS.CurrentCommand
                ' Reset:
                ListOfVWFeatureCommands = New ProcessThePPCommands.PCDCommandsClass()

            End If

            Result = True

        Catch ex As System.Exception

            DialogService.ShowError(ex.Message, ThisMethod)

        End Try

        Return Result

    End Function

End Class
