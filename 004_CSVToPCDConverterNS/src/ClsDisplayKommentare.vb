' Sets a display toggle on every command of type 170 in the active part program, writing field
' 185, on a BackgroundWorker while the status bar shows progress.
' ToggleDisplayMode_FromBackGroundWorker stores the view models, the PCDLRN application and its
' command list in fields, prepares the progress bar and wait cursor, starts the worker and then
' pumps UI events until the worker is done. So the call returns only after the work has finished,
' yet the window keeps repainting. DoWork walks the commands and reports percentages,
' ProgressChanged copies them into the status bar, and RunWorkerCompleted makes the application
' visible, hides the bar and resets the cursor.
Imports System.Windows
Imports System.Windows.Media.Effects
Imports Common.Presentation.StatusBarViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services

Class ClsDisplayKommentare
    ''' <summary>
    ''' Start time of the run; the completion handler subtracts it from the current time.
    ''' </summary>
    Private i_Date1 As Date
    Private i_AsyncWorker As System.ComponentModel.BackgroundWorker
    Private i_PCD As PCDLRN.Application
    Private i_PP As PCDLRN.IPartProgram
    Private i_VM_FeatAndOPRs As ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder
    Private i_VM_MainWindow As ViewModel.ViewModel_MainWindow
    Private i_VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures
    Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Private i_Cmds As PCDLRN.Commands
    ''' <summary>
    ''' Passed unchanged as the toggle value to SetToggleString, so the numbers in the enum are the
    ''' values written to each command.
    ''' </summary>
    Private i_DispayMode As ENUM_FULLDISPLAY_MODE

    ''' <summary>
    ''' The numbers are the toggle values written into the commands; renumbering them changes what
    ''' is set.
    ''' </summary>
    Enum ENUM_FULLDISPLAY_MODE
        AUS = 1
        EIN = 2
    End Enum

    ''' <summary>
    ''' Fields are overwritten on every call, so the handlers always work on the part program that
    ''' was active when this call started.
    ''' </summary>
    Public Sub ToggleDisplayMode_FromBackGroundWorker(ByRef VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures, ByRef _DispayMode As ENUM_FULLDISPLAY_MODE)
        Try
            ' A fresh worker on each call means handlers from earlier calls are never attached to
            ' it.
            i_AsyncWorker = New System.ComponentModel.BackgroundWorker
            i_VM_CSVFeatures = VM_CSVFeatures
            i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            i_PCD = i_VM_CSVFeatures.VM_PCD.PCD
            i_PP = i_PCD.ActivePartProgram
            i_Cmds = i_PP.Commands

            i_DispayMode = _DispayMode

            AddHandler i_AsyncWorker.ProgressChanged, AddressOf bwAsync_ProgressChanged_ToggleDisplayMode
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted_ToggleDisplayMode
            AddHandler i_AsyncWorker.DoWork, AddressOf bwAsync_DoWork_ToggleDisplayMode

            i_AsyncWorker.WorkerReportsProgress = True

            i_AsyncWorker.WorkerReportsProgress = True

            Dim objService As PCDLRN.IApplication
            objService = i_PCD
            ' Maximizes the application window only when it is already visible.
            If objService.Visible Then
                objService.Maximize()
            End If

            With i_VM_StatusBar.ProgressBar
                'Nur um das Laufen des Progressbar zu sehen
                .IsIndeterminate = False
                .Minimum = 0
                .Maximum = 100

                ' Starting at 1 rather than 0 makes the bar show movement before the first report
                ' arrives.
                .Value = 1
                .Visibility = Visibility.Visible
            End With

            i_VM_MainWindow.Cursor = System.Windows.Input.Cursors.Wait

            i_Date1 = System.DateTime.Now

            ' The worker was created a few lines above, so it is not busy yet and RunWorkerAsync
            ' is the branch taken.
            If Not i_AsyncWorker.IsBusy Then
                i_VM_MainWindow.Cursor = System.Windows.Input.Cursors.Wait
                i_AsyncWorker.RunWorkerAsync()
            Else
                'Abbruch der Ausführung
                i_AsyncWorker.CancelAsync()
            End If

            ' Blocks this method until the worker ends; pumping lets the ProgressChanged and
            ' RunWorkerCompleted events queued for this thread run in the meantime.
            Do While i_AsyncWorker.IsBusy
                PresenterServices.PumpEvents()
            Loop
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ToggleDisplayMode_FromBackGroundWorker", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub bwAsync_DoWork_ToggleDisplayMode(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            i_AsyncWorker.ReportProgress(1)

            ' PCDLRN command indices start at 1; the upper bound is read once when the loop
            ' starts.
            For i As Integer = 1 To i_Cmds.Count
                Dim cmd As PCDLRN.Command = i_Cmds.Item(i)
                Select Case cmd.Type
                    Case CType(170, PCDLRN.OBTYPE)
                        cmd.SetToggleString(i_DispayMode, CType(185, PCDLRN.ENUM_FIELD_TYPES), 0)
                        cmd.ReDraw()

                End Select

                ' Percent of commands visited, e.g. 10 of 40 gives 25, and the last command gives
                ' 100.
                Dim progressPercentage As Integer = CInt(i / i_Cmds.Count * 100)
                i_AsyncWorker.ReportProgress(progressPercentage)
            Next

        Catch ex As Exception
            ' Because the exception is caught here, the completion handler sees no error and takes
            ' its normal branch.
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "bwAsync_DoWork_ToggleDisplayMode", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub bwAsync_RunWorkerCompleted_ToggleDisplayMode(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            If e.Error IsNot Nothing Then
                Common.WpfCustomControlLib.CustomMessageBox.Show(e.Error.Message)
            ElseIf e.Cancelled Then

            Else
                ' Elapsed time as HH:MM:SS, e.g. 75 seconds gives "00:01:15".
                Dim endTime As Date = System.DateTime.Now
                Dim ts2 As System.TimeSpan = New TimeSpan(endTime.Ticks - i_Date1.Ticks)
                Dim Caption As String = "Time for analysing the possibility to add groups:"
                Dim Message As String = String.Empty
                Message = Message & Caption & vbCrLf
                Message = Message & vbCrLf
                Message = Message & "      " & ts2.Hours.ToString().PadLeft(2, "0"c) & ":" & ts2.Minutes.ToString().PadLeft(2, "0"c) & ":" & ts2.Seconds.ToString().PadLeft(2, "0"c)
            End If

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "bwAsync_RunWorkerCompleted_ToggleDisplayMode", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        Finally

            ' The Finally block runs on success, error and cancel alike, so the UI never stays in
            ' the wait state.
            If Not i_PCD Is Nothing Then
                i_PCD.Visible = True
            End If


            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
            i_VM_MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
        End Try
    End Sub

    Private Sub bwAsync_ProgressChanged_ToggleDisplayMode(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try

            ' Casts UserState to a ProgressBar; the updates below go to the status bar view model
            ' instead.
            Dim pbControl As System.Windows.Controls.ProgressBar = CType(e.UserState, System.Windows.Controls.ProgressBar)

            With i_VM_StatusBar.ProgressBar
                .Value = e.ProgressPercentage
                .Visibility = Visibility.Visible
            End With
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "bwAsync_ProgressChanged_ToggleDisplayMode", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        End Try
    End Sub

End Class
