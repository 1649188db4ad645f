' Exports CSV feature data to a DCA3+ text file: a file-dialog service asks for the target path, a
' BackgroundWorker runs ClsExportDCA3Plus.Export off the UI thread, progress reports drive the
' status bar, and on completion the collected lines are written to the chosen file. A message is
' then sent so that a task dialog can offer to open the file or its folder.
' ExportToDCA3Plus_FromBackgroundWorker must run first, because it fills the presenter fields,
' i_sOf and FIOutputFile that the worker handlers and the dialog method read. The four dialog,
' file, localization and shell services are Shared, so replacing one through its setter affects
' every instance.
Option Compare Text
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.ExportDCA3Plus
Imports Common.Presentation
Imports Common.Presentation.StatusBarViewModel
Imports CSVToPCDConverter_NS.Messages
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports TaskDialogInterop
Public Class ClsExportToDCA3Plus
    ''' <summary>
    ''' These presenter fields are filled at the start of each export call rather than in the
    ''' constructor, and the worker handlers read them afterwards.
    ''' </summary>
    Private MainWindowPresenter As ViewModel_MainWindow
    Private StatusBarPresenter As ClsStatusBarPresenter
    Private i_VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
    Private i_AsyncWorker As BackgroundWorker
    Private i_DI As DirectoryInfo
    ''' <summary>
    ''' Target file picked by the user; it stays Nothing until a file has been chosen, and both the
    ''' completion handler and the task dialog depend on it.
    ''' </summary>
    Private FIOutputFile As FileInfo
    Private locStatusBarInfo As New ClsStatusBarInfo
    ''' <summary>
    ''' Holds the error list that Export returns inside BwAsync_DoWork.
    ''' </summary>
    Private ResultOfExport As List(Of ClsExportDCA3Plus.ENUM_ERROR)
    ''' <summary>
    ''' Created on the worker thread in BwAsync_DoWork and kept here so the UI-thread completion
    ''' handler can read its CSVLinesForExport.
    ''' </summary>
    Private ExportToDCA3Plus As ClsExportDCA3Plus
    ''' <summary>
    ''' Localized word placed between the current count and the maximum in the progress text, as in
    ''' "40 of 500".
    ''' </summary>
    Private i_sOf As String
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private ReadOnly SettingsPresenter As ViewModel_Settings
    Private Const ConstClassName As String = "ClsExportToDCA3Plus"
    Public Delegate Sub OpenFileOrFolderDelegate(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
    ''' <summary>
    ''' Default implementations shared by all instances; the matching Set… methods below replace
    ''' them for the whole class.
    ''' </summary>
    Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
    Private Shared s_fileDialogService As IFileDialogService = New CommonFileDialogService()
    Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()
    Private Shared s_shellWindowService As IShellWindowService = New WpfShellWindowService()
    ''' <summary>
    ''' Points at the task-dialog method and is exposed read-only through DelegateOpenFileOrFolder,
    ''' so other code can open the file-or-folder dialog for this instance.
    ''' </summary>
    Private _DelegateOpenFileOrFolder As OpenFileOrFolderDelegate = AddressOf TaskDialog_OpenBMWIppFileOrFolder
    Public Shared Sub SetDialogService(ByVal dialogService As IUserDialogService)
        ' Nothing is rejected, so the shared slot always holds a usable service.
        ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
        s_dialogService = dialogService
    End Sub
    Public Shared Sub SetFileDialogService(ByVal fileDialogService As IFileDialogService)
        ArgumentNullException.ThrowIfNull(fileDialogService, NameOf(fileDialogService))
        s_fileDialogService = fileDialogService
    End Sub
    Public Shared Sub SetLocalizationService(ByVal localizationService As ILocalizationService)
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localizationService = localizationService
    End Sub
    Public Shared Sub SetShellWindowService(ByVal shellWindowService As IShellWindowService)
        ArgumentNullException.ThrowIfNull(shellWindowService, NameOf(shellWindowService))
        s_shellWindowService = shellWindowService
    End Sub
    Public ReadOnly Property DelegateOpenFileOrFolder As OpenFileOrFolderDelegate
        Get
            Return _DelegateOpenFileOrFolder
        End Get
    End Property
    ''' <summary>
    ''' Caches the CSV-features presenter and its settings; if the argument is Nothing the access
    ''' throws, the error is shown, and the object is still built with empty presenter fields.
    ''' </summary>
    Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

        Dim st_Kennung = $"{ConstClassName} - Sub New()"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter

            Me.SettingsPresenter = CSVFeaturesPresenter.VM_CSVSettings

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, st_Kennung)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread and returns as soon as the worker starts; the real work and the file
    ''' writing happen in the handlers below.
    ''' </summary>
    Public Sub ExportToDCA3Plus_FromBackgroundWorker()
        Const MethodName As String = "ExportToDCA3Plus_FromBackgroundWorker"
        Dim st_Kennung = $"{ConstClassName} - {MethodName}"
        Try
            '1. Info's beschaffen
            i_VM_PCD = CSVFeaturesPresenter.VM_PCD
            ' The status bar presenter is reached through the main window presenter, so the main
            ' window must be set on CSVFeaturesPresenter before this call.
            MainWindowPresenter = CSVFeaturesPresenter.VM_MainWindow
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar
            i_sOf = s_localizationService.GetString("Message_Of")

            Dim st_LastSelectedFileForExportToDCA3Plus = CSVFeaturesPresenter.VM_CSVSettings.LastSelectedFileForExportToDCA3Plus
            ' With Option Compare Text this comparison ignores case; an empty setting makes the
            ' user's Documents folder the starting point.
            If st_LastSelectedFileForExportToDCA3Plus = String.Empty Then
                st_LastSelectedFileForExportToDCA3Plus = Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
#If DEBUG Then 
                If Debugger.IsAttached Then Debugger.Break()
#End If
            End If
            ' The name of the stored path becomes the default file name, e.g. "C:\Data\out.txt"
            ' gives "out.txt" with initial directory "C:\Data"; a stored folder path gives the
            ' folder's own name.
            Dim fi_LastSelectedFileForExportToDCA3Plus = New FileInfo(st_LastSelectedFileForExportToDCA3Plus)
            Dim di_LastSelectedFileForExportToDCA3Plus As DirectoryInfo = Nothing
            ' When the stored path is neither an existing file nor an existing folder,
            ' InitialDirectory stays Nothing and the dialog picks its own start folder.
            If File.Exists(st_LastSelectedFileForExportToDCA3Plus) Then
                di_LastSelectedFileForExportToDCA3Plus = New FileInfo(st_LastSelectedFileForExportToDCA3Plus).Directory
            ElseIf Directory.Exists(st_LastSelectedFileForExportToDCA3Plus) Then
                di_LastSelectedFileForExportToDCA3Plus = New DirectoryInfo(st_LastSelectedFileForExportToDCA3Plus)
            End If

            ' Translate filter
            Dim dialogOptions As New FileDialogOptions With {
                    .Title = s_localizationService.GetString("SaveAsDialog_DCA3Plus_Title"),
                    .DefaultFileName = fi_LastSelectedFileForExportToDCA3Plus.Name,
                    .InitialDirectory = di_LastSelectedFileForExportToDCA3Plus,
                    .DefaultExtension = "*.txt",
                    .FilterDisplayName = s_localizationService.GetString("SaveAsDialog_DCA3Plus_Filter"),
                    .FilterPattern = "*.txt"
                }

            ' Delegate file dialog to service
            Dim fileInfo = s_fileDialogService.PickSaveFile(dialogOptions)

            ' Check if the user cancelled (e.g., fileInfo is null)
            If fileInfo Is Nothing Then
                ' Cancelling leaves both the saved setting and FIOutputFile unchanged.
                Exit Sub
            End If

            ' This must happen before the worker starts, because BwAsync_DoWork reads the output
            ' path from this setting rather than from FIOutputFile.
            CSVFeaturesPresenter.VM_CSVSettings.LastSelectedFileForExportToDCA3Plus = fileInfo.FullName
            FIOutputFile = fileInfo

            ' A fresh worker is created for every export, so the three handlers are attached to
            ' the new instance each time.
            i_AsyncWorker = New BackgroundWorker()
            AddHandler i_AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged 'anmelden eines ProgressChanged-Handlers
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted
            AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork

            ' Without this, a ReportProgress call on the worker throws InvalidOperationException
            ' and BwAsync_ProgressChanged never runs.
            i_AsyncWorker.WorkerReportsProgress = True


            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync() ' Cancels an asynchronous operation.
            Else
                ' The wait cursor is restored to the arrow in the Finally block of
                ' BwAsync_RunWorkerCompleted.
                MainWindowPresenter.Cursor = Cursors.Wait
                i_AsyncWorker.RunWorkerAsync()
            End If

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, st_Kennung)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread and passes the worker and its event args on to Export; UI
    ''' objects must not be touched here.
    ''' </summary>
    Private Sub BwAsync_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim MethodenName As String = "BwAsync_DoWork"
        Dim st_Kennung = $"{ConstClassName} - {MethodenName}"
        Try

            'Export der CSV-Daten starten
            ExportToDCA3Plus = New ClsExportDCA3Plus(CSVFeaturesPresenter.VM_CSVSettings.LastSelectedFileForExportToDCA3Plus, CSVFeaturesPresenter.VM_PCD.PCD)
            ' Any exception rethrown from here ends up in e.Error of the completion handler.
            ResultOfExport = ExportToDCA3Plus.Export(True, sender, e)


        Catch ex As Exception
            ' Passed on to e.Error; BwAsync_RunWorkerCompleted shows it on the UI thread.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Raised on the thread that started the worker: on error it shows the message, on cancellation
    ''' it writes nothing, and on success it resets the status bar, writes the lines and sends the
    ''' open-file message.
    ''' </summary>
    Private Sub BwAsync_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        Dim fs As FileStream = Nothing
        Dim sw As StreamWriter = Nothing
        Dim MethodenName As String = "BwAsync_RunWorkerCompleted"
        Dim st_Kennung = $"{ConstClassName} - {MethodenName}"
        Try
            'Export der CSV-Daten wurden beendet m

            If Not e.Error Is Nothing Then
                s_dialogService.ShowError(e.Error.Message, st_Kennung)

                ' Leaving here still runs the Finally block, so the cursor and progress bar are
                ' reset on the error path as well.
                Exit Sub

            ElseIf e.Cancelled Then
            Else
                '### Eigentliche Exportfunktionalität ###

                StatusBarPresenter.Hauptaktivität.Text = s_localizationService.GetString("Activity_Ready")
                StatusBarPresenter.Progress.Text = String.Empty
                StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden

                If Not i_VM_PCD Is Nothing Then
                    i_VM_PCD.IsPCDVisible = True
                End If

                ' FileMode.Create truncates an existing file; the StreamWriter then writes each
                ' export line followed by a line break.
                fs = New FileStream(FIOutputFile.FullName, FileMode.Create, FileAccess.Write)
                sw = New StreamWriter(fs)

                For Each csvZeile As String In ExportToDCA3Plus.CSVLinesForExport
                    sw.WriteLine(csvZeile)
                Next

                ' Closing the writer flushes its buffer before the existence check below; the
                ' second Close in Finally on the same objects is allowed.
                sw.Close()
                fs.Close()

                ' A new FileInfo is used because a FileInfo instance can keep a state read before
                ' the file was written.
                If New FileInfo(FIOutputFile.FullName).Exists Then

                    Dim openTaskDialogMessage = New OpenDCA3PlusFileOrFolderTaskDialog(Me, CSVFeaturesPresenter)
                    ' The dialog request goes through WeakReferenceMessenger, so whichever
                    ' recipient handles OpenDCA3PlusFileOrFolderTaskDialog decides how it is
                    ' shown.
                    WeakReferenceMessenger.Default.Send(openTaskDialogMessage)

                End If

            End If

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, st_Kennung)
        Finally
            ' These closes also cover the case where writing fails partway through the loop.
            If Not sw Is Nothing Then
                sw.Close()
            End If
            If Not fs Is Nothing Then
                fs.Close()
            End If

            If Not i_VM_PCD Is Nothing Then
                i_VM_PCD.IsPCDVisible = True
            End If

            StatusBarPresenter.Progress.Text = String.Empty
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
            ' Restored on every path: error, cancellation and success.
            MainWindowPresenter.Cursor = Cursors.Arrow
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread; the type of e.UserState decides which branch updates the status bar.
    ''' </summary>
    Private Sub BwAsync_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)

        Dim MethodenName As String = "BwAsync_ProgressChanged"
        Dim st_Kennung As String = ConstClassName & " - " & MethodenName
        Try

            Dim Percent As Integer = e.ProgressPercentage
            Dim FlushValue As Integer = 1

            ' A message-box message is forwarded as it is; because it is not a ClsStatusBarInfo,
            ' it then also falls into the Else branch below, which shows the bar.
            Dim SentMessagboxMessage = TryCast(e.UserState, SentMessagboxMessage)
            If Not SentMessagboxMessage Is Nothing Then
                'Message anzeigen
                WeakReferenceMessenger.Default.Send(Of SentMessagboxMessage)(SentMessagboxMessage)
            End If

            Dim receivedStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)
            ' A ClsStatusBarInfo whose HasAllDefined is false is handled by the plain Else branch
            ' as well.
            If Not receivedStatusBarInfo Is Nothing AndAlso receivedStatusBarInfo.HasAllDefined Then
                With StatusBarPresenter.ProgressBar
                    .Maximum = receivedStatusBarInfo.PGBMaximum
                    .Value = Percent
                    .IsIndeterminate = receivedStatusBarInfo.IsIndeterminate
                End With

                If StatusBarPresenter.ProgressBar.IsIndeterminate Then
                    StatusBarPresenter.Hauptaktivität.Text = receivedStatusBarInfo.Message
                    StatusBarPresenter.Progress.Text = String.Empty
                Else
                    ' Throttles the text updates: with a maximum of 500, FlushValue is 5, so the
                    ' text changes only at 0, 5, 10 and so on, while the bar value still changes
                    ' on every call; with a maximum of 200 or less, every call updates the text.
                    If StatusBarPresenter.ProgressBar.Maximum > 200 Then
                        ' CType from Double to Integer rounds to the nearest value with ties to
                        ' even, so a maximum of 250 gives 2.5 and therefore a FlushValue of 2.
                        FlushValue = CType((StatusBarPresenter.ProgressBar.Maximum / 100), Integer)
                    End If

                    If Percent Mod FlushValue = 0 Then
                        StatusBarPresenter.Hauptaktivität.Text = receivedStatusBarInfo.Message
                        ' Produces text such as "40 of 500" from the current value, i_sOf and the
                        ' bar maximum.
                        StatusBarPresenter.Progress.Text = CStr(Percent) & " " & i_sOf & " " & CStr(StatusBarPresenter.ProgressBar.Maximum)
                    End If
                End If
            Else

                Dim sm = e.UserState
                With StatusBarPresenter.ProgressBar
                    ' Without a complete ClsStatusBarInfo, only the raw ProgressPercentage is
                    ' shown and the bar is made visible, keeping its previous maximum.
                    .Value = e.ProgressPercentage
                    .Visibility = Windows.Visibility.Visible

                End With
                ' The integer is converted to the text implicitly.
                StatusBarPresenter.Progress.Text = e.ProgressPercentage
            End If


        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, st_Kennung)
        End Try

    End Sub
    ''' <summary>
    ''' Reads settings and the window title through Me.CSVFeaturesPresenter and hands the parameter
    ''' only to the dialog callback; it needs FIOutputFile, so an export must have picked a file
    ''' first.
    ''' </summary>
    Private Sub TaskDialog_OpenBMWIppFileOrFolder(ByRef CSVFeaturesPresenter As ViewModel_CSVFeatures, Optional IsPOPunkte As Boolean = False)
        Dim MethodName As String = $"TaskDialog_OpenBMWIppFileOrFolder()"
        Dim st_Kennung = $"{ConstClassName} - {MethodName}"

        Try
            Dim td_XMLDataLoaded = New TaskDialogOptions
            With td_XMLDataLoaded
                Dim slc As String = Me.CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage

                Dim st_MainInstruction As String = "DCA3+ Export"
                Dim st_Content As String = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_Content_1")
                Dim st_FolderName As String
                ' The content ends with " :", two line breaks and the output file name.
                st_FolderName = " :" & vbCrLf & vbCrLf & FIOutputFile.Name
                Dim st_VerificationText = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_VerificationText")
                Dim st_CommandButtonsOkText = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_CommandButtons_Ok")
                Dim OpenFileValue As String = s_localizationService.GetString("MenuItem_OpenFile_Header") ' "Open"
                Dim OpenFolderValue As String = s_localizationService.GetString("MenuItem_OpenFileFolder_Header") ' "Open Folder"
                Dim ShowDetails As String = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_ShowDetails")
                Dim HideDetails As String = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_HideDetails")
                Dim ExpandedInfo As String = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_ExpandedInfo")

                .AllowDialogCancellation = True
                .Owner = s_shellWindowService.GetMainWindow()
                .Title = Me.CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = st_MainInstruction
                .Content = st_Content & st_FolderName
                ' The order here fixes CommandButtonResult: 0 opens the file and 1 opens the
                ' folder, so reordering the buttons swaps the actions below.
                .CommandButtons = New String() {
                                                        OpenFileValue,
                                                        OpenFolderValue}
                .MainIcon = VistaTaskDialogIcon.Information
                ' Together with AllowDialogCancellation, closing the dialog or pressing Escape
                ' yields the Cancel result.
                .CommonButtons = TaskDialogCommonButtons.Cancel
                .ExpandedInfo = ExpandedInfo
                .ExpandedByDefault = True
                .CallbackData = CSVFeaturesPresenter
                .Callback = AddressOf TaskDialogCallback_OpenBMWIppFileOrFolder
            End With
            Dim tdr_XMLDataLoaded = TaskDialog.Show(td_XMLDataLoaded)

            If tdr_XMLDataLoaded.Result = TaskDialogSimpleResult.Cancel Then
                Exit Sub
            End If

            Dim OpenFileOrFolder = String.Empty
            ' Any result other than the two command buttons leaves without starting a process.
            Select Case tdr_XMLDataLoaded.CommandButtonResult
                Case 0
                    If FIOutputFile.Exists Then
#If DEBUG Then
                        If Debugger.IsAttached Then Debugger.Break()
#End If
                        OpenFileOrFolder = FIOutputFile.FullName
                    End If
                Case 1
                    If FIOutputFile.Exists Then
                        OpenFileOrFolder = FIOutputFile.DirectoryName
                    End If
                Case Else
                    Exit Sub
            End Select

            ' UseShellExecute lets the shell open the file with its associated program or show the
            ' folder; ErrorDialog lets the system show its own dialog if that fails.
            Dim startInfo = New ProcessStartInfo With {
                .ErrorDialog = True,
                .FileName = OpenFileOrFolder,
                .UseShellExecute = True,
                .WindowStyle = ProcessWindowStyle.Maximized
            }
            Trace.WriteLine($"{st_Kennung} - DirectoryName = ({OpenFileOrFolder})")
            Process.Start(startInfo)

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, st_Kennung)
        End Try

    End Sub

    ''' <summary>
    ''' Handles task-dialog notifications; the Select Case takes no action for either case, and both
    ''' the normal path and the error path return False.
    ''' </summary>
    Private Function TaskDialogCallback_OpenBMWIppFileOrFolder(ActiveTaskDialog As IActiveTaskDialog, args As VistaTaskDialogNotificationArgs, callbackData As Object) As Boolean
        Dim cancel = False
        Dim MethodName = $"TaskDialogCallback_OpenBMWIppFileOrFolder"
        Dim st_Kennung = $"{ConstClassName} - {MethodName}"

        Try

            Dim _CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures = TryCast(callbackData, ViewModel.ViewModel_CSVFeatures)
            Select Case args.Notification
                Case VistaTaskDialogNotification.HyperlinkClicked
                    If Not args.Hyperlink.Equals("Learn", System.StringComparison.Ordinal) AndAlso args.Hyperlink.Equals("blah", System.StringComparison.Ordinal) Then
                    End If

                Case VistaTaskDialogNotification.VerificationClicked

            End Select

            Return False

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, st_Kennung)
        End Try
        Return cancel

    End Function

End Class
