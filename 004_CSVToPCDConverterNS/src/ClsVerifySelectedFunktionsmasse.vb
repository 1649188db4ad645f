' Verifies a list of function-dimension view models on a BackgroundWorker while the main window
' shows progress in its status bar. The public entry method keeps the list and status bar,
' prepares the PCD application, sets the wait cursor and progress bar, wires the three worker
' handlers and starts the worker. DoWork prepares PCD again, walks the list and reports a
' percentage and message before each item is verified. ProgressChanged and RunWorkerCompleted
' update the status bar, and the completion handler always restores the cursor, the progress bar
' and PCD visibility.
Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.BasisKlassen
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.ComponentModel.BackgroundWorker
Imports System.Windows.WindowStartupLocation
Imports Common.Presentation.StatusBarViewModel
Imports Common.WpfCustomControlLib
Imports PCDLRN

Friend Class ClsVerifySelectedFunktionsmasse

#Region "Fields"

    ''' <summary>
    ''' Source of the main window view model and the settings and localization that the handlers
    ''' use.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

    ''' <summary>
    ''' Set by the entry method and read by DoWork, so the entry method must run before the worker
    ''' starts.
    ''' </summary>
    Private FunktionsmassPresenterList As List(Of ViewModel_Funktionsmass)

    Private i_AsyncWorker As BackgroundWorker

    Private ReadOnly MainWindowPresenter As ViewModel_MainWindow

    Private StatusBarPresenter As ClsStatusBarPresenter

#End Region

#Region "PCD-related Fields"

    Private i_PCD As PCDLRN.Application

    Private i_Pp As PCDLRN.PartProgram

    Private i_Cmds As PCDLRN.Commands

#End Region

#Region "Constants"

    Private Const ConstClassName As String = "ClsVerifySelectedFunktionsmasse"

#End Region

#Region "Ctor"

    ''' <summary>
    ''' If reading the main window view model fails, the warning is shown and the presenters stay
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)

        Dim strTaskName As String = $"{ConstClassName} - Sub New()"

        Try

            CSVFeaturesPresenter = _CSVFeaturesPresenter

            MainWindowPresenter = CSVFeaturesPresenter.VM_MainWindow

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strTaskName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region

#Region "Methods"

    Public Sub Sub_VerifyFunktionsmasse_FromBackGroundWorker(ByRef _FunktionsmassPresenterList As List(Of ViewModel_Funktionsmass))

        Dim strTaskName As String = $"{ConstClassName} - {NameOf(Sub_VerifyFunktionsmasse_FromBackGroundWorker)}"

        Try

            StatusBarPresenter = MainWindowPresenter.VM_StatusBar

            FunktionsmassPresenterList = _FunktionsmassPresenterList

            i_AsyncWorker = New BackgroundWorker()

            Dim ClsWritePCDCommands As New ClsWritePCDCommands(CSVFeaturesPresenter)

            ' If PCD cannot be prepared, return before the cursor, progress bar or worker are
            ' touched, so nothing needs restoring.
            If Not ClsWritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then Exit Sub

            i_PCD.Maximize()

            ' PCD stays hidden while the list is verified, and the completion handler makes it
            ' visible again.
            If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then

                i_PCD.Visible = False

            End If

            MainWindowPresenter.Cursor = Cursors.Wait

            ' The bar is reset to a determinate 0–100 range because DoWork reports whole
            ' percentages.
            StatusBarPresenter.ProgressBar.IsIndeterminate = False
            StatusBarPresenter.ProgressBar.Maximum = 100
            StatusBarPresenter.ProgressBar.Value = 0
            StatusBarPresenter.Progress.Visibility = Visibility.Visible
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible

            AddHandler i_AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged_VerifyFunktionsmasse
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted_VerifyFunktionsmasse
            AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork_VerifyFunktionsmasse

            ' Without this, ReportProgress in DoWork would throw an InvalidOperationException.
            i_AsyncWorker.WorkerReportsProgress = True

            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync()
            Else
                i_AsyncWorker.RunWorkerAsync()
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strTaskName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    Private Sub BwAsync_DoWork_VerifyFunktionsmasse(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        Dim strTaskName As String = $"{ConstClassName} - {NameOf(BwAsync_DoWork_VerifyFunktionsmasse)}"
        Dim FunktionsmassPresenter As ViewModel_Funktionsmass = Nothing

        Try

            Dim ClsWritePCDCommands As New ClsWritePCDCommands(CSVFeaturesPresenter)

            ' If preparation fails here, the sub returns without an error, so the completion
            ' handler treats the run as successful and shows Ready.
            If Not ClsWritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then Exit Sub

            Dim i As Integer = 0
            Dim ClsStatusBarInfo As New ClsStatusBarInfo

            Dim VerifyFunktionsmassClass As New ClsVerifyFunktionsmasse(CSVFeaturesPresenter)

            For Each Funktionsmass As ViewModel_Funktionsmass In FunktionsmassPresenterList

                FunktionsmassPresenter = Funktionsmass

                i += 1

                ' The counter is incremented first, so the last item always reports 100. For 3
                ' items, the values are 33, 67 and 100. For an empty list, the loop never divides
                ' and no progress is reported.
                Dim ProgressPercentage As Integer = CInt(i / FunktionsmassPresenterList.Count * 100)

                ClsStatusBarInfo.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ÜberprüfeFunktionsmasse} {Funktionsmass.ID}..."

                ' Reported before verifying, so the status bar names the item that is being
                ' checked.
                Me.i_AsyncWorker.ReportProgress(ProgressPercentage, ClsStatusBarInfo)

                VerifyFunktionsmassClass.Verify_SingleFunktionsmass(Funktionsmass)

            Next

        Catch ex As Exception

            Dim strAddInfo As String = vbNewLine & vbNewLine

            ' FunktionsmassPresenter still holds the last item started. It is Nothing only if the
            ' failure happened before the loop began.
            If FunktionsmassPresenter IsNot Nothing Then strAddInfo &= vbNewLine & "Funktionsmass ID : " & FunktionsmassPresenter.ID

            ' The original exception is kept as the inner exception, and the wrapped one reaches
            ' the completion handler as e.Error.
            Throw New Exception($"{ex.Message}{strAddInfo}", ex)

        End Try

    End Sub

    Private Sub BwAsync_RunWorkerCompleted_VerifyFunktionsmasse(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

        Dim strTaskName As String = $"{ConstClassName} - {NameOf(BwAsync_RunWorkerCompleted_VerifyFunktionsmasse)}"

        Try

            ' Exceptions thrown in DoWork are passed on with the dimension ID in e.Error and
            ' shown here on the UI thread, so the status is not set to Ready for them.
            If e.Error IsNot Nothing Then
                CustomMessageBox.Show(e.Error.Message)
            ElseIf e.Cancelled Then

            Else

                StatusBarPresenter.Progress.Text = String.Empty
                StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready

            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strTaskName, MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Runs on every outcome, including errors, so the UI never keeps the wait cursor or a
            ' stale progress bar.
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
            MainWindowPresenter.Cursor = Cursors.Arrow

            ' i_PCD is Nothing if PCD was never prepared.
            If i_PCD IsNot Nothing Then
                i_PCD.Visible = True
            End If
        End Try

    End Sub

    Private Sub BwAsync_ProgressChanged_VerifyFunktionsmasse(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        Dim strTaskName As String = $"{ConstClassName} - {NameOf(BwAsync_ProgressChanged_VerifyFunktionsmasse)}"

        Try

            ' CType returns Nothing when no user state was passed, which the following check
            ' handles.
            Dim ClsStatusBarInfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)

            If ClsStatusBarInfo IsNot Nothing Then
                StatusBarPresenter.Hauptaktivität.Text = ClsStatusBarInfo.Message
            End If

            StatusBarPresenter.Progress.Text = e.ProgressPercentage & "%"
            StatusBarPresenter.ProgressBar.Value = e.ProgressPercentage

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strTaskName, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

#End Region

End Class
