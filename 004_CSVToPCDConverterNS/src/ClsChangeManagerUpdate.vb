' Applies the pending differences between the imported CSV feature list and the open part program,
' driving the part program through the PCDLRN automation objects. ChangeManagerUpdate_Async builds
' the candidate list and prepares the status bar. It then runs DoWork_Async on a thread-pool task,
' which reports progress back to UpdateProgress_Async, and finally refreshes the UI in
' OnUpdateCompleted_Async. For each marked candidate, DoWork_Async removes stale commands, runs
' the VA update or Update_ESFeature, runs Update_FeatureOrOPRInPPWithFeatureOrOPRInList, or
' replaces a labelled command block with the help of Get_SpaghettiCodeCommandsToReplace and
' Copy_MovesAndTipsFromSpaghettiCodeCommands. The PCD handles, the candidate list and the counter
' are instance fields filled at the start of ChangeManagerUpdate_Async, so a run must always begin
' there.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.BasisKlassen.ClsAlignmentPresentationLayerOriginal
Imports Common.BasisKlassen.ClsMatrix
Imports Common.BasisKlassen.ClsVektor
Imports Common.CADAccessLibrary
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessINSFile.Feature.ELKO.View
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_Funktionsmasse

''' <summary>
''' The constructor binds one instance to a CSV features presenter and its helper objects, and each
''' ChangeManagerUpdate_Async call rebuilds the per-run context on top of that. Option Compare Text
''' makes = and Select Case on strings case-insensitive in this file, but String.Equals calls stay
''' ordinal and case-sensitive.
''' </summary>
Public Class ClsChangeManagerUpdate

    ''' <summary>
    ''' Start time of the worker run, set at the top of DoWork_Async. OnUpdateCompleted_Async
    ''' subtracts it from the current time to get the elapsed time.
    ''' </summary>
    Private i_Date1 As Date
    Private ReadOnly i_AsyncWorker As System.ComponentModel.BackgroundWorker
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_StatusBar As ClsStatusBarPresenter
    Private ReadOnly i_IsNebenRPS As Boolean = False
    Private CSVFeaturesPresenter As ViewModel_CSVFeatures
    ''' <summary>
    ''' Recreated for each run in InitializeUpdateContext. Only
    ''' Update_FeatureInPPWithFeatureInList_Conditional calls it.
    ''' </summary>
    Private Update As ClsUpdate
    ''' <summary>
    ''' The helpers in the ReadOnly fields below are created once in the constructor from the
    ''' constructor's presenter. They keep that presenter even when a later run is started with a
    ''' different one.
    ''' </summary>
    Private ReadOnly UpdateVA As ClsUpdateVA
    Private ReadOnly CompareModule As ClsCompareModule
    Private ReadOnly SchreibeVWMP As ClsSchreibeVWMP
    Private ReadOnly CSVFeatures As ClsCSVFeatures
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands
    Private VerifyIfIsFipped As ClsVerifyIfIsFlipped
    ''' <summary>
    ''' Candidates of the current run, in processing order. BuildCandidateList fills it on the
    ''' calling thread before the worker iterates it, and its Count sets both the progress bar
    ''' maximum and the total shown in the status text.
    ''' </summary>
    Private UpdateOptimizedFeatAndOprPresenterList As List(Of ViewModel_FeatureAndOperation)
    ''' <summary>
    ''' Handed to WritePCDCommands.InitializePCD at the start of each run. The code then uses the
    ''' program through i_Pp and the command collection through i_Cmds.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    Private ChangeManagerCompare As ClsChangeManagerCompare
    ''' <summary>
    ''' Reset to False for every run. When it is True, OnUpdateCompleted_Async refreshes the part
    ''' and runs a full compare again.
    ''' </summary>
    Private i_IsReImportOfPartProgramRequested As Boolean
    ''' <summary>
    ''' Counts handled items, not successful writes. An item that is both a delete candidate and a
    ''' change candidate counts twice, and an item that is skipped by Continue For after the
    ''' increment still counts.
    ''' </summary>
    Private i_UdateCounter As Integer
    Private Const ConstClassName As String = "ClsChangeManagerUpdate"

    ''' <summary>
    ''' Rewrites tolerance data into an existing ES command. The code stored under the command's
    ''' VWMP toolkit key selects the writer class. On a successful write, the branch clears the
    ''' item's change status, drops its entry from UpdateCandidates and compares the item again, so
    ''' the list reflects what the program now holds.
    ''' </summary>
    Private Sub Update_ESFeature(ByVal wCmd As PCDLRN.Command, ByRef FeatOrOPRItem As ViewModel_FeatureAndOperation)
        Dim ErrMsg As String = $"{ConstClassName} - {NameOf(Update_ESFeature)}"
        Try
            ' Reset before dispatching, so the item's change status is cleared even when the write
            ' below returns False or the code is unsupported.
            FeatOrOPRItem.ResetChangeStatus()
            Dim LocVWMP As String = CStr(wCmd.GetToolkitData("VWMP"))
            ' Option Compare Text lets a lower-case toolkit value match these upper-case codes as
            ' well.
            Select Case LocVWMP   '   Contour
                Case "VWBA", "VWBD", "VWBF", "VWBH", "VWBK", "VWBM", "VWBN", "VWBP"
                    '   Contour
                    Dim VM_OPR As ViewModel_CSV_OPR = CType(FeatOrOPRItem.VM, ViewModel_CSV_OPR)
                    Dim CSVFeature0 As VWFeatures = VM_OPR.Create_VWContourPointFromOPR()
                    Dim VWCPC As New VWContourPoint(CSVFeature0, LocVWMP, VM_OPR.OPR)
                    VWCPC.WriteCase = ClsVWFeature.ENUM_WRITECASE.TOLERANCE
                    If VWCPC.Update_VWContourPoint(wCmd, VM_OPR.OPR) = True Then
                        VM_OPR.ResetChangeStatus()
                        ' The contour branch looks up the candidate by the OPR ID, while the
                        ' feature branches look it up by CSVFeatureName.
                        Dim VwFeature As IVWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_OPR.ID)
                        If VwFeature IsNot Nothing Then
                            CSVFeaturesPresenter.UpdateCandidates.Remove(VwFeature)
                        End If
                        '   Für den Fall dass der Update Vorgang nicht erfolgreich ist, wird das Feature noch einmal verglichen.
                        ChangeManagerCompare.Compare_VWMP_ContourPointInPPWithFeatureInList(wCmd, VM_OPR)
                    End If
                Case "VWAA", "VWAC"
                    '   Punkt
                    Dim VM_CSVFeature As ViewModel_CSVFeature = CType(FeatOrOPRItem.VM, ViewModel_CSVFeature)
                    ' A fresh VW feature is built from the CSV data. Only the tolerance part is
                    ' written back, because WriteCase is TOLERANCE.
                    Dim VWFeature As ClsVWFeature = ClsVWFeature.CreateFromCSVFeature(VM_CSVFeature.CSVFeature, "")
                    Dim VwPCPoint = New VW_Point(VWFeature, CSVFeatures.CSVSettings)
                    VwPCPoint.WriteCase = ClsVWFeature.ENUM_WRITECASE.TOLERANCE
                    ' The writer finds the alignment through this command. The cast succeeds for
                    ' the ClsCommandWrapper that DoWork_Async passes in, and would throw for a
                    ' plain command.
                    VwPCPoint.Feature.wCommandToFindAlignment = CType(wCmd, ClsCommandWrapper)
                    If VwPCPoint.Update_VWPointFeature(wCmd, LocVWMP, VM_CSVFeature.CSVFeature) = True Then
                        VM_CSVFeature.ResetChangeStatus()
                        Dim LocVwFeature As ClsVWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_CSVFeature.CSVFeatureName)
                        If LocVwFeature IsNot Nothing Then CSVFeaturesPresenter.UpdateCandidates.Remove(LocVwFeature)
                        ' The feature is read back from the command after the write, so the
                        ' VWFeature stored on the VM, and the comparison that follows, use what is
                        ' actually in the program.
                        VwPCPoint.Read_FromCommand_VWPointFeature(wCmd, Nothing)
                        VM_CSVFeature.VWFeature = VwPCPoint.Feature
                        '   Für den Fall dass der Update Vorgang nicht erfolgreich ist, wird das Feature noch einmal verglichen.
                        CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSVFeature)
                    End If
                ' The location branches below differ only in the writer class and in whether the
                ' command is handed over for the alignment lookup. This branch, with VW_CA, does
                ' not set wCommandToFindAlignment.
                Case "VWCA", "VWCD", "VWHA", "VWHD", "VWLE"
                    '   Loc
                    Dim VM_CSVFeature As ViewModel_CSVFeature = CType(FeatOrOPRItem.VM, ViewModel_CSVFeature)
                    Dim Loc As New VW_CA(CSVFeatures.CSVSettings)
                    Loc.WriteCase = ClsVWFeature.ENUM_WRITECASE.TOLERANCE
                    Loc.Create_FromCSVFeature(VM_CSVFeature.CSVFeature)
                    If Loc.Update_VWHoleFeature(wCmd, VM_CSVFeature.CSVFeature) = True Then
                        VM_CSVFeature.ResetChangeStatus()
                        Dim VwFeature As IVWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_CSVFeature.CSVFeatureName)
                        If VwFeature IsNot Nothing Then CSVFeaturesPresenter.UpdateCandidates.Remove(VwFeature)
                        VM_CSVFeature.VWFeature = Loc.Feature
                        '   Für den Fall dass der Update Vorgang nicht erfolgreich ist, wird das Feature noch einmal verglichen.
                        CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSVFeature)
                    End If
                ' VW_CB writer. Same sequence as above, but it also receives the command for
                ' finding the alignment.
                Case "VWCB", "VWHB"
                    '   Loc
                    Dim VM_CSVFeature As ViewModel_CSVFeature = CType(FeatOrOPRItem.VM, ViewModel_CSVFeature)
                    Dim Loc As New VW_CB(CSVFeatures.CSVSettings)
                    Loc.WriteCase = ClsVWFeature.ENUM_WRITECASE.TOLERANCE
                    Loc.wCommandToFindAlignment = CType(wCmd, ClsCommandWrapper)
                    Loc.Create_FromCSVFeature(VM_CSVFeature.CSVFeature)
                    If Loc.Update_VWHoleFeature(wCmd, VM_CSVFeature.CSVFeature) = True Then
                        VM_CSVFeature.ResetChangeStatus()
                        Dim VwFeature As IVWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_CSVFeature.CSVFeatureName)
                        If VwFeature IsNot Nothing Then CSVFeaturesPresenter.UpdateCandidates.Remove(VwFeature)
                        VM_CSVFeature.VWFeature = Loc.Feature
                        '   Für den Fall dass der Update Vorgang nicht erfolgreich ist, wird das Feature noch einmal verglichen.
                        CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSVFeature)
                    End If
                ' VW_DG covers the nine codes in this list with the same create, update, clear and
                ' compare sequence.
                Case "VWDG", "VWDH", "VWDI", "VWEG", "VWEH", "VWEI", "VWIG", "VWIH", "VWII"
                    '   Loc
                    Dim VM_CSVFeature As ViewModel_CSVFeature = CType(FeatOrOPRItem.VM, ViewModel_CSVFeature)
                    Dim Loc As New VW_DG(CSVFeatures.CSVSettings)
                    Loc.WriteCase = ClsVWFeature.ENUM_WRITECASE.TOLERANCE
                    Loc.wCommandToFindAlignment = CType(wCmd, ClsCommandWrapper)
                    Loc.Create_FromCSVFeature(VM_CSVFeature.CSVFeature)
                    If Loc.Update_VWHoleFeature(wCmd, VM_CSVFeature.CSVFeature) = True Then
                        VM_CSVFeature.ResetChangeStatus()
                        Dim VwFeature As IVWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_CSVFeature.CSVFeatureName)
                        If VwFeature IsNot Nothing Then CSVFeaturesPresenter.UpdateCandidates.Remove(VwFeature)
                        VM_CSVFeature.VWFeature = Loc.Feature
                        '   Für den Fall dass der Update Vorgang nicht erfolgreich ist, wird das Feature noch einmal verglichen.
                        CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSVFeature)
                    End If
                ' VW_GA writer for the three codes listed.
                Case "VWGA", "VWGB", "VWGD"
                    '   Loc
                    Dim VM_CSVFeature As ViewModel_CSVFeature = CType(FeatOrOPRItem.VM, ViewModel_CSVFeature)
                    Dim Loc As New VW_GA(CSVFeatures.CSVSettings)
                    Loc.WriteCase = ClsVWFeature.ENUM_WRITECASE.TOLERANCE
                    Loc.wCommandToFindAlignment = CType(wCmd, ClsCommandWrapper)
                    Loc.Create_FromCSVFeature(VM_CSVFeature.CSVFeature)
                    If Loc.Update_VWHoleFeature(wCmd, VM_CSVFeature.CSVFeature) = True Then
                        VM_CSVFeature.ResetChangeStatus()
                        Dim VwFeature As IVWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_CSVFeature.CSVFeatureName)
                        If VwFeature IsNot Nothing Then CSVFeaturesPresenter.UpdateCandidates.Remove(VwFeature)
                        VM_CSVFeature.VWFeature = Loc.Feature
                        '   Für den Fall dass der Update Vorgang nicht erfolgreich ist, wird das Feature noch einmal verglichen.
                        CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSVFeature)
                    End If
                ' Standard parts go through ClsVWStandardPart, with the same success handling as
                ' the other location branches.
                Case "VWLA", "VWLB", "VWLC", "VWLD", "VWLF", "VWLG"
                    '   Loc
                    Dim VM_CSVFeature As ViewModel_CSVFeature = CType(FeatOrOPRItem.VM, ViewModel_CSVFeature)
                    Dim Loc As New ClsVWStandardPart(CSVFeatures.CSVSettings)
                    Loc.WriteCase = ClsVWFeature.ENUM_WRITECASE.TOLERANCE
                    Loc.wCommandToFindAlignment = CType(wCmd, ClsCommandWrapper)
                    Loc.Create_FromCSVFeature(VM_CSVFeature.CSVFeature)
                    If Loc.Update_VWHoleFeature(wCmd, VM_CSVFeature.CSVFeature) = True Then
                        VM_CSVFeature.ResetChangeStatus()
                        Dim VwFeature As IVWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_CSVFeature.CSVFeatureName)
                        If VwFeature IsNot Nothing Then CSVFeaturesPresenter.UpdateCandidates.Remove(VwFeature)
                        VM_CSVFeature.VWFeature = Loc.Feature
                        '   Für den Fall dass der Update Vorgang nicht erfolgreich ist, wird das Feature noch einmal verglichen.
                        CompareModule.Compare_VWFeatureFromPPWithFeatureInList(VM_CSVFeature)
                    End If
                ' For an unknown code, nothing is written to the program. The user is informed,
                ' and the item is still unmarked by the statement after the Select.
                Case Else
                    PresenterServices.DialogService.ShowInformation($"Not supported VWMP: {LocVWMP}", NameOf(DoWork_Async))
            End Select
            ' Cleared whether or not the write succeeded, so DoWork_Async and later filters no
            ' longer treat the item as marked. It is not cleared when an exception escapes a
            ' branch.
            FeatOrOPRItem.IsMarkedForWriteIt = False
        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the run to the presenter that was passed in and gives it a new ErrorHandling. This
    ''' way, the unsupported-tolerance report in OnUpdateCompleted_Async only lists entries
    ''' collected during this run. It also clears the candidate list and the re-import flag.
    ''' </summary>
    Private Sub InitializeUpdateContext(_VM_CSVFeatures As ViewModel_CSVFeatures)
        CSVFeaturesPresenter = _VM_CSVFeatures
        i_VM_MainWindow = _VM_CSVFeatures.VM_MainWindow
        i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
        ChangeManagerCompare = CSVFeaturesPresenter.ChangeManagerCompare
        Update = New ClsUpdate(CSVFeaturesPresenter)
        UpdateOptimizedFeatAndOprPresenterList = New List(Of ViewModel_FeatureAndOperation)
        i_IsReImportOfPartProgramRequested = False
        CSVFeaturesPresenter.ErrorHandling = New Common.ProcessINSFile.ProcessINSFile.ErrorHandling()
    End Sub

    ''' <summary>
    ''' Chooses what DoWork_Async will process. A single feature is marked and returned alone,
    ''' without any filtering. Otherwise, the marked candidates from the view are kept only if they
    ''' have a VWFeature and a wrapped command on the master arm or the slave arm. Items on neither
    ''' arm are dropped.
    ''' </summary>
    Private Function BuildCandidateList(singleFeature As ViewModel_FeatureAndOperation) As List(Of ViewModel_FeatureAndOperation)
        If singleFeature IsNot Nothing Then
            singleFeature.IsMarkedForWriteIt = True
            System.Diagnostics.Trace.WriteLine($"{NameOf(ChangeManagerUpdate_Async)}: Einzelnes Element: {singleFeature.ID}")
            Return New List(Of ViewModel_FeatureAndOperation) From {singleFeature}
        Else
            Dim LocCandidatesList As IEnumerable(Of ViewModel_FeatureAndOperation) = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.ListCollectionView_MarkedUpdateCandidates.Cast(Of ViewModel_FeatureAndOperation)()
            Dim LocCandidatesListCheck As List(Of ViewModel_FeatureAndOperation) = LocCandidatesList.Where(Function(x) x.VWFeature IsNot Nothing).ToList()

            ' Master-arm items come first, then slave-arm items. Example: marked A (master), B
            ' (slave), C (no command) and D (master and slave) produce A, D, B, because C is
            ' dropped and Union keeps D only at its first position.
            Dim LocCandidatesListFirst As List(Of ViewModel_FeatureAndOperation) = LocCandidatesListCheck.Where(Function(x) x.WrappedCmd IsNot Nothing AndAlso x.WrappedCmd.MasterArm = True).ToList()
            Dim LocCandidatesListSnd As List(Of ViewModel_FeatureAndOperation) = LocCandidatesListCheck.Where(Function(x) x.WrappedCmd IsNot Nothing AndAlso x.WrappedCmd.SlaveArm = True).ToList()

            Return LocCandidatesListFirst.Union(LocCandidatesListSnd).ToList()
        End If
    End Function
    ''' <summary>
    ''' Resets the status bar progress for a new run. The maximum is the number of candidates,
    ''' because DoWork_Async reports once per item, counting from 1.
    ''' </summary>
    Private Sub InitializeProgressBar(itemCount As Integer)
        Dim LocProgressBar As ClsProgressBarPresenter = i_VM_StatusBar.ProgressBar
        LocProgressBar.IsIndeterminate = False
        LocProgressBar.Visibility = Visibility.Visible
        LocProgressBar.Value = 0
        LocProgressBar.Maximum = itemCount
        i_VM_StatusBar.Progress.Visibility = Visibility.Visible
    End Sub
    ''' <summary>
    ''' Worker body, run on the thread pool by RunDoWorkAsync. It may temporarily relax the settings
    ''' of the WKS alignment command, then processes every candidate in order: delete, VA update, ES
    ''' redefinition, regular update, or block replacement. The inner Finally puts the alignment
    ''' settings back whatever happens in the loop.
    ''' </summary>
    Private Sub DoWork_Async(progress As IProgress(Of (Integer, ClsStatusBarInfo)))
        Dim ErrMsg As String = $"{ConstClassName} - {NameOf(DoWork_Async)}"
        Try
            Dim LocCmd As PCDLRN.Command
            Dim LocALignCmd As PCDLRN.AlignCmnd = Nothing
            Dim MeasAllFeatAlways As Boolean
            Dim MeasAllFeat As Boolean
            ' Assigning Nothing to a Double gives 0. The value only matters if the alignment is
            ' found below, in which case it is overwritten first.
            Dim PointTolerance As Double = Nothing

            i_Date1 = Date.Now()
            i_UdateCounter = 0

            ' The alignment settings are only touched when a WKS_ALIGNMENT_S command exists. The
            ' search walks backwards from WKS_DONE for at most 100 commands, moving the same
            ' command object with each Prev call, until it reaches the command with ID WKS.
            If i_Cmds.Item("WKS_ALIGNMENT_S") IsNot Nothing Then
                LocCmd = i_Cmds.Item("WKS_DONE")
                If LocCmd IsNot Nothing Then
                    For j As Integer = 1 To 100
                        LocCmd.Prev()
                        If String.Equals(LocCmd.ID, "WKS") Then
                            LocALignCmd = New Cls321Alignment(LocCmd, Nothing).Cmd321Align.AlignmentCommand
                            '   Eigenschaften parken
                            MeasAllFeatAlways = LocALignCmd.MeasAllFeatAlways
                            MeasAllFeat = LocALignCmd.MeasAllFeat
                            PointTolerance = LocALignCmd.PointTolerance
                            '   Eigensachaften auf False setzen, damit die nicht in Suspected gehauen weden
                            LocALignCmd.MeasAllFeatAlways = False
                            LocALignCmd.MeasAllFeat = False
                            ' The point tolerance is overwritten only for the duration of the
                            ' update. The parked value goes back in the Finally block.
                            LocALignCmd.PointTolerance = 5
                            Exit For
                        End If
                    Next
                End If
            End If

            ' The Try/Finally wraps only the loop. The alignment settings are therefore restored
            ' before the outer Catch shows any error from the loop.
            Try
            ' One status info object is reused for all reports. PGBMaximum is fixed at the
            ' candidate count, and only Message changes from item to item.
            Dim LocStatusInfo As New ClsStatusBarInfo With {
                                                            .PGBMaximum = UpdateOptimizedFeatAndOprPresenterList.Count
                                                        }

            Dim i As Integer = 0
            For Each VM_FeatOrOPR As ViewModel_FeatureAndOperation In UpdateOptimizedFeatAndOprPresenterList

                Dim LocWrappedCmd As ClsCommandWrapper = Nothing

                ' The counter is raised and reported before the item is checked, so unmarked items
                ' advance the progress bar too. Three candidates give reports 1, 2 and 3.
                i += 1
                progress.Report((i, LocStatusInfo))

                If VM_FeatOrOPR.IsMarkedForWriteIt = True Then

                    LocStatusInfo.Message = $"{CSVFeaturesPresenter.Localize.Activity.Updating_ThePartProgram} { VM_FeatOrOPR.ID }..."

                    ' Looked up before any removal. The ATK branch further down needs the old
                    ' entry, even though other branches may remove it from UpdateCandidates.
                    Dim LocOldVWFeature As IVWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(VM_FeatOrOPR.ID)

                    ' Delete candidate: the item is in the program but no longer in the CSV list.
                    If VM_FeatOrOPR.IsFoundInPPButNotPresentInCSVList = True Then
                        '   Delete Kandidat
                        i_UdateCounter += 1
                        Dim CSVFeature0 As Common.ProcessINSFile.ProcessINSFile.ICSVFeature = VM_FeatOrOPR.FeatureOrOperation
                        Dim OldVWFeature0 As IVWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(CSVFeature0.ID)
                        ' Continue For skips the rest of this item, including the change handling
                        ' below, when there is no candidate entry or no command with that ID.
                        If OldVWFeature0 Is Nothing Then Continue For
                        LocWrappedCmd = i_Cmds.Item(OldVWFeature0.ID)
                        If LocWrappedCmd Is Nothing Then Continue For
                        ' Only ES commands are removed from the program. The candidate entry and
                        ' the CSV item are removed from the lists in every case that reaches this
                        ' point.
                        If VerifyIf.IsESFeatureForVW(LocWrappedCmd) = True Then
                            LocWrappedCmd.Remove()
                        End If
                        CSVFeaturesPresenter.UpdateCandidates.Remove(OldVWFeature0)
                        CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.Remove(CSVFeature0)
                    End If

                    ' Change handling. ATK replacement candidates take this path even when they
                    ' are not flagged as changed.
                    If VM_FeatOrOPR.IsChangeFeature = True OrElse VM_FeatOrOPR.IsMarkedToReplaceWithATKFeature = True Then
                        i_UdateCounter += 1


                        ' The application object is only needed to search attached programs when
                        ' the item has no wrapped command of its own.
                        Dim LocPCD As PCDLRN.Application = VM_FeatOrOPR.VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD


                        '   Neue Version suchen und aktualisieren, wenn die alte Version vorhanden ist, d.h. wenn nicht Sektor 4.
                        If VM_FeatOrOPR.WrappedCmd IsNot Nothing Then
                            ' The item's own wrapped command takes priority. Otherwise, every
                            ' attached program is searched by the item's ID, and the command found
                            ' is wrapped so the following calls can use the wrapper API.
                            LocWrappedCmd = VM_FeatOrOPR.WrappedCmd
                        Else
                            LocWrappedCmd = ClsGiveMe.FeatureCmdFromAnyAttachedPP(VM_FeatOrOPR, VM_FeatOrOPR.ID, LocPCD)
                            If LocWrappedCmd IsNot Nothing Then LocWrappedCmd = New ClsCommandWrapper(LocWrappedCmd, Nothing)
                        End If
                        ' Parent.Parent is the program that owns the command's collection. Its arm
                        ' environment is toggled so that the command can be written.
                        If LocWrappedCmd IsNot Nothing Then LocWrappedCmd.ToggleArmEnvironmentToGrantReadWriteAccess(LocWrappedCmd.Parent.Parent)

                        ' VA items go to ClsUpdateVA according to the import type of the CSV
                        ' feature behind the OPR. The CType assumes that every VA item has an OPR
                        ' view model.
                        If VM_FeatOrOPR.IsVA = True Then
                            Select Case CType(VM_FeatOrOPR.VM, ViewModel_CSV_OPR).VM_CSVFeature.CSVFeature.ImportType
                                Case Common.ProcessINSFile.ProcessINSFile.ENUM_IMPORT_FROM.INSPECT_FILE
                                    UpdateVA.Update_VA(VM_FeatOrOPR, CSVFeaturesPresenter.UpdateCandidates)
                                Case Common.ProcessINSFile.ProcessINSFile.ENUM_IMPORT_FROM.BMW_IPP_FILE
                                    UpdateVA.Update_VA_IXVIVANIpp(VM_FeatOrOPR, CSVFeaturesPresenter.UpdateCandidates)
                                Case Else
                                    PresenterServices.DialogService.ShowError("Module_ChangeManagerUpdate - VM_LocOPR.VM_CSVFeature.CSVFeature.ImportType not supported", ErrMsg)
                            End Select

                            ' After a VA update, only items that are not change features are
                            ' unmarked. Change features stay marked for write.
                            If VM_FeatOrOPR.IsChangeFeature = False Then VM_FeatOrOPR.IsMarkedForWriteIt = False
                        ElseIf LocWrappedCmd Is Nothing Then
                            VM_FeatOrOPR.ResetChangeStatus()
                            VM_FeatOrOPR.IsAlreadyPresentInPP = True    '   Feature neu in Liste (CSVFeaturesList)
                        ElseIf VerifyIf.IsESFeatureForVW(LocWrappedCmd) = True Then
                            Update_ESFeature(LocWrappedCmd, VM_FeatOrOPR)    '    Define again.
                        ElseIf VM_FeatOrOPR.IsMarkedToReplaceWithATKFeature = False AndAlso VM_FeatOrOPR.IsExChangeNormteil = False Then
                            Dim GroupCmdID As String = $"{VM_FeatOrOPR.ID}_TELRILIN"
                            Dim GroupCmd As PCDLRN.Command = i_Cmds.Item(GroupCmdID)
                            ' The group's toggle field is saved, forced to 2 while the feature is
                            ' rewritten, and then restored. When there is no {ID}_TELRILIN group
                            ' nothing is changed, and the default 2 is never written.
                            Dim GroupToggleValue As Integer = 2
                            If GroupCmd IsNot Nothing Then
                                GroupToggleValue = GroupCmd.GetToggleValue(CType(136, PCDLRN.ENUM_FIELD_TYPES), 0)
                                GroupCmd.SetToggleString(2, CType(136, PCDLRN.ENUM_FIELD_TYPES), 0)
                            End If
                            ' Update_FeatureOrOPRInPPWithFeatureOrOPRInList catches its own
                            ' exceptions. Execution therefore always returns here, and the group
                            ' toggle that was saved above is always put back.
                            Update_FeatureOrOPRInPPWithFeatureOrOPRInList(LocWrappedCmd, VM_FeatOrOPR, CSVFeaturesPresenter.UpdateCandidates)
                            If GroupCmd IsNot Nothing Then
                                GroupCmd.SetToggleString(GroupToggleValue, CType(136, PCDLRN.ENUM_FIELD_TYPES), 0)
                            End If
                        Else
                            '   Verschieben ...  und dann mit ATK ersetzen

                            ' A standard-part exchange without an ATK replacement writes no new
                            ' part, so the item is left here, before any command is changed, and
                            ' stays marked.
                            If VM_FeatOrOPR.IsMarkedToReplaceWithATKFeature = False AndAlso VM_FeatOrOPR.IsExChangeNormteil Then
                                '   Neues Bauteil zu installieren.


                                '   Die alte Norm ist noch vorhanden und erzeugt fehler Meldungen, weil die nicht mehr im 5 Bit ist.

                                Continue For
                            End If

                            '   Find Spaghetti code commands or according groups in PP
                            Dim Start_LabelCmd As PCDLRN.Command = Nothing
                            ' Command handles for the old block. They are filled by reference in
                            ' Get_SpaghettiCodeCommandsToReplace.
                            Dim End_LabelCmd As PCDLRN.Command = Nothing
                            Dim Start_GroupCmd As PCDLRN.Command = Nothing
                            Dim End_GroupCmd As PCDLRN.Command = Nothing
                            Dim Range_StartCmd As PCDLRN.Command = Nothing
                            Dim Range_EndCmd As PCDLRN.Command = Nothing
                            Dim Insert_BehindCmd As PCDLRN.Command = Nothing
                            Dim LocCmds As PCDLRN.Commands = Nothing

                            ' Stays at the enum's zero value when the feature command has none of
                            ' the master, slave or both-arms flags.
                            Dim LocArmAssignment As ENUM_ARMASSIGNMENT = Nothing
                            ' Labels {ID}_S and {ID}_E bound the old command block. {ID}_SK and
                            ' {ID}_EK bound the moves and tips kept before and after the feature,
                            ' and {ID}_TELRILIN names the enclosing group.
                            Dim Label1 As String = $"{VM_FeatOrOPR.ID}_S"
                            Dim Label2 As String = $"{VM_FeatOrOPR.ID}_E"
                            Dim Label3 As String = $"{VM_FeatOrOPR.ID}_SK"
                            Dim Label4 As String = $"{VM_FeatOrOPR.ID}_EK"
                            Dim GroupID As String = $"{VM_FeatOrOPR.ID}_TELRILIN"
                            ' Collects the feature IDs seen while scanning around the labels. The
                            ' first entry is always the item's own ID.
                            Dim FeatureInsideTheGroup As List(Of String) = New List(Of String)

                            ' False means a label was not found or the search failed. The whole
                            ' replacement is then skipped, and the item keeps its marks.
                            If Get_SpaghettiCodeCommandsToReplace(Start_LabelCmd, End_LabelCmd, Start_GroupCmd, End_GroupCmd, Insert_BehindCmd, VM_FeatOrOPR.ID, Label1, Label2, GroupID, FeatureInsideTheGroup, LocArmAssignment) = True Then
                                ' The group range is preferred because it encloses the label
                                ' range. It needs both ends, and the two ends are searched
                                ' independently. A True result guarantees both labels, so LocCmds
                                ' is always set.
                                If Start_GroupCmd IsNot Nothing AndAlso End_GroupCmd IsNot Nothing Then
                                    LocCmds = Start_GroupCmd.Parent
                                    Range_StartCmd = Start_GroupCmd
                                    Range_EndCmd = End_GroupCmd
                                ElseIf Start_LabelCmd IsNot Nothing AndAlso End_LabelCmd IsNot Nothing Then
                                    LocCmds = Start_LabelCmd.Parent
                                    Range_StartCmd = Start_LabelCmd
                                    Range_EndCmd = End_LabelCmd
                                End If

                                '   Label anpassen
                                Dim LocCmd8 As PCDLRN.Command = LocCmds.Item(VM_FeatOrOPR.ID)
                                LocCmd8.ID = $"{LocCmd8.ID}_"
                                LocCmd8.ReDraw()

                                '   Auf Grente positionieren wo die Spaghetti code commands eingesetzt werden.
                                Dim CmdWeld As PCDLRN.Command = LocCmds.Item(Range_StartCmd.ID)
                                If CmdWeld IsNot Nothing Then
                                    CmdWeld.SetToggleString(2, CType(136, PCDLRN.ENUM_FIELD_TYPES), 1)
                                    CmdWeld.Prev()
                                    LocCmds.InsertionPointAfter(CmdWeld)
                                End If

                                '   Einschalten InsertionPoint und Label
                                Dim StartLabelCmd As PCDLRN.Command = LocCmds.Add(CType(150, PCDLRN.OBTYPE), True)
                                Dim CommentCmd As PCDLRN.Command = LocCmds.Add(CType(150, PCDLRN.OBTYPE), True)
                                LocCmds.InsertionPointAfter(StartLabelCmd)

                                ' Copies the moves and tip changes that the old block held between
                                ' {ID}_S and {ID}_SK, so the path in front of the new feature is
                                ' kept.
                                Copy_MovesAndTipsFromSpaghettiCodeCommands(LocCmds, Label1, Label3, LocArmAssignment)

                                If VM_FeatOrOPR.IsMarkedToReplaceWithATKFeature = True Then
                                    '   ATK Feature an can die Stelle kopieren
                                    Select Case VM_FeatOrOPR.VM.GetType.Name


                                        Case "ViewModel_CSVFeature"
                                            Dim VM_CSVFeature As ViewModel_CSVFeature = VM_FeatOrOPR.VM
                                            Dim IsVWMPInsert As Boolean = True
                                            Dim StrategyName As String = VM_CSVFeature.CSVFeature.MST.StrategyName
                                            ' A feature is written with the old command and the
                                            ' old VW feature as reference. The OPR branch instead
                                            ' writes in insert mode at the range start.
                                            SchreibeVWMP.Schreibe_VWMP(LocWrappedCmd, VM_CSVFeature.CSVFeature, StrategyName, LocArmAssignment, CSVFeatures.CSVSettings, LocOldVWFeature, IsVWMPInsert)
                                            CSVFeaturesPresenter.UpdateCandidatesVWMP.Remove(VM_CSVFeature.CSVFeature)

                                        Case "ViewModel_CSV_OPR"
                                            Dim VM_OPR As ViewModel_CSV_OPR = VM_FeatOrOPR.VM
                                            Dim StrategyName As String = VM_OPR.OPR.CSVFeature.MST.StrategyName
                                            SchreibeVWMP.Schreibe_VWMP(CmdWeld, VM_OPR.OPR, StrategyName, LocArmAssignment, CSVFeatures.CSVSettings, ENUM_MODE.INSERT, False)
                                            CSVFeaturesPresenter.UpdateCandidatesVWMP.Remove(VM_OPR.OPR)
                                    End Select
                                    '   VorhandenesFeature als die VWMP übernehmen
                                    CSVFeaturesPresenter.UpdateCandidates.Remove(LocOldVWFeature)
                                End If

                                ' The item's ID now resolves to the newly written command, because
                                ' the old one was renamed. The trailing moves and tips between
                                ' {ID}_EK and {ID}_E are copied directly after it.
                                Dim StartCmd2 As PCDLRN.Command = LocCmds.Item(VM_FeatOrOPR.ID)
                                LocCmds.InsertionPointAfter(StartCmd2)
                                Copy_MovesAndTipsFromSpaghettiCodeCommands(LocCmds, Label4, Label2, LocArmAssignment)

                                ' Commands that refer to this item are updated. For an OPR, this
                                ' is done for each of its features that is itself referenced, and
                                ' for a plain feature it is done for the feature alone.
                                If VM_FeatOrOPR.ICSVFeatureItem.IsReferencedByZZ = True Then
                                    Dim LocOPR As CSV_OPR = TryCast(VM_FeatOrOPR.ICSVFeatureItem, CSV_OPR)
                                    If LocOPR IsNot Nothing Then
                                        For Each feat2 As ClsCSVFeature In LocOPR.FeatureInExecutionOrder
                                            If feat2.IsReferencedByZZ = True Then
                                                Update_ReferenzedZZCmdsInPartProgram(feat2, LocCmds)
                                            End If
                                        Next
                                    End If
                                    Dim LocFeature As ClsCSVFeature = TryCast(VM_FeatOrOPR.ICSVFeatureItem, ClsCSVFeature)
                                    If LocFeature IsNot Nothing AndAlso LocFeature.IsReferencedByZZ = True Then
                                        Update_ReferenzedZZCmdsInPartProgram(LocFeature, LocCmds)
                                    End If
                                End If


                                '   Delete Spaghetticode
                                LocCmds.RemoveCommandRange(Range_StartCmd, Range_EndCmd)

                                '   InsertionPoint ausschalten
                                StartLabelCmd.Remove()
                                CommentCmd.Remove()

                                '   InsertionPoint auf Geometrie stellen.
                                LocWrappedCmd = Insert_BehindCmd
                                LocCmds = LocWrappedCmd.Parent
                                LocCmds.InsertionPointAfter(LocWrappedCmd)

                                ' The marks are cleared only on this completed replacement path. A
                                ' failed label search leaves them set.
                                VM_FeatOrOPR.IsMarkedToReplaceWithATKFeature = False
                                VM_FeatOrOPR.IsMarkedForWriteIt = False
                            End If
                        End If
                    End If
                End If

            Next

            Finally
            ' Skipped when no WKS alignment was found, so in that case nothing parked is written
            ' back.
            If LocALignCmd IsNot Nothing Then
                '   Eigenschaften wieder herstellen.
                LocALignCmd.MeasAllFeatAlways = MeasAllFeatAlways
                LocALignCmd.MeasAllFeat = MeasAllFeat
                LocALignCmd.PointTolerance = PointTolerance
            End If
            End Try

        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Progress handler. Progress(Of T) calls it on the context captured in
    ''' ChangeManagerUpdate_Async, so status bar objects are only touched there. Example: a value of
    ''' 3 with a maximum of 10 shows 3, the localized "of" text, and 10.
    ''' </summary>
    Private Sub UpdateProgress_Async(progressValue As Integer, statusBarInfo As ClsStatusBarInfo)
        Dim ErrMsg As String = $"{ConstClassName} - {NameOf(UpdateProgress_Async)}"
        Try
            Dim timeElapsed As TimeSpan = New TimeSpan(Date.Now().Ticks - i_Date1.Ticks)

            If statusBarInfo IsNot Nothing Then
                i_VM_StatusBar.Hauptaktivität.Text = statusBarInfo.Message
                i_VM_StatusBar.Progress.Text = progressValue & " " & CSVFeaturesPresenter.Localize.Activity.Activity_Of & " " & statusBarInfo.PGBMaximum
            End If
            Dim LocProgressBar As ClsProgressBarPresenter = i_VM_StatusBar.ProgressBar
            LocProgressBar.Value = progressValue
            LocProgressBar.IsIndeterminate = False
            LocProgressBar.Visibility = Visibility.Visible
        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the helper objects that keep this presenter for the lifetime of the instance. The
    ''' PCD handles, the candidate list and the per-run state are set later, in
    ''' ChangeManagerUpdate_Async.
    ''' </summary>
    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim ErrMsg As String = $"{ConstClassName} - Sub New()"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            CSVFeatures = CSVFeaturesPresenter.CSVFeatures
            UpdateVA = New ClsUpdateVA(CSVFeaturesPresenter)
            CompareModule = New ClsCompareModule(CSVFeaturesPresenter)
            SchreibeVWMP = New ClsSchreibeVWMP
            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
            Dim NotWriteInPP As String = CSVFeaturesPresenter.Localize.Activity.Activity_Of
        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Duplicates the move and active-tip commands found between two labels at the current
    ''' insertion point, and assigns the given arm to each copy. The unique IDs are gathered first
    ''' and the copies made afterwards, so the forward walk is never affected by the commands being
    ''' added.
    ''' </summary>
    Private Function Copy_MovesAndTipsFromSpaghettiCodeCommands(ByRef Cmds As PCDLRN.Commands, ByVal StartLabel As String, ByVal EndLabel As String, ByVal ArmAssignment As ENUM_ARMASSIGNMENT) As Boolean
        Dim result As Boolean = False
        Dim ErrMsg As String = $"{ConstClassName} - {NameOf(Copy_MovesAndTipsFromSpaghettiCodeCommands)}"
        Try

            Dim LocUIDs As New List(Of ClsUID)
            Dim ShankI As Double
            Dim ShankJ As Double
            Dim ShankK As Double
            '   Suche nach move und active tip Kommandos zwischen den Label.
            If Cmds.Item(StartLabel) IsNot Nothing AndAlso Cmds.Item(EndLabel) IsNot Nothing Then
                Dim StartCmd As PCDLRN.Command = Cmds.Item(StartLabel)
                ' StartCmd is moved in place by Next. The walk stops at the end label or after 100
                ' commands, whichever comes first.
                For i9 As Integer = 1 To 100
                    StartCmd.Next()
                    Dim LocUID As New ClsUID
                    ' The unique ID is read before the end-label test. The end label's own ID is
                    ' never added, because the loop exits first.
                    StartCmd.GetUniqueID(LocUID.Hi, LocUID.Lo)
                    If String.Equals(StartCmd.ID, EndLabel) Then Exit For
                    If StartCmd.IsMove Then
                        LocUIDs.Add(LocUID)
                    ElseIf StartCmd.IsActiveTip Then
                        LocUIDs.Add(LocUID)
                    End If
                Next
            End If
            For Each Uid In LocUIDs
                ' Each gathered command is found again by its unique ID. A move copies only its
                ' XYZ, and a tip copies its shank vector and tip ID.
                Dim LocCmd As PCDLRN.Command = Cmds.FindByUniqueID(Uid.Hi, Uid.Lo)
                Dim LocCmdNew As PCDLRN.Command = Nothing
                If LocCmd.IsMove Then
                    LocCmdNew = Cmds.Add(CType(150, PCDLRN.OBTYPE), True)
                    LocCmdNew.MoveCommand.XYZ = LocCmd.MoveCommand.XYZ
                ElseIf LocCmd.IsActiveTip Then
                    LocCmdNew = Cmds.Add(CType(60, PCDLRN.OBTYPE), True)
                    Dim ATip As PCDLRN.ActiveTip = LocCmdNew.ActiveTipCommand
                    Dim ATip2 As PCDLRN.ActiveTip = LocCmd.ActiveTipCommand
                    ATip2.GetShankVector(ShankI, ShankJ, ShankK)
                    ATip.SetShankVector(ShankI, ShankJ, ShankK)
                    ATip.TipID = ATip2.TipID
                End If
                If LocCmdNew IsNot Nothing Then Sub_AssignArm(LocCmdNew, ArmAssignment, False)
            Next
            ' True unless an exception occurred. The callers in DoWork_Async ignore the result.
            result = True
        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Locates the old command block around a feature in the active program. It searches forward up
    ''' to 200 commands for the end label and backward up to 200 for the start label. It then
    ''' searches outwards for the end and start of an enclosing group, and picks the command just
    ''' before the start label, or before the group, as the insertion point. It returns True only
    ''' when both labels are found.
    ''' </summary>
    Private Function Get_SpaghettiCodeCommandsToReplace(ByRef Start_LabelCmd As PCDLRN.Command, ByRef End_LabelCmd As PCDLRN.Command, ByRef Start_GroupCmd As PCDLRN.Command, ByRef End_GroupCmd As PCDLRN.Command, ByRef Insert_BehindCmd As PCDLRN.Command, ByVal ID As String, ByVal SearchString_LabelStart As String, ByVal SearchString_LabelEnd As String, ByVal SearchString_Group As String, ByRef FeatureInsideTheGroup As List(Of String), ByRef CurArmAssignment As ENUM_ARMASSIGNMENT) As Boolean
        Dim result As Boolean = False

        Dim ErrMsg As String = $"{ConstClassName} - {NameOf(Get_SpaghettiCodeCommandsToReplace)}"
        Try
            Dim ResultCol As MatchCollection = Nothing
            '   Ist vorhanden zwischen Label.
            '   Kein Feature ist eine Raute zwischen Start und Ende Label
            Dim pattern As String = "[MFQBE][LR][A-Z][A-Z][A-Z]\d\d\d\d[A-Z_][LRVHOU_][A-Z_][A-Z][A-Z]"
            Dim regex As Regex = New Regex(pattern, RegexOptions.Compiled)

            ' Exit Function returns False here, because result is never set before this point.
            If i_Pp Is Nothing Then Exit Function
            Dim LocCmds As PCDLRN.Commands = i_Pp.Commands

            '   Ermittele ob die Commands sich in einer Gruppe befinden, wenn ja, das Feature Label finden
            Dim LocCmd70 As PCDLRN.Command = LocCmds.Item(ID)
            If LocCmd70 Is Nothing Then Exit Function
            FeatureInsideTheGroup.Add(LocCmd70.ID)

            ' The arm is taken from the feature command itself. The master flag wins over the
            ' slave flag, and the slave flag wins over both arms.
            If LocCmd70.MasterArm = True Then
                CurArmAssignment = ENUM_ARMASSIGNMENT.MASTER
            ElseIf LocCmd70.SlaveArm = True Then
                CurArmAssignment = ENUM_ARMASSIGNMENT.SLAVE
            ElseIf LocCmd70.BothArms = True Then
                CurArmAssignment = ENUM_ARMASSIGNMENT.TWO_ARMS
            End If

            '   Start und Stop Label im PP finden
            '   vorwärts suchen
            For i As Integer = 1 To 200
                ' Next moves LocCmd70 itself. The cursor is therefore fetched again by ID before
                ' every new search.
                LocCmd70.Next()
                If LocCmd70.IsFeature = True Then
                    ResultCol = regex.Matches(LocCmd70.ID)
                    If ResultCol.Count = 1 Then
                        If ResultCol.Item(0).Index = 0 Then
                            FeatureInsideTheGroup.Add(LocCmd70.ID)
                        End If
                    End If
                End If

                ' String.Equals compares ordinally, so the label match is case-sensitive despite
                ' Option Compare Text.
                If String.Equals(LocCmd70.ID, SearchString_LabelEnd) Then
                    End_LabelCmd = LocCmd70
                    Exit For
                End If
            Next

            ' Without the end label there is nothing to replace, and False is returned.
            If End_LabelCmd Is Nothing Then Exit Function

            '   rückwärts suchen
            LocCmd70 = LocCmds.Item(ID)
            For i As Integer = 1 To 200
                LocCmd70.Prev()
                If LocCmd70.IsFeature = True Then
                    ResultCol = regex.Matches(LocCmd70.ID)
                    If ResultCol.Count = 1 Then
                        If ResultCol.Item(0).Index = 0 Then
                            FeatureInsideTheGroup.Add(LocCmd70.ID)
                        End If
                    End If
                End If

                If String.Equals(LocCmd70.ID, SearchString_LabelStart) Then
                    Start_LabelCmd = LocCmd70
                    Exit For
                End If
            Next

            If Start_LabelCmd Is Nothing Then Exit Function

            '   Suche EinfügePunkt für die ATK Op.
            LocCmd70 = LocCmds.Item(Start_LabelCmd.ID)
            ' This is the default insertion point, just before the start label. It is overridden
            ' below when an enclosing group is found.
            LocCmd70.Prev()
            Insert_BehindCmd = LocCmd70

            '   vorwärts suchen
            LocCmd70 = LocCmds.Item(End_LabelCmd.ID)
            For i As Integer = 1 To 200
                LocCmd70.Next()
                If LocCmd70.IsFeature = True Then
                    ResultCol = regex.Matches(LocCmd70.ID)
                    If ResultCol.Count = 1 Then
                        If ResultCol.Item(0).Index = 0 Then
                            FeatureInsideTheGroup.Add(LocCmd70.ID)
                        End If
                    End If
                End If

                ' The group end is recognised by command type, not by ID. If none is found within
                ' 200 commands, End_GroupCmd stays Nothing and the caller falls back to the label
                ' range.
                If LocCmd70.Type = CType(753, PCDLRN.OBTYPE) Then
                    End_GroupCmd = LocCmd70
                    Exit For
                End If
            Next

            '   rückwärts suchen gefundene Label Bl_S
            LocCmd70 = LocCmds.Item(Start_LabelCmd.ID)
            For i As Integer = 1 To 200
                LocCmd70.Prev()
                ' The group start is recognised by its {ID}_TELRILIN ID, searching backwards from
                ' the start label.
                If String.Equals(LocCmd70.ID, SearchString_Group) Then
                    Start_GroupCmd = LocCmd70
                    Exit For
                End If
            Next


            ' The insertion point moves in front of the group start even when no group end was
            ' found. In that case the caller still deletes only the label range.
            If Start_GroupCmd IsNot Nothing Then
                '   Stelle suchen, an dem der Cmd der ATK eingesetzt werden muss.
                LocCmd70 = LocCmds.Item(Start_GroupCmd.ID)  '   Dies ist das Label "{ID}_TELRILIN"
                LocCmd70.Prev()
                Insert_BehindCmd = LocCmd70
            End If

            result = True
        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        End Try

        Return result

    End Function
    ''' <summary>
    ''' Updates one item and the features behind it through
    ''' Update_FeatureInPPWithFeatureInList_Conditional. The item's UpdateCase and VWMP decide which
    ''' features are written. For OPRs, the main feature is written for VB; the main feature and
    ''' features 1 and 2 for VC; and otherwise the main feature alone or the main feature with
    ''' features 1 to 7.
    ''' </summary>
    Private Sub Update_FeatureOrOPRInPPWithFeatureOrOPRInList(ByVal Cmd As PCDLRN.Command, ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation, ByVal LocVWFeatures As Common.ProcessINSFile.ProcessINSFile.VWFeatures)
        Dim ErrMsg As String = $"{ConstClassName} - {NameOf(Update_FeatureOrOPRInPPWithFeatureOrOPRInList)}"
        Try
            ' This case only writes a trace line and then continues to the common path below.
            If VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.OPR_ONE_ATTACHED_PP Then
                System.Diagnostics.Trace.WriteLine($"Update_FeatureOrOPRInPPWithFeatureOrOPRInList - {CStr(VM_FeatOrOPR.UpdateCase)}")
            ElseIf VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.OPR_ONE_ATTACHED_PP_MISSING_INTOLERATESCANDIDATES Then
                Dim VM_OPR As ViewModel_CSV_OPR = TryCast(VM_FeatOrOPR.VM, ViewModel_CSV_OPR)
                Dim VM_LocFeature As ViewModel_CSVFeature = VM_OPR.VM_CSVFeature
                If VM_LocFeature IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_LocFeature, LocVWFeatures)
                Return
            Else
                If VM_FeatOrOPR.IsVAorVBorVC = True Then
                    Select Case VM_FeatOrOPR.VWMP
                        ' The empty case lets VB and VC continue below. Other VA-type items only
                        ' get their change status updated and are not written.
                        Case "VB", "VC"
                        Case Else
                            VM_FeatOrOPR.UpdateChangeStatus(VM_FeatOrOPR)
                            Exit Sub
                    End Select
                End If
            End If
            Dim VM_LocFeature1 As ViewModel_CSVFeature = TryCast(VM_FeatOrOPR.VM, ViewModel_CSVFeature)
            ' For a feature item, the feature is written, its status is refreshed, and the status
            ' of each referencing item already present in the program is refreshed too.
            If VM_LocFeature1 IsNot Nothing Then
                If VM_LocFeature1 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_LocFeature1, LocVWFeatures)
                VM_LocFeature1.UpdateChangeStatus(VM_FeatOrOPR)
                For Each VM_Ref As ViewModel_FeatureAndOperation In VM_LocFeature1.VM_ReferencedFeatOrOPR
                    If VM_Ref.IsAlreadyPresentInPP = True Then
                        VM_Ref.UpdateChangeStatus(VM_Ref)
                    End If
                Next
            End If
            Dim VM_OPR1 As ViewModel_CSV_OPR = TryCast(VM_FeatOrOPR.VM, ViewModel_CSV_OPR)
            If VM_OPR1 IsNot Nothing Then
                Select Case VM_FeatOrOPR.VWMP
                    Case "VB"
                        VM_LocFeature1 = VM_OPR1.VM_CSVFeature
                        If VM_LocFeature1 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_LocFeature1, LocVWFeatures)
                    Case "VC"
                        VM_LocFeature1 = VM_OPR1.VM_CSVFeature
                        If VM_LocFeature1 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_LocFeature1, LocVWFeatures)
                        VM_LocFeature1 = VM_OPR1.VM_Feature1
                        If VM_LocFeature1 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_LocFeature1, LocVWFeatures)
                        VM_LocFeature1 = VM_OPR1.VM_Feature2
                        If VM_LocFeature1 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_LocFeature1, LocVWFeatures)
                    Case Else
                        If VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.OPR_ONE_ATTACHED_PP Then
                            ' With one attached program, only the main feature is written.
                            ' Otherwise, every one of features 1 to 7 that is set is written as
                            ' well.
                            If VM_OPR1.VM_CSVFeature IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_OPR1.VM_CSVFeature, LocVWFeatures)
                        Else
                            If VM_OPR1.VM_CSVFeature IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_OPR1.VM_CSVFeature, LocVWFeatures)
                            If VM_OPR1.VM_Feature1 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_OPR1.VM_Feature1, LocVWFeatures)
                            If VM_OPR1.VM_Feature2 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_OPR1.VM_Feature2, LocVWFeatures)
                            If VM_OPR1.VM_Feature3 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_OPR1.VM_Feature3, LocVWFeatures)
                            If VM_OPR1.VM_Feature4 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_OPR1.VM_Feature4, LocVWFeatures)
                            If VM_OPR1.VM_Feature5 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_OPR1.VM_Feature5, LocVWFeatures)
                            If VM_OPR1.VM_Feature6 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_OPR1.VM_Feature6, LocVWFeatures)
                            If VM_OPR1.VM_Feature7 IsNot Nothing Then Update_FeatureInPPWithFeatureInList_Conditional(Cmd, VM_OPR1.VM_Feature7, LocVWFeatures)
                        End If
                End Select
                VM_OPR1.UpdateChangeStatus(VM_FeatOrOPR)
            End If
            ' Change features keep their write mark. Other items are unmarked once handled.
            If VM_FeatOrOPR.IsChangeFeature = False Then VM_FeatOrOPR.IsMarkedForWriteIt = False
        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one feature only when it, or the item that owns it, is a change. Its old VW feature
    ''' comes from the candidate list, and its command is either the wrapper passed in or a search
    ''' by the feature's own ID in the attached programs. Nothing is written when either one is
    ''' missing.
    ''' </summary>
    Private Sub Update_FeatureInPPWithFeatureInList_Conditional(ByRef _Cmd As PCDLRN.Command, ByRef VM_LocFeature As ViewModel_CSVFeature, ByVal LocVWFeatures As Common.ProcessINSFile.ProcessINSFile.VWFeatures)
        Dim ErrMsg As String = $"{ConstClassName} - {NameOf(Update_FeatureInPPWithFeatureInList_Conditional)}"
        Try
            If VM_LocFeature.IsChangeFeature = False AndAlso VM_LocFeature.VM_FeatOrOPR.IsChangeFeature = False Then Exit Sub
            Dim oldVWFeature As ClsVWFeature = LocVWFeatures.FindByFeatureID(VM_LocFeature.CSVFeatureName)
            Dim VM_FeatOrOPR As ViewModel_FeatureAndOperation = VM_LocFeature.VM_FeatOrOPR
            Dim FeatOrOPRNames As ViewModel_AttachPPs = VM_FeatOrOPR.VM_CSVFeatures.VM_Funktionsmasse.VM_AttachPPs
            Dim LocPCD As PCDLRN.Application = VM_FeatOrOPR.VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD
            Dim LocCmd20 As PCDLRN.Command = Nothing
            ' A ClsCommandWrapper passed in is used as is, so every feature of an OPR is written
            ' against that same command. A plain command causes a search instead.
            Dim CmdWrapper As ClsCommandWrapper = TryCast(CObj(_Cmd), ClsCommandWrapper)
            If CmdWrapper IsNot Nothing Then
                LocCmd20 = CmdWrapper
            Else
                LocCmd20 = ClsGiveMe.FeatureCmdFromAnyAttachedPP(VM_FeatOrOPR, VM_LocFeature.ID, LocPCD)
            End If
            If oldVWFeature IsNot Nothing AndAlso LocCmd20 IsNot Nothing Then
                ' The old VW feature is put on the view model before the call, because
                ' Update_FeatureInPPWithFeatureInList works from the view model.
                VM_LocFeature.VWFeature = oldVWFeature
                Update.Update_FeatureInPPWithFeatureInList(LocCmd20, VM_LocFeature, New System.ComponentModel.BackgroundWorker())
            End If
        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Moves commands for an OPR. It copies the commands strictly between feature 1 and feature 3,
    ''' pastes them after the dimensions of feature 3 and again after feature 1, and renames feature
    ''' 4 with a suffix. It returns a VW feature describing the renamed command, or Nothing for
    ''' non-OPR items, an empty copy range or any error.
    ''' </summary>
    Private Function Update_OldBH(ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation) As ClsVWFeature
        Dim result As ClsVWFeature = Nothing
        Dim ErrMsg As String = $"{ConstClassName} - {NameOf(Update_OldBH)}"
        Try

            Dim CmdEditWindow As PCDLRN.EditWindow = CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram.EditWindow
            Dim CmdLocFeature1 As PCDLRN.Command
            Dim LocCmd1 As PCDLRN.Command

            Dim CopyRange As New List(Of PCDLRN.Command)

            Dim VM_OPR As ViewModel_CSV_OPR = TryCast(VM_FeatOrOPR.VM, ViewModel_CSV_OPR)
            If VM_OPR IsNot Nothing Then
                LocCmd1 = i_Cmds.Item(VM_OPR.VM_Feature1.ID)
                If LocCmd1 Is Nothing Then
                    Throw New Exception($"{VM_OPR.VM_Feature1.ID} not found")
                Else
                    Dim uid1 As Integer
                    Dim uid2 As Integer
                    LocCmd1.GetUniqueID(uid1, uid2)
                    ' A second command object is fetched by unique ID, so LocCmd1 can be walked
                    ' forward while CmdLocFeature1 stays on feature 1 for the second paste.
                    CmdLocFeature1 = i_Cmds.FindByUniqueID(uid1, uid2)
                End If
                Dim LocCmd2 As PCDLRN.Command = i_Cmds.Item(VM_OPR.VM_Feature3.ID)
                If LocCmd2 Is Nothing Then
                    Throw New Exception($"{VM_OPR.VM_Feature3.ID} not found")
                End If
                CopyRange.Clear()
                CmdEditWindow.UnselectAll()

                ' This loop has no step limit. It ends only when it reaches the ID of feature 3,
                ' and it selects every command before that in the edit window.
                Do  '   Kopieren aller Commands bis LocCmd2
                    LocCmd1.Next()
                    Dim pid1 As Integer
                    Dim pid2 As Integer
                    LocCmd1.GetUniqueID(pid1, pid2)
                    Dim LocCmd22 As PCDLRN.Command = i_Cmds.FindByUniqueID(pid1, pid2)
                    If String.Equals(LocCmd22.ID, LocCmd2.ID) Then Exit Do
                    i_Cmds.SetCurrentCommand(LocCmd22)
                    CmdEditWindow.SelectCommand()
                    CopyRange.Add(LocCmd22)
                Loop

                '   Ausschneiden der Befehle nach dem letzten Dimension Kommando d.h. nach dem ersten Befehl der kein Dimension Befehl ist.

                If VM_OPR.VM_Feature3.VWFeature.ChangeManagerLocationDimensionCommands.Count <> 1 Then
                    Throw New Exception($"{VM_OPR.VM_Feature3.ID} VM_OPR.VM_Feature3.VWFeature.ChangeManagerDimensionCommands.Count <> 1")
                End If

                Dim CmdBehindDimension As PCDLRN.Command = CType(VM_OPR.VM_Feature3.VWFeature.ChangeManagerLocationDimensionCommands(0).DIMENSION_START_LOCATION, PCDLRN.IDimensionCmd).Parent
                If CmdBehindDimension Is Nothing Then
                    Throw New Exception($"{VM_OPR.VM_Feature3.ID} CmdBehindDimension Is Nothing")
                End If

                '   Befehl finden, der das erste kein Dimension Command ist.
                Do
                    CmdBehindDimension.Next()
                Loop While CmdBehindDimension.Type <> CType(1001, PCDLRN.OBTYPE) AndAlso CmdBehindDimension.IsDimension = True
                ' The selection is cut only after the target has been found. The first paste below
                ' therefore lands behind the dimensions of feature 3.
                CmdEditWindow.CutSelectedToClipboard()

                If CopyRange.Count > 0 Then
                    i_Cmds.InsertionPointAfter(CmdBehindDimension)
                    CmdEditWindow.PasteFromClipboard()

                    '   Einfügen der kopierten Commands.
                    '   gemeinsamer Teil zu Position 1. Move danach einsetzen.
                    i_Cmds.InsertionPointAfter(CmdLocFeature1)
                    CmdEditWindow.PasteFromClipboard()

                    '   altes feature umbennen.
                    Dim cmdToRename As PCDLRN.Command = i_Cmds.Item(VM_OPR.VM_Feature4.ID)
                    If cmdToRename IsNot Nothing Then
                        ' The suffix frees the original ID. The lookup by that ID further down
                        ' then only finds a command if another one still carries it.
                        cmdToRename.ID &= "_01"
                        cmdToRename.ReDraw()
                        result = New ClsVWFeature() With {
                                            .PCDCmd = cmdToRename,
                                            .PCDFeatCmd = cmdToRename.FeatureCommand,
                                            .ID = cmdToRename.ID
                                        }
                        Dim LocCmdOldLocFeaturePunkt As PCDLRN.Command = i_Cmds.Item(VM_OPR.VM_Feature4.ID)
                        If LocCmdOldLocFeaturePunkt IsNot Nothing Then
                            ' Three expression fields of that command are pointed at the ID of
                            ' feature 3.
                            LocCmdOldLocFeaturePunkt.SetExpression(VM_OPR.VM_Feature3.ID, CType(524, PCDLRN.ENUM_FIELD_TYPES), 0)
                            LocCmdOldLocFeaturePunkt.SetExpression(VM_OPR.VM_Feature3.ID, CType(525, PCDLRN.ENUM_FIELD_TYPES), 0)
                            LocCmdOldLocFeaturePunkt.SetExpression(VM_OPR.VM_Feature3.ID, CType(526, PCDLRN.ENUM_FIELD_TYPES), 0)
                            LocCmdOldLocFeaturePunkt.ReDraw()
                        End If
                    Else
                        Throw New Exception($"{VM_OPR.VM_Feature4.ID} cmdToRename Is Nothing")
                    End If

                    ' Walks at most 19 commands from the renamed command towards feature 3, and
                    ' throws at the 20th. Comments and dimensions met on the way are only
                    ' collected, and are removed after the loop so the walk is not disturbed.
                    Dim i As Integer = 0
                    '   Hier die Formeln von VM_Feature1 korriegieren.
                    Dim CmdsToRemoveCSV4 As New List(Of PCDLRN.Command)
                    Do
                        i += 1
                        cmdToRename.Next()
                        Dim uid1 As Integer
                        Dim uid2 As Integer
                        cmdToRename.GetUniqueID(uid1, uid2)
                        Dim LocCmdCurrentPunktBis As PCDLRN.Command = i_Cmds.FindByUniqueID(uid1, uid2)
                        If String.Equals(LocCmdCurrentPunktBis.ID, VM_OPR.VM_Feature3.ID) Then Exit Do
                        If i = 20 Then
                            Throw New Exception($"Update_OldBH - iCntCommands = 20")
                        End If
                        ' The type test uses the moving cursor. The separate object fetched by
                        ' unique ID is what gets removed.
                        If cmdToRename.IsComment = True OrElse cmdToRename.IsDimension = True Then
                            '   Die gehören schon zu einem neu erzeugten Kreis
                            CmdsToRemoveCSV4.Add(LocCmdCurrentPunktBis)
                        End If
                    Loop
                    '   Diese Dimension löschen und die Alte Feature Cmd löschen.
                    For Each LocCmd3 As PCDLRN.Command In CmdsToRemoveCSV4
                        LocCmd3.Remove()
                    Next
                End If
            End If
        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Entry point for an update run. The steps run in this order: rebind the context, open the PCD
    ''' handles (stopping if that fails), create the flip checker, size and hide the window as
    ''' configured, build the candidates and progress bar, run the worker, then finish. Passing a
    ''' single feature restricts the run to that item.
    ''' </summary>
    Public Async Function ChangeManagerUpdate_Async(ByVal _VM_CSVFeatures As ViewModel_CSVFeatures, Optional ByVal _SingleFeature As ViewModel_FeatureAndOperation = Nothing) As Task
        Dim ErrMsg As String = $"{ConstClassName}.{NameOf(ChangeManagerUpdate_Async)}"
        Try
            InitializeUpdateContext(_VM_CSVFeatures)
            ' Exit Function inside the Try still runs the Finally block, so the window, progress
            ' bar and cursor are restored.
            If WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, _VM_CSVFeatures) = False Then Exit Function
            VerifyIfIsFipped = New ClsVerifyIfIsFlipped(CSVFeaturesPresenter, i_Cmds)
            i_PCD.Maximize()
            If CSVFeatures.CSVSettings.IsPCDVisible = False Then i_PCD.Visible = False
            UpdateOptimizedFeatAndOprPresenterList = BuildCandidateList(_SingleFeature)
            InitializeProgressBar(UpdateOptimizedFeatAndOprPresenterList.Count)
            ' The Progress object is created here, on the calling thread. This is why
            ' UpdateProgress_Async runs on this thread rather than on the worker.
            Dim LocProgress As New Progress(Of (Integer, ClsStatusBarInfo))(Sub(state) UpdateProgress_Async(state.Item1, state.Item2))
            Await RunDoWorkAsync(LocProgress)
            Await OnUpdateCompleted_Async()
        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        Finally
            ' The application is made visible again even after an error or an early exit.
            If i_PCD IsNot Nothing Then i_PCD.Visible = True
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
            i_VM_StatusBar.Progress.Text = String.Empty
            i_VM_MainWindow.Cursor = Cursors.Arrow
        End Try
    End Function

    ''' <summary>
    ''' Runs DoWork_Async on the thread pool and yields every 50 ms until it finishes, so the
    ''' calling context can process the progress callbacks. The final Await passes on any exception,
    ''' although DoWork_Async already catches its own.
    ''' </summary>
    Private Async Function RunDoWorkAsync(progress As IProgress(Of (Integer, ClsStatusBarInfo))) As Task
        Dim WorkTask As Task = Task.Run(Sub() DoWork_Async(progress))
        Do While Not WorkTask.IsCompleted
            Await Task.Delay(50)
        Loop
        Await WorkTask
    End Function

    ''' <summary>
    ''' Finishes a run: resets the status text and rebuilds the error and warning view. It compares
    ''' the program again if a re-import was requested, turns off the change filter when nothing is
    ''' left to show, and lists any unsupported tolerance axes that were collected during the run.
    ''' </summary>
    Private Async Function OnUpdateCompleted_Async() As Task
        Dim ErrMsg As String = $"{ConstClassName} - {NameOf(OnUpdateCompleted_Async)}"
        Try
            Dim LocDate2 As Date = Date.Now
            Dim timeElapsed As TimeSpan = New TimeSpan(LocDate2.Ticks - i_Date1.Ticks)
            ' Only the hours, minutes and seconds components are formatted. For example, 3725
            ' seconds gives 01:02:05.
            Dim LocTime As String = "      " & timeElapsed.Hours.ToString().PadLeft(2, "0"c) & ":" & timeElapsed.Minutes.ToString().PadLeft(2, "0"c) & ":" & timeElapsed.Seconds.ToString().PadLeft(2, "0"c)
            Dim LocMessage As String = "Time for Updating the part program:" & vbCrLf & vbCrLf & LocTime & vbCrLf & vbCrLf & "Number of Updated Features and Operations: " & i_UdateCounter
            i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
            i_VM_StatusBar.Progress.Text = String.Empty
            CSVFeaturesPresenter.VM_ErrorWarningMessages = New ViewModel_ErrorsWarningsMessages(CSVFeatures, CSVFeaturesPresenter)
            ' Refreshes the part first, so the compare that follows reads the updated program.
            If i_IsReImportOfPartProgramRequested = True Then
                CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram.RefreshPart()
                Await ChangeManagerCompare.ChangeManagerCompareAsync(i_IsReImportOfPartProgramRequested, CSVFeaturesPresenter, False)
            End If
            ' The change filter is switched off when no change items remain, or when the update
            ' candidate view is empty, so the list does not end up showing nothing.
            If CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.HasChangeItems = False Then
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.IsChangeFeaturesFilterSelected = False
            End If
            If CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.ListCollectionView_UpdateCandidates.Count = 0 Then
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.IsChangeFeaturesFilterSelected = False
            End If
            ' ErrorHandling was replaced at the start of the run, so only axes collected in this
            ' run are listed, joined by a comma and a line break.
            If CSVFeaturesPresenter.ErrorHandling IsNot Nothing AndAlso CSVFeaturesPresenter.ErrorHandling.UnsupportedToleranceTypeDictionary IsNot Nothing AndAlso CSVFeaturesPresenter.ErrorHandling.UnsupportedToleranceTypeDictionary.Count > 0 Then
                Dim LocKeys As List(Of String) = CSVFeaturesPresenter.ErrorHandling.UnsupportedToleranceTypeDictionary.Keys.ToList()
                Dim LocAxes As String = String.Join("," & vbCrLf, LocKeys)
                PresenterServices.DialogService.ShowInformation("These tolerance axis are not yet supported in the Update operation:" & vbCrLf & vbCrLf & LocAxes, "Unsupported tolerance axis in Update operation")
            End If
        Catch ex As System.Exception
            PresenterServices.DialogService.ShowError(ex.Message, ErrMsg)
        End Try
    End Function

End Class
