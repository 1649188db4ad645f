' Checks each function dimension in the CSV features view model against the part program open in
' the PCDLRN application, and marks which of its measuring points already exist there.
' VerifyFunktionsMasseAsync connects through ClsWritePCDCommands.InitializePCD and loads the part
' program commands first if none were collected. It then walks the dimension list on a background
' task, calling Verify_SingleFunktionsmass for each item and reporting percent progress to the
' status bar. The i_PCD, i_Pp and i_Cmds fields are shared by both methods and are read only after
' an InitializePCD call has returned True. The Finally block restores the status bar, the cursor
' and the application window.
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel

Friend Class ClsVerifyFunktionsmasse
#Region "Fields"

    ''' <summary>
    ''' Source of every lookup in this class; the other two presenters are reached through it.
    ''' </summary>
    Private CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures
    ''' <summary>
    ''' If the constructor fails here, the error is shown in a message box and this field and the
    ''' status bar field stay Nothing.
    ''' </summary>
    ReadOnly MainWindowPresenter As ViewModel.ViewModel_MainWindow
    ReadOnly StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Dim i_Date1 As Date
    ''' <summary>
    ''' Passed to InitializePCD, then read after it reports success; each call to
    ''' Verify_SingleFunktionsmass initializes it again.
    ''' </summary>
    Dim i_PCD As PCDLRN.Application
    Dim i_Pp As PCDLRN.PartProgram
    Dim i_Cmds As PCDLRN.Commands
    Const ConstClassName As String = NameOf(ClsVerifyFunktionsmasse)

#End Region 'Fields

#Region "Constructors"

    Sub New(ByVal _CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)

        Dim errormsg As String = String.Format("{0} - Sub New()", ConstClassName)

        Try

            CSVFeaturesPresenter = _CSVFeaturesPresenter
            MainWindowPresenter = CSVFeaturesPresenter.VM_MainWindow
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar

        Catch ex As Exception

            CustomMessageBox.Show(ex.Message, errormsg, MessageBoxButton.OK, MessageBoxImage.Exclamation)

        End Try

    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Returns True only when the connection succeeds and no exception occurs. A failed
    ''' InitializePCD exits with False after the item's flags and attached programs have already
    ''' been reset.
    ''' </summary>
    Public Function Verify_SingleFunktionsmass(ByRef Item As ViewModel_Funktionsmass) As Boolean

        Dim b_result As Boolean = False

        Try

            ' Clears earlier results so a repeated verification does not keep stale presence
            ' flags.
            Item.IsAlreadyPresentInPP = False
            Item.VM_AttachPPs.Clear()

            Dim clsPCDCommands As New ClsWritePCDCommands(CSVFeaturesPresenter)
            Dim Initialized As Boolean

            Initialized = clsPCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter)

            If Initialized = False Then
                Exit Function
            End If

            Dim attachpp As ViewModel_AttachPP = Nothing

            ' Searches every attached part program for a command named like the item; attachpp
            ' receives the program the command was found in.
            Dim cmd As PCDLRN.Command = CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Find_CmdByID_InAllAttachedPPs(Item.ID, i_PCD, attachpp)

            If cmd IsNot Nothing Then
                Item.IsAlreadyPresentInPP = True
                Item.VM_AttachPPs.Add(attachpp)
            End If

            For Each Messpunkt In Item.Messpunkte

                Messpunkt.IsAlreadyPresentInPP = False
                Messpunkt.IsPresentInAttachedPP = False

                Dim vm_csvmesspunkt As ViewModel_CSVFeature = Nothing
                Dim vm_pcdcmdmesspunkt As ViewModel_PCDCommand = Nothing

                ' In PP nach ID suchen
                If Not String.IsNullOrEmpty(Messpunkt.ID) Then
                    ' Lookup in the collected part program commands by the measuring point's own
                    ' ID.
                    vm_pcdcmdmesspunkt = CSVFeaturesPresenter.VM_PCDCommands.Find_ByID(Messpunkt.ID)
                    If vm_pcdcmdmesspunkt IsNot Nothing Then
                        Messpunkt.IsAlreadyPresentInPP = True
                    End If
                End If

                If Not String.IsNullOrEmpty(Messpunkt.ID) Then

                    ' This search goes by CSVFeatureName with index 0 and the target-function
                    ' key-data strategy, not by the point's ID.
                    vm_csvmesspunkt = CSVFeaturesPresenter.FindByID_VMCSVFeature(Messpunkt.CSVFeatureName, 0, ConstMaßElementMessstrategie.SchlüsseldatenZuZielfunktion)

                    Dim vm_funktionsmassmesspunkt As ViewModel_CSVFeature = CSVFeaturesPresenter.VM_Funktionsmasse.Find_MesspunktByID(Messpunkt.ID)
                Else

                    ' Empty ID: the point is left for the user to choose, and the ID is derived
                    ' only when the dimension already exists in the part program.
                    Messpunkt.IsSelectableByUser = True
                    ' ID nicht ausgelesen

                    If Item.IsAlreadyPresentInPP Then

                        Dim command As PCDLRN.Command

                        command = i_Cmds.Item(Item.ID)

                        If command IsNot Nothing AndAlso command.IsDimension Then

                            Dim dimCommand As PCDLRN.DimensionCmd = command.DimensionCommand

                            ' Whichever referenced feature is not yet a known measuring point
                            ' becomes this point's ID. Example: Feat1 "P1" unknown and Feat2 "P2"
                            ' known gives ID "P1". If both are known or both are unknown, the ID
                            ' stays empty.
                            Dim vm_Messpunkt_1 As ViewModel_CSVFeature = CSVFeaturesPresenter.VM_Funktionsmasse.Find_MesspunktByID(dimCommand.Feat1)
                            Dim vm_Messpunkt_2 As ViewModel_CSVFeature = CSVFeaturesPresenter.VM_Funktionsmasse.Find_MesspunktByID(dimCommand.Feat2)

                            If vm_Messpunkt_1 Is Nothing AndAlso vm_Messpunkt_2 IsNot Nothing Then

                                Messpunkt.ID = dimCommand.Feat1

                            ElseIf vm_Messpunkt_2 Is Nothing AndAlso vm_Messpunkt_1 IsNot Nothing Then

                                Messpunkt.ID = dimCommand.Feat2

                            End If

                        End If

                        ' For a constructed feature, the first and second REF_ID text fields play
                        ' the role of Feat1 and Feat2 above.
                        If command IsNot Nothing AndAlso command.IsConstructedFeature Then

                            Dim featureNameCommand As PCDLRN.FeatureNameCmd = command.FeatureCommand

                            Dim cmdText As String = command.GetText(PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)

                            Dim cmdendText As String = command.GetText(PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)

                            Dim vm_Messpunkt As ViewModel_CSVFeature = CSVFeaturesPresenter.VM_Funktionsmasse.Find_MesspunktByID(cmdText)
                            Dim vm_Messpunkt_Neu As ViewModel_CSVFeature = CSVFeaturesPresenter.VM_Funktionsmasse.Find_MesspunktByID(cmdendText)

                            If vm_Messpunkt Is Nothing AndAlso vm_Messpunkt_Neu IsNot Nothing Then
                                Messpunkt.ID = cmdText
                            ElseIf vm_Messpunkt_Neu Is Nothing AndAlso vm_Messpunkt IsNot Nothing Then
                                Messpunkt.ID = cmdendText
                            End If

                        End If

                        ' Skips the presence evaluation and Create_IDFullName for this point, so a
                        ' derived ID is not checked in this pass.
                        Continue For

                    End If

                End If

                ' Decides the flags from two results: whether the point was found among the CSV
                ' features and whether it was found among the part program commands.
                If vm_csvmesspunkt IsNot Nothing Then
                    ' ID in CSV gefunden
                    If vm_pcdcmdmesspunkt IsNot Nothing Then
                        ' ID in PP gefunden
                        Messpunkt.VM_AttachPPs.Clear()
                        Messpunkt.VM_AttachPPs.Add(vm_pcdcmdmesspunkt.VM_AttachPP)
                        ' IDFullName must be rebuilt before the comparison below.
                        Messpunkt.Create_IDFullName()
                        Messpunkt.ToolKitID = vm_pcdcmdmesspunkt.ToolKitID
                        ' An equal full name means the command lives in the part program itself.
                        ' Otherwise it comes from an attached program.
                        If String.Equals(Messpunkt.ID, Messpunkt.IDFullName) Then
                            Messpunkt.IsAlreadyPresentInPP = True
                        Else
                            Messpunkt.IsPresentInAttachedPP = True
                        End If
                    Else
                        ' ID nicht in PP gefunden
                        Messpunkt.VM_AttachPPs.Clear()
                        ' Not in the part program, so no attached program and no tool kit are
                        ' kept.
                        Messpunkt.ToolKitID = Nothing
                    End If
                Else
                    ' ID in CSV nicht gefunden
                    If vm_pcdcmdmesspunkt Is Nothing Then
                        ' ID nicht in PP gefunden
                        Messpunkt.IDFullName = Messpunkt.ID
                        ' Known neither in the CSV nor in the part program, so the user has to
                        ' pick the point.
                        Messpunkt.IsSelectableByUser = True
                    Else
                        ' ID in PP gefunden
                        If Item.IsAlreadyPresentInPP = False AndAlso String.IsNullOrEmpty(Messpunkt.ID) Then
                            Messpunkt.IDFullName = Messpunkt.ID
                            Messpunkt.IsSelectableByUser = True
                        End If
                    End If
                End If

                ' Rebuilds the full name from whatever ID and attached programs the branches above
                ' left.
                Messpunkt.Create_IDFullName()
            Next

            ' Runs once after all points are evaluated, because writability depends on their final
            ' flags.
            Item.Verify_IsWritable()

            b_result = True

        Catch ex As Exception

            Dim caption As String = $"{ConstClassName} - Verify_SingleFunktionsmass() {Item.ID}"
            ' Marshalled to the UI thread because this method also runs inside the background task
            ' of VerifyFunktionsMasseAsync.
            Application.Current.Dispatcher.Invoke(Sub() CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Exclamation))

        End Try

        Return b_result

    End Function

    ''' <summary>
    ''' The UI-side setup and the Finally cleanup run on the calling thread, while the loop over
    ''' items runs on a thread-pool task.
    ''' </summary>
    Public Async Function VerifyFunktionsMasseAsync() As Task

        Dim errormsg As String = $"{ConstClassName} - {NameOf(VerifyFunktionsMasseAsync)}"

        Try

            i_Date1 = Date.Now()

            Dim clsPCDCommands As New ClsWritePCDCommands(CSVFeaturesPresenter)

            If clsPCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then

                i_PCD.Maximize()

                ' The window is hidden only for the run; the Finally block makes it visible again.
                If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then i_PCD.Visible = False

                ' The part programs are read only when no commands have been collected yet, so
                ' later runs reuse the cached command list.
                If CSVFeaturesPresenter.VM_PCDCommands.Count = 0 Then

                    Await CSVFeaturesPresenter.EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(CSVFeaturesPresenter, False, Nothing)

                End If

                MainWindowPresenter.Cursor = Cursors.Wait
                StatusBarPresenter.ProgressBar.IsIndeterminate = False
                StatusBarPresenter.ProgressBar.Value = 0
                StatusBarPresenter.ProgressBar.Maximum = 100
                StatusBarPresenter.Progress.Visibility = Visibility.Visible
                StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible

                ' Progress created here posts its callback to the calling UI context.
                ' AnyKindOfObject carries the percentage as an Integer, which CInt unboxes.
                Dim ProgressIndicator As IProgress(Of ClsStatusBarInfo) = New Progress(Of ClsStatusBarInfo)(Sub(info)
                                                                               StatusBarPresenter.Hauptaktivität.Text = info.Message
                                                                               Dim percentcomplete = CInt(info.AnyKindOfObject)
                                                                               StatusBarPresenter.Progress.Text = $"{percentcomplete}%"
                                                                               StatusBarPresenter.ProgressBar.Value = percentcomplete
                                                                           End Sub)

                ' Declared outside the task so the error handler can name the item that was being
                ' processed.
                Dim CurrentVerifyFunktionsmass As ViewModel_Funktionsmass = Nothing

                Await Task.Run(
                    Sub()

                        Try

                            Dim CountFunktionsmassen = CSVFeaturesPresenter.VM_Funktionsmasse.ListCollectionView_Funktionsmasse.Count
                            Dim counter = 0

                            For Each Item As ViewModel_Funktionsmass In CSVFeaturesPresenter.VM_Funktionsmasse.ListCollectionView_Funktionsmasse

                                CurrentVerifyFunktionsmass = Item

                                counter += 1
                                ' Example with 3 items: counter 1 gives CInt(33.33) = 33, counter
                                ' 2 gives 67, and counter 3 gives 100.
                                Dim percentcomplete As Integer = CInt((counter / CountFunktionsmassen) * 100)

                                ProgressIndicator.Report(New ClsStatusBarInfo With {.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ÜberprüfeFunktionsmasse} {Item.ID}...",
                                                         .AnyKindOfObject = percentcomplete})

                                ' The result is ignored. A failing item shows its own message box
                                ' and the loop goes on to the next one.
                                Verify_SingleFunktionsmass(Item)

                            Next

                        Catch ex As Exception

                            ' The item ID is added only when the failure happened after the first
                            ' item had been taken.
                            Dim additionalInfo As String = If(CurrentVerifyFunktionsmass IsNot Nothing, $"{vbNewLine}Funktionsmass ID : {CurrentVerifyFunktionsmass.ID}", String.Empty)

                            Application.Current.Dispatcher.Invoke(
                                Sub()

                                    CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & additionalInfo, errormsg, MessageBoxButton.OK, MessageBoxImage.Exclamation)

                                End Sub)

                        End Try

                    End Sub)

            End If

        Catch ex As Exception

            CustomMessageBox.Show(ex.Message, errormsg, MessageBoxButton.OK, MessageBoxImage.Exclamation)

        Finally

            ' Runs even when InitializePCD failed, so the status bar and cursor always return to
            ' their idle state.
            StatusBarPresenter.Progress.Text = String.Empty
            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
            MainWindowPresenter.Cursor = Cursors.Arrow

            ' Undoes the hiding at the start whenever a connection object exists.
            If i_PCD IsNot Nothing Then i_PCD.Visible = True

        End Try

    End Function

#End Region 'Methods

End Class
