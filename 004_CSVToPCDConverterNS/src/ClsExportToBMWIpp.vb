' Exports a measurement routine to a BMWIpp CSV file from the WPF user interface.
' ExportToBMWIppAsync asks for a target path and hands the file name and the PC-DMIS object to the
' supplied BMWIppExport. It then runs that export on a worker thread, while a Progress object
' routes status updates back to UpdateStatusBar. The returned error list is checked in
' IsTheExportToBMWIppPossible, and only when that check passes are the produced CSV lines written
' to disk, the elapsed time recorded and a task dialog offered to import the file or open its
' folder. The view models, the target FileInfo and the error list live in instance fields filled
' by ExportToBMWIppAsync, so the other methods only work after it has set them.
Option Compare Text
Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Threading
Imports Common.BasisKlassen
Imports Common.BasisKlassen.StaThreading
Imports Common.BMWExportIpp
Imports Common.BMWExportIpp.BMWIppExport
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessThePPCommands
Imports Common.WpfCustomControlLib
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVConverter.ViewModel
Imports CSVConverter.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports NumericUpDownLib
Imports PCDServices
Imports TaskDialogInterop
Imports WndInfoLib

''' <summary>
''' Implements IDisposable so the scheduler and cancellation source created in the constructor are
''' released once the instance is no longer needed.
''' </summary>
Public Class ClsExportToBMWIpp
  Implements IDisposable

  Private i_VM_MainWindow As VIEWMODEL_MAINWINDOW
  Private i_VM_StatusBar As ClsStatusBarPresenter
  Private i_VM_SettingsBMW As VIEWMODEL_SETTINGS_BMW
  Private i_VM_PCD As Common.PCDConnect.ViewModel.VIEWMODEL_PCDCONNECT

  Private i_AsyncWorker As BackgroundWorker

  Private i_DI As DirectoryInfo
  ''' <summary>
  ''' Target file chosen in the save dialog; the export writes to it and the task dialog reads its
  ''' name, existence and folder.
  ''' </summary>
  Private i_FI As FileInfo

  Private locStatusBarInfo As New ClsStatusBarInfo

  Public Delegate Function OpenFileOrFolderDelegate(VM_CSVFeatures As ViewModel_CSVFeatures) As Task

  ''' <summary>
  ''' Exposes TaskDialog_OpenBMWIppFileOrFolder, bound in the constructor, so other code can show
  ''' the same import-or-open-folder dialog for a view model.
  ''' </summary>
  Public ReadOnly Property DelegateOpenBMWIppFileOrFolder As OpenFileOrFolderDelegate

  ''' <summary>
  ''' Shared by all instances, so SetLocalizationService changes the dialog texts for every
  ''' exporter; it starts as the resource-file service.
  ''' </summary>
  Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()

  ''' <summary>
  ''' Error list returned by the worker-side export; IsTheExportToBMWIppPossible walks it after the
  ''' await.
  ''' </summary>
  Private i_ResultOfExportToIPP As List(Of ENUM_ERROR)
  ''' <summary>
  ''' Localized word placed between value and maximum in the progress text.
  ''' </summary>
  Private i_sOf As String

  Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
    ' A null service is rejected before it can replace the current one.
    ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
    s_localizationService = localizationService
  End Sub

  ''' <summary>
  ''' Invoked with the timing record only after a successful export and after the result dialog has
  ''' closed.
  ''' </summary>
  Private _completionCallback As Action(Of ClsTimeItTakes)

  Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
  Private ReadOnly SettingsPresenter As ViewModel_Settings

  Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

    Const clasNamMeth$ = ConstClassName & " - " & "Sub New()"

    Try

      Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
      ' Settings are read through the CSV features view model, so a presenter without it makes
      ' this throw; the catch then shows a warning and the instance stays partly built.
      Me.SettingsPresenter = Me.CSVFeaturesPresenter.VM_CSVSettings

      _DelegateOpenBMWIppFileOrFolder = AddressOf TaskDialog_OpenBMWIppFileOrFolder

      ' Initialize the STA scheduler
      _staScheduler = New StaTaskScheduler(2)
      ' Both the scheduler and this token source are released by Dispose.
      _cts = New System.Threading.CancellationTokenSource()

    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, clasNamMeth, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try

  End Sub

  Private Const ConstClassName$ = "ClsExportToBMWIpp"
  Private _staScheduler As StaTaskScheduler
  Private _cts As System.Threading.CancellationTokenSource
  Private TimeItTakes As ClsTimeItTakes
  Private DateAndTimeAtStart As Date

  Private i_ExportToBMWIpp As BMWIppExport

#Region "IDisposable Support"

  Private _disposed As Boolean = False

  Protected Overridable Sub Dispose(disposing As Boolean)
    ' The flag turns a second Dispose call into a no-op; with disposing False only the flag is
    ' set.
    If Not Me._disposed Then
      If disposing Then
        ' Dispose managed resources
        _cts?.Cancel()
        _cts?.Dispose()
        _staScheduler?.Dispose()
      End If

      _disposed = True
    End If
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

  Private Function IsTheExportToBMWIppPossible() As Boolean
    ' Starts as possible; only the header-comment, exception and header-item errors turn it to
    ' False, while unsupported types and missing commands only inform. For example
    ' {UNSUPPORTEDFEATURETYPES, HEADERCOMMENTLABELNOTFOUND} shows the type list, then the header
    ' box, and returns False; an empty list returns True.
    Dim ret = True
    Const clasNamMeth$ = ConstClassName & " - " & NameOf(IsTheExportToBMWIppPossible)
    Try

      ' Every entry gets its own message box, so two header-item errors in the list show the same
      ' box twice.
      For Each singleError As ENUM_ERROR In i_ResultOfExportToIPP
        Select Case singleError
          Case ENUM_ERROR.HEADERCOMMENTNOTFOUND
            CustomMessageBox.Show("The Header comment is missing." & vbNewLine & vbNewLine &
                                  "The export to BMWIpp is not possible.",
                                  "BMWIpp Export - " & "Header Comment not found", MessageBoxButton.OK, MessageBoxImage.Error)
            ret = False
          Case ENUM_ERROR.EXCEPTIONTHROWN
            CustomMessageBox.Show("An exception was thrown." & vbNewLine & vbNewLine &
                                  "The export to BMWIpp is not possible.",
                                  "BMWIpp Export - " & "Exception", MessageBoxButton.OK, MessageBoxImage.Error)
            ret = False
          Case ENUM_ERROR.UNSUPPORTEDFEATURETYPES
            If i_ExportToBMWIpp.UnsupportedFeatureTypes.Count > 0 Then
              ' The folling features are not supported for export
              Dim strUnsupportedFeatureTypes As String = String.Join(","c, i_ExportToBMWIpp.UnsupportedFeatureTypes).Replace(",", ", ")
              CustomMessageBox.Show("These feature types are not yet supported:" & vbNewLine & vbNewLine & strUnsupportedFeatureTypes,
                                    "BMWIpp Export - " & "Unsupported feature types", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
          Case ENUM_ERROR.HEADERCOMMENTLABELNOTFOUND, ENUM_ERROR.HEADERCOMMENTPARTNUMBERNOTFOUND, ENUM_ERROR.HEADERCOMMENTINSPECTIONCATEGORYNOTFOUND
            CustomMessageBox.Show("The BMWIpp Header information is missing in this measurement routine." & vbNewLine & vbNewLine &
                                  "These 3 PC-DMIS commands are mandatory for the export to BMWIpp:" & vbNewLine & vbNewLine &
                                  "BMWIPP_HEADER=LABEL/" & vbNewLine &
                                  "ASSIGN/BMWIPP_PARTNUMBER='Number'" & vbNewLine &
                                  "ASSIGN/BMWIPP_INSPECTIONCATEGORY='Category'",
                                  "BMWIpp Export - " & "Header information is missing", MessageBoxButton.OK, MessageBoxImage.Error)
            ret = False
          Case ENUM_ERROR.COMMANDNOTFOUNDINTHEPPLIST
            If i_ExportToBMWIpp.CommandNotPresentInPPList.Count > 0 Then
              ' The following features are not present in the measurement routine
              Dim strCommandNotPresentInPPList As String = String.Join(","c, i_ExportToBMWIpp.CommandNotPresentInPPList).Replace(",", ", ")
              ' Missing features are reported only when the BMW settings ask for it, and they
              ' never block the export.
              If i_VM_SettingsBMW.IsShowMissingFeatures Then
                CustomMessageBox.Show("These features are not present in the measuerement routine:" & vbNewLine & vbNewLine & strCommandNotPresentInPPList,
                                      "BMWIpp Export - " & "Missing features", MessageBoxButton.OK, MessageBoxImage.Information)
              End If
            End If
          Case ENUM_ERROR.NOERROR
          Case Else

        End Select
      Next
    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, clasNamMeth, MessageBoxButton.OK, MessageBoxImage.Error)
    End Try
    Return ret
  End Function

  ''' <summary>
  ''' Passed to the task dialog as its callback, with the CSV features view model as callback data;
  ''' it returns False for every notification and shows any exception as a warning.
  ''' </summary>
  Private Function TaskDialogCallback_OpenBMWIppFileOrFolder(ActiveTaskDialog As IActiveTaskDialog,
                                                             args As TaskDialogInterop.VistaTaskDialogNotificationArgs,
                                                             callbackData As Object) As Boolean
    Dim ret = False

    Const clasNamMeth$ = ConstClassName & " - " & NameOf(TaskDialogCallback_OpenBMWIppFileOrFolder)
    Try

      Dim VM_CSVFeatures = TryCast(callbackData, ViewModel_CSVFeatures)
      Select Case args.Notification
        Case VistaTaskDialogNotification.Created
        Case VistaTaskDialogNotification.HyperlinkClicked
          If args.Hyperlink.Equals("Learn", StringComparison.Ordinal) Then

          ElseIf args.Hyperlink.Equals("blah", StringComparison.Ordinal) Then
          End If
        Case VistaTaskDialogNotification.VerificationClicked
      End Select

      ret = False
    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, clasNamMeth, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try

    '---------------------------------------------------------------------------------------------------------------------------------------
    Return ret
  End Function

  Private Sub UpdateStatusBar(info As ClsStatusBarInfo)
    ' Runs on the thread that created the Progress object in ExportToBMWIppAsync, so the status
    ' bar view model can be set directly; i_VM_StatusBar and i_sOf must already be filled there.
    With i_VM_StatusBar.ProgressBar
      .Maximum = info.PGBMaximum
      .Value = CStr(info.Value)
      .IsIndeterminate = info.IsIndeterminate
    End With
    ' Indeterminate progress shows only the message; otherwise a counter is added, e.g. Value 5
    ' and Maximum 20 give "5 of 20" when i_sOf holds "of".
    If i_VM_StatusBar.ProgressBar.IsIndeterminate Then
      i_VM_StatusBar.Hauptaktivität.Text = info.Message
      i_VM_StatusBar.Progress.Text = String.Empty
    Else
      i_VM_StatusBar.Hauptaktivität.Text = info.Message
      i_VM_StatusBar.Progress.Text = $"{info.Value} {i_sOf} {i_VM_StatusBar.ProgressBar.Maximum}"
    End If
  End Sub

  ''' <summary>
  ''' Asynchrone Methode welches aufgerufen wird, 
  ''' um das Messprogramm in eine BMWIpp-Datei zu exportieren
  ''' </summary>
  ''' <param name="completionCallback">Methode welches nach abschluss des Exports aufgerufen wird</param>
  Public Async Function ExportToBMWIppAsync(completionCallback As Action(Of ClsTimeItTakes), _BMWIppExport As BMWIppExport) As Task
    Const clasNamMeth$ = ConstClassName & " - " & NameOf(ExportToBMWIppAsync)
    Try

      ' View models are fetched afresh on every call, so each export uses the presenter's current
      ' state.
      i_VM_PCD = Me.CSVFeaturesPresenter.VM_PCD
      i_VM_MainWindow = Me.CSVFeaturesPresenter.VM_MainWindow
      i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
      i_VM_SettingsBMW = Me.CSVFeaturesPresenter.VM_CSVSettingsBMW
      i_sOf = Me.CSVFeaturesPresenter.Localize.Activity.Message_Of

      Me._completionCallback = completionCallback
      i_ExportToBMWIpp = _BMWIppExport

      Dim sLastSelectedBMWIppExportFile$ = My.Settings.sLastSelectedBMWIppExportFile

      ' Without a remembered file the dialog opens in My Documents; a remembered file that still
      ' exists opens its directory, and any other value is used as the folder as it stands.
      If sLastSelectedBMWIppExportFile = String.Empty Then
        sLastSelectedBMWIppExportFile = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
      End If

      Dim openFileDialog As New Forms.SaveFileDialog With {.Title = Me.CSVFeaturesPresenter.Localize.Title.SaveAsDialog_BMWIppDatei_Title}
      If System.IO.File.Exists(sLastSelectedBMWIppExportFile) Then
        openFileDialog.InitialDirectory = New System.IO.FileInfo(sLastSelectedBMWIppExportFile).DirectoryName
      Else
        openFileDialog.InitialDirectory = sLastSelectedBMWIppExportFile
      End If
      openFileDialog.AddExtension = True
      openFileDialog.CheckPathExists = True
      openFileDialog.DefaultExt = "*" & ".csv"
      openFileDialog.Filter = Me.CSVFeaturesPresenter.Localize.Title.SaveAsDialog_BMWIppDatei_Filter & " (*.csv)|*.csv"

      ' Cancelling leaves through Exit Try, so Finally still resets the status bar and cursor,
      ' while no timing entry or callback is produced.
      If openFileDialog.ShowDialog <> Forms.DialogResult.OK Then
        Exit Try
      Else

        ' The path is remembered and saved before the export starts, so it is kept even if the
        ' export later fails.
        My.Settings.sLastSelectedBMWIppExportFile = openFileDialog.FileName
        My.Settings.Save()

        i_FI = New System.IO.FileInfo(openFileDialog.FileName)
        openFileDialog = Nothing

      End If
      DateAndTimeAtStart = Now()
      TimeItTakes = New ClsTimeItTakes With {.Operation = "ExportToBMWIppAsync",
                                             .StartAt = DateHelper.GetFormattedTime()}

      i_VM_StatusBar.ProgressBar.IsIndeterminate = True
      i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible
      i_VM_StatusBar.Hauptaktivität.Text = Me.CSVFeaturesPresenter.Localize.Activity.Activity_ExportMeasurementRoutineToBWMIppFile

      Services.PresenterServices.SetCursorBusy(i_VM_MainWindow)
      ' Init must come before ExportToBMWIppAsync below, which runs on the same object with the
      ' path and PC-DMIS object set here.
      i_ExportToBMWIpp.Init(i_FI.FullName,
                            Me.CSVFeaturesPresenter.VM_PCD.PCD,
                            True, Nothing)

      ' PC-DMIS is hidden during the export only when the settings say it should not be visible;
      ' it is made visible again after the export and once more in Finally.
      If i_VM_PCD IsNot Nothing Then
        If Not Me.SettingsPresenter.CSVSettings.IsPCDVisible Then
          i_VM_PCD.IsPCDVisible = False
        End If
      End If

      ' Initialize a Progress object to update the UI
      Dim progress As New Progress(Of ClsStatusBarInfo)(AddressOf UpdateStatusBar)
      ' This Using declares its own local token source, separate from the _cts field; it is
      ' disposed as soon as the awaited export returns.
      Using _cts = New System.Threading.CancellationTokenSource

        ' Task.Run moves the export off the UI thread; the await resumes on the UI thread, so the
        ' following status bar and field updates stay there.
        i_ResultOfExportToIPP = Await Task.Run(Async Function() Await i_ExportToBMWIpp.ExportToBMWIppAsync(progress, _cts.Token, CSVFeaturesPresenter.WrappedPPs))
      End Using

      i_VM_StatusBar.Hauptaktivität.Text = Me.CSVFeaturesPresenter.Localize.Activity.Ready
      i_VM_StatusBar.Progress.Text = String.Empty
      i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden

      If i_VM_PCD IsNot Nothing Then
        i_VM_PCD.IsPCDVisible = True
      End If

      ' Perform the rest of the steps when no fatal error occurred
      If IsTheExportToBMWIppPossible() Then

        ' Check if EXPORTFILE exists, if yes delte it
        If i_FI.Exists Then
          ' Any earlier file at the path is removed before the new lines are written.
          i_FI.Delete()
        End If

        ' FileMode.Create with a default StreamWriter writes one line per export entry in UTF-8,
        ' and the file is closed when both Using blocks end.
        Using stream As New FileStream(i_FI.FullName, FileMode.Create, FileAccess.Write)
          Using writer As New StreamWriter(stream)
            For Each thing In i_ExportToBMWIpp.CSVLinesForExport
              writer.WriteLine(thing)
            Next
          End Using
        End Using

        ' Pauses three seconds before the end time is taken, so this pause is part of the measured
        ' duration.
        Await Task.Delay(3000)

        TimeItTakes.EndAt = DateHelper.GetFormattedTime()
        TimeItTakes.TimeItTake = DateHelper.GetFormattedTimeSpan(DateAndTimeAtStart)

        ' The timing entry is added to the presenter's list only on this successful path.
        CSVFeaturesPresenter.TimeItTakesList.Add(TimeItTakes)

        ' A fresh FileInfo is used because i_FI keeps the existence state it cached before the
        ' file was written.
        If (New IO.FileInfo(i_FI.FullName)).Exists Then
          ' Awaited, so the callback below runs only after the user has closed the dialog and any
          ' chosen import has finished.
          Await TaskDialog_OpenBMWIppFileOrFolder(CSVFeaturesPresenter)
        End If

        _completionCallback?.Invoke(TimeItTakes)

      End If

    Catch ex As OperationCanceledException
      ' A cancelled export is only traced; no message box is shown.
      Trace.WriteLine($"{clasNamMeth} - Abgebrochen")
    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, clasNamMeth, MessageBoxButton.OK, MessageBoxImage.Warning)
    Finally

      ' Runs on every exit path, including a cancelled save dialog, and restores PC-DMIS
      ' visibility, the progress bar and the cursor.
      If i_VM_PCD IsNot Nothing Then
        i_VM_PCD.IsPCDVisible = True
      End If
      i_VM_StatusBar.Progress.Text = String.Empty
      i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden

      Services.PresenterServices.SetCursorDefault(i_VM_MainWindow)

    End Try
  End Function

  Private Async Function TaskDialog_OpenBMWIppFileOrFolder(VM_CSVFeatures As ViewModel_CSVFeatures, Optional IsPOPunkte As Boolean = False) As Task

    Dim clasNamMeth$ = ConstClassName & " - " & NameOf(TaskDialog_OpenBMWIppFileOrFolder) & "()"

    Try

      Dim taskDialog = New TaskDialogOptions()

      Dim sLanguage$ = Me.CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage
      Dim instruction = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_MainInstruction")
      Dim content = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_Content_1") & " :" & vbNewLine & vbNewLine & i_FI.Name
      Dim verificationText = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_VerificationText")
      Dim commandButtonOK = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_CommandButtons_Ok")
      Dim commandButtonsImportFile = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_CommandButtons_ImportFile")
      Dim commandButtonsOpenFolder = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_CommandButtons_OpenFolder")
      Dim expandedControlText = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_ShowDetails")
      Dim collapsedControlText = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_HideDetails")
      Dim expandedInfo = s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_ExpandedInfo")

      With taskDialog
        ' Allowing cancellation lets Escape or the close button end the dialog with the Cancel
        ' result handled below.
        .AllowDialogCancellation = True
        .Owner = Application.Current.MainWindow
        .Title = Me.CSVFeaturesPresenter.VM_MainWindow.Title
        .MainInstruction = instruction
        .Content = content
        ' Order matters: index 0 is the import button and index 1 the open-folder button in the
        ' Select Case below.
        .CommandButtons = New String() {commandButtonsImportFile, commandButtonsOpenFolder}
        .MainIcon = VistaTaskDialogIcon.Information
        .CommonButtons = TaskDialogCommonButtons.OK
        .ExpandedInfo = expandedInfo
        .ExpandedByDefault = True
        ' The view model reaches TaskDialogCallback_OpenBMWIppFileOrFolder as its callback data.
        .CallbackData = VM_CSVFeatures
        .Callback = AddressOf TaskDialogCallback_OpenBMWIppFileOrFolder
      End With

      Dim fiExportedFileOrFolder = New FileInfo(i_FI.FullName)
      ' A missing file is raised as an exception and caught below, so the user sees the path in a
      ' warning instead of the dialog.
      If Not fiExportedFileOrFolder.Exists Then
        Throw New Exception("File not found:" & vbNewLine & vbNewLine & fiExportedFileOrFolder.FullName)
      End If

      Dim result As TaskDialogResult = Nothing
      result = TaskDialog.Show(taskDialog)
      Select Case result.Result
        ' Cancel closes the dialog without any action.
        Case TaskDialogSimpleResult.Cancel

        Case Else

          Select Case result.CommandButtonResult
            Case 0    ' "Import file"
              If fiExportedFileOrFolder.Exists Then
                ' The import reads the just-written file into the Avalon workspace, tagged as an
                ' ExportToBMWIpp operation; ConfigureAwait(True) keeps the continuation on the UI
                ' context.
                Await VM_CSVFeatures.ImportCSV.ImportTheCSVFilesAsync(CSVFeaturesPresenter.VM_AvalonWorkspace,
                                                                      {i_FI.FullName},
                                                                      Common.CommonEnumerations.ENUM_OPERATION.ExportToBMWIpp,
                                                                      Nothing,
                                                                      Nothing).ConfigureAwait(True)
              End If
            Case 1 ' "Open folder"
              If fiExportedFileOrFolder.Exists Then
                ' With UseShellExecute a directory path opens in the shell's file browser, and
                ' ErrorDialog lets the system show its own error if that fails.
                Dim startInfo As New ProcessStartInfo With {.ErrorDialog = True,
                                                            .FileName = i_FI.DirectoryName,
                                                            .UseShellExecute = True,
                                                            .WindowStyle = ProcessWindowStyle.Maximized}
                Trace.WriteLine($"{clasNamMeth} - DirectoryName = ({i_FI.DirectoryName})")
                Process.Start(startInfo)
              End If
            Case Else
          End Select


      End Select

    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, clasNamMeth, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try

  End Function

End Class
