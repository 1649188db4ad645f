' Reacts to one command newly added to a PCDLRN part program and, when its ID matches the
' vector-point pattern chosen by the Firma setting, links that command to its feature in the
' execution-order view model. Analyze_PP stores the view models and the added command in fields
' and starts a BackgroundWorker. BwAsync_DoWork then calls BrowseForAllRmeasFeatures, which
' follows the feature's ID_TELRILIN_MEASURE_REF chain and collects each referenced feature that
' still lacks a _PO command. BwAsync_RunWorkerCompleted writes those points, chains their
' expressions, opens the RMEAS task dialog and can add auto moves. State passes between these
' steps only through instance fields such as i_Cmd, i_Cmds, i_VM_FeatureOrOPR and the two working
' lists, so one analysis must finish before the next one starts.
Imports System.ComponentModel
Imports System.Windows
Imports System.Reflection
Imports System.Diagnostics
Imports System.Text.RegularExpressions
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.Math.WAI
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.MeasuredFeatures
Imports Common.WpfCustomControlLib
Imports System.Windows.Threading
Imports System.Threading
Imports PCDLRN
Imports Common.Presentation
Imports Common.Localization
Imports Common.PCDWrapper
Imports Common.CommonEnumerations
Imports CSVToPCDConverter_NS.ViewModel.FeaturesAndOperationsInExecutionOrder
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Microsoft.WindowsAPICodePack
Imports System.Xaml
Imports Common.BasisKlassen
Imports CommunityToolkit.Mvvm.Messaging

Public Class ClsCommandWasAdded

   Private _IsOk As Boolean
   Public Property IsOk() As Boolean
      Get
         Return _IsOk
      End Get
      Set(ByVal value As Boolean)
         _IsOk = value
      End Set
   End Property

   ''' <summary>
   ''' Shared by every instance and read only when the two task dialogs build their texts.
   ''' SetLocalizationService swaps the implementation for all instances at once.
   ''' </summary>
   Shared s_localizationService As ViewModel.Services.ILocalizationService = New ViewModel.Services.ResxLocalizationService()

   ''' <summary>
   ''' Rejects Nothing, so the dialogs never look up their strings on a missing service.
   ''' </summary>
   Public Shared Sub SetLocalizationService(localizationService As ViewModel.Services.ILocalizationService)
      ' Guard Clause -> wenn localizationService Nothing enthält, wird unmittelbar eine Exception geworfen. 
      ArgumentNullException.ThrowIfNull(localizationService)

      s_localizationService = localizationService
   End Sub


   Private Const ConstClassName As String = "ClsCommandWasAdded"

   Private ReadOnly WorkspacePresenter As ViewModel_Workspace
   Private SettingsPresenter As ViewModel_Settings
   Private i_AsyncWorker As BackgroundWorker
   Private CSVFeaturesPresenter As ViewModel_CSVFeatures '01.03.2024
   Private WorkspaceView As ViewModel_Workspace
   Private i_VM_MainWindow As ViewModel_MainWindow '07.06.2023
   Private i_VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder '07.06.2023
   ''' <summary>
   ''' After Analyze_PP this holds the same list object as VM_CSVFeatures.VM_RMEASFeatOrOPRList.
   ''' Inserting into it or clearing it here therefore changes the view model's list as well.
   ''' </summary>
   Private i_VM_RMEASFeatOrOPRList As List(Of ViewModel_FeatureAndOperation) '01.11.2023
   Private i_VM_FeatureOrOPR As ViewModel_FeatureAndOperation
   Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter '04.04.2024
   ''' <summary>
   ''' UID of the analysed command. BwAsync_DoWork creates it only when i_UIDAddedCommandsList is
   ''' still empty, and BrowseForAllRmeasFeatures uses it to find the command again and place the
   ''' insertion point behind it.
   ''' </summary>
   Private i_UID_CommandXYZLabel As ClsUID
   ''' <summary>
   ''' Set from the caller's flag and forced to True by BrowseForAllRmeasFeatures.
   ''' RunWorkerCompleted writes the chained points only when this is True and the RMEAS list is not
   ''' empty.
   ''' </summary>
   Private i_IsRMEASDone As Boolean
   Private i_IsPresentInFeatureList As Boolean

   Private i_PCD As PCDLRN.Application
   Private i_Pp As PCDLRN.PartProgram
   Private i_Cmds As PCDLRN.Commands
   Private WCmds As ClsCommandsWrapperPCD
   Private i_Cmd As PCDLRN.Command
   Private i_OwnerWindow As Window
   ''' <summary>
   ''' UIDs of the commands recorded during one analysis. They are used to redraw or roll back those
   ''' commands, and both dialogs clear the list in their Finally blocks.
   ''' </summary>
   Private i_UIDAddedCommandsList As List(Of ClsUID)


   ''' <summary>
   ''' These five references point to the shared compiled instances, so every ClsCommandWasAdded
   ''' object tests IDs with the same patterns.
   ''' </summary>
   Private ReadOnly regexVWMP_PO As Regex
   Private ReadOnly regexGM_PO As Regex
   Private ReadOnly regexBMW_PO As Regex
   Private ReadOnly regexEvlelix_PO As Regex
   Private ReadOnly regexLanromexID_PO As Regex
   Private Tip As PCDLRN.ITip
   Private WritePCDCommands As ClsWritePCDCommands
   Private IsPOPointFromXYZLabel As Boolean '14.09.2023

   Private locStatusBarInfo As New ClsStatusBarInfo
   Private WAddedCommand As ClsCommandWrapper
   Private i_VM_MarkedFeaturesAndOperations As New List(Of ViewModel_FeatureAndOperation)
   ''' <summary>
   ''' Set by BrowseForAllRmeasFeatures when the feature is found in an attached program.
   ''' RunWorkerCompleted reads it to send the "feature already exists" message.
   ''' </summary>
   Private IsFeatureAlreadyPresentInAttachedMR As Boolean = False
   Private sFeatureIDFoundInAnyAttachedMR As String = "FeatureIDFoundInAnyAttachedMR"
   ''' <summary>
   ''' Shared flag that is True while RunWorkerCompleted writes the chained vector points. Any
   ''' Analyze_PP call made during that time returns before it inspects the command.
   ''' </summary>
   Private Shared IsRMeasFeatureAddedFromAutomation As Boolean = False

   ''' <summary>
   ''' Only keeps the workspace and picks up the shared regex objects. All per-command state is
   ''' filled in later by Analyze_PP.
   ''' </summary>
   Sub New(_WorkspacePresenter As ViewModel_Workspace)

      Dim methodeName As String = "ConstClassName - Sun New()"
      Try
         WorkspacePresenter = _WorkspacePresenter

         regexVWMP_PO = ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexVWFeature_PO
         regexGM_PO = ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexTorlaRiaFeature_PO
         regexBMW_PO = ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexBMWFeature_PO
         regexEvlelix_PO = ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexEvlelixFeature_PO
         regexLanromexID_PO = ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexLanromexFeature_PO

         CSVFeaturesPresenter = WorkspacePresenter.VM_CSVFeatures
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
   End Sub
   ''' <summary>
   '''    Methoden fügt die Kommandos für das ermitteln des Vektorpunktes ein.
   '''    - Prüft welches Kommando gerade als letztes eingefügt wurde
   '''    - Prüft ob das Kommando durch den Benutzer gelöscht wird
   '''    - Wenn der Vektorpunkt in der vorhandenen PP aus der XYLabel-Position ausgelesen wird dann muß für die VWMP das 
   '''      Merkmal ausgewählt werden, welches diesen Vektorpunkt besitzt.
   '''    - Bei allen anderen Varianten muß für die weitere Verarbeitung das letzte ermittelte Merkmal ausgewählt werden.
   '''    - Wenn alle Punkte erfaßt sind wird der erste POPoint zum Anzeigen des Dialogfensters verwendet.
   ''' </summary>
   Public Function Analyze_PP(ByRef VM_CSVFeatures As ViewModel_CSVFeatures, AddedCommand As PCDLRN.Command, ByRef UID_CommandXYZLabel As ClsUID, ByRef IsRMEASFeature As Boolean) As List(Of ViewModel_FeatureAndOperation)

      ' Entry point for one added command. It returns early in four cases: PCD initialisation
      ' fails, the automation flag is set, or the ID matches the company pattern zero times or
      ' more than once. Otherwise it starts the worker and returns. The list it returns is not
      ' filled here; the results reach the caller through the view models.
      Dim Schtrings As String = String.Format("{0} - {1}", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      Dim ReturnList As New List(Of ViewModel_FeatureAndOperation)
      Try
         ' Both flags are reset on every call, because the same instance can analyse several
         ' commands one after another.
         IsPOPointFromXYZLabel = False '06.05.2021
         IsFeatureAlreadyPresentInAttachedMR = False
         SettingsPresenter = VM_CSVFeatures.VM_CSVSettings
         CSVFeaturesPresenter = VM_CSVFeatures
         WorkspaceView = VM_CSVFeatures.VM_AvalonWorkspace
         i_VM_FeaturesAndOperationsInExecutionOrder = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder '07.06.2023
         i_VM_RMEASFeatOrOPRList = VM_CSVFeatures.VM_RMEASFeatOrOPRList '01.11.2023
         i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
         i_OwnerWindow = i_VM_MainWindow.Window
         ' Can be switched to True later by BrowseForAllRmeasFeatures, which happens before
         ' RunWorkerCompleted reads it.
         i_IsRMEASDone = IsRMEASFeature

         ' A new worker is created on each call, so the handlers added below are attached to a
         ' fresh object and do not pile up on an older one.
         i_AsyncWorker = New BackgroundWorker
         i_VM_MarkedFeaturesAndOperations.Clear()

         WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
         ' InitializePCD receives the PCD fields by reference. If it reports failure, the method
         ' leaves with the empty list and does not start the worker.
         If WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, VM_CSVFeatures) = False Then
            Exit Try
         End If

         ' Skips commands that arrive while this class is writing its own chained vector points.
         ' Without this check each written point would start another analysis.
         If IsRMeasFeatureAddedFromAutomation = True Then   ' Hinzugefügt 20.03.2025
            Exit Try
         End If

         ' The command collection is taken from the added command's parent rather than from
         ' InitializePCD. Later lookups by ID therefore search the program that actually received
         ' the command.
         i_Cmds = AddedCommand.Parent
         i_Cmd = AddedCommand
         WCmds = New ClsCommandsWrapperPCD(i_Cmds)
         WAddedCommand = New ClsCommandWrapper(AddedCommand)
         Dim Match As MatchCollection = Nothing
         ' Each company value has its own _PO pattern, and every value not listed falls back to
         ' the default pattern. Exactly one match counts as a vector-point ID; for example, an ID
         ' with no match, or one matching twice, returns here.
         Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
            Case Is = ENUM_COMPANIES.TorlaRia
               Match = regexGM_PO.Matches(i_Cmd.ID)
            Case Is = ENUM_COMPANIES.BMW
               Match = regexBMW_PO.Matches(i_Cmd.ID)
            Case Is = ENUM_COMPANIES.Evlelix
               Match = regexEvlelix_PO.Matches(i_Cmd.ID)
            Case Is = ENUM_COMPANIES.Lanromex
               Match = regexLanromexID_PO.Matches(i_Cmd.ID)
            Case Else
               Dim sID As String = i_Cmd.ID
               Match = regexVWMP_PO.Matches(i_Cmd.ID)
         End Select
         If Match.Count = 1 Then
            IsPOPointFromXYZLabel = True
         End If
         If IsPOPointFromXYZLabel = False Then
            Return ReturnList

         End If
         ' Tells listeners through the messenger that auto-move insertion has started for this
         ' command. The matching AutoInsertMovesReady message is sent in RunWorkerCompleted.
         If CSVFeaturesPresenter.IsAutoInsertMovesRequested = True Then
            Dim msg = New Messages.AutoInsertMovesInProgress(i_Cmd)
            WeakReferenceMessenger.Default.Send(msg)
         End If

         ' A new UID list per analysis. Because it starts empty, DoWork always records the
         ' analysed command first.
         i_UIDAddedCommandsList = New List(Of ClsUID)
         AddHandler i_AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged
         AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted
         AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork
         i_AsyncWorker.WorkerReportsProgress = False

         ' The worker was created a few lines above, so IsBusy is False here and RunWorkerAsync
         ' runs.
         If i_AsyncWorker.IsBusy Then
            i_AsyncWorker.CancelAsync()
         Else
            i_AsyncWorker.RunWorkerAsync()
         End If

      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, Schtrings, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      ' Also reached after a caught exception. Every exit from this method returns the same empty
      ' list.
      Return ReturnList
   End Function

   ''' <summary>
   ''' Runs on the worker thread. It first sleeps 1.1 seconds and then re-checks the ID with Match.
   ''' Here the match must start at index 0, which is stricter than the Count check in Analyze_PP.
   ''' </summary>
   Private Sub BwAsync_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
      Dim Schtrings As String = String.Format("{0} - {1}", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      Try
         Thread.Sleep(1100)
         Dim ReturnList As New List(Of ViewModel_FeatureAndOperation)
         ' Only the first pass records the analysed command. Its UID becomes element 0, which the
         ' auto-move code in RunWorkerCompleted relies on.
         If i_UIDAddedCommandsList.Count = 0 Then
            i_UID_CommandXYZLabel = New ClsUID(i_Cmd)
            i_UIDAddedCommandsList.Add(i_UID_CommandXYZLabel)
         End If
         Dim Match As Match = Nothing
         Dim POCommand As Object = Nothing
         Dim sMerkmal As String = String.Empty
         Dim sPP As String = i_Cmd.ID
         ' For the BMW case the ID is not tested again. BrowseForAllRmeasFeatures is called
         ' directly and the method leaves.
         Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
            Case Is = ENUM_COMPANIES.TorlaRia
               Match = regexGM_PO.Match(i_Cmd.ID)
            Case Is = ENUM_COMPANIES.BMW
               BrowseForAllRmeasFeatures()
               Exit Sub
            Case Is = ENUM_COMPANIES.Evlelix
               Match = regexEvlelix_PO.Match(i_Cmd.ID)
            Case Is = ENUM_COMPANIES.Lanromex
               Match = regexLanromexID_PO.Match(i_Cmd.ID)
               ' Replace removes every "_PO" in the ID. For example, "F100_PO" gives "F100", and
               ' i_Cmds.Item then looks for a feature command with exactly that ID.
               sMerkmal = i_Cmd.ID.Replace("_PO", "")
               POCommand = i_Cmds.Item(sMerkmal)
            Case Else
               Dim sID As String = i_Cmd.ID
               Match = regexVWMP_PO.Match(i_Cmd.ID)
               sMerkmal = i_Cmd.ID.Replace("_PO", "")
               POCommand = i_Cmds.Item(sMerkmal)
         End Select
         ' Only the Lanromex and default cases set POCommand. For the other companies only the
         ' position of the match decides whether the chain walk runs.
         If Match.Success AndAlso Match.Index = 0 Then
            IsPOPointFromXYZLabel = True
            ' A feature command with the same base name already exists in this program. The user
            ' sees the localized error, the just-added _PO command is removed, and no chain walk
            ' happens.
            If POCommand IsNot Nothing Then
               Dim message As String = String.Format(CSVFeaturesPresenter.Localize.Message.Messagbox_FeatureWithPOPointIsAlreadyPresentInMR, Environment.NewLine, sMerkmal, sPP)
               CustomMessageBox.Show(message, "CommandWasAdded", MessageBoxButton.OK, MessageBoxImage.Error)
               i_Cmd.Remove()
               Exit Sub
            End If
            BrowseForAllRmeasFeatures()
         End If
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, Schtrings, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
   End Sub

   ''' <summary>
   ''' Runs once the worker finishes. The order matters: the duplicate-feature message is sent
   ''' first, then the RMEAS chain is written, then auto moves are added, and finally both
   ''' collection views are refreshed.
   ''' </summary>
   Private Sub BwAsync_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
      Dim Schtrings As String = String.Format("{0} - {1}", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      Try
         ' An exception thrown out of DoWork arrives here as e.Error. It is shown and nothing else
         ' is done, so the status bar keeps its current text.
         If Not e.Error Is Nothing Then
            CustomMessageBox.Show(e.Error.Message)
            Exit Sub
         End If
         If Not e.Cancelled Then
            i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
         End If

         ' Only sends the message, passing this instance and the presenter. What the dialog does
         ' once it is opened is handled by OpenFeatureExistsAlreadyTaskDialog.
         If IsFeatureAlreadyPresentInAttachedMR = True Then
            Dim msg = New Messages.OpenFeatureExistsAlreadyTaskDialog(Me, CSVFeaturesPresenter)
            WeakReferenceMessenger.Default.Send(msg)
         End If

         ' The list holds the referenced features whose _PO command was missing, with the
         ' outermost feature first. If F refers to R1 and R1 refers to R2, the list is [R2, R1].
         If i_IsRMEASDone = True AndAlso i_VM_RMEASFeatOrOPRList.Count > 0 Then
            ' Finds the feature's own _PO command again by ID, because i_Cmd may have been
            ' reassigned during the chain walk. The insertion point is then set relative to that
            ' command.
            i_Cmd = i_Cmds.Item(i_VM_FeatureOrOPR.ID & "_PO")
            If i_Cmd IsNot Nothing Then
               i_Cmd.Prev()
               i_Cmds.InsertionPointAfter(i_Cmd)
            End If

            ' The shared flag is set before each write so that the commands written here do not
            ' start a new analysis. It is reset after the loop ends.
            For Each i_VM_RMEASFeatOrPartPrgrmtext In i_VM_RMEASFeatOrOPRList
               IsRMeasFeatureAddedFromAutomation = True
               Dim ClsCSVFeat As ClsCSVFeature = Nothing
               Dim CSVFeatureItem As ICSVFeature = i_VM_RMEASFeatOrPartPrgrmtext.ICSVFeatureItem
               Dim CSVFeat As ClsCSVFeature = TryCast(CSVFeatureItem, ClsCSVFeature)
               If CSVFeat IsNot Nothing Then
                  ClsCSVFeat = CSVFeat
               Else
                  Dim CSVOpr As CSV_OPR = TryCast(CSVFeatureItem, CSV_OPR)
                  If CSVOpr IsNot Nothing Then
                     ClsCSVFeat = CSVOpr.CSVFeature
                  End If
               End If
               Dim PPPreviousKommando As String = String.Empty
               ' Each point is written relative to the previous list entry. For [R2, R1], R2 gets
               ' an empty predecessor and R1 gets "R2_PO". IndexOf returns the first equal entry,
               ' so each feature is expected to appear only once.
               Dim nPreviousFeatIndex = i_VM_RMEASFeatOrOPRList.IndexOf(i_VM_RMEASFeatOrPartPrgrmtext)
               If nPreviousFeatIndex > 0 Then
                  PPPreviousKommando = i_VM_RMEASFeatOrOPRList(nPreviousFeatIndex - 1).ID & "_PO"
               End If
               ' Uses the theoretical position and vector of the CSV feature. The item can be
               ' either a ClsCSVFeature or an operation wrapping one; any other type leaves
               ' ClsCSVFeat as Nothing, and the call then throws into the Catch.
               Schreibe_DMISLikeToPP.Schreibe_AutoVectorFeature_WithACTLThickness(ClsCSVFeat, i_Cmd, ClsCSVFeat.X, ClsCSVFeat.Y, ClsCSVFeat.Z, ClsCSVFeat.I, ClsCSVFeat.J, ClsCSVFeat.K, PPPreviousKommando, ClsCSVFeat.CSVFeatureName & "_PO")
               i_Cmd.ReDraw()
               i_UIDAddedCommandsList.Add(New ClsUID(i_Cmd))
               i_VM_RMEASFeatOrPartPrgrmtext.IsVectorPointAlreadyPresentInPP = True
               i_VM_RMEASFeatOrPartPrgrmtext.IndexInPP = i_UIDAddedCommandsList.Last().IndexInPP
               i_VM_RMEASFeatOrPartPrgrmtext.POPunktWrapped = New ClsCommandWrapper(i_Cmd)
               i_VM_RMEASFeatOrPartPrgrmtext.WrappedCmd = i_VM_RMEASFeatOrPartPrgrmtext.POPunktWrapped
            Next
            ' Rebuilds the UID of the main feature's vector point, because inserting commands
            ' ahead of it changes its index in the program.
            i_VM_FeatureOrOPR.UidPOVektorPunkt = New ClsUID(i_VM_FeatureOrOPR.UidPOVektorPunkt.FindCommandFromUid)
            i_VM_FeatureOrOPR.IndexInPP = i_VM_FeatureOrOPR.UidPOVektorPunkt.IndexInPP

            ' Cleared here on the normal path and also in the Catch, so that a failure while
            ' writing does not block later analyses.
            IsRMeasFeatureAddedFromAutomation = False   ' Hinzugefügt 20.03.2025

            ' Looks up the main feature's _PO command again and points its three expression fields
            ' at the last chained point. For [R2, R1], F_PO refers to R1_PO, which completes the
            ' chain R2_PO, R1_PO, F_PO.
            i_Cmd = i_Cmds.Item(i_VM_FeatureOrOPR.ID & "_PO")
            If i_Cmd IsNot Nothing Then
               Dim saID As String = i_VM_RMEASFeatOrOPRList(i_VM_RMEASFeatOrOPRList.Count - 1).ID & "_PO"
               i_Cmd.SetExpression(saID, 524, 0)
               i_Cmd.SetExpression(saID, 525, 0)
               i_Cmd.SetExpression(saID, 526, 0)
               i_VM_RMEASFeatOrOPRList.Last().IsVectorPointAlreadyPresentInPP = True
            End If
            i_Cmds.InsertionPointAfter(i_Cmd)
            ' Re-resolves each recorded UID against the program after all the inserts.
            For Each cmd In i_UIDAddedCommandsList
               cmd.FindCommandFromUid()
            Next
            ' Dispatcher.Invoke runs the dialog synchronously on the window's thread. Its Finally
            ' block clears both working lists before the auto-move block below runs.
            i_OwnerWindow.Dispatcher.Invoke(DelegateOpenRMEASFeaturesTaskDialog, CSVFeaturesPresenter)
         End If

         If CSVFeaturesPresenter.IsAutoInsertMovesRequested = True Then
            ' The count is 1 only when the chain branch above did not run, since the dialog clears
            ' the list. In that case element 0 is the analysed command.
            If i_UIDAddedCommandsList.Count = 1 Then    '19.10.2021
               Dim PrevCmd As PCDLRN.Command = i_Cmds.Item(i_UIDAddedCommandsList(0).ID).GetPrev()
               Dim wCmd = New ClsCommandWrapper(PrevCmd)
               CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_POPointFeatures.Refresh()
               Dim POPointList = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_POPointFeatures.Cast(Of ViewModel_FeatureAndOperation)
               Dim SortedPoPointList = POPointList.OrderBy(Function(x) x.IndexInPP).ToList
               Dim WCmd1 = i_UIDAddedCommandsList(0).FindCommandFromUid
               ' Returns the PO point with the highest IndexInPP whose command still exists. PO
               ' points whose command has gone are dropped from the execution-order view model
               ' along the way.
               Dim WCmd2 = VerifyPOPointListAndReturnLastItem()
               If WCmd2 IsNot Nothing Then
                  WCmd2.FeatureCommandWrapped = WCmd2.POPunktWrapped
                  ' Position of that last PO point in the list sorted by IndexInPP. Its
                  ' predecessor in the sorted list is the candidate to connect with auto moves.
                  Dim nIndexOfCurrentCmd As Integer = SortedPoPointList.IndexOf(WCmd2)
                  Dim WPrevCommand As ViewModel_FeatureAndOperation = Nothing
                  ' A single PO point has no predecessor, so no moves are added.
                  If SortedPoPointList.Count > 1 Then     ' 21.02.2022
                     WPrevCommand = SortedPoPointList(nIndexOfCurrentCmd - 1)
                     Dim Wx3 = New ClsCommandWrapper(WCmd1)
                     Dim Cmd = i_Cmds.Item(WPrevCommand.POPunktWrapped.ID)
                     If Cmd Is Nothing AndAlso Debugger.IsAttached Then Stop
                     ' Walks backwards past predecessors whose command is no longer in the program
                     ' and marks each of them as absent. The first predecessor found in the
                     ' program becomes Cmd.
                     While Cmd Is Nothing        ' 07.09.2022
                        WPrevCommand.IsAlreadyPresentInPP = False
                        WPrevCommand.IsVectorPointAlreadyPresentInPP = False
                        nIndexOfCurrentCmd -= 1
                        WPrevCommand = SortedPoPointList(nIndexOfCurrentCmd)
                        Cmd = i_Cmds.Item(WPrevCommand.POPunktWrapped.ID)
                        Wx3 = New ClsCommandWrapper(WCmd1)
                     End While
                     Dim Wx4 = New ClsCommandWrapper(Cmd)
                     ' Auto moves are added only when the new command comes directly after the
                     ' previous PO point. For example, indices 41 and 40 give a difference of 1,
                     ' while 42 and 40 add nothing.
                     If Wx3.IndexInPP - Wx4.IndexInPP = 1 Then
                        Dim ListFeatures = New List(Of ClsFeatureCommandWrapper)
                        ListFeatures.Add(Wx4.WFeature)
                        ListFeatures.Add(Wx3.WFeature)
                        ' The earlier feature goes in first and the new one second.
                        ' AddAutoMovesToPCD gets its order from this list, and afterwards the
                        ' stored index of WCmd2 is read again from the program.
                        Dim AutoMoveProcessor = New ClsAutoMovePresenter(CSVFeaturesPresenter, ListFeatures)
                        AutoMoveProcessor.AddAutoMovesToPCD()
                        Wx3.Uid.FindCommandAndPositionCursorBehindIt() ' 10.05.2021
                        WCmd2.IndexInPP = WCmds.IndexOfCommand(WCmd2.POPunktWrapped)
                     End If
                  End If
               End If
            End If
            ' Sent whenever auto insertion was requested, even when no move was added, so
            ' listeners always get a closing message.
            Dim msg = New Messages.AutoInsertMovesReady(i_Cmd)
            WeakReferenceMessenger.Default.Send(msg)
         End If
         ' Refreshing both views picks up the changed IndexInPP and presence flags.
         CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_POPointFeatures.Refresh()
         CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.ListCollectionView_HasFeatureOrVectorPointCommandsInPP.Refresh() '22.09.2023
      Catch ex As Exception
         IsRMeasFeatureAddedFromAutomation = False
         CustomMessageBox.Show(ex.Message, Schtrings, MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
   End Sub
   Public Sub BwAsync_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
      Dim Schtrings As String = String.Format("{0} - {1}", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
   End Sub
   ''' <summary>
   ''' Sorts the PO-point view by IndexInPP and takes the last entry. An empty view makes Last
   ''' throw, which is caught here, and the method then returns Nothing.
   ''' </summary>
   Private Function VerifyPOPointListAndReturnLastItem() As ViewModel_FeatureAndOperation
      Dim ReturnValue As ViewModel_FeatureAndOperation = Nothing
      Dim Schtrings As String = String.Format("{0} - {1}", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      Try
         CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_POPointFeatures.Refresh()
         Dim POPointList = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_POPointFeatures.Cast(Of ViewModel_FeatureAndOperation)
         Dim SortedPoPointList = POPointList.OrderBy(Function(x) x.IndexInPP).ToList
         Dim nNumberOfPoPoints As Integer = SortedPoPointList.Count
         Dim LastPoPoint As ViewModel_FeatureAndOperation = SortedPoPointList.Last
         ' Each PO point whose command is missing is removed from the view model, and the next
         ' lower entry of the sorted snapshot is tried. If none is left, the index becomes
         ' invalid, the exception is caught, and the method returns Nothing.
         While WCmds.ItemInPP(LastPoPoint.POPunktWrapped.ID) Is Nothing
            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Remove(LastPoPoint)
            nNumberOfPoPoints -= 1
            LastPoPoint = SortedPoPointList(nNumberOfPoPoints - 1)
         End While
         ReturnValue = LastPoPoint

      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, Schtrings, MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
      Return ReturnValue

   End Function


   ''' <summary>
   ''' Finds a clearance point. Both PO points are offset along their theoretical vectors by the
   ''' current retract. The current point is then projected onto the plane through the previous
   ''' offset point, which uses the previous vector as its normal. For example, previous (0,0,0)
   ''' with (0,0,1), retract 5 and current (10,0,0) with (1,0,0) give (15,0,5).
   ''' </summary>
   Private Function ComputeAutoMove(_PrevPO As ViewModel_FeatureAndOperation, _CurrPO As ViewModel_FeatureAndOperation) As Common.Math.WAI.Point
      Dim Schtrings As String = String.Format("{0} - {1}", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      Dim Autopoint As Common.Math.WAI.Point = Nothing
      Try
         Dim Retract As Double = Schreibe_DMISLikeToPP.GetCurrentRetract(i_Cmd)
         Dim PrevPointRetract = _PrevPO.POPunktWrapped.WFeature.TheoCenter + (Retract * _PrevPO.POPunktWrapped.WFeature.TheoVector)
         Dim VectorPrevPointPlane As New Plane(PrevPointRetract, _PrevPO.POPunktWrapped.WFeature.TheoVector, "")

         Dim CurrPointRetract = _CurrPO.POPunktWrapped.WFeature.TheoCenter + (Retract * _CurrPO.POPunktWrapped.WFeature.TheoVector)
         Dim ProjectPointToPlaneResult As Common.Math.WAI.Point = Structures.Point3.ProjectPointToPlane(CurrPointRetract, VectorPrevPointPlane)
         Dim BufferedTip = Schreibe_DMISLikeToPP.GetCurrentTipCommand(i_Cmd)
         Autopoint = ProjectPointToPlaneResult
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, Schtrings, MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
      Return Autopoint
   End Function

   ''' <summary>
   ''' Turns the command ID into a feature ID, marks that feature as owning the new _PO command,
   ''' walks its reference chain and sets the insertion point. It returns True only when the whole
   ''' sequence completes without an exception.
   ''' </summary>
   Private Function BrowseForAllRmeasFeatures() As Boolean
      Dim ReturnValue As Boolean = False
      Dim Schtrings As String = String.Format("{0} - {1}", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      Try
         Dim sMerkmal As String = String.Empty
         ' How the feature ID is taken from the command ID depends on the company. For example,
         ' Substring(1, Length - 1) turns "X123" into "123", and the Replace cases turn "F100_PO"
         ' into "F100".
         Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
            Case Is = ENUM_COMPANIES.TorlaRia
               sMerkmal = i_Cmd.ID.Substring(1, i_Cmd.ID.Length - 1)
            Case Is = ENUM_COMPANIES.BMW
               sMerkmal = i_Cmd.ID.Substring(1, i_Cmd.ID.Length - 1)
            Case Is = ENUM_COMPANIES.Evlelix
               sMerkmal = i_Cmd.ID.Replace("_PO", "") ' 06.03.2023
            Case Is = ENUM_COMPANIES.Lanromex
               sMerkmal = i_Cmd.ID.Replace("_PO", "") ' 06.03.2023
            Case Is = ENUM_COMPANIES.Volkswagen, ENUM_COMPANIES.PSA, ENUM_COMPANIES.Opel
               ' Takes the first 14 characters. A shorter ID throws, the error is shown by the
               ' Catch, and the method returns False.
               sMerkmal = i_Cmd.ID.Substring(0, 14)
            Case Else
               ' Any company not listed is rejected here, and the user sees the text in a message
               ' box.
               Throw New Exception("Not yet supported: " & CSVFeaturesPresenter.VM_CSVSettings.Firma.ToString)
         End Select

         Dim FeatureAndOperationListFromCSVINs = i_VM_FeaturesAndOperationsInExecutionOrder.FeaturesAndOperationsInExecutionOrder
         ' The feature must exist in the execution-order list. Otherwise the method returns False
         ' and leaves all flags and lists unchanged.
         Dim FeatureOrOPR = ViewModel_FeaturesAndOperationsInExecutionOrder.FindByID(sMerkmal, FeatureAndOperationListFromCSVINs)
         If FeatureOrOPR Is Nothing Then
            Return False
         End If

         i_VM_FeatureOrOPR = i_VM_FeaturesAndOperationsInExecutionOrder.FindByID(sMerkmal)
         If i_VM_FeatureOrOPR Is Nothing Then
            Return False
         End If
         ' Hier ausrechnen, ob das Feature irgendwo in einer angehängten MR gefunden wurde. 
         Dim foundCommand = ClsGiveMe.FeatureCmdFromAnyAttachedPP(i_VM_FeatureOrOPR, i_VM_FeatureOrOPR.ID, i_Cmds.Application)
         ' A match in any attached program only sets the field and the flag. The user is asked
         ' about it later through the message sent in RunWorkerCompleted.
         If foundCommand IsNot Nothing Then
            sFeatureIDFoundInAnyAttachedMR = i_VM_FeatureOrOPR.ID
            IsFeatureAlreadyPresentInAttachedMR = True
         End If

         ' The feature now owns the new command through both a wrapper and a UID. The UID is what
         ' later steps use to find the command again after inserts.
         i_VM_FeatureOrOPR.POPunktWrapped = New ClsCommandWrapper(i_Cmd)
         i_IsPresentInFeatureList = True
         i_VM_FeatureOrOPR.IsVectorPointAlreadyPresentInPP = True
         i_VM_FeatureOrOPR.UidPOVektorPunkt = New ClsUID(i_Cmd)
         ' Errors in reading the index or selecting the item are ignored, so the chain walk still
         ' runs.
         Try
            i_VM_FeatureOrOPR.IndexInPP = i_Cmds.IndexOf(i_Cmd)
            i_VM_FeatureOrOPR.IsSelected = True
         Catch ex As Exception
         End Try

         ' Walk the ID_TELRILIN_MEASURE_REF chain outward from the feature. The walk ends at an
         ' empty reference or at an ID not found in the execution order list.
         Dim sIDRMEASFeature = i_VM_FeatureOrOPR.VM.ID_TELRILIN_MEASURE_REF
         While String.IsNullOrEmpty(sIDRMEASFeature) = False
            Dim RMEASFeat = i_VM_FeaturesAndOperationsInExecutionOrder.FindByID(sIDRMEASFeature)
            If RMEASFeat IsNot Nothing Then
               i_IsRMEASDone = True
               sIDRMEASFeature = RMEASFeat.VM.ID_TELRILIN_MEASURE_REF
               Dim cmd = i_Cmds.Item(RMEASFeat.ID & "_PO")
               ' A referenced feature without a _PO command is put at the front of the list, which
               ' keeps the outermost reference first. The insertion point moves in front of the
               ' new command, where RunWorkerCompleted will write the missing points.
               If cmd Is Nothing Then
                  i_VM_RMEASFeatOrOPRList.Insert(0, RMEASFeat)
                  RMEASFeat.IsVectorPointAlreadyPresentInPP = True
                  i_Cmds.InsertionPointAfter(i_Cmd.GetPrev())
               Else
                  ' The referenced _PO command already exists, so the new command is linked to it
                  ' directly.
                  i_Cmd.SetExpression(cmd.ID, 524, 0)
                  i_Cmd.SetExpression(cmd.ID, 525, 0)
                  i_Cmd.SetExpression(cmd.ID, 526, 0)
                  ' Reads the first expression field back. If it does not return the referenced
                  ' ID, the new command and every command recorded in i_UIDAddedCommandsList are
                  ' removed; i_Cmd ends up as the last one found.
                  If Not i_Cmd.GetText(524, 1) = cmd.ID Then
                     i_Cmd.Remove()
                     For Each UidRemovedCmd In i_UIDAddedCommandsList
                        i_Cmd = i_Cmds.FindByUniqueID(UidRemovedCmd.Hi, UidRemovedCmd.Lo)
                        If (i_Cmd IsNot Nothing) Then
                           i_Cmd.Remove()
                        End If
                     Next
                  End If
               End If
            Else
               Exit While
            End If
         End While
         ' Set even when the chain was empty. RunWorkerCompleted therefore relies on the list
         ' count to decide whether any points are written.
         i_IsRMEASDone = True
         ' Resolves the analysed command by UID because its position can change. If it is not
         ' found, the current i_Cmd is used as the anchor.
         Dim RMEASCmdXYZ As PCDLRN.Command = i_Cmds.FindByUniqueID(i_UID_CommandXYZLabel.Hi, i_UID_CommandXYZLabel.Lo)
         Dim wCmd = New ClsCommandWrapper(RMEASCmdXYZ)
         If RMEASCmdXYZ IsNot Nothing Then
            i_Cmds.InsertionPointAfter(RMEASCmdXYZ)
         Else
            i_Cmds.InsertionPointAfter(i_Cmd)
         End If
         ' Selecting the item here makes the view show the feature that received the vector point.
         i_VM_FeaturesAndOperationsInExecutionOrder.SelectedItem = i_VM_FeatureOrOPR
         ReturnValue = True
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, Schtrings, MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
      Return ReturnValue
   End Function

   ''' <summary>
   ''' Checks MasterArm, then SlaveArm, then BothArms, and the first flag that is set wins. If none
   ''' is set, or reading a flag throws, the result is Master.
   ''' </summary>
   Private Function Read_ArmAssignmentFromCommand(cmd As Command) As ENUM_ARMASSIGNMENT

      Dim ReturnValue As ENUM_ARMASSIGNMENT = ENUM_ARMASSIGNMENT.Master
      Dim Schtrings As String = String.Format("{0} - {1}", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      Try
         If cmd.MasterArm = True Then
            ReturnValue = ENUM_ARMASSIGNMENT.Master
            Exit Try
         End If
         If cmd.SlaveArm = True Then
            ReturnValue = ENUM_ARMASSIGNMENT.Slave
            Exit Try
         End If
         If cmd.BothArms = True Then
            ReturnValue = ENUM_ARMASSIGNMENT.Both
            Exit Try
         End If
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, Schtrings, MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
      Return ReturnValue
   End Function
   Delegate Sub RMEASTaskDialogDelegate(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
   ''' <summary>
   ''' Public so that code outside the class can invoke the dialog. RunWorkerCompleted uses it
   ''' through Dispatcher.Invoke.
   ''' </summary>
   Public DelegateOpenRMEASFeaturesTaskDialog As New RMEASTaskDialogDelegate(AddressOf OpenRMEASFeaturesTaskDialog)
   ''' <summary>
   ''' Lists the main feature and every chained point and lets the user remove them again. Whatever
   ''' happens, the Finally block empties both working lists and activates PCD.
   ''' </summary>
   Private Sub OpenRMEASFeaturesTaskDialog(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
      Dim sProcName As String = String.Format("{0} - {1}()", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      Try
         Dim sContentRMEAS As String = String.Empty
         ' Each ID gets four leading spaces and a CR LF. For [R2, R1] the text is "    R2_PO" and
         ' "    R1_PO" on separate lines.
         For Each rmeasFeatOrOpr In i_VM_RMEASFeatOrOPRList
            sContentRMEAS += "    " & rmeasFeatOrOpr.ID & "_PO" & vbCrLf
         Next

         ' Initialize a new TaskDialogOptions object.
         '06.03.2023 Hinzugefügt
         Dim TaskDialogOptions As New TaskDialogInterop.TaskDialogOptions

         Dim iLanguage As Integer = CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage
         '1.) MainInstruction
         Dim MainInstruction As String = s_localizationService.GetString("TaskDialog_RMEAS_MainInstruction")

         '2.) Content 1 & 2 
         Dim sContent = s_localizationService.GetString("TaskDialog_RMEAS_Content_1") & vbCrLf & vbCrLf & "    " & i_VM_FeatureOrOPR.ID & "_PO" & vbCrLf & vbCrLf
         ' The content is the first localized text, the main feature's _PO ID, the second text
         ' with " :", and then the list built above.
         sContent += s_localizationService.GetString("TaskDialog_RMEAS_Content_2") & " :" & vbCrLf & vbCrLf & sContentRMEAS

         '3.) Verification  Do not display this dialog again
         Dim VerifText As String = s_localizationService.GetString("TaskDialog_RMEAS_VerificationText")

         '4.) Command buttons
         Dim Ok = s_localizationService.GetString("TaskDialog_RMEAS_CommandButtons_Ok")
         Dim Remove = s_localizationService.GetString("TaskDialog_RMEAS_CommandButtons_Delete")
         Dim ShowDetails = s_localizationService.GetString("TaskDialog_RMEAS_ShowDetails")
         Dim HideDetails = s_localizationService.GetString("TaskDialog_RMEAS_HideDetails")

         '6.) ExpandedInformation
         Dim ExpandedInformation = s_localizationService.GetString("TaskDialog_RMEAS_ExpandedInfo")

         '8.) Set options
         With TaskDialogOptions
            .AllowDialogCancellation = True
            .Owner = i_OwnerWindow
            .Title = CSVFeaturesPresenter.VM_MainWindow.Title
            .MainInstruction = MainInstruction
            .Content = sContent
            ' The only command button is Remove, which has result 0. Cancel is a common button,
            ' and ticking the verification box is handled by the callback.
            .CommandButtons = {Remove}
            .MainIcon = TaskDialogInterop.VistaTaskDialogIcon.Information
            .CommonButtons = TaskDialogInterop.TaskDialogCommonButtons.Cancel
            .ExpandedInfo = ExpandedInformation
            .ExpandedByDefault = True
            .VerificationText = VerifText
            ' The view model is passed as callback data so that TaskDialogCallback_RemoveRMEAS can
            ' store the verification choice.
            .CallbackData = VM_CSVFeatures ' 02.03.2023
            .Callback = AddressOf TaskDialogCallback_RemoveRMEAS
         End With

         '20.03.2024
         '09.01.2026	Hinzugefügt
         If CSVFeaturesPresenter.VM_CSVSettings.IsZeigeRMEASDialog = True Then
            Dim bRemoveRMEAS As Boolean = False
            ' The dialog opens only while IsZeigeRMEASDialog is True. A result of 0 means Remove;
            ' any other result keeps the commands that were written.
            Select Case TaskDialogInterop.TaskDialog.Show(TaskDialogOptions).CommandButtonResult
               Case 0
                  bRemoveRMEAS = True 'Remove RMEAS Features
               Case 1
                  Exit Select
            End Select

            ' Removes every recorded command that can still be found by UID and clears the
            ' vector-point flags of the main feature and all chained features.
            If bRemoveRMEAS = True Then
               For Each uidRemovedCmd In i_UIDAddedCommandsList
                  Dim cmd = i_Cmds.FindByUniqueID(uidRemovedCmd.Hi, uidRemovedCmd.Lo)
                  If (cmd IsNot Nothing) Then
                     cmd.Remove()
                  End If
               Next
               i_VM_FeatureOrOPR.IsVectorPointAlreadyPresentInPP = False
               For Each i_VM_RMEASFeatOrPartPrgrmtext In i_VM_RMEASFeatOrOPRList
                  i_VM_RMEASFeatOrPartPrgrmtext.IsVectorPointAlreadyPresentInPP = False
               Next
               i_PCD.SetActive()
            End If
         End If

         ' Attaches the workspace to PCD's application events and re-enables its view timer. It
         ' also stores and restores the expanded state of the feature tree, on every path, whether
         ' or not the dialog opened.
         VM_CSVFeatures.VM_AvalonWorkspace.EventsPCD = VM_CSVFeatures.VM_PCD.PCD.ApplicationEvents
         VM_CSVFeatures.VM_AvalonWorkspace.DispatcherTimerPCDView.IsEnabled = True
         VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_StoreExpandedStatus()
         VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_RestoreExpandedStatus()

      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
      Finally
         ' Clears the list shared with VM_CSVFeatures. That is why the auto-move block in
         ' RunWorkerCompleted sees an empty UID list after this dialog.
         i_VM_RMEASFeatOrOPRList.Clear()
         i_UIDAddedCommandsList.Clear()
         i_PCD.SetActive()
      End Try
   End Sub

   ''' <summary>
   ''' Handles only the verification box. Ticking it sets IsZeigeRMEASDialog on
   ''' VM_CSVSettingsTELRILIN to False, and unticking sets it back to True. Hyperlink notifications
   ''' do nothing.
   ''' </summary>
   Private Function TaskDialogCallback_RemoveRMEAS(ActiveTaskDialog As TaskDialogInterop.IActiveTaskDialog, args As TaskDialogInterop.VistaTaskDialogNotificationArgs, callbackData As Object) As Boolean
      Dim ReturnValue As Boolean = False
      Dim sProcName As String = String.Format("{0} - {1}", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      Try
         Dim VM_CSVFeatures = TryCast(callbackData, ViewModel_CSVFeatures)
         Select Case args.Notification

            Case TaskDialogInterop.VistaTaskDialogNotification.HyperlinkClicked ' Here you can setup Hyperlinks should be needed in the Main- or ExpandedInfo Text   

            Case TaskDialogInterop.VistaTaskDialogNotification.VerificationClicked
               If VM_CSVFeatures IsNot Nothing Then
                  VM_CSVFeatures.VM_CSVSettingsTELRILIN.IsZeigeRMEASDialog = Not args.VerificationFlagChecked
               End If

         End Select
         ' Always returns False.
         ReturnValue = False
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
      Finally
         ' Runs on every notification, so PCD is made active and the workspace events are
         ' reassigned each time the dialog calls back.
         i_PCD.SetActive()
         CSVFeaturesPresenter.VM_AvalonWorkspace.EventsPCD = i_PCD.ApplicationEvents
      End Try
      Return ReturnValue
   End Function

   Delegate Sub FeatureExistsAlreadyTaskDialogDelegate(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
   Public DelegateOpenFeatureExistsAlreadyTaskDialog As New FeatureExistsAlreadyTaskDialogDelegate(AddressOf OpenFeatureExistsAlreadyTaskDialog)
   ''' <summary>
   ''' Warns that the feature already exists in an attached program. After the dialog closes,
   ''' whichever button was used, the new _PO command is removed and the feature's vector-point flag
   ''' is cleared.
   ''' </summary>
   Private Sub OpenFeatureExistsAlreadyTaskDialog(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
      Dim sProcName As String = String.Format("{0} - {1}()", ConstClassName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
      Try
         ' Initialize a new TaskDialogOptions object.
         'Hinzugefügt  '06.03.2023
         Dim TaskDialogOptions As New TaskDialogInterop.TaskDialogOptions
         Dim iLanguage As Integer = CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage
         Dim MainInstruction As String = s_localizationService.GetString("TaskDialog_FeatureAlreadsExists_MainInstruction")
         Dim Content = s_localizationService.GetString("TaskDialog_FeatureAlreadsExists_Content_1")
         Dim Content_2 As String = s_localizationService.GetString("TaskDialog_FeatureAlreadsExists_Content_2")
         Dim DeleteCommandText As String = s_localizationService.GetString("TaskDialog_FeatureAlreadsExists_CommandButtons_Delete")
         Dim sContent As String = "sContent - Zum Testen hinzugefügt"
         If i_VM_FeatureOrOPR IsNot Nothing Then
            ' Format slots: {0} and {1} are the two localized texts, {2} is a newline, {3} is the
            ' feature ID and {4} is the program file name. For example: "Text1:", blank line, "
            ' F1_PO", blank line, "Text2:", blank line, "    part.prg".
            sContent = String.Format("{0}:{2}{2}    {3}_PO{2}{2}{1}:{2}{2}    {4}", Content, Content_2, Environment.NewLine, i_VM_FeatureOrOPR.ID, i_VM_FeatureOrOPR.FileInfoPP.Name)
         End If
         'Set options
         With TaskDialogOptions
            .Owner = i_OwnerWindow
            .Title = CSVFeaturesPresenter.VM_MainWindow.Title
            .MainInstruction = MainInstruction
            .Content = sContent
            .CommandButtons = {DeleteCommandText}
            .MainIcon = TaskDialogInterop.VistaTaskDialogIcon.Warning
            .CommonButtons = TaskDialogInterop.TaskDialogCommonButtons.None
         End With

         'Display the dialog
         TaskDialogInterop.TaskDialog.Show(TaskDialogOptions)
         ' Show returns only when the dialog closes, so the removal always follows it. The result
         ' is not checked.
         If i_VM_FeatureOrOPR IsNot Nothing Then
            i_VM_FeatureOrOPR.POPunktWrapped.Remove()
            i_VM_FeatureOrOPR.IsVectorPointAlreadyPresentInPP = False
         End If
      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
      Finally
         ' Leaves both working lists empty for the next analysis, as the RMEAS dialog does.
         i_VM_RMEASFeatOrOPRList.Clear()
         i_UIDAddedCommandsList.Clear()
         i_PCD.SetActive()
      End Try
   End Sub


End Class
