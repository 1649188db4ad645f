' Builds the Messprogramm view models on a worker thread and reports progress to the status bar.
' It then merges each program into the workspace panes. ErstelleMessprogrammViewAsync drives the
' sequence in order: wait cursor and progress bar, background construction with progress reports
' sent to UpdateStatusBarUI, ZeigeMessprogrammPane, then a reset of the cursor and status bar.
' Presenter fields taken from CSVFeaturesView are shared by all methods. Errors are shown in a
' message box and not rethrown.
Imports Common.BasisKlassen
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common
Imports Common.PCDWrapper
Imports Common.Presentation.StatusBarViewModel
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports System.Threading

Class ClsErstelleMessprogrammPresenter

    Dim i_Date1 As Date
    Dim iAsyncWorker As System.ComponentModel.BackgroundWorker
    Private MainWindowPresenter As ViewModel_MainWindow
    Private StatusBarPresenter As ClsStatusBarPresenter
    Private StatusBarInfo As ClsStatusBarInfo
    Private Localize As LocalizeCSV
    Private WorkspacePresenter As ViewModel_Workspace
    Private Const ConstClassName As String = "ClsErstelleMessprogrammPresenter"
    Private ReadOnly CSVFeaturesView As ViewModel_CSVFeatures
    ''' <summary>
    ''' Localized word placed between value and maximum in the progress text; it is set before the
    ''' Progress object that calls UpdateStatusBarUI exists.
    ''' </summary>
    Private iMessageOf As String

    ''' <summary>
    ''' Leaves every field Nothing, while both public methods read CSVFeaturesView; only the other
    ''' constructor prepares a usable instance.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' If a step of the chain throws, a warning is shown and the fields after that step stay
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal _CSVFeaturesView As ViewModel_CSVFeatures)
        Dim Methodname As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
        Try

            CSVFeaturesView = _CSVFeaturesView
            ' ZeigeMessprogrammPane shows an existing view without ErstelleMessprogrammViewAsync, so it finds these here.
            MainWindowPresenter = CSVFeaturesView.VM_MainWindow
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar
            Localize = CSVFeaturesView.Localize
            WorkspacePresenter = CSVFeaturesView.VM_AvalonWorkspace

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Methodname, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Invoked through the Progress object from ErstelleMessprogrammViewAsync, which posts reports
    ''' to the context current when it was created, not to the Task.Run worker.
    ''' </summary>
    Private Sub UpdateStatusBarUI(info As ClsStatusBarInfo)
        If info IsNot Nothing Then
            Try

                StatusBarPresenter.ProgressBar.Maximum = info.PGBMaximum
                StatusBarPresenter.ProgressBar.Value = info.Value
                ' With Value 3 and PGBMaximum 10 the text reads 3, the localized word, then 10.
                StatusBarPresenter.Progress.Text = $"{info.Value} {iMessageOf} {info.PGBMaximum}"
                ' The command's Uid is appended only when the report carries a ClsCommandWrapper;
                ' otherwise the message stands alone.
                Dim wrapper As ClsCommandWrapper = TryCast(info.AnyKindOfObject, ClsCommandWrapper)
                StatusBarPresenter.Hauptaktivität.Text = If(wrapper IsNot Nothing, $"{info.Message} - {wrapper.Uid.ToString}", info.Message)

            Catch ex As Exception
                Dim Methodname As String = String.Format("{0} - {1}", ConstClassName, "UpdateStatusBarUI")
                CustomMessageBox.Show(ex.Message, Methodname, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
            End Try
        End If
    End Sub


    Public Async Function ErstelleMessprogrammViewAsync() As Task

        Dim Methodname As String = String.Format("{0} - {1}", ConstClassName, "ErstelleMessprogrammViewAsync")
        Try

            ' Presenters are re-read from CSVFeaturesView on every call, so any replacement made
            ' since construction is picked up.
            MainWindowPresenter = CSVFeaturesView.VM_MainWindow
            MainWindowPresenter.Cursor = System.Windows.Input.Cursors.Wait

            StatusBarPresenter = CSVFeaturesView.VM_MainWindow.VM_StatusBar
            StatusBarPresenter.ProgressBar.IsIndeterminate = False
            StatusBarPresenter.Progress.Visibility = System.Windows.Visibility.Visible
            StatusBarPresenter.ProgressBar.Visibility = System.Windows.Visibility.Visible

            Localize = CSVFeaturesView.Localize
            iMessageOf = Localize.Activity.Message_Of

            WorkspacePresenter = CSVFeaturesView.VM_AvalonWorkspace
            StatusBarInfo = New ClsStatusBarInfo With {
                .Message = Localize.Message.Activity_ErstellenDerAnsicht
            }

            ' Returns to the caller first, so the rest runs as a posted continuation on the same
            ' context.
            Await Task.Yield()

            ' Created after the yield, so it captures the context this method resumed on.
            Dim progress As New Progress(Of ClsStatusBarInfo)(AddressOf UpdateStatusBarUI)
            Dim cancellationTokenSource As New CancellationTokenSource()

            Await Task.Run(
                                Sub()
                                    ' Construction runs off the calling thread; an exception
                                    ' inside it surfaces at the Await and reaches the catch below.
                                    CSVFeaturesView.MessprogammeView = New ViewModel_Messprogramme(CSVFeaturesView, progress, cancellationTokenSource.Token)
                                End Sub, cancellationTokenSource.Token)

            ' ZeigeMessprogrammPane catches its own errors, so the status bar reset below still
            ' runs after it fails.
            Await ZeigeMessprogrammPane()

            StatusBarPresenter.Progress.Visibility = System.Windows.Visibility.Hidden
            StatusBarPresenter.ProgressBar.Visibility = System.Windows.Visibility.Hidden
            StatusBarPresenter.Hauptaktivität.Text = Localize.Activity.Ready

            MainWindowPresenter.Cursor = System.Windows.Input.Cursors.Arrow

        Catch ex As Exception

            ' Guards are needed because the failure may occur before these fields were assigned.
            If MainWindowPresenter IsNot Nothing Then MainWindowPresenter.Cursor = System.Windows.Input.Cursors.Arrow
            If StatusBarPresenter IsNot Nothing Then
                StatusBarPresenter.Progress.Visibility = System.Windows.Visibility.Hidden
                StatusBarPresenter.ProgressBar.Visibility = System.Windows.Visibility.Hidden
            End If
            CustomMessageBox.Show(ex.Message, Methodname, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

        End Try
    End Function

    ''' <summary>
    ''' Relies on StatusBarPresenter, Localize and WorkspacePresenter, which the constructor sets
    ''' (and ErstelleMessprogrammViewAsync again).
    ''' </summary>
    Public Async Function ZeigeMessprogrammPane() As Task(Of Boolean)
        Dim Methodname As String = String.Format("{0} - {1}", ConstClassName, "ZeigeMessprogrammPane")
        ' False if any step throws (see the end), True only after every program is handled.
        Try

            StatusBarPresenter.Hauptaktivität.Text = Localize.Activity.Activity_AnsichtAnzeigen
            MainWindowPresenter.Cursor = System.Windows.Input.Cursors.Wait

            Await Task.Yield

            ' Neue Logik: Aktualisiere den Status der externen PCD-Command-Ansicht in ViewModel_Workspace
            For Each Messprogramm In CSVFeaturesView.MessprogammeView

                ' The wrapped program's modified flag is copied to its command view, so both panes
                ' report the same state.
                Dim Modified = Messprogramm.WrappedPP.IsModified

                Messprogramm.ExternalPCDCommandsView.IsModified = Modified

                ' The title is the match key; -1 means no open pane carries it.
                Dim v As Integer = WorkspacePresenter.FindPaneIndexByTitle(Messprogramm.Title)
                If v > -1 Then
                    ' An open pane stays the same object and only receives the new command view,
                    ' so the freshly built Messprogramm for that title is not added.
                    Dim MessprogrammPresenter As ViewModel_Messprogramm = TryCast(WorkspacePresenter.Files(v), ViewModel_Messprogramm)
                    MessprogrammPresenter.ExternalPCDCommandsView = Messprogramm.ExternalPCDCommandsView
                    MessprogrammPresenter.ExternalPCDCommandsView.IsModified = Modified
                Else
                    ' New programs go directly into the backing list _files, not through Files.
                    WorkspacePresenter._files.Add(Messprogramm)
                End If

            Next

            StatusBarPresenter.Hauptaktivität.Text = Localize.Activity.Ready
            MainWindowPresenter.Cursor = System.Windows.Input.Cursors.Arrow

            Return True

        Catch ex As Exception
            ' Panes handled before the failing program keep their changes, because the loop does
            ' not roll them back.
            CustomMessageBox.Show(ex.Message, Methodname, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try
        Return False
    End Function
End Class
