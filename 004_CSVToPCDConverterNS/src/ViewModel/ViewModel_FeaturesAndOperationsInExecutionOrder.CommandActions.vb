' Command handlers for a list of feature-and-operation items. Each command reads the items from
' the grouped collection view, the selection views or the SelectedFeatAndOPR list, and then sets
' or clears marker flags such as IsMarkedForWriteIt, IsMarkedForFlipVector and
' IsMarkedForXYZUpdate. Some commands first ask the active part program, reached through VM_PCD,
' whether a feature is already present. The flag-removal path hands the selection to
' change-manager helpers and then re-compares each item with the update candidates. Most handlers
' report exceptions through s_dialogService.ShowError, and Option Compare Text makes the Like
' search and other text comparisons in this file case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows.Input
Imports AvalonDock.Controls
Imports Common.BasisImportKlassen.BasisKlassen.ClsFileSystem
Imports Common.CommonDateiOperationen
Imports Common.CsvProcess
Imports Common.ExtensionsAndTools.ExtensionsAndTools
Imports Common.LambdaExpressionBuilder
Imports Common.LambdaExpressionBuilder.ClsLambdaExpressionBuilder
Imports Common.MeasuredFeaturesView.ViewModel
Imports Common.PCDWrapper
Imports Common.Presentation.CollectionManagement.ViewModel
Imports Common.Presentation.ViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile.VerifyIf
Imports Common.ViewModel.Helper
Imports CommunityToolkit
Imports CommunityToolkit.Mvvm
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Input
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVConverter.Common
Imports CSVConverter.Common.ClsCSVFeature_Extension
Imports CSVConverter.Common.ClsCSVFeature_Extension.ClsEigenschaffteExtension
Imports CSVConverter.Common.Group_Extension
Imports CSVConverter.Messages
Imports CSVConverter.Messages.SetOf_Messages
Imports CSVConverter.ViewModel
Imports CSVConverter.ViewModel.Services
Imports CSVToPCDConverter_NS.Messages
Imports CSVToPCDConverter_NS.View.POComponents
Imports CSVToPCDConverter_NS.ViewModel.Helper
Imports CSVToPCDConverter_NS.ViewModel.ObserverableCollectionOfFeatureAndOperation.CollectionManagement.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports System.Runtime.CompilerServices

Namespace ViewModel

    Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder
        Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Implements INotifyPropertyChanged, IDisposable

        ''' <summary>
        ''' Used as the prefix of error-dialog captions in the form "ClassName - CommandName", so a
        ''' shown error names both the class and the command.
        ''' </summary>
        Private Const ConstClassName As String = NameOf(ViewModel_FeaturesAndOperationsInExecutionOrder)

        ''' <summary>
        ''' Raises PropertyChanged and swallows any exception a subscriber throws, so a failing
        ''' handler never reaches the property setter that called this.
        ''' </summary>
        Protected Sub OnPropertyChanged(ByVal propertyName As String)
            Try
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Setting Expanded to True is the whole command; a failure is shown with the command name
        ''' as the dialog caption.
        ''' </summary>
        Private Sub OnExecute_Command_ExpandAll()
            Try
                Expanded = True
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{NameOf(Command_ExpandAll)}()")
            End Try

        End Sub

        ''' <summary>
        ''' Marks selected items for vector flipping, except items that already exist in the active
        ''' part program or are incompletely defined. The Commands object is fetched once, before
        ''' the loop, and shared by every presence check.
        ''' </summary>
        Private Sub OnExecute_Command_FlipSelected()

            Try
                ' Stays Nothing when VM_PCD, the active part program or its Commands is missing;
                ' the loop then skips the presence check and applies only the flip rules.
                Dim a As PCDLRN.Commands = Nothing
                If VM_PCD IsNot Nothing AndAlso
                    VM_PCD.ActivePartProgramm IsNot Nothing Then

                    If VM_PCD.ActivePartProgramm.Commands IsNot Nothing Then
                        a = VM_PCD.ActivePartProgramm.Commands

                    End If

                End If

                ' The unsupported-feature lists are reset at the start of every run, so nothing
                ' from an earlier run is carried into the check below.
                UnsupportedFeatureTypesForFlipOperationList = New List(Of String)
                VM_UnsupportedFeaturesForFlipOperation = New List(Of ViewModel_FeatureAndOperation) From {}

                ' WeakReferenceMessenger.Send delivers synchronously, so TaskDialogResult is read
                ' only after any registered recipient has handled the dialog message. The run
                ' stops when the mode is ONLY_UNSELECT_UNSUPPORTED_FEATURES or the dialog was
                ' closed.
                If UnsupportedFeatureTypesForFlipOperationList.Count > 0 Then

                    Dim msge As OpenDelegateUnsupportedFeaturesForFlipOperationTaskDialog =
                        New OpenDelegateUnsupportedFeaturesForFlipOperationTaskDialog(Me, VM_CSVFeatures)

                    WeakReferenceMessenger.Default.Send(msge)

                    If UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNSELECT_UNSUPPORTED_FEATURES OrElse
                        TaskDialogResult.Result = TaskDialogInterop.TaskDialogSimpleResult.Close Then

                        Exit Sub

                    End If

                End If

                For Each itm As ViewModel_FeatureAndOperation In ListCollectionView_SelectedItems

                    ' In the core view the presence check is skipped, so items keep whatever
                    ' IsAlreadyPresentInPP value they already had.
                    If Not VM_CSVFeatures.VM_AvalonWorkspace.IsCoreView Then

                        If a IsNot Nothing Then
                            ' A feature found in the part program is flagged and skipped, which
                            ' means it is never marked for flipping.
                            If IsFeaturePresentInActivePP(VM_Settings.Firma, a, itm.ID, Nothing) Then
                                itm.IsAlreadyPresentInPP = True
                                Continue For
                            Else
                                itm.IsAlreadyPresentInPP = False

                            End If

                        End If

                    End If

                    ' This only ever sets the flag and never clears it. For example, with three
                    ' selected items where one is in the part program, one is incompletely defined
                    ' and one is neither, only the third ends up marked.
                    If (Not itm.IsIncompletlyDefined) AndAlso (Not itm.IsMarkedForFlipVector) Then
                        itm.IsMarkedForFlipVector = True

                    End If

                Next

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{NameOf(Command_FlipSelected)}")
            End Try

        End Sub

        ''' <summary>
        ''' Refresh re-applies the selection view's filter and sort before counting, so the command
        ''' is enabled only while at least one item currently passes. The refresh runs on every
        ''' re-query of the command.
        ''' </summary>
        Private Function CanExecuteCommand_Command_FlipSelected() As Boolean

            ListCollectionView_SelectedItems.Refresh()
            If ListCollectionView_SelectedItems.Count > 0 Then

                Return True

            End If
            Return False

        End Function

        ''' <summary>
        ''' Clears the flip mark on selected items that are not in the active part program. The
        ''' program is looked up through VM_PCD.PCD for each item rather than once before the loop.
        ''' </summary>
        Private Sub OnExecute_Command_UnFlipSelected()

            Try
                Dim a As PCDLRN.Commands = Nothing
                For Each itm As ViewModel_FeatureAndOperation In ListCollectionView_SelectedItems

                    If VM_PCD.PCD IsNot Nothing AndAlso
                        VM_PCD.PCD.ActivePartProgram IsNot Nothing Then
                        a = VM_PCD.PCD.ActivePartProgram.Commands

                        ' A presence check can only reset IsAlreadyPresentInPP to False, never set
                        ' it to True. An item that has since been removed from the part program
                        ' therefore becomes eligible to lose its flip mark below.
                        If Not IsFeaturePresentInActivePP(VM_Settings.Firma, a, itm.ID, Nothing) Then
                            itm.IsAlreadyPresentInPP = False

                        End If

                    End If

                    ' Items still recorded as present in the part program keep their flip mark.
                    If (Not itm.IsAlreadyPresentInPP) AndAlso (itm.IsMarkedForFlipVector) Then
                        itm.IsMarkedForFlipVector = False

                    End If

                Next

            Catch ex As Exception
                Dim s As String = $"{ConstClassName} - {NameOf(Command_UnFlipSelected)}"

                s_dialogService.ShowError(ex.Message, s)
            End Try

        End Sub
        ''' <summary>
        ''' Unlike the flip command's check, this counts the selection view without refreshing it
        ''' first.
        ''' </summary>
        Private Function CanExecuteCommand_Command_UnFlipSelected() As Boolean

            If ListCollectionView_SelectedItems.Count > 0 Then

                Return True

            End If
            Return False

        End Function

        Private Sub OnClickExecute_Command_MarkAllMarkedTKFeatures()


            Try

                For Each itm As ViewModel_FeatureAndOperation In CollectionView_FeatureAndOperation

                Next

            Catch ex As Exception
                Dim s As String = ex.Message
                s_dialogService.ShowError(s, $"{NameOf(OnClickExecute_Command_MarkAllMarkedTKFeatures)}")
            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds SelectedFeatAndOPR from scratch. After clearing it, every item with
        ''' IsMarkedForWriteIt is appended in the order the collection view enumerates them.
        ''' </summary>
        Private Sub OnExecute_Command_SelectAllMarkedItems()

            SelectedFeatAndOPR.Clear()

            For Each sItm As ViewModel_FeatureAndOperation In CollectionView_FeatureAndOperation
                If sItm.IsMarkedForWriteIt Then
                    SelectedFeatAndOPR.Add(sItm)

                End If

            Next

        End Sub

        ''' <summary>
        ''' Only sets IsMarkedForWriteIt on change features and leaves the flags of all other items
        ''' untouched; there is no error handling here.
        ''' </summary>
        Private Sub OnExecute_Command_MarkAllChangeFeatures()

            For Each sItm As ViewModel_FeatureAndOperation In CollectionView_FeatureAndOperation
                If sItm.IsChangeFeature Then
                    sItm.IsMarkedForWriteIt = True

                End If

            Next

        End Sub

        ''' <summary>
        ''' The parameter must be a ViewModel_CSVFeature, otherwise the call does nothing. Its ID is
        ''' stored in i_LastSelectedSearchID and used as a Like pattern, so wildcard characters in
        ''' an ID (*, ?, #, [ ]) match patterns rather than literal text.
        ''' </summary>
        Private Sub OnExecute_Command_SelectByLikeOperator(obj As Object)
            Dim s As String = $"{ConstClassName} - {NameOf(Command_SelectByLikeOperator)}"

            Try

                Dim searchCriteria As ViewModel_CSVFeature

                searchCriteria = TryCast(obj, ViewModel_CSVFeature)
                If searchCriteria Is Nothing Then
                    Exit Sub
                Else
                    i_LastSelectedSearchID = searchCriteria.ID
                End If

                Dim i_Found As Boolean = False
                Trace.WriteLine($"{s}")

                Dim FeatureAndOperation As ViewModel_FeatureAndOperation = Nothing

                ' Items are walked in the collection's own order, not the view's, and the first
                ' match wins. For an operation item, its features in execution order are checked
                ' before the item's own ID.
                For Each itm As ViewModel_FeatureAndOperation In Me
                    Dim i As Integer = IndexOf(itm)

                    Dim a As ViewModel_CSV_OPR = TryCast(itm.VM, ViewModel_CSV_OPR)

                    If a IsNot Nothing Then

                        For Each itmInner As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature In a.OPR.FeatureInExecutionOrder
                            ' Like is case-insensitive under Option Compare Text. For example, the
                            ' pattern "PT1*" matches an inner feature "pt12", so the enclosing
                            ' operation item is chosen even if a later item has the ID "PT1".
                            If itmInner.CSVFeatureName Like i_LastSelectedSearchID Then
                                FeatureAndOperation = itm
                                i_Found = True
                                Exit For
                            End If
                        Next

                        If i_Found Then

                            Exit For

                        End If
                    End If

                    ' This check also runs for operation items whose inner features did not match,
                    ' so an operation can also be found by its own ID.
                    If itm.ID Like i_LastSelectedSearchID Then
                        FeatureAndOperation = itm
                        Exit For

                    End If
                Next

                'there is a case of asynchronous call that disturbs my usage
                If FeatureAndOperation IsNot Nothing Then

                    ' The groups are expanded only when the view is actually grouped and has at
                    ' least one group, so that the selected item is visible.
                    If CollectionView_FeatureAndOperation IsNot Nothing AndAlso
                       CollectionView_FeatureAndOperation.Groups IsNot Nothing Then
                        If CollectionView_FeatureAndOperation.Groups.Count > 0 Then
                            ExpandGroupContaining(FeatureAndOperation, CollectionView_FeatureAndOperation.Groups)

                        End If

                    End If

                    If FeatureAndOperation IsNot Nothing Then
                        '=================================================================================
                        'urgly trick ?????
                        If SelectedItem IsNot Nothing AndAlso
                            String.Equals(SelectedItem.ID, FeatureAndOperation.ID) Then
                            SelectedItem = Nothing

                        End If
                        'end urgly code -  do an refresh of membershit of the collectionview.
                        '=================================================================================
                        SelectedItem = FeatureAndOperation

                    End If
                End If

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, s)

            End Try

        End Sub

        ''' <summary>
        ''' Shows a status text and a wait cursor, then lets ClsUpdateView rebuild the view.
        ''' PumpEvents runs before the blocking work so the status text is painted first.
        ''' </summary>
        Private Sub OnExecute_Command_RefreshListCollectionView()

            ' The Finally block restores the "Ready" status text only when this flag is set. That
            ' keeps it from writing to a status bar that the first assignment could not reach.
            Dim statusTextSet As Boolean = False
            Try
                VM_CSVFeatures.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = "Refresh View"
                statusTextSet = True
                PresenterServices.PumpEvents()
                SwitchTheCursor(Cursors.Wait)

                Dim a As ClsUpdateView = New ClsUpdateView(Me)
                a.Refresh()

            Catch ex As Exception
                Dim s As String = $"{ConstClassName} - {NameOf(Command_RefreshListCollectionView)}()"

                s_dialogService.ShowError(ex.Message, s)
            Finally
                ' The cursor is reset on both the success path and the error path.
                SwitchTheCursor(Cursors.Arrow)
                If statusTextSet Then
                    VM_CSVFeatures.VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = s_localizationService.GetString(NameOf(My.Resources.XmlResource.Activity_Ready))
                    PresenterServices.PumpEvents()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Enabled only when a PCD instance, its active part program and an active
        ''' measuring-program view with pending changes all exist. AndAlso stops at the first link
        ''' that is Nothing, so the later members are never read.
        ''' </summary>
        Private Function CanExecuteCommand_Command_RefreshListCollectionView() As Boolean

            If VM_PCD IsNot Nothing AndAlso
                VM_PCD.PCD IsNot Nothing AndAlso
                VM_PCD.PCD.ActivePartProgram IsNot Nothing AndAlso
                VM_CSVFeatures.ActiveMessprogammView IsNot Nothing AndAlso
                VM_CSVFeatures.ActiveMessprogammView.HasChange Then

                Return True

            End If
            Return False

        End Function

        Private Sub OnExecute_Command_SaveGroupExpandedStatus()

            Try

                ' Every run replaces DictionaryExpandedGroups with a new empty dictionary,
                ' discarding the entries of earlier runs.
                DictionaryExpandedGroups = New Dictionary(Of String, Boolean)

                If CollectionView_FeatureAndOperation IsNot Nothing AndAlso
                    CollectionView_FeatureAndOperation.Groups IsNot Nothing Then

                    For Each itmObj As CollectionViewGroup In CollectionView_FeatureAndOperation.Groups
                        Dim firstItem As Object = itmObj.Items(0)

                    Next

                End If

            Catch ex As Exception
                Dim s As String = $"{ConstClassName} - {NameOf(Command_SaveGroupExpandedStatus)}()"

                s_dialogService.ShowError(ex.Message, s)
            End Try

        End Sub

        ''' <summary>
        ''' Sets IsMarkedForXYZUpdate to True on selected change features only; other selected items
        ''' are left as they are. Exceptions are swallowed without showing a dialog.
        ''' </summary>
        Private Sub OnExecute_Command_UdateXYZ_EinCM()

            Try

                Dim listIsMarkedForXYZChanges As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)

                For Each fao As ViewModel_FeatureAndOperation In SelectedFeatAndOPR

                    If fao.IsChangeFeature Then

                        fao.IsMarkedForXYZUpdate = True

                    End If

                Next

                Trace.WriteLine("Command_UdateXYZ_EinCM")

            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' The reverse of the Ein command: it clears IsMarkedForXYZUpdate on selected change
        ''' features, and exceptions are swallowed silently in the same way.
        ''' </summary>
        Private Sub OnExecute_Command_UdateXYZ_AusCM()

            Try

                Dim listIsMarkedForXYZChanges As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)

                For Each fao As ViewModel_FeatureAndOperation In SelectedFeatAndOPR

                    If fao.IsChangeFeature Then

                        fao.IsMarkedForXYZUpdate = False

                    End If

                Next

                Trace.WriteLine("Command_UdateXYZ_AusCM")

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Always returns True, whatever the number of update candidates.
        ''' </summary>
        Private Function CanExecuteCommand_UpdateCandidates() As Boolean

            If ListCollectionView_UpdateCandidates IsNot Nothing Then
                Dim candidateCount As Integer = ListCollectionView_UpdateCandidates.Count

            End If

            Return True

        End Function

        ''' <summary>
        ''' Ein and Aus share the same condition, so both commands are always enabled or disabled
        ''' together.
        ''' </summary>
        Private Function CanExecuteCommand_Command_UdateXYZ_EinCM() As Boolean

            Return IsLanromexAndSelectionHasUpdateCandidates()

        End Function

        Private Function CanExecuteCommand_Command_UdateXYZ_AusCM() As Boolean

            Return IsLanromexAndSelectionHasUpdateCandidates()

        End Function

        ''' <summary>
        ''' Marks for writing every item in the view that is flagged to be replaced by a TK feature.
        ''' </summary>
        Private Sub OnClickExecute_Command_MarkAllMarkedTKNCCodesFeatures()

            Try
                Dim listIsMarkedToReplaceWithATKAttachedNCCodesFeature As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)

                For Each sItm As ViewModel_FeatureAndOperation In CollectionView_FeatureAndOperation
                    If sItm.IsMarkedToReplaceWithATKFeature Then
                        sItm.IsMarkedForWriteIt = True

                    End If

                Next

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{NameOf(OnClickExecute_Command_MarkAllMarkedTKFeatures)}")
            End Try

        End Sub

        ''' <summary>
        ''' Marks for writing every item found in the part program but absent from the CSV list.
        ''' </summary>
        Private Sub OnExecute_Command_SheetMark()
            'Command_MarkAllIsInPPOnly
            Try
                Dim listIsFoundInPPButNotPresentInCSVList As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)

                For Each sItm As ViewModel_FeatureAndOperation In CollectionView_FeatureAndOperation
                    If sItm.IsFoundInPPButNotPresentInCSVList Then
                        sItm.IsMarkedForWriteIt = True

                    End If

                Next

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"Command_MarkAllIsInPPOnly")

            End Try

        End Sub

        ''' <summary>
        ''' Marks items that belong to none of the other categories: not in the part program, not a
        ''' change feature, not marked for TK replacement and not part-program-only. For example, an
        ''' item whose only set flag is IsChangeFeature is skipped. Exceptions are swallowed without
        ''' a dialog.
        ''' </summary>
        Private Sub OnExecute_Command_MarkAllAddedFeatureNameMarker()

            Try
                Dim listIsMarkedForAdded As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)

                For Each sItm As ViewModel_FeatureAndOperation In CollectionView_FeatureAndOperation

                    If (Not sItm.IsAlreadyPresentInPP) AndAlso
                        (Not sItm.IsChangeFeature) AndAlso
                        (Not sItm.IsMarkedToReplaceWithATKFeature) AndAlso
                        (Not sItm.IsFoundInPPButNotPresentInCSVList) Then
                        sItm.IsMarkedForWriteIt = True

                    End If

                Next

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Marks items that exist in the part program but are not change features; like the other
        ''' marking commands, it sets flags and never clears them.
        ''' </summary>
        Private Sub OnExecute_Command_MarkAllChangedFeaturesNameMarker()

            Try
                Dim listIsMarkedForAdded As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)

                For Each sItm As ViewModel_FeatureAndOperation In CollectionView_FeatureAndOperation
                    If sItm.IsAlreadyPresentInPP AndAlso (Not sItm.IsChangeFeature) Then
                        sItm.IsMarkedForWriteIt = True

                    End If

                Next

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"Command_MarkAllChangedFeaturesNameMarker()")
            End Try

        End Sub

        ''' <summary>
        ''' Marks for writing every item whose vector point is already present in the part program.
        ''' </summary>
        Private Sub OnExecute_Command_MarkAllVectorPointsPresentInPP()

            Try
                Dim listIsMarkedForAddedVectorPointsPresentInPP As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)

                For Each sItm As ViewModel_FeatureAndOperation In CollectionView_FeatureAndOperation
                    If sItm.IsVectorPointAlreadyPresentInPP Then
                        sItm.IsMarkedForWriteIt = True

                    End If

                Next

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"MarkAllVectorPointsPresentInPP")
            End Try

        End Sub

        ''' <summary>
        ''' Copies SelectedFeatAndOPR into a separate list, so the flag manager works on a snapshot
        ''' of the selection. There is no Try block here, so exceptions propagate to the command's
        ''' caller.
        ''' </summary>
        Private Sub OnExecute_Command_AddFlag()

            Dim a As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)

            For Each item As ViewModel_FeatureAndOperation In SelectedFeatAndOPR

                a.Add(item)

            Next

            Dim b As ClsChangeManagerPPFlag = New ClsChangeManagerPPFlag(VM_CSVFeatures)

            b.InsertFlagToPP(a)

        End Sub

        ''' <summary>
        ''' Adding and removing flags share one condition, so both commands are enabled or disabled
        ''' together.
        ''' </summary>
        Private Function CanExecuteCommand_Command_AddFlag() As Boolean

            Return IsChangeMangementEinAusSupported()

        End Function

        ''' <summary>
        ''' Removes the flags from the part program first and then re-compares each selected item
        ''' with the update candidates. Doing the comparison after the removal lets each item's
        ''' status reflect the part program without the flag.
        ''' </summary>
        Private Sub OnExecute_Command_RemoveFlag()
            Dim changeManager As ClsChangeManagerPPFlag

            Try
                Dim a As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)
                ' Captured once before the loop and used for every comparison below.
                Dim managerCompare As ClsChangeManagerCompare = Me.ChangeManagerCompare

                For Each item As ViewModel_FeatureAndOperation In SelectedFeatAndOPR
                    a.Add(item)

                Next

                changeManager = New ClsChangeManagerPPFlag(VM_CSVFeatures)

                changeManager.RemoveFlagFromPP(a)

                ' Items without a PCD instance are skipped and are not re-compared.
                For Each item As ViewModel_FeatureAndOperation In SelectedFeatAndOPR

                    If item.VM_PCD IsNot Nothing AndAlso
                        item.VM_PCD.PCD IsNot Nothing Then

                        ' The command wrapper is looked up only when missing and is stored on the
                        ' item, so later comparisons reuse it. If no feature is found in any
                        ' attached part program, the item is not compared.
                        If item.WrappedCmd Is Nothing Then
                            Dim FeatureaFromPartProgramm As PCDLRN.Command = ClsGiveMe.FeatureCmdFromAnyAttachedPP(item, item.ID, item.VM_PCD.PCD)
                            If FeatureaFromPartProgramm IsNot Nothing Then
                                item.WrappedCmd = New Common.PCDWrapper.ClsCommandWrapper(FeatureaFromPartProgramm, Nothing)
                            End If
                        End If

                        If item.WrappedCmd IsNot Nothing Then
                            With VM_CSVFeatures
                                managerCompare.Compare_FeatureOrOPRInPPWithFeatureOrOPRInList(item, .UpdateCandidates)

                            End With

                        End If

                    End If

                Next

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "Command_RemoveFlag")
            End Try

        End Sub

        Private Function CanExecuteCommand_Command_RemoveFlag() As Boolean

            Return IsChangeMangementEinAusSupported()

        End Function

    End Class

End Namespace
