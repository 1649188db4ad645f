' Exports the items queued in the CSV features view model to an IP file chosen by the user, and
' does the writing on a BackgroundWorker. ExportToIP_FromBackgroundWorker asks for the target
' path, saves it to My.Settings, opens a StreamWriter and starts the worker with it. DoWork then
' picks the output format by the configured company: either each feature writes its own lines, or
' CreateTheIPCommands and AugabeSteuerungLanromex build an EMSIPlan command list that is written
' in one go. ProgressChanged and RunWorkerCompleted update the main window's status bar and list
' items that could not be exported. Option Compare Text makes every string comparison and string
' Select Case in this file ignore letter case.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Forms

Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services

Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.PCDInfo
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.Presentation.StatusBarViewModel
Imports Common.WpfCustomControlLib

Imports PCDLRN


''' <summary>
''' Exports measured features to an IP file.
''' Handles the iteration of the operations and features and creating the IP export.
''' </summary>
Public Class ClsExportToIP

#Region "Fields"

    ''' <summary>
    ''' Worker for the current export. A new one is created on each call to
    ''' ExportToIP_FromBackgroundWorker. It is a field so that CreateTheIPCommands, which does not
    ''' get the sender, can still report progress through it.
    ''' </summary>
    Private i_AsyncWorker As BackgroundWorker
    ''' <summary>
    ''' Main window view model. It is set at the start of each export and used by the progress and
    ''' completion handlers to reach the status bar and the cursor, so it must be assigned before
    ''' the worker starts.
    ''' </summary>
    Private i_VM_MainWindow As ViewModel.ViewModel_MainWindow
    ''' <summary>
    ''' Status bar presenter, taken from the main window when an export starts. The handlers below
    ''' reach the status bar through i_VM_MainWindow.VM_StatusBar.
    ''' </summary>
    Private i_VM_StatusBar As ClsStatusBarPresenter

    Private ReadOnly i_IsExportOnlyMarkedFum As Boolean
    Private ReadOnly locStatusBarInfo As New ClsStatusBarInfo

    ''' <summary>
    ''' Source of everything the export reads: the items to export, the main window, the IP export
    ''' defaults and the CSV settings. It is set once in the constructor.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures
    ''' <summary>
    ''' Settings view model, taken from CSVFeaturesPresenter in the constructor. Its Firma value
    ''' chooses the output format in DoWork.
    ''' </summary>
    Private ReadOnly SettingsPresenter As ViewModel.ViewModel_Settings

    ''' <summary>
    ''' Items that could not be written to the IP file. DoWork clears the list at its start and
    ''' fills it on the worker thread. RunWorkerCompleted reads it only after the worker has
    ''' finished and shows the entries in a window.
    ''' </summary>
    Private ReadOnly i_CSVFeaturesThatFailedToIPExport As List(Of ProcessINSFile.ClsCSVFeature) = New List(Of  _
            ProcessINSFile.ClsCSVFeature)

    ''' <summary>
    ''' Localization service shared by all instances. It supplies the save dialog's title and filter
    ''' text. It starts as the resx-based service and can be replaced through
    ''' SetLocalizationService.
    ''' </summary>
    Private Shared s_localizationService As _
        ViewModel.Services.ILocalizationService = New ViewModel.Services.ResxLocalizationService()

#End Region ' Fields

#Region "Methods"

    ''' <summary>
    ''' Replaces the shared localization service for every instance, including exports that start
    ''' later. A Nothing argument is rejected with ArgumentNullException, so the field never becomes
    ''' Nothing through this method.
    ''' </summary>
    Public Shared Sub SetLocalizationService(ByVal localizationService As ViewModel.Services.ILocalizationService)
        If (localizationService Is Nothing) Then
            Throw New ArgumentNullException(NameOf(localizationService))
        End If

        s_localizationService = localizationService
    End Sub

    ''' <summary>
    ''' Stores the presenter and takes its CSV settings view model. If the argument is Nothing,
    ''' reading VM_CSVSettings throws. The Catch then shows the message, and the object is still
    ''' created, with SettingsPresenter left as Nothing.
    ''' </summary>
    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)

        ' Caption for the error message box, in the form "ClsExportToIP - Sub New()".
        Dim strMethodeName As String = String.Format("{0} - {1}", NameOf(ClsExportToIP), "Sub New()")
        Try

            CSVFeaturesPresenter = _CSVFeaturesPresenter
            SettingsPresenter = CSVFeaturesPresenter.VM_CSVSettings

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strMethodeName)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread. It creates and wires a new worker, asks for the target file, and
    ''' starts the worker with an open StreamWriter as its argument. Any exception before the worker
    ''' starts, such as a failed delete or file open, is shown in a message box and no export runs.
    ''' </summary>
    Public Sub ExportToIP_FromBackgroundWorker()

        Dim strMethodeName As String = String.Format("{0} - {1}", NameOf(ClsExportToIP), NameOf(ExportToIP_FromBackgroundWorker))
        Try


            ' A fresh worker per call, so handlers attached on an earlier export are not carried
            ' over to this one.
            Me.i_AsyncWorker = New BackgroundWorker()
            ' Taken now, before the worker starts, because ProgressChanged and RunWorkerCompleted
            ' use i_VM_MainWindow without checking it.
            Me.i_VM_MainWindow = CSVFeaturesPresenter.VM_MainWindow
            Me.i_VM_StatusBar = Me.i_VM_MainWindow.VM_StatusBar

            ' BackgroundWorker raises ProgressChanged and RunWorkerCompleted on the thread that
            ' called RunWorkerAsync, which is the UI thread here. This lets those handlers update
            ' the status bar.
            AddHandler Me.i_AsyncWorker.ProgressChanged, AddressOf BackgroundWorker_ExportToIP_ProgressChanged

            AddHandler Me.i_AsyncWorker.RunWorkerCompleted, AddressOf BackgroundWorker_ExportToIP_RunWorkerCompleted

            ' DoWork runs on a thread-pool thread. It must not touch UI elements directly, which
            ' is why it reports through ReportProgress.
            AddHandler Me.i_AsyncWorker.DoWork, AddressOf BackgroundWorker_ExportToIP_DoWork

            ' Required for ReportProgress. Without it, the calls in DoWork and CreateTheIPCommands
            ' throw InvalidOperationException.
            Me.i_AsyncWorker.WorkerReportsProgress = True

            Dim SelectFile As New SaveFileDialog
            ' The last chosen export file. It may be empty on first use or point to a file that no
            ' longer exists.
            Dim strExportIPFilepath As String = My.Settings.sLastSelectedIPExportFile

            ' With no saved path yet, the dialog starts in the user's Documents folder.
            If strExportIPFilepath = String.Empty Then
                strExportIPFilepath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            End If

            With SelectFile
                .Title = s_localizationService.GetString("IP_Datei_Title")

                ' If the saved path is an existing file, the dialog opens in that file's folder.
                ' Otherwise the saved value is used as the start folder as it is. That value is
                ' either the Documents folder from above or a stored path whose file is gone.
                If IO.File.Exists(strExportIPFilepath) Then
                    Dim datei As New FileInfo(strExportIPFilepath)
                    .InitialDirectory = datei.DirectoryName
                Else
                    .InitialDirectory = strExportIPFilepath
                End If

                .AddExtension = True
                ' The dialog refuses a path whose folder does not exist, so the FileStream below
                ' is not asked to create a file in a missing folder through the dialog.
                .CheckPathExists = True
                .DefaultExt = "*.IP"
                ' The filter pairs localized text with the *.IP pattern in the display|pattern
                ' form that SaveFileDialog expects.
                .Filter = s_localizationService.GetString("IP_Datei_Filter") & " (*.IP)|*.IP"

                ' Modal on the UI thread. The export continues only after the user confirms or
                ' cancels.
                Dim Result As DialogResult = .ShowDialog

                ' A cancelled dialog ends here before any file is touched or the cursor changes.
                ' The worker made above is simply dropped.
                If Result = DialogResult.Cancel Then Exit Sub

                If Result = System.Windows.Forms.DialogResult.OK Then
                    ' Saved before the worker starts, because DoWork reads this setting again to
                    ' name the plan in the LANROMEX and IPLAN branch. The path stays saved even when
                    ' the export later fails.
                    My.Settings.sLastSelectedIPExportFile = .FileName
                    ' Writes the user settings to disk, so the next dialog starts from this file's
                    ' folder even after a restart.
                    My.Settings.Save()

                    Dim file As New FileInfo(.FileName)
                    ' Any existing file at the chosen path is removed first. If it is locked or
                    ' read-only, Delete throws and the Catch reports the error before anything is
                    ' written.
                    If file.Exists Then file.Delete()
                    ' Opened from the setting just saved, which equals the chosen file name at
                    ' this point. FileMode.Create gives an empty file for writing.
                    Dim fs2 As New FileStream(My.Settings.sLastSelectedIPExportFile, FileMode.Create, FileAccess.Write)
                    ' The writer uses the StreamWriter default encoding, UTF-8. It owns fs2, so
                    ' closing the writer also closes the file stream.
                    Dim sw As New StreamWriter(fs2)

                    ' The worker was created earlier in this call and has not been started, so it
                    ' is not busy here and the Else branch starts the export.
                    If Me.i_AsyncWorker.IsBusy Then
                        Me.i_AsyncWorker.CancelAsync()
                    Else
                        ' The busy cursor stays until the Finally block of RunWorkerCompleted
                        ' resets it, on success and on error alike.
                        PresenterServices.SetCursorBusy(i_VM_MainWindow)
                        ' The writer becomes e.Argument in DoWork. From here on DoWork is
                        ' responsible for closing it, which it does in its Finally block.
                        Me.i_AsyncWorker.RunWorkerAsync(sw)
                    End If

                End If
            End With

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strMethodeName)
        End Try

    End Sub

    ''' <summary>
    ''' Worker-thread body. It writes the whole IP file to the StreamWriter it receives. Items that
    ''' fail are collected in i_CSVFeaturesThatFailedToIPExport, and progress is reported once per
    ''' item to export. Any exception is rethrown so that it reaches RunWorkerCompleted as e.Error.
    ''' The writer is closed in every case.
    ''' </summary>
    Public Sub BackgroundWorker_ExportToIP_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        Dim bgWorker As BackgroundWorker
        ' Starts as Nothing so the Finally block can tell whether the cast below was reached
        ' before trying to close anything.
        Dim oStreamWriter As StreamWriter = Nothing

        Dim strRichtung As String = String.Empty
        Dim oMeasuringFeature As ICSVFeature

        Dim strMethodeName As String = String.Format("{0} - {1}", NameOf(ClsExportToIP), NameOf(BackgroundWorker_ExportToIP_DoWork))

        Try

            ' Without this, failures from an earlier export with the same instance would be listed
            ' again in the completion window.
            Me.i_CSVFeaturesThatFailedToIPExport.Clear()

            bgWorker = CType(sender, BackgroundWorker)
            ' The argument is the writer opened by ExportToIP_FromBackgroundWorker. Any other
            ' argument type makes CType throw, and the error goes to e.Error.
            oStreamWriter = CType(e.Argument, StreamWriter)

            'Write IP-File

            Dim locStatusBarInfo As New ClsStatusBarInfo
            ' Prefix of the status bar message. It ends in spaces, and another space is added when
            ' the message is built.
            Dim strExporting As String = "Exporting to IP File     "
            Dim iPercentLevels As Integer = 0
            ' The count is read once before the loop and used as the denominator of the
            ' percentage. The collection is assumed not to change while the export runs.
            Dim iFeaturesTotal As Integer = CSVFeaturesPresenter.VM_ItemsToExport.Count

            ' Four companies get direct line output, with each feature writing its own IP text.
            ' LANROMEX and IPLAN get a command list built in memory first. Any other company
            ' throws, so the user sees the "Company not yet supported" text from e.Error.
            Select Case SettingsPresenter.Firma
                Case ENUM_COMPANIES.ENUM_MELMEMEX, ENUM_COMPANIES.GENERIC, ENUM_COMPANIES.IXDALIN, ENUM_COMPANIES.CYDEVEX
                    ' Fixed opening lines of the direct format, written before any feature. They
                    ' are matched by the ENDIP line after the loop.
                    oStreamWriter.WriteLine("PCDIP/{Plan 1},0;")
                    oStreamWriter.WriteLine("UNITS/MM;")

                    ' Items are written in the order of VM_ItemsToExport, which is also the order
                    ' of their lines in the file.
                    For Each vmItem As ViewModel_FeatureAndOperation In CSVFeaturesPresenter.VM_ItemsToExport
                        ' The counter is a running count over VM_ItemsToExport, advanced by the
                        ' increment below.
                        oMeasuringFeature = vmItem.FeatureOrOperation
                        Dim iD As String = oMeasuringFeature.ID
                        ' The switch is on the exact runtime type name. An object of any other
                        ' type, including a subclass of these two, matches no case. It writes
                        ' nothing and is not recorded as failed, but it still counts toward
                        ' progress.
                        Select Case oMeasuringFeature.[GetType]().FullName
                            Case "Common.ProcessINSFile.ProcessINSFile.CSV_OPR"
                                ' Safe to use without a null check, because the type name above
                                ' has already proven the runtime type.
                                Dim oOperation As CSV_OPR = TryCast(oMeasuringFeature, CSV_OPR)
                                Dim strTELRILIN_MEASURE_REF As String = String.Empty

                                ' The measure reference comes from the MST parameter with role
                                ' name TELRILIN_MEASURE_REF when the feature has an MST. Otherwise
                                ' an empty string is passed on.
                                If oOperation.CSVFeature.MST IsNot Nothing Then
                                    strTELRILIN_MEASURE_REF = oOperation.CSVFeature.MST.FindParamValueByRolename(strRolename:="TELRILIN_MEASURE_REF")
                                End If

                                ' With Option Compare Text, "DIST" also matches other letter cases
                                ' such as "dist".
                                If Not oOperation.OperationType = "DIST" Then

                                    ' The operation writes its own lines and returns False when it
                                    ' could not. The defaults from the IP export view model
                                    ' control how it writes them.
                                    If Not oOperation.ExportToIP(sw:=oStreamWriter,
                                                                 oIPExportSettings:=Me.CSVFeaturesPresenter.VM_IPExport_Defaults.Settings,
                                                                 strVMGMeasureNumber:=strTELRILIN_MEASURE_REF) Then

                                        ' On failure, every feature of the operation is recorded
                                        ' in execution order, so the failure window lists each of
                                        ' them and not just the operation.
                                        For Each feature In oOperation.FeatureInExecutionOrder
                                            Me.i_CSVFeaturesThatFailedToIPExport.Add(item:=feature)
                                        Next
                                    End If

                                Else
                                    ' DIST operations are never written in this format. Only the
                                    ' operation's own CSVFeature is recorded as failed, not the
                                    ' features it refers to.
                                    Me.i_CSVFeaturesThatFailedToIPExport.Add(item:=oOperation.CSVFeature)
                                End If
                            Case "Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature"
                                ' Same pattern as for operations: look up the measure reference,
                                ' let the feature write itself, and record it on a False result.
                                Dim oFeature As ProcessINSFile.ClsCSVFeature = TryCast(oMeasuringFeature, ProcessINSFile.ClsCSVFeature)
                                Dim strTELRILIN_MEASURE_REF As String = String.Empty

                                If oFeature.MST IsNot Nothing Then
                                    strTELRILIN_MEASURE_REF = oFeature.MST.FindParamValueByRolename(strRolename:="TELRILIN_MEASURE_REF")
                                End If

                                If Not oFeature.ExportToIP(sw:=oStreamWriter,
                                                           oIPExportSettings:=Me.CSVFeaturesPresenter.VM_IPExport_Defaults.Settings,
                                                           strVMGMeasureNumber:=strTELRILIN_MEASURE_REF) Then

                                    ' Only the feature itself is added. A feature has no list of
                                    ' sub-features to record here.
                                    Me.i_CSVFeaturesThatFailedToIPExport.Add(item:=oFeature)
                                End If
                        End Select
                        iPercentLevels += 1
                        ' Example: the third of 8 items, with ID K1, gives "Exporting to IP File
                        ' K1 ... 3 of 8". The same ClsStatusBarInfo object is reused for every
                        ' report.
                        locStatusBarInfo.Message = strExporting & " " & vmItem.ID & " ... " & iPercentLevels & " of " & iFeaturesTotal
                        ' The percentage is the running count divided by the number of items to
                        ' export. CInt rounds halves to even. Example: the third of 8 items to
                        ' export reports "3 of 8", and 37.5 becomes 38.
                        ' With no items to export, the loop body never runs, so this division is
                        ' never reached.
                        bgWorker.ReportProgress(CInt((iPercentLevels / iFeaturesTotal) * 100.0),
                                                locStatusBarInfo)
                    Next

                    'EndIP
                    oStreamWriter.WriteLine("ENDIP;")
                    ' Closes the file after the closing line, so everything is flushed before the
                    ' Finally block runs.
                    oStreamWriter.Close()

                ' Both companies share the command-list format. The per-feature dimension step
                ' inside CreateTheIPCommands then decides by each feature's own company setting.
                Case ENUM_COMPANIES.LANROMEX, ENUM_COMPANIES.IPLAN


                    ' Reads the path saved on the UI thread before the worker started. It names
                    ' the plan after the chosen file.
                    Dim fileExport As New System.IO.FileInfo(My.Settings.sLastSelectedIPExportFile)

                    ' The plan text is the file name without its extension. Example: for
                    ' "Plan.IP", Name is "Plan.IP" (7 characters) and Extension is ".IP" (3
                    ' characters), so Substring(0, 4) gives "Plan".
                    Dim oPCDmisCMD As New Common.ProcessINSFile.EMSIPlanPCDIP With {.Version = 0, .Text = fileExport.Name.Substring(0, fileExport.Name.Length - fileExport.Extension.Length)}

                    Dim oIPCmds As New Common.ProcessINSFile.EMSIPlan

                    ' The header command goes in first, so it is the first command written.
                    oIPCmds.IPCommands.Add(oPCDmisCMD)

                    ' The feature and dimension commands are appended to oIPCmds after the header
                    ' command, in export order, and the whole list is then written to the file.
                    CreateTheIPCommands(IPCmds:=oIPCmds)
                    ' The whole list is written only after every item has been converted. If
                    ' CreateTheIPCommands throws, nothing from the list reaches the file.
                    oIPCmds.WriteIP(oStreamWriter)

                Case Else
                    ' SettingsPresenter.Firma.ToString gives the enum member name. It appears in
                    ' the message shown from e.Error.
                    Throw New Exception("Company not yet supported: " & SettingsPresenter.Firma.ToString)
            End Select

        Catch ex As Exception
            ' The exception is rethrown, so RunWorkerCompleted shows it from e.Error on the UI
            ' thread and does not take its normal path.
            Throw
        Finally
            ' Closes the writer on every path. This includes the LANROMEX and IPLAN branch, which does
            ' not close it itself, and the unsupported-company exception. Closing it again after
            ' the normal close above is allowed for a StreamWriter.
            If oStreamWriter IsNot Nothing Then oStreamWriter.Close()
        End Try

    End Sub

    ''' <summary>
    ''' UI-thread completion handler. It reports an error from DoWork, or shows the items that
    ''' failed followed by the success message. In every case it hides the progress display and
    ''' restores the cursor.
    ''' </summary>
    Public Sub BackgroundWorker_ExportToIP_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

        Dim strMethodeName As String = String.Format("{0} - {1}", NameOf(ClsExportToIP), NameOf(BackgroundWorker_ExportToIP_RunWorkerCompleted))

        Try


            ' e.Error holds any exception rethrown by DoWork or CreateTheIPCommands. Only its
            ' message is shown, and the failure list is not displayed on this path.
            If e.Error IsNot Nothing Then
                CustomMessageBox.Show(e.Error.Message)
            Else
                ' The cancellation check guards only the status text and the failure window. The
                ' success message below still runs when e.Cancelled is True.
                If Not e.Cancelled Then

                    ' The status text goes back to the localized ready text, replacing the last
                    ' per-item progress message.
                    Me.i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready

                    ' Wraps the failures collected on the worker thread. They can be read safely
                    ' here because the worker has already finished.
                    Dim lstCSVFeatureListView As New ViewModel.CSVFeatureListView(i_CSVFeaturesThatFailedToIPExport, CSVFeaturesPresenter)

                    ' The window appears only if at least one item failed. An export with no
                    ' failures goes straight to the success message.
                    If lstCSVFeatureListView.Count > 0 Then

                        ' The window is told this is an IP export and gets the failure list view
                        ' as its DataContext for binding.
                        Dim oFeaturesThatFailedToImportWindow As _
                            New Window_FeaturesThatFailedToImport(CSVFeaturesPresenter,
                                                                  Window_FeaturesThatFailedToImport.ENUM_FILEOPERATION.IPEXPORT) With {
                                                                  .DataContext = lstCSVFeatureListView}

                        ' Modal, so the success message box appears only after the user closes the
                        ' failure window.
                        oFeaturesThatFailedToImportWindow.ShowDialog()

                    End If

                End If

                ' Shown whenever DoWork ended without an error, even when some items were listed
                ' as failed just before.
                CustomMessageBox.Show(CSVFeaturesPresenter.Localize.Activity.Messagbox_SuccessfullyExportedToIP_Message,
                                      CSVFeaturesPresenter.Localize.Activity.Messagbox_SuccessfullyExportedToIP_Caption,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Information)

            End If

        Catch ex As Exception
            ' Errors while showing the results are reported with the method name as caption, so
            ' they can be told apart from export errors.
            CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Runs on every path, including errors, so the progress bar and percentage text from
            ' ProgressChanged do not stay visible.
            Me.i_VM_MainWindow.VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
            Me.i_VM_MainWindow.VM_StatusBar.Progress.Visibility = Visibility.Hidden

            ' Matches SetCursorBusy in ExportToIP_FromBackgroundWorker. Because this is in
            ' Finally, the cursor is restored even if showing a message box failed.
            PresenterServices.SetCursorDefault(i_VM_MainWindow)
        End Try
    End Sub

    ''' <summary>
    ''' UI-thread handler for each ReportProgress call. It copies the message and percentage from
    ''' the worker into the main window's status bar and makes the progress bar visible.
    ''' </summary>
    Public Sub BackgroundWorker_ExportToIP_ProgressChanged(ByVal sender As Object,
                                                         ByVal e As ProgressChangedEventArgs)

        Dim strMethodeName As String = String.Format("{0} - {1}", NameOf(ClsExportToIP), NameOf(BackgroundWorker_ExportToIP_ProgressChanged))

        Try

            ' The user state is the ClsStatusBarInfo passed by DoWork or CreateTheIPCommands. A
            ' report without user state leaves the texts unchanged but still moves the bar.
            Dim state As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)

            If state IsNot Nothing Then
                Me.i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = state.Message

                ' Example: a reported 38 is shown as "38%".
                Me.i_VM_MainWindow.VM_StatusBar.Progress.Text = e.ProgressPercentage & "%"
            End If

            ' The bar is made visible on the first report and hidden again by RunWorkerCompleted.
            With Me.i_VM_MainWindow.VM_StatusBar.ProgressBar
                .Value = e.ProgressPercentage
                .Visibility = Visibility.Visible
            End With

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one feature command per feature and, for LANROMEX, its dimension commands, appending them
    ''' to IPCmds in export order. Standard parts change the feature's own type and sizes first.
    ''' </summary>
    Private Sub CreateTheIPCommands(ByRef IPCmds As Common.ProcessINSFile.EMSIPlan)

        ' Caption text only. Errors in this method are not shown here but passed on by the Catch
        ' below.
        Dim strMethodeName As String = String.Format("{0} - {1}", NameOf(ClsExportToIP), NameOf(CreateTheIPCommands))

        Try

            ' Dimension counter shared across all features. It goes into AugabeSteuerungLanromex
            ' ByRef, so names continue over the whole export: the first dimension is LAGE1, the
            ' next LAGE2, and so on.
            Dim iDim As Integer = 1

            Dim locStatusBarInfo As New ClsStatusBarInfo
            Dim strExporting As String = "Exporting to IP File     "
            Dim iPercentLevels As Integer = 0
            ' Denominator for the percentage. It is read once, as in DoWork.
            Dim iFeaturesTotal As Integer = CSVFeaturesPresenter.VM_ItemsToExport.Count


            For Each vmItem As ViewModel_FeatureAndOperation In CSVFeaturesPresenter.VM_ItemsToExport

                ' Held as Object, and the switch below is on the exact runtime type name. Other
                ' types add no command but are still counted for progress.
                Dim oMeasuringFeature As Object = vmItem.FeatureOrOperation
                Dim strMeasureType As String = oMeasuringFeature.GetType.FullName

                Select Case strMeasureType
                    Case "Common.ProcessINSFile.ProcessINSFile.CSV_OPR"
                        ' TryCast cannot give Nothing here, because the type name has already been
                        ' matched.
                        Dim oOperation As CSV_OPR = TryCast(oMeasuringFeature, CSV_OPR)

                        ' In this format both branches record the operation's CSVFeature as failed
                        ' and add no command. So every operation, DIST or not, appears in the
                        ' failure window after a LANROMEX or IPLAN export.
                        If Not oOperation.OperationType = "DIST" Then

                            Me.i_CSVFeaturesThatFailedToIPExport.Add(item:=oOperation.CSVFeature)

                        Else

                            Me.i_CSVFeaturesThatFailedToIPExport.Add(item:=oOperation.CSVFeature)

                        End If

                    Case "Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature"

                        ' ClsCSVFeature is a reference type, since TryCast accepts it. All
                        ' property changes made below stay on the feature object in the view model
                        ' after the export.
                        Dim oFeature As ProcessINSFile.ClsCSVFeature = TryCast(oMeasuringFeature, ProcessINSFile.ClsCSVFeature)

                        ' Cone sizes passed to the cone command. Without a standard part, a cone
                        ' is written with 10 and 10 for its two diameters and Var1 as its height.
                        Dim strLM As String = "10"
                        Dim strBM As String = "10"
                        Dim strH As String = oFeature.Var1

                        ' A standard part overrides the feature's own type and sizes before the
                        ' type switch below. A feature without one keeps its CSV type and values.
                        If oFeature.Normteil IsNot Nothing Then
                            Select Case oFeature.Normteil.Typ
                                ' Cylinder standard part: the type becomes CYLINDER, Var1 takes
                                ' the diameter and Var2 the height. These are exactly the values
                                ' the CYLINDER case below passes as DIA and height.
                                Case NORMTEILTYP.ENUM_NORMTEILTYP_ZYLINDER
                                    oFeature.PCDFeatureType = OBTYPE.CYLINDER
                                    oFeature.Var1 = oFeature.Normteil.Zylinder.D
                                    oFeature.Var2 = oFeature.Normteil.Zylinder.H

                                ' Sphere standard part: only the diameter moves into Var1, which
                                ' the SPHERE case uses as DIA.
                                Case NORMTEILTYP.ENUM_NORMTEILTYP_KUGEL
                                    oFeature.PCDFeatureType = OBTYPE.SPHERE
                                    oFeature.Var1 = oFeature.Normteil.Kugel.D

                                ' Cone standard part: the cone's D1, D2 and H replace the
                                ' defaults. Example: D1 20, D2 12 and H 30 give a cone command
                                ' with those three values, and Var1 is not used.
                                Case NORMTEILTYP.ENUM_NORMTEILTYP_KEGEL
                                    oFeature.PCDFeatureType = OBTYPE.CONE
                                    strLM = oFeature.Normteil.Kegel.D1
                                    strBM = oFeature.Normteil.Kegel.D2
                                    strH = oFeature.Normteil.Kegel.H

                                ' Plane standard part: the type becomes GENERIC_NORMTEIL, which
                                ' the CIRCLE case below handles, with Var1 as its diameter.
                                Case NORMTEILTYP.ENUM_NORMTEILTYP_PLANE
                                    oFeature.PCDFeatureType = OBTYPE.GENERIC_NORMTEIL

                                ' Any other standard part type leaves the feature as it came from
                                ' the CSV.
                                Case Else

                            End Select
                        End If

                        ' The switch sees the type set by the standard part step above, not
                        ' necessarily the original CSV type.
                        Select Case oFeature.PCDFeatureType
                            ' All three point kinds become the same point command. Missing
                            ' direction components are set to "0" on the feature itself, so the
                            ' feature keeps these values after the export.
                            Case OBTYPE.PT, OBTYPE.SURFPT, OBTYPE.VECPT

                                If oFeature.I Is Nothing Then oFeature.I = "0"
                                If oFeature.J Is Nothing Then oFeature.J = "0"
                                If oFeature.K Is Nothing Then oFeature.K = "0"

                                Dim strFeatureNameParts() As String = oFeature.CSVFeatureName.Split("#"c)
                                ' The feature's CSV name becomes the command text, here and in
                                ' every other case.
                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatPOINT(strTEXT:=oFeature.CSVFeatureName,
                                                                                              strX:=oFeature.X,
                                                                                              strY:=oFeature.Y,
                                                                                              strZ:=oFeature.Z,
                                                                                              strI:=oFeature.I,
                                                                                              strJ:=oFeature.J,
                                                                                              strK:=oFeature.K,
                                                                                              strThickness:=oFeature.Thick)

                                IPCmds.IPCommands.Add(oIPlanNew1)

                            ' The edge point passes a second vector, I1, J1 and K1, as it stands.
                            ' Unlike the point case, no component is defaulted when it is Nothing.
                            Case OBTYPE.EDGEPT

                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatEDGEPOINT(strTEXT:=oFeature.CSVFeatureName,
                                                                                                  strX:=oFeature.X,
                                                                                                  strY:=oFeature.Y,
                                                                                                  strZ:=oFeature.Z,
                                                                                                  strI:=oFeature.I,
                                                                                                  strJ:=oFeature.J,
                                                                                                  strK:=oFeature.K,
                                                                                                  strI1:=oFeature.I1,
                                                                                                  strJ1:=oFeature.J1,
                                                                                                  strK1:=oFeature.K1,
                                                                                                  strThickness:=oFeature.Thick)

                                IPCmds.IPCommands.Add(oIPlanNew1)
                            Case OBTYPE.LINE
                                ' The line command always gets "0" for its first vector
                                ' components, whatever values the feature holds.
                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatLINE(strTEXT:=oFeature.CSVFeatureName,
                                                                                             strX:=oFeature.X,
                                                                                             strY:=oFeature.Y,
                                                                                             strZ:=oFeature.Z,
                                                                                             strI1:="0",
                                                                                             strJ1:="0",
                                                                                             strK1:="0",
                                                                                             strI:=oFeature.I,
                                                                                             strJ:=oFeature.J,
                                                                                             strK:=oFeature.K,
                                                                                             strThickness:=oFeature.Thick)

                                IPCmds.IPCommands.Add(oIPlanNew1)
                            ' Circles and plane standard parts share the circle command, with Var1
                            ' written as the diameter.
                            Case OBTYPE.CIRCLE, OBTYPE.GENERIC_NORMTEIL
                                Dim strFeatureNameParts() As String = oFeature.CSVFeatureName.Split("#"c)

                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatCIRCLE(strTEXT:=oFeature.CSVFeatureName,
                                                                                               strX:=oFeature.X,
                                                                                               strY:=oFeature.Y,
                                                                                               strZ:=oFeature.Z,
                                                                                               strI:=oFeature.I,
                                                                                               strJ:=oFeature.J,
                                                                                               strK:=oFeature.K,
                                                                                               strDIA:=oFeature.Var1,
                                                                                               strThickness:=oFeature.Thick)

                                IPCmds.IPCommands.Add(oIPlanNew1)
                            Case OBTYPE.POLYGON
                                ' Var1 is passed as the radius and the edge count is always "6".
                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatPOLYGON(strTEXT:=oFeature.CSVFeatureName,
                                                                                                strX:=oFeature.X,
                                                                                                strY:=oFeature.Y,
                                                                                                strZ:=oFeature.Z,
                                                                                                strI:=oFeature.I,
                                                                                                strJ:=oFeature.J,
                                                                                                strK:=oFeature.K,
                                                                                                strI1:=oFeature.I1,
                                                                                                strJ1:=oFeature.J1,
                                                                                                strK1:=oFeature.K1,
                                                                                                strRadius:=oFeature.Var1,
                                                                                                strNumbEdges:="6",
                                                                                                strThickness:=oFeature.Thick)

                                IPCmds.IPCommands.Add(oIPlanNew1)
                            Case OBTYPE.ELIPSE, OBTYPE.NORMTEIL_BOGEN
                                ' Ellipses and arc standard parts share the ellipse command, with
                                ' Var1 as the X radius and Var2 as the Y radius.
                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatELLIPSE(strTEXT:=oFeature.CSVFeatureName,
                                                                                                strX:=oFeature.X,
                                                                                                strY:=oFeature.Y,
                                                                                                strZ:=oFeature.Z,
                                                                                                strI:=oFeature.I,
                                                                                                strJ:=oFeature.J,
                                                                                                strK:=oFeature.K,
                                                                                                strI1:=oFeature.I1,
                                                                                                strJ1:=oFeature.J1,
                                                                                                strK1:=oFeature.K1,
                                                                                                strRadiusX:=oFeature.Var1,
                                                                                                strRadiusY:=oFeature.Var2,
                                                                                                strThickness:=oFeature.Thick)


                                IPCmds.IPCommands.Add(oIPlanNew1)
                            Case OBTYPE.SQSLOT, OBTYPE.NORMTEIL_NUT_EBEN
                                ' Square slots and flat groove standard parts share this command,
                                ' with Var1 as width and Var2 as length.
                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatSQSLOT(strTEXT:=oFeature.CSVFeatureName,
                                                                                               strX:=oFeature.X,
                                                                                               strY:=oFeature.Y,
                                                                                               strZ:=oFeature.Z,
                                                                                               strI:=oFeature.I,
                                                                                               strJ:=oFeature.J,
                                                                                               strK:=oFeature.K,
                                                                                               strI1:=oFeature.I1,
                                                                                               strJ1:=oFeature.J1,
                                                                                               strK1:=oFeature.K1,
                                                                                               strWidth:=oFeature.Var1,
                                                                                               strLength:=oFeature.Var2,
                                                                                               strThickness:=oFeature.Thick)

                                IPCmds.IPCommands.Add(oIPlanNew1)
                            Case OBTYPE.RDSLOT, OBTYPE.NORMTEIL_NUT_RUND
                                ' Round slots and round groove standard parts share this command,
                                ' with the same width and length mapping as the square slot.
                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatRDSLOT(strTEXT:=oFeature.CSVFeatureName,
                                                                                               strX:=oFeature.X,
                                                                                               strY:=oFeature.Y,
                                                                                               strZ:=oFeature.Z,
                                                                                               strI:=oFeature.I,
                                                                                               strJ:=oFeature.J,
                                                                                               strK:=oFeature.K,
                                                                                               strI1:=oFeature.I1,
                                                                                               strJ1:=oFeature.J1,
                                                                                               strK1:=oFeature.K1,
                                                                                               strWidth:=oFeature.Var1,
                                                                                               strLength:=oFeature.Var2,
                                                                                               strThickness:=oFeature.Thick)


                                IPCmds.IPCommands.Add(oIPlanNew1)
                            Case OBTYPE.PLANE
                                ' A plane passes only position, direction and thickness, with no
                                ' size value.
                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatPLANE(strTEXT:=oFeature.CSVFeatureName,
                                                                                              strX:=oFeature.X,
                                                                                              strY:=oFeature.Y,
                                                                                              strZ:=oFeature.Z,
                                                                                              strI:=oFeature.I,
                                                                                              strJ:=oFeature.J,
                                                                                              strK:=oFeature.K,
                                                                                              strThickness:=oFeature.Thick)

                                IPCmds.IPCommands.Add(oIPlanNew1)
                            Case OBTYPE.CYLINDER
                                ' Diameter and height come from Var1 and Var2, which the cylinder
                                ' standard part step may have filled.
                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatCYLINDER(strTEXT:=oFeature.CSVFeatureName,
                                                                                                 strX:=oFeature.X,
                                                                                                 strY:=oFeature.Y,
                                                                                                 strZ:=oFeature.Z,
                                                                                                 strI:=oFeature.I,
                                                                                                 strJ:=oFeature.J,
                                                                                                 strK:=oFeature.K,
                                                                                                 strDIA:=oFeature.Var1,
                                                                                                 strHeight:=oFeature.Var2,
                                                                                                 strThickness:=oFeature.Thick)

                                IPCmds.IPCommands.Add(oIPlanNew1)
                            Case OBTYPE.SPHERE
                                ' Only Var1 is used, as the diameter.
                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatSPHERE(strTEXT:=oFeature.CSVFeatureName,
                                                                                               strX:=oFeature.X,
                                                                                               strY:=oFeature.Y,
                                                                                               strZ:=oFeature.Z,
                                                                                               strI:=oFeature.I,
                                                                                               strJ:=oFeature.J,
                                                                                               strK:=oFeature.K,
                                                                                               strDIA:=oFeature.Var1,
                                                                                               strThickness:=oFeature.Thick)

                                IPCmds.IPCommands.Add(oIPlanNew1)
                            Case OBTYPE.CONE
                                ' The only case that uses strLM, strBM and strH. See the defaults
                                ' above for a cone without a standard part.
                                Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanFeatCONE(strTEXT:=oFeature.CSVFeatureName,
                                                                                             strX:=oFeature.X,
                                                                                             strY:=oFeature.Y,
                                                                                             strZ:=oFeature.Z,
                                                                                             strI:=oFeature.I,
                                                                                             strJ:=oFeature.J,
                                                                                             strK:=oFeature.K,
                                                                                             strD1:=strLM,
                                                                                             strD2:=strBM,
                                                                                             strH:=strH,
                                                                                             strThickness:=oFeature.Thick)

                                IPCmds.IPCommands.Add(oIPlanNew1)

                            Case OBTYPE.SECTION
                                ' Only a section whose CSV type is SEC, in any letter case,
                                ' becomes a generic PLANE feature with a second vector from I2, J2
                                ' and K2. Other sections show a message and add no feature
                                ' command.
                                If oFeature.CSVFeatureType = "SEC" Then
                                    Dim oIPlanNew1 As New Common.ProcessINSFile.EMSIPlanGenericFEATURE(strFeatureName:=oFeature.CSVFeatureName,
                                                                                                       strType:="PLANE",
                                                                                                       strX:=oFeature.X,
                                                                                                       strY:=oFeature.Y,
                                                                                                       strZ:=oFeature.Z,
                                                                                                       strI:=oFeature.I,
                                                                                                       strJ:=oFeature.J,
                                                                                                       strK:=oFeature.K,
                                                                                                       strI2:=oFeature.I2,
                                                                                                       strJ2:=oFeature.J2,
                                                                                                       strK2:=oFeature.K2)

                                    IPCmds.IPCommands.Add(oIPlanNew1)
                                Else
                                    CustomMessageBox.Show("OBTYPE not yet supported: " & oFeature.PCDFeatureType.ToString)
                                End If

                            Case Else
                                ' The message box is shown from the worker thread and waits for
                                ' the user. The feature adds no command but still goes through the
                                ' dimension step below.
                                CustomMessageBox.Show("OBTYPE not yet supported: " & oFeature.PCDFeatureType.ToString)
                        End Select

                        ' The company here is read from the feature's own settings. Any company
                        ' other than LANROMEX throws. The Catch at the end of this method then ends
                        ' the whole loop, so the remaining items are neither converted nor
                        ' reported as progress.
                        Select Case oFeature.CSVSettings.Firma
                            Case ENUM_COMPANIES.LANROMEX
                                ' Called after the feature command has been added, so each
                                ' dimension follows its feature in the command list. iDim is
                                ' passed ByRef so the next feature continues the numbering.
                                AugabeSteuerungLanromex(IPCmds, oFeature, iDim)
                            Case Else
                                Throw New Exception("Not yet supported - " & oFeature.CSVSettings.Firma.ToString)
                        End Select

                End Select

                ' Counted for every item, including operations and features of unsupported types,
                ' so the final report reaches 100 percent when the loop completes.
                iPercentLevels += 1
                locStatusBarInfo.Message = strExporting & " " & vmItem.ID & " ... " & iPercentLevels & " of " & iFeaturesTotal
                ' Uses the same percentage rule as the other company formats: running count over
                ' the number of items to export.
                Me.i_AsyncWorker.ReportProgress(CInt((iPercentLevels / iFeaturesTotal) * 100.0),
                                                locStatusBarInfo)
            Next

        Catch ex As Exception
            ' Passed on to DoWork and from there to e.Error.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Adds at most one LOCATION dimension for a LANROMEX feature. The measuring task and the
    ''' direction of check choose which axes it checks, all with the same plus and minus tolerance.
    ''' When a dimension is added, iDim grows by one. Errors are shown in a message box and not
    ''' rethrown, so the export continues with the next item.
    ''' </summary>
    Private Sub AugabeSteuerungLanromex(ByRef IPCmds As Common.ProcessINSFile.EMSIPlan,
                                    ByVal CSVFeat As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature,
                                    ByRef iDim As Integer)

        Dim strMethodeName As String = String.Format("{0} - {1}", NameOf(ClsExportToIP), NameOf(AugabeSteuerungLanromex))

        Try

            ' Tolerance and surface-vector axis come from the presenter's current CSV settings,
            ' the same for every feature.
            Dim Settings As ProcessINSFile.oCSVSettings = Me.CSVFeaturesPresenter.VM_CSVSettings._Settings
            Dim strT1 As String = Settings.DimensionTolerance
            ' The lower limit is the negated tolerance. Example: a tolerance of 0.5 gives limits
            ' of 0.5 and -0.5 on every axis created below.
            Dim strT2 As String = -(Settings.DimensionTolerance)
            ' Used wherever a direction is checked along the surface vector rather than along
            ' fixed X, Y or Z axes.
            Dim strA As String = Settings.DimensionAxisForSurfaceVector
            ' The 2D or 3D range comes from the feature's parent settings. A feature without a
            ' parent makes this line throw, so no dimension is added for it.
            Dim Bereich As ProcessINSFile.oCSVSettings.ENUM_BEREICH = CSVFeat.Parent.CSVSettings.Bereich

            ' Tasks F, G, M, N and T share one direction mapping. Every other task uses the Case
            ' Else mapping, which treats the same direction letters differently.
            Select Case CSVFeat.MeasuringTask
                Case "F", "G", "M", "N", "T"
                    ' If no case below matches, no dimension is added and iDim stays the same.
                    Select Case CSVFeat.DirectionOfCheck
                        ' A surface-vector check uses only the strA axis. A range other than 3D or
                        ' 2D adds nothing.
                        Case "V"
                            Select Case Bereich
                                Case ProcessINSFile.oCSVSettings.ENUM_BEREICH.BEREICH_3D
                                    ' In 3D the strA axis goes into the slot that follows thirteen
                                    ' empty arguments, with two empty slots after it.
                                    Dim oDimensionEMSIPlan_Achse As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:=strA, strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                                    Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                                  Nothing, Nothing, Nothing, Nothing,
                                                                                                                  Nothing, Nothing, Nothing, Nothing,
                                                                                                                  Nothing, Nothing, Nothing, Nothing,
                                                                                                                  Nothing,
                                                                                                                  oDimensionEMSIPlan_Achse,
                                                                                                                  Nothing, Nothing)
                                    IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                                    iDim += 1

                                Case ProcessINSFile.oCSVSettings.ENUM_BEREICH.BEREICH_2D
                                    ' In 2D the strA axis goes into the slot that follows sixteen
                                    ' empty arguments, so this call has two more arguments than
                                    ' the 3D form.
                                    Dim oDimensionEMSIPlan_Achse As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:=strA, strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                                    Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  oDimensionEMSIPlan_Achse,
                                                                                                                  Nothing)
                                    IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                                    iDim += 1

                            End Select

                        ' With Option Compare Text, "F" also matches "f". Lowercase letters from
                        ' the CSV reach the same branches as uppercase ones.
                        Case "X", "Y", "Z", "P", "F", "S", "E"
                            Select Case Bereich
                                ' In 3D these directions check X, Y and Z in the first three axis
                                ' slots and the strA axis as well, all with the same tolerance.
                                Case ProcessINSFile.oCSVSettings.ENUM_BEREICH.BEREICH_3D
                                    Dim oDimensionEMSIPlan_MW_x As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="X", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)
                                    Dim oDimensionEMSIPlan_MW_y As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="Y", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)
                                    Dim oDimensionEMSIPlan_MW_z As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="Z", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                                    Dim oDimensionEMSIPlan_Achse As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:=strA, strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                                    Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                                  oDimensionEMSIPlan_MW_x, oDimensionEMSIPlan_MW_y,
                                                                                                                  oDimensionEMSIPlan_MW_z, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                                                                                  oDimensionEMSIPlan_Achse,
                                                                                                                  Nothing, Nothing)
                                    IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                                    iDim += 1

                                Case ProcessINSFile.oCSVSettings.ENUM_BEREICH.BEREICH_2D
                                    ' In 2D these directions check only the strA axis, in the same
                                    ' argument layout as the 2D surface-vector case.
                                    Dim oDimensionEMSIPlan_Achse As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:=strA, strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                                    Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  oDimensionEMSIPlan_Achse,
                                                                                                                  Nothing)
                                    IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                                    iDim += 1

                            End Select

                        Case "D"
                            ' Diameter check through an axis labeled "D", in the later slot of the
                            ' longer argument form.
                            Dim oDimensionEMSIPlan_Durchmesser As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="D", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          oDimensionEMSIPlan_Durchmesser,
                                                                                                          Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "W"
                            ' Cutout width check through an axis labeled "W", in the same slot as
                            ' the diameter check.
                            Dim oDimensionEMSIPlan_Ausschnittweite As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="W", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          oDimensionEMSIPlan_Ausschnittweite,
                                                                                                          Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "L"
                            ' Length check through an axis labeled "L", in the same slot as the
                            ' diameter check.
                            Dim oDimensionEMSIPlan_Laenge As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="L", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          oDimensionEMSIPlan_Laenge,
                                                                                                          Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                    End Select

                Case Else
                    ' For all other measuring tasks, a single letter chooses fixed axes. Example:
                    ' "P" checks X and Y, "F" checks Y and Z, and "S" checks X and Z. Each axis
                    ' gets the same ±tolerance.
                    Select Case CSVFeat.DirectionOfCheck
                        Case "X"
                            ' X, Y and Z each fill their own position among the first three axis
                            ' slots, with every other slot left empty.
                            Dim oDimensionEMSIPlan_MW_x As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="X", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          oDimensionEMSIPlan_MW_x, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "Y"
                            Dim oDimensionEMSIPlan_MW_y As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="Y", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          Nothing, oDimensionEMSIPlan_MW_y,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "Z"
                            Dim oDimensionEMSIPlan_MW_z As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="Z", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          Nothing, Nothing,
                                                                                                          oDimensionEMSIPlan_MW_z, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "P"
                            ' "P" fills the X and Y slots and leaves Z empty.
                            Dim oDimensionEMSIPlan_MW_x As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="X", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)
                            Dim oDimensionEMSIPlan_MW_y As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="Y", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          oDimensionEMSIPlan_MW_x, oDimensionEMSIPlan_MW_y,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "F"
                            ' "F" fills the Y and Z slots and leaves X empty.
                            Dim oDimensionEMSIPlan_MW_y As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="Y", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)
                            Dim oDimensionEMSIPlan_MW_z As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="Z", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          Nothing, oDimensionEMSIPlan_MW_y,
                                                                                                          oDimensionEMSIPlan_MW_z, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "S"
                            ' "S" fills the X and Z slots and leaves Y empty.
                            Dim oDimensionEMSIPlan_MW_x As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="X", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)
                            Dim oDimensionEMSIPlan_MW_z As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="Z", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          oDimensionEMSIPlan_MW_x, Nothing,
                                                                                                          oDimensionEMSIPlan_MW_z, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          Nothing, Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "E"
                            ' "E" depends on the range: all three axes in 3D, only the strA axis
                            ' in 2D. Any other range adds nothing.
                            Select Case Bereich
                                Case ProcessINSFile.oCSVSettings.ENUM_BEREICH.BEREICH_3D
                                    Dim oDimensionEMSIPlan_MW_x As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="X", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)
                                    Dim oDimensionEMSIPlan_MW_y As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="Y", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)
                                    Dim oDimensionEMSIPlan_MW_z As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="Z", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                                    Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                                  oDimensionEMSIPlan_MW_x, oDimensionEMSIPlan_MW_y,
                                                                                                                  oDimensionEMSIPlan_MW_z, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing)
                                    IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                                    iDim += 1
                                Case ProcessINSFile.oCSVSettings.ENUM_BEREICH.BEREICH_2D
                                    Dim oDimensionEMSIPlan_Achse As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:=strA, strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                                    Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  Nothing, Nothing,
                                                                                                                  oDimensionEMSIPlan_Achse,
                                                                                                                  Nothing)
                                    IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                                    iDim += 1

                            End Select

                        Case "V"
                            ' Here the strA axis follows fourteen empty arguments, one slot later
                            ' than the 3D surface-vector case of the first task group.
                            Dim oDimensionEMSIPlan_Achse As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:=strA, strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          oDimensionEMSIPlan_Achse,
                                                                                                          Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "D"
                            ' Diameter, width and length in this group use the slot after fourteen
                            ' empty arguments, unlike the first group, where they come after
                            ' sixteen.
                            Dim oDimensionEMSIPlan_Durchmesser As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="D", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          oDimensionEMSIPlan_Durchmesser,
                                                                                                          Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "W"
                            Dim oDimensionEMSIPlan_Ausschnittweite As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="W", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          oDimensionEMSIPlan_Ausschnittweite,
                                                                                                          Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                        Case "L"
                            Dim oDimensionEMSIPlan_Laenge As New Common.ProcessINSFile.EMSIPlanDimensionAxis(strAxis:="L", strPositiveTolerance:=strT1, strNegativeTolerance:=strT2)

                            Dim oDimensionEMSIPlan As New Common.ProcessINSFile.EMSIPlanDimensionLOCATION("LAGE" & iDim, CSVFeat.CSVFeatureName,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing, Nothing, Nothing,
                                                                                                          Nothing, Nothing,
                                                                                                          oDimensionEMSIPlan_Laenge,
                                                                                                          Nothing)
                            IPCmds.IPCommands.Add(oDimensionEMSIPlan)

                            iDim += 1

                    End Select
            End Select

        Catch ex As Exception
            ' Errors are only shown, not rethrown. CreateTheIPCommands goes on with the next item,
            ' and iDim keeps the value it had reached.
            CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub AugabeSteuerungGeneric(ByVal CSVFeat As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature)

        Dim strMethodeName As String = String.Format("{0} - {1}", NameOf(ClsExportToIP), NameOf(AugabeSteuerungGeneric))

        Try

            Dim Settings As ProcessINSFile.oCSVSettings = Me.CSVFeaturesPresenter.VM_CSVSettings._Settings
            Dim strT1 As String = Settings.DimensionTolerance
            Dim strT2 As String = -(Settings.DimensionTolerance)
            Dim strA As String = Settings.DimensionAxisForSurfaceVector
            Dim Bereich As ProcessINSFile.oCSVSettings.ENUM_BEREICH = CSVFeat.Parent.CSVSettings.Bereich

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region ' Methods

End Class
