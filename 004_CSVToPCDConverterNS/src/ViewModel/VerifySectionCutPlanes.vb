' Checks, on a background thread, which section cut planes in the CSV features view already exist
' as commands in the active part program of the connected PCD application, and marks each plane
' accordingly. Creating an instance starts the work: the constructor wires three BackgroundWorker
' handlers, prepares the status bar with one progress step per plane, sets the wait cursor and
' launches the worker. DoWork reports one step per plane with a message object, ProgressChanged
' turns that into bar value, percentage and text on the UI side, and RunWorkerCompleted restores
' the PCD window, status bar and cursor.
Imports System.ComponentModel


Namespace ViewModel

    ''' <summary>
    ''' Every reference it needs is taken from the workspace passed to the constructor, so the
    ''' workspace must already carry its CSV features, main window and status bar view models before
    ''' an instance is created.
    ''' </summary>
    Public Class VerifySectionCutPlanes

        REM =============================================================================================
        Private VM_Workspace As ViewModel_Workspace

        REM =============================================================================================
        Private VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter

        REM =============================================================================================
        Private VM_MainWindow As ViewModel_MainWindow

        REM =============================================================================================
        Private VM_CSVSettings As ViewModel_Settings

        REM =============================================================================================
        Private StatusBarInfo As New Common.BasisKlassen.ClsStatusBarInfo

        REM =============================================================================================
        Private SelectedMeasurementRoutine As String

        REM =============================================================================================
        ' This method creates a new BackgroundWorker and assigns it the
        ' AsyncWorker property. The BackgroundWorker properties are set and its
        ' events are wired up to event handlers.
        Sub New(_VM_Workspace As ViewModel_Workspace)

            Dim methodName As String = $"{NameOf(VerifySectionCutPlanes)} - Sub New()"

            REM =============================================================================================
            Try
                VM_Workspace = _VM_Workspace

                ' Main window and status bar are reached through the workspace's CSV features view
                ' model; a missing link here throws, which the Catch turns into a message box, and
                ' the worker is never started.
                VM_MainWindow = VM_Workspace.VM_CSVFeatures.VM_MainWindow
                VM_StatusBar = VM_MainWindow.VM_StatusBar

                VM_MainWindow.Cursor = System.Windows.Input.Cursors.Wait
                Trace.WriteLine(methodName)

                REM =============================================================================================
                REM Initialize the BackgroundWorker.
                AsyncWorker = New BackgroundWorker

                REM =============================================================================================
                AddHandler AsyncWorker.ProgressChanged, AddressOf bwAsync_ProgressChanged
                AddHandler AsyncWorker.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted
                ' All three handlers are attached before RunWorkerAsync below, so no event raised
                ' by the worker can go unhandled.
                AddHandler AsyncWorker.DoWork, AddressOf bwAsync_DoWork

                REM =============================================================================================
                AsyncWorker.WorkerReportsProgress = True

                VM_StatusBar.Progress.Visibility = Windows.Visibility.Visible

                With VM_StatusBar.ProgressBar
                    .Value = 0
                    .IsIndeterminate = False
                    ' One progress step per plane: DoWork reports the 1-based plane index as its
                    ' progress value, so with 12 planes the bar moves from 1 to 12 and is full
                    ' after the last plane.
                    .Maximum = VM_Workspace.VM_CSVFeatures.SectionCutPlanesView.CollectionView_SectionCutPlanes.Count
                    .Visibility = Windows.Visibility.Visible
                End With

                REM If the BackgroundWorker is already running, tell it to cancel.
                If AsyncWorker.IsBusy = True Then
                    AsyncWorker.CancelAsync()

                Else
                    VM_MainWindow.Cursor = System.Windows.Input.Cursors.Wait
                    ' The wait cursor set here is put back to the arrow only in the Finally of
                    ' bwAsync_RunWorkerCompleted.
                    AsyncWorker.RunWorkerAsync()

                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Finally
            End Try

        End Sub

#Region "Properties"
        REM =============================================================================================
        Public Property AsyncWorker As BackgroundWorker

        REM =============================================================================================
        Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                ' Localize and VM_PCD are read through the workspace on each access, so they
                ' follow whatever the workspace holds at that moment.
                Return VM_Workspace.VM_CSVFeatures.Localize
            End Get
        End Property

        REM =============================================================================================
        Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return VM_Workspace.VM_CSVFeatures
            End Get
        End Property

        REM =============================================================================================
        Public ReadOnly Property VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
            Get
                Return VM_CSVFeatures.VM_PCD
            End Get
        End Property

#End Region

#Region "Async Handler"
        REM =============================================================================================
        ' On a separate thread, this method goes through the section cut planes
        ' and checks whether each one is already present in the active part
        ' program. It calls ReportProgress for every plane to communicate to
        ' the user how much progress has been made.
        Private Sub bwAsync_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            Dim methodName As String = $"{NameOf(VerifySectionCutPlanes)} - {NameOf(bwAsync_DoWork)}()"

            REM =============================================================================================
            Try
                Trace.WriteLine(methodName)

                With VM_CSVFeatures.SectionCutPlanesView.CollectionView_SectionCutPlanes

                    Dim msg01 As String = VM_CSVFeatures.Localize.ToolTip.VerifySectionCutPlanes
                    Dim msg02 As String = Localize.Activity.Activity_Of

                    ' Count is taken once; the loop messages and the status bar maximum all use
                    ' this value as the total.
                    Dim MaxCount As Integer = .Count

                    Dim PCD = VM_PCD.PCD

                    Dim WrapperPCDApp As New Common.PCDWrapper.WrapperPCDApplication(PCD)

                    ' All lookups go against the commands of the part program that is active when
                    ' the work starts.
                    Dim PCDCommands = PCD.ActivePartProgram.Commands
                    Dim PCDLastCommand = PCDCommands.LastCommand

                    StatusBarInfo.PGBMaximum = MaxCount

                    ' The PCD application window is hidden while the commands are searched and
                    ' shown again after the loop; if the loop throws, that step is skipped and the
                    ' Finally of bwAsync_RunWorkerCompleted makes the window visible instead.
                    WrapperPCDApp.Visible = False

                    For Each CSVFeature As ViewModel_CSVFeature In .Cast(Of ViewModel_CSVFeature)

                        REM Check, ob Section Cut Plane bereits im Programm vorhanden ist
                        Dim CSVFeatureIndex As Integer = .IndexOf(CSVFeature) + 1
                        ' Every report passes its own StatusBarInfo instance, so the text shown
                        ' always belongs to the plane of that report. The index is 1-based, so the
                        ' third plane reports 3 of MaxCount.
                        StatusBarInfo = New Common.BasisKlassen.ClsStatusBarInfo With {.PGBMaximum = MaxCount}
                        StatusBarInfo.Message = $"{msg01} - {CSVFeature.CSVFeatureName} {CSVFeatureIndex} {msg02} {MaxCount}"

                        REM Prüfen, ob SCP bereits vorhanden ist
                        If (PCDCommands.Item(CSVFeature.ID) Is Nothing) = True Then
                            ' A plane counts as present when the commands collection returns an
                            ' item for the feature's ID; the flag is written for every plane, so
                            ' results of an earlier run are overwritten.
                            CSVFeature.IsAlreadyPresentInPP = False
                        Else
                            CSVFeature.IsAlreadyPresentInPP = True
                        End If

                        REM Einzelne Schnittbewege noch nicht berücksichtigt
                        CSVFeature.IsAlreadyPresentPartially = False

                        REM Report progress
                        AsyncWorker.ReportProgress(CSVFeatureIndex, StatusBarInfo)

                    Next

                    WrapperPCDApp.Visible = True

                End With

            Catch ex As Exception
                ' An exception ends the scan for the remaining planes; because it is caught here,
                ' the worker still completes without an error and RunWorkerCompleted resets the
                ' status bar.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Finally
            End Try

        End Sub

        REM =============================================================================================
        ' This method handles the ProgressChanged event. It updates the
        ' ProgressBar and the status bar texts.
        Private Sub bwAsync_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
            Dim methodName As String = $"{NameOf(VerifySectionCutPlanes)} - {NameOf(bwAsync_ProgressChanged)}()"

            REM =============================================================================================
            Try

                ' CType throws if UserState holds another type, which the Catch reports; a report
                ' without a UserState is ignored.
                Dim Info As Common.BasisKlassen.ClsStatusBarInfo = CType(e.UserState, Common.BasisKlassen.ClsStatusBarInfo)
                If (Info Is Nothing) Then
                    Exit Sub
                End If

                With VM_StatusBar.ProgressBar
                    ' ProgressPercentage carries the 1-based plane index rather than a percentage,
                    ' matching the bar's Maximum set in the constructor.
                    .Value = e.ProgressPercentage
                    .Visibility = Windows.Visibility.Visible
                End With

                ' Derives the real percentage from index and total: plane 3 of 12 gives 3 / 12 *
                ' 100 = 25, shown as "25%"; CInt rounds, so plane 1 of 3 gives 33.33 and shows
                ' "33%".
                Dim PercentComplete As Integer = CInt((e.ProgressPercentage / CDbl(Info.PGBMaximum)) * 100.0)
                ' D1 sets a minimum of one digit, so the text carries no leading zeros, for
                ' example "5%".
                VM_StatusBar.Progress.Text = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0:D1}%", PercentComplete)
                VM_StatusBar.Hauptaktivität.Text = Info.Message

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Finally
            End Try

        End Sub

        REM =============================================================================================
        Private Sub bwAsync_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            Dim methodName As String = $"{NameOf(VerifySectionCutPlanes)} - {NameOf(bwAsync_RunWorkerCompleted)}()"

            REM =============================================================================================
            Try
                ' Errors are shown to the user; for cancelled and successful runs alike, the
                ' Finally below sets the status text to Ready.
                If e.Error IsNot Nothing Then
                    Common.WpfCustomControlLib.CustomMessageBox.Show(e.Error.Message)

                ElseIf e.Cancelled = True Then

                Else
                    VM_StatusBar.Hauptaktivität.Text = VM_CSVFeatures.Localize.Activity.Ready

                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, methodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Finally
                ' Makes the PCD application visible again in every outcome, including a scan that
                ' stopped before DoWork could show it; the check avoids a failure when no PCD
                ' connection exists.
                If VM_PCD.PCD IsNot Nothing Then
                    VM_PCD.PCD.Visible = True
                End If
                VM_StatusBar.Hauptaktivität.Text = VM_CSVFeatures.Localize.Activity.Ready

                ' Clears the progress text and hides both progress elements, so the status bar
                ' returns to its idle look until the next run.
                VM_StatusBar.Progress.Text = String.Empty
                VM_StatusBar.ProgressBar.Visibility = Windows.Visibility.Hidden
                VM_StatusBar.Progress.Visibility = Windows.Visibility.Collapsed

                ' Restores the cursor that the constructor switched to Wait.
                VM_MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
            End Try

        End Sub
#End Region

    End Class

End Namespace
