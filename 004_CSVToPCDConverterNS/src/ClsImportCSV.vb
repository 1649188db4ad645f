' Holds the shared state and the synchronous steps of a plan import; its async driver,
' ImportTheCSVFilesAsync, is in the other part of this partial class. InitializeImportCommon
' validates the file names, opens the log writer, resets the feature objects on
' CSVFeaturesPresenter and may switch the operation. ExecuteReadAndProcessCore then runs on a pool
' thread, reads each file or inspection file into CSVFeaturesPresenter.CSVFeatures and builds the
' ordered lists. Its progress travels as ClsStatusBarInfo through an IProgress to
' ApplyStatusBarUpdate, which writes the status bar on the UI thread. IsCSVEinlesenOhneFehler
' carries the read result to the finalizing phase, and HandleCancellation restores the UI after a
' cancel. Option Compare Text makes string comparisons in this file case-insensitive.
Option Compare Text

#Region "Imports"

Imports System.ComponentModel
Imports System.Reflection
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.Common
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Common
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.CommonEnumerations
Imports Common.Localization
Imports Common.Localization.CSVConverterView
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.Presentation.StatusBarViewModel
Imports Common.SerializableCommentClasses
Imports Common.WpfCustomControlLib
Imports RecentFileListLib_NS.Common

#End Region ' Imports

''' <summary>
''' Imports inspection-plan files into the state held by CSVFeaturesPresenter in three phases:
''' InitializeImportCommon, then ExecuteReadAndProcessCore for reading and ordering, then
''' FinalizeImportCommonAsync for panes and status. StatusBarPresenter, WorkspaceSpacePresenter and
''' i_CSVFileNames are only set by InitializeImportCommon (WorkspaceSpacePresenter also by
''' CreatePresentersAsync when it is missing), so the later phases must not run until it has
''' returned True.
''' </summary>
Public Class ClsImportCSV

#Region "Private Variables"

    ''' <summary>
    ''' Workspace whose _files collection holds the docking panes. InitializeImportCommon sets it
    ''' from its VM_Workspace argument. ExecuteReadAndProcessCore reads BMWImportCVSFileFromComment
    ''' from it for the two operations that take their lines from a comment, so those operations
    ''' need it set first.
    ''' </summary>
    Private WorkspaceSpacePresenter As ViewModel_Workspace

    Private MainWindowPresenter   As ViewModel_MainWindow
    ''' <summary>
    ''' Resolved from CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar during initialization.
    ''' ApplyStatusBarUpdate tests it for Nothing and drops reports until it is set.
    ''' HandleCancellation does not test it, so it only runs after InitializeImportCommon returned
    ''' True.
    ''' </summary>
    Private StatusBarPresenter As ClsStatusBarPresenter

    Private _i_AsyncWorker As BackgroundWorker

    ''' <summary>
    ''' Stamped by ImportTheCSVFilesAsync right before the heavy work starts, after the optional
    ''' auto-load delay.
    ''' </summary>
    Private i_Date1 As Date

    ''' <summary>
    ''' File names accepted by InitializeImportCommon: never Nothing, never empty, and no blank
    ''' entry. ExecuteReadAndProcessCore loops over them whenever CSVFeatures has no InspectionFiles
    ''' attached.
    ''' </summary>
    Private i_CSVFileNames() As String

    ''' <summary>
    ''' Taken from the workspace only in the plan-import branches of InitializeImportCommon.
    ''' ExecuteReadAndProcessCore inserts each file into it for SelectCSVDIALOGIPPFile, an operation
    ''' that always passes through one of those branches first.
    ''' </summary>
    Private i_RecentFiles As RecentFileList

    Private ReadOnly i_PCD As PCDLRN.Application
    Private ReadOnly i_Pp As PCDLRN.PartProgram


    ''' <summary>
    ''' Log file stream, opened with FileMode.Create in InitializeImportCommon, so each import
    ''' truncates the previous log. It is closed there before being reopened and again in
    ''' FinalizeImportCommonAsync. SW wraps it.
    ''' </summary>
    Private FS          As System.IO.FileStream = Nothing
    Private SW          As System.IO.StreamWriter = Nothing
    ''' <summary>
    ''' Set after the file-name validation succeeds. FinalizeImportCommonAsync traces the elapsed
    ''' time of the whole import from it.
    ''' </summary>
    Private DateTimeBefore As DateTime

    ''' <summary>
    ''' Localized activity texts, refreshed by Localize_Messages each time ImportTheCSVFilesAsync
    ''' starts reading. i_sOf comes from the presenter's Localize object, the others from
    ''' s_localizationService by resource key.
    ''' </summary>
    Private i_sOf As String
    Private i_Activity_WritingAutomationCommandsFor As String
    Private i_Activity_SortingFeaturesAndOPRInExecutionOrder As String
    Private i_Activity_MirroringFeaturesAndOPR As String
    Private i_Activity_SortingFeaturesAndOPRBySets As String
    Private i_Activity_CreatingTheExecutionOrderedList As String
    Private i_Activity_AnalyzingTheArmAssignment As String
    Private i_Activity_ProcessingTOLStatements As String
    Private i_Activity_AssigningTGAndTOLStatements As String
    Private i_Activity_AssigningMSTStatements As String

    Private i_Activity_AssigningTXTStatements As String
    Private i_Activity_AssigningFeaturesToTheOperations As String
    Private i_Activity_SortingFeaturesInsideOfOperations As String
    Private i_Activity_AnalyzingSupportedFeaturesAndOperations As String
    Private i_Activity_VerifiyingThatFeaturesAndOperationsExistsOnlyOnce As String
    Private i_Activity_VerifiyingThatStandardPartArePresent As String
    Private i_Activity_VerifiyingThatMSTStatementsAreComplete As String
    Private i_Activity_VerifiyingTheExistenceOfFeaturesThatAreMarkedToMirror As String
    Private i_Activity_VerifiyingThatOPRStatementsAreComplete As String
    Private i_Activity_VerifiyingThatDISTStatementsAreComplete As String
    Private i_Activity_VerifiyingIfFeatureExistsInPP As String
    Private i_Activity_VerifiyingIfFeatureOrOPRWereModified As String
    Private i_Activity_Ready As String

    ''' <summary>
    ''' Language chosen in the settings, captured once per import in InitializeImportCommon.
    ''' </summary>
    Private i_SelectedLanguage As String

    ''' <summary>
    ''' Set to True at the start of ExecuteReadAndProcessCore. The file loops keep it False once
    ''' any file fails, and an unexpected read error sets it to False. CreatePresentersAsync uses it
    ''' to choose between the error pane and the feature panes, and FinalizeImportCommonAsync can
    ''' force it to False.
    ''' </summary>
    Private IsCSVEinlesenOhneFehler As Boolean = False

    ''' <summary>
    ''' View model that owns the features, settings, panes and main window for every step of the
    ''' import. Only the one-argument constructor assigns it. The import methods dereference it
    ''' without a check, so an instance built with the parameterless constructor cannot run an
    ''' import.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

#End Region  ' Private Variables

    ''' <summary>
    ''' Prefix of every MethodName string, which serves as the caption of the message boxes raised
    ''' here.
    ''' </summary>
    Private Const ConstClassName As String = "ClsImportCSV"

    ''' <summary>
    ''' Localized strings for UI labels.
    ''' </summary>
    Private ReadOnly Localize As LocalizeCSV

    ''' <summary>
    ''' Service for localizing UI strings. Can be replaced via SetLocalizationService() for testing.
    ''' Defaults to ResxLocalizationService for production use.
    ''' </summary>
    Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()

#Region "Encapsulate Import Common Code"

    ''' <summary>
    ''' Called by ImportTheCSVFilesAsync when an OperationCanceledException reaches it. In that case
    ''' isSuccess stays False and FinalizeImportCommonAsync is skipped. This method therefore undoes
    ''' what initialization set: it hides both progress bars, clears their texts, resets IsBusy and
    ''' restores the arrow cursor.
    ''' </summary>
    Private Sub HandleCancellation()
        StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Activity_DerVorgangWurdeBeendet
        StatusBarPresenter.Progress.Text = String.Empty
        StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
        ' The second progress bar is optional on the status bar presenter. It is tested for
        ' Nothing here, in ApplyStatusBarUpdate and in FinalizeImportCommonAsync.
        If StatusBarPresenter.ProgressBarTwo IsNot Nothing Then
            StatusBarPresenter.ProgressBarTwo.Visibility = Visibility.Hidden
            StatusBarPresenter.ProgressBarTwo.Text = String.Empty
        End If
        CSVFeaturesPresenter.IsBusy = False
        If CSVFeaturesPresenter.VM_MainWindow IsNot Nothing Then
            CSVFeaturesPresenter.VM_MainWindow.Cursor = Cursors.Arrow
        End If
    End Sub

    ''' <summary>
    ''' Callback of the Progress(Of ClsStatusBarInfo) created in ImportTheCSVFilesAsync. Progress
    ''' captured the UI context when it was constructed, so this runs on the UI thread even for
    ''' reports made from the pool thread. A report is dropped when HasAllDefined is False or the
    ''' status bar is not yet resolved. Two_IsActive selects the mode: the file loops set it, so the
    ''' third of five files gives Two_Maximum 5, Two_Value 3 and Two_Text "3 &lt;of&gt; 5".
    ''' </summary>
    Private Sub ApplyStatusBarUpdate(info As ClsStatusBarInfo)
        If info IsNot Nothing AndAlso info.HasAllDefined AndAlso StatusBarPresenter IsNot Nothing Then
            Try
                ' Check for two-line mode first
                If info.Two_IsActive Then
                    ' Two-line mode: update the optional second progress bar and the main message
                    If StatusBarPresenter.ProgressBarTwo IsNot Nothing Then
                        If StatusBarPresenter.ProgressBarTwo.Visibility <> Visibility.Visible Then
                            StatusBarPresenter.ProgressBarTwo.Visibility = Visibility.Visible
                        End If
                        StatusBarPresenter.ProgressBarTwo.Maximum = info.Two_Maximum
                        StatusBarPresenter.ProgressBarTwo.Value = info.Two_Value
                        StatusBarPresenter.ProgressBarTwo.Text = info.Two_Text
                    End If
                    ' In two-line mode only the main message changes. The first progress bar keeps
                    ' its last value and mode.
                    StatusBarPresenter.Hauptaktivität.Text = info.Message
                Else
                    ' Regular single-line progress mode
                    If StatusBarPresenter.Progress.Visibility <> Visibility.Visible Then
                        StatusBarPresenter.Progress.Visibility = Visibility.Visible
                    End If
                    If StatusBarPresenter.ProgressBar.Visibility <> Visibility.Visible Then
                        StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible
                    End If
                    StatusBarPresenter.ProgressBar.Maximum = info.PGBMaximum
                    StatusBarPresenter.ProgressBar.IsIndeterminate = info.IsIndeterminate
                    ' An indeterminate report leaves Value unchanged and blanks the bar text,
                    ' because there is no count to show.
                    If info.IsIndeterminate Then
                        StatusBarPresenter.Hauptaktivität.Text = info.Message
                        StatusBarPresenter.ProgressBar.Text = String.Empty
                    Else
                        ' A determinate report writes the same "x of y" text to both the bar text
                        ' and the separate Progress field.
                        StatusBarPresenter.Hauptaktivität.Text = info.Message
                        StatusBarPresenter.ProgressBar.Value = info.Value
                        StatusBarPresenter.ProgressBar.Text = info.ProgressMessage
                        StatusBarPresenter.Progress.Text = info.ProgressMessage
                    End If
                End If
            Catch ex As Exception
                ' Fall back to indeterminate if progress bar is already in indeterminate mode or value is invalid
                ' This prevents crashes when switching between different progress modes
                StatusBarPresenter.ProgressBar.IsIndeterminate = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets a custom localization service for testing purposes.
    ''' </summary>
    Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
        ' Nothing is rejected with ArgumentNullException, so this path cannot leave the field
        ' empty. The field is Shared, so the replacement applies to every instance and to every
        ' later import.
        ArgumentNullException.ThrowIfNull(localizationService, "localizationService")
        s_localizationService = localizationService
    End Sub

    ''' <summary>
    ''' Shared initialization logic for the import.
    ''' Returns True if initialization succeeded, False otherwise.
    ''' </summary>
    Private Function InitializeImportCommon(VM_Workspace As ViewModel_Workspace, CSVFileNames() As String,
                                            ByRef _Operation As ENUM_OPERATION, _InspectionFiles As IPP_DMS.ClsInspectionFiles) As Boolean
        ' MethodName is the caption of the message boxes this method raises.
        Dim MethodName As String = $"{ConstClassName} - {NameOf(InitializeImportCommon)}"

        Try
            ' === Early validation: check for empty CSV file array ===
            If CSVFileNames Is Nothing OrElse CSVFileNames.Length = 0 OrElse CSVFileNames.Any(Function(s) String.IsNullOrWhiteSpace(s)) Then
                ' The whole batch is rejected when the array is Nothing, empty, or holds a single
                ' blank entry; for example, {"a.csv", " "} fails. No instance state has changed
                ' yet at this point. The warning goes out through WeakReferenceMessenger, so
                ' whichever recipient is registered for SentMessagboxMessage displays it.
                Dim sentMessagboxMessage As New SentMessagboxMessage("No valid file to import was provided.", MethodName,
                                                                     MessageBoxButton.OK, MessageBoxImage.Warning)
                WeakReferenceMessenger.Default.Send(sentMessagboxMessage)
                ' Reset auto-load timer to prevent re-triggering
                If CSVSettingsPresenter.IsAutoLoadCSV Then
                    CSVSettingsPresenter.IsAutoLoadCSV = False
                End If
                Return False
            End If

            ' Stamped only after validation, so a rejected call leaves the previous timing
            ' untouched.
            DateTimeBefore = DateTime.Now
            ' === End validation ===

            ' === Begin shared initialization ===

            WorkspaceSpacePresenter = VM_Workspace
            ' Until these two fields are assigned, ApplyStatusBarUpdate ignores reports and
            ' HandleCancellation must not be called.
            MainWindowPresenter = CSVFeaturesPresenter.VM_MainWindow
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar

            ' From here on the busy state and wait cursor are set. The driver resets them through
            ' HandleCancellation or FinalizeImportCommonAsync.
            MainWindowPresenter.Cursor = Cursors.Wait
            CSVFeaturesPresenter.IsBusy = True

            ' Without a licence the import stops with False. No message is shown here.
            If Not CSVFeaturesPresenter.IsLizensePresent Then Return False

            ' Part programs in inch units are refused. The check only runs when an active part
            ' program exists, so having no part program open does not block the import.
            If CSVFeaturesPresenter.VM_PCD.ActivePartProgramm IsNot Nothing AndAlso
               CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Units = PCDLRN.UNITTYPE.INCH Then

                Dim msg As String =
                    $"{CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Name}{Environment.NewLine}{Environment.NewLine}The Units type {CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Units} is not supported"

                Dim sentMessagboxMessage As New SentMessagboxMessage(msg, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
                WeakReferenceMessenger.Default.Send(sentMessagboxMessage)

                Return False
            End If

            ' The log folder sits under the local application data folder. It is created when
            ' missing so that the FileStream below can open its file.
            Dim _D1 As New System.IO.DirectoryInfo($"{Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)}\Northwind\CSV-Converter")

            If Not _D1.Exists Then
                _D1.Create()
            End If

            ' Replace collapses any doubled backslash produced by joining the folder and file
            ' name.
            Dim _DateiPfad1 As String = $"{_D1.FullName}\VerifyDistances_CSVImport_Logfile.txt".Replace("\\", "\")

            ' A stream left open by an earlier import is closed first. FileMode.Create then
            ' overwrites the log from the previous run.
            FS?.Close()
            FS = New System.IO.FileStream(_DateiPfad1, System.IO.FileMode.Create)
            SW = New System.IO.StreamWriter(FS)

            ' The distance-verification output of the reader goes through this writer, attached to
            ' the CSVFeatures object that is current at this point.
            CSVFeaturesPresenter.CSVFeatures.StreamWriter_DistancesToSectionCutPlanes = SW

            i_CSVFileNames = CSVFileNames
            i_SelectedLanguage = CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage
            ' Cleared so that only the branches below leave a measured-features presenter.
            ' CreatePresentersAsync tests it for Nothing in the measured-results case.
            CSVFeaturesPresenter.VM_MeasuredFeatures = Nothing

            ' For this company setting, a plain plan import is first probed: the single file is
            ' read once into CSVFeaturesMeasured to learn whether it holds only measured features.
            ' If it does, _Operation is switched. _Operation is ByRef, so the caller's variable
            ' changes too.
            If CSVSettingsPresenter.Firma = ENUM_COMPANIES.BMW Then
                Select Case _Operation
                    Case ENUM_OPERATION.SelectCSVDIALOGIPPFile

                        ' This probe handles exactly one file. More than one file ends the import
                        ' with a localized warning.
                        If i_CSVFileNames.Length > 1 Then
                            CustomMessageBox.Show(Application.Current.MainWindow, s_localizationService.GetString("Message_CSVImportForBMWOnlyOneFileAllowed"), MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Return False
                        End If

                        ' SingleOrDefault cannot fail here: validation guaranteed at least one
                        ' name and the check above at most one.
                        Dim CSVFileName As String = i_CSVFileNames.SingleOrDefault
                        Dim _CSV_File_Info_Fullname As New System.IO.FileInfo(CSVFileName)

                        CSVFeaturesPresenter.CSVFeaturesMeasured = New ProcessINSFile.ClsCSVFeatures(CSVFeaturesPresenter.CSVSettings, CSVFeaturesPresenter.Localize)

                        ' This result only reflects the probe. ExecuteReadAndProcessCore resets
                        ' the flag to True before the real read.
                        IsCSVEinlesenOhneFehler = CSVFeaturesPresenter.CSVFeaturesMeasured.Einlesen_CSVDatei(_CSV_File_Info_Fullname.FullName, CSVFeaturesPresenter.CSVFeaturesMeasured, CSVFeaturesPresenter.VM_CSVSettings._Settings, ENUM_OPERATION.SelectCSVDIALOGIPPFile)

                        ' Switching to ImportBMWCvsWithMeasurementResults makes the Select Case
                        ' below take the measured-results branch. That branch creates the
                        ' measured-features presenter again from the first file.
                        If AreAllBMWMeasuredFeatures() Then

                            _Operation = ENUM_OPERATION.ImportBMWCvsWithMeasurementResults

                            i_RecentFiles = WorkspaceSpacePresenter.VM_RecentFiles
                            CSVFeaturesPresenter.VM_CSVFeatures.Clear()
                            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Clear()
                            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.Clear()
                            CSVFeaturesPresenter.CSVFeatures = New ProcessINSFile.ClsCSVFeatures(CSVFeaturesPresenter.CSVFeatures.CSVSettings, CSVFeaturesPresenter.Localize) With {
                                .InspectionFiles = _InspectionFiles,
                                .CSVFileNames = CSVFileNames
                            }
                            CSVFeaturesPresenter.VM_CSVSettings.IsLastImportIPPDms = False

                            CSVFeaturesPresenter.VM_MeasuredFeatures = New ClsMeasuredFeaturesPresenter(CSVFeaturesPresenter, New System.IO.FileInfo(CSVFileNames.ToList.First))

                            ' Every pane is closed and _files emptied here, without the
                            ' performance-view exception that the plan import below makes.
                            CSVFeaturesPresenter.Close_AllPanes()
                            WorkspaceSpacePresenter._files.Clear()
                        End If

                End Select

            End If

            Select Case _Operation

                Case ENUM_OPERATION.SelectCSVDIALOGIPPFile, ENUM_OPERATION.SelectCSVDIALOGIPPFileONLYCALYPSO, ENUM_OPERATION.CreateFeaturePPFromImportFile

                    ' In performance view the existing panes stay open. Otherwise every pane is
                    ' closed before the new plan is loaded.
                    If Not WorkspaceSpacePresenter.IsPerformanceView Then
                        CSVFeaturesPresenter.Close_AllPanes()
                        WorkspaceSpacePresenter._files.Clear()
                    End If

                    i_RecentFiles = WorkspaceSpacePresenter.VM_RecentFiles

                    CSVFeaturesPresenter.VM_CSVFeatures.Clear()
                    CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Clear()
                    CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.Clear()
                    ' A fresh features object reuses the previous object's settings and carries
                    ' the inspection files and file names. ExecuteReadAndProcessCore checks
                    ' InspectionFiles to choose between in-memory inspection-file content and
                    ' reading the named files.
                    CSVFeaturesPresenter.CSVFeatures = New ProcessINSFile.ClsCSVFeatures(CSVFeaturesPresenter.CSVFeatures.CSVSettings, CSVFeaturesPresenter.Localize) With {
                        .InspectionFiles = _InspectionFiles,
                        .CSVFileNames = CSVFileNames
                    }
                    CSVFeaturesPresenter.VM_CSVSettings.IsLastImportIPPDms = False

                    ' The measured-features presenter is built from the first file name, which
                    ' validation guarantees to exist.
                    CSVFeaturesPresenter.VM_MeasuredFeatures = New ClsMeasuredFeaturesPresenter(CSVFeaturesPresenter, New System.IO.FileInfo(CSVFileNames.ToList.First))

                Case ENUM_OPERATION.ImportBMWCvsWithMeasurementResults
                    CSVFeaturesPresenter.VM_MeasuredFeatures = New ClsMeasuredFeaturesPresenter(CSVFeaturesPresenter, New System.IO.FileInfo(CSVFileNames.ToList.First))

                Case ENUM_OPERATION.ImportDistancesToPlanesForALGCmd

                    ' New features object without InspectionFiles, so ExecuteReadAndProcessCore
                    ' reads the named files for this operation.
                    CSVFeaturesPresenter.CSVFeatures = New ProcessINSFile.ClsCSVFeatures(CSVFeaturesPresenter.CSVFeatures.CSVSettings, CSVFeaturesPresenter.Localize)
                    CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.Clear()

                ' These two operations need no preparation. The current CSVFeatures object is kept
                ' as it is.
                Case ENUM_OPERATION.BMWExportIPPInspectionFile

                Case ENUM_OPERATION.AnalyzeToleranceComments

            End Select

            ' Stored after any switch above. ExecuteReadAndProcessCore and CreatePresentersAsync
            ' branch on this stored value, not on the caller's argument.
            CSVFeaturesPresenter.Operation = _Operation
            ' The application object may be Nothing. Both calls are guarded, and the window is
            ' hidden only when the settings ask for it.
            i_PCD?.Maximize()
            If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible AndAlso i_PCD IsNot Nothing Then i_PCD.Visible = False

            Return True

        Catch ex As Exception
            ' Any failure ends initialization with False, so ImportTheCSVFilesAsync returns
            ' without reading.
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shared file reading and processing logic.
    ''' Contains the file loop (Einlesen_CSVDatei), $SET post-processing, MeasuredFeatures creation,
    ''' and execution order creation.
    ''' </summary>
    ''' <param name="CSVFeaturesToCompare">Optional features object for comparison operations</param>
    Friend Sub ExecuteReadAndProcessCore(CSVFeaturesToCompare As ClsCSVFeatures,
                                         CompareCSVFeaturesList As List(Of ClsCSVFeatures),
                                         cancellationToken As CancellationToken,
                                         progress As IProgress(Of ClsStatusBarInfo))

        ' Cancellation is rethrown so the caller can reset the UI. Any other exception is shown
        ' here, IsCSVEinlesenOhneFehler is set to False, and the caller still runs
        ' FinalizeImportCommonAsync.
        Dim MethodName As String = $"{ConstClassName} - {NameOf(ExecuteReadAndProcessCore)}"

        Try

            ' Starts optimistic. The read loops combine each file's result into the flag, so it
            ' ends True only if every checked read succeeded.
            IsCSVEinlesenOhneFehler = True

            ' Cleared so that CreatePresentersAsync only shows an alignment view built for this
            ' import.
            CSVFeaturesPresenter.ALGCommandsView = Nothing

            Select Case CSVFeaturesPresenter.Operation

                Case ENUM_OPERATION.ShowDifferenceOfTwoIppFormattedFiles, ENUM_OPERATION.ImportINS_AND_CVS_File_AND_CompareWithIpp

                    ' The compare view must exist before the file loop, because the loop appends
                    ' one entry per read file to its InspectionFilesToCompareList.
                    CSVFeaturesPresenter.CompareTwoIppFormattedInspectionFilesView = New ViewModel_CompareTwoIppFormattedInspectionFiles(CSVFeaturesPresenter, CSVFeaturesPresenter.Operation)

            End Select

            ' === Core file processing: read CSV/INS files ===
            Dim i As Integer

            Dim _CSV_File_Info_Fullname As System.IO.FileInfo = Nothing

            ' With inspection files attached, only the Calypso-only operation reads anything in
            ' this block. It reads each file's in-memory Content, and the named files are not
            ' opened.
            If CSVFeaturesPresenter.CSVFeatures.InspectionFiles IsNot Nothing Then
                Select Case CSVFeaturesPresenter.Operation
                    Case ENUM_OPERATION.SelectCSVDIALOGIPPFileONLYCALYPSO

                        ' The loop counts from 1 so that the progress text shows "1 of n". The
                        ' list index is that count minus one.
                        Dim AnzahlInspFiles As Integer = CSVFeaturesPresenter.CSVFeatures.InspectionFiles.NumberOfInspectionFiles
                        For _AnzahlInspFiles As Integer = 1 To AnzahlInspFiles
                            Dim InspectionFile As IPP_DMS.ClsInspectionFile = CSVFeaturesPresenter.CSVFeatures.InspectionFiles.InspectionFileList(_AnzahlInspFiles - 1)    ' The first index startes with 0. So we have to subtrate 1

                            _CSV_File_Info_Fullname = New System.IO.FileInfo(InspectionFile.InspectionFileInfo.FullFileName)

                            ' The second progress line only appears when there is more than one
                            ' inspection file.
                            If AnzahlInspFiles > 1 AndAlso progress IsNot Nothing Then
                                progress.Report(New ClsStatusBarInfo(0, True) With {
                                    .Message = CSVFeaturesPresenter.Localize.Activity.Activity_LeseMessprogramme,
                                    .Two_IsActive = True,
                                    .Two_Maximum = AnzahlInspFiles,
                                    .Two_Value = _AnzahlInspFiles,
                                    .Two_Text = $"{_AnzahlInspFiles} {CSVFeaturesPresenter.Localize.Activity.Activity_Of} {AnzahlInspFiles}"
                                })
                            End If

                            ' A failed inspection file keeps IsCSVEinlesenOhneFehler False for
                            ' the files after it.
                            IsCSVEinlesenOhneFehler = CSVFeaturesPresenter.CSVFeatures.Einlesen_VonStringList(_CSV_File_Info_Fullname, InspectionFile.Content, CSVFeaturesPresenter.CSVFeatures, ENUM_OPERATION.SelectCSVDIALOGIPPFileONLYCALYPSO, progress, cancellationToken) AndAlso IsCSVEinlesenOhneFehler
                        Next

                End Select
            Else

                ' i is the 1-based position of the file, used only for the second progress line.
                i = 0
                Dim AnzahlCSVFiles As Integer = i_CSVFileNames.Length

                For Each CSVFile As String In i_CSVFileNames
                    _CSV_File_Info_Fullname = New System.IO.FileInfo(CSVFile)
                    i += 1
                    If AnzahlCSVFiles > 1 AndAlso progress IsNot Nothing Then
                        progress.Report(New ClsStatusBarInfo(0, True) With {
                            .Message = CSVFeaturesPresenter.Localize.Activity.Activity_LeseMessprogramme,
                            .Two_IsActive = True,
                            .Two_Maximum = AnzahlCSVFiles,
                            .Two_Value = i,
                            .Two_Text = $"{i} {CSVFeaturesPresenter.Localize.Activity.Activity_Of} {AnzahlCSVFiles}"
                        })
                    End If

                    Select Case CSVFeaturesPresenter.Operation

                        ' Every company value takes the Case Else path, so all companies are
                        ' handled alike here.
                        Case ENUM_OPERATION.SelectCSVDIALOGIPPFile, ENUM_OPERATION.SelectCSVDIALOGIPPFileONLYCALYPSO, ENUM_OPERATION.ImportDistancesToPlanesForALGCmd
                            Select Case CSVSettingsPresenter.Firma
                                Case Else

                                    ' Only .csv and .txt files are read. Any other extension is
                                    ' skipped and leaves the flag unchanged, though the settings
                                    ' below are still updated.
                                    Select Case _CSV_File_Info_Fullname.Extension.ToLower
                                        Case ".csv", ".txt"
                                            ' The read call stands left of AndAlso, so every file
                                            ' is read even after an earlier failure. For example,
                                            ' results True, False, True leave the flag False.
                                            IsCSVEinlesenOhneFehler = CSVFeaturesPresenter.CSVFeatures.Einlesen_CSVDatei(_CSV_File_Info_Fullname.FullName, CSVFeaturesPresenter.CSVFeatures, CSVFeaturesPresenter.VM_CSVSettings._Settings, ENUM_OPERATION.SelectCSVDIALOGIPPFile, progress, cancellationToken) AndAlso IsCSVEinlesenOhneFehler
                                            ' Cancellation is checked right after each read,
                                            ' before the settings and recent-file list are
                                            ' touched.
                                            cancellationToken.ThrowIfCancellationRequested()
                                    End Select

                                    ' For a plain plan import the directory and last file are
                                    ' saved to the settings after each file. With several files,
                                    ' the last one wins.
                                    If CSVFeaturesPresenter.Operation = ENUM_OPERATION.SelectCSVDIALOGIPPFile Then
                                        CSVFeaturesPresenter.CSVFeatures.LastCSVFileDir = _CSV_File_Info_Fullname.DirectoryName
                                        My.Settings.sLastSelectedCSVFile = _CSV_File_Info_Fullname.FullName
                                        My.Settings.sLastSelectedCSVFileDirectory = _CSV_File_Info_Fullname.DirectoryName
                                        My.Settings.Save()
                                        i_RecentFiles.InsertFile(CSVFile)
                                    End If
                            End Select

                        Case ENUM_OPERATION.ImportBMWCvsWithMeasurementResults
                            Select Case CSVSettingsPresenter.Firma
                                Case Else

                                    ' The measured list is emptied before each file is read. With
                                    ' several files, only the last file's measurements remain.
                                    CSVFeaturesPresenter.CSVFeatures.AllMeasuredFeatures.Clear()

                                    CSVFeaturesPresenter.CSVFeatures.Einlesen_CSVDatei(_CSV_File_Info_Fullname.FullName, CSVFeaturesPresenter.CSVFeatures, CSVFeaturesPresenter.VM_CSVSettings._Settings, CSVFeaturesPresenter.Operation, progress, cancellationToken)

                            End Select

                        Case ENUM_OPERATION.MergeTwoIppFormattedFiles_WithGPN

                            ' Reads into the caller's separate features object, so the plan held
                            ' by CSVFeaturesPresenter stays untouched. ImportTheCSVFilesAsync
                            ' passes a new ClsCSVFeatures here.
                            CSVFeaturesToCompare.Einlesen_CSVDatei(_CSV_File_Info_Fullname.FullName, CSVFeaturesToCompare, CSVFeaturesPresenter.VM_CSVSettings._Settings, ENUM_OPERATION.MergeTwoIppFormattedFiles_WithGPN, progress, cancellationToken)

                        Case ENUM_OPERATION.CreateFeaturePPFromImportFile

                            ' For this operation the lines come from the workspace's comment-based
                            ' import rather than from disk. The file name still labels the read.
                            CSVFeaturesPresenter.CSVFeatures.ImportLinesFromCSVFileList = WorkspaceSpacePresenter.BMWImportCVSFileFromComment.CSVFileLines
                            CSVFeaturesPresenter.CSVFeatures.Einlesen_CSVDatei(_CSV_File_Info_Fullname.FullName, CSVFeaturesPresenter.CSVFeatures, CSVFeaturesPresenter.VM_CSVSettings._Settings, ENUM_OPERATION.CreateFeaturePPFromImportFile, progress, cancellationToken)

                        Case ENUM_OPERATION.ShowDifferenceOfTwoIppFormattedFiles

                            ' Einlesen_CSVDatei() modfies the members of CSVFeatures and thats why we have to use a new instance of ClsCSVFeatures here
                            Dim TempCSVFeatures As New ClsCSVFeatures(CSVFeaturesPresenter.VM_CSVSettings._Settings, CSVFeaturesPresenter.Localize)

                            ' Each compared file gets its own features object and its own entry in
                            ' both CompareCSVFeaturesList and the compare view.
                            TempCSVFeatures.Einlesen_CSVDatei(_CSV_File_Info_Fullname.FullName, TempCSVFeatures, CSVFeaturesPresenter.VM_CSVSettings._Settings, ENUM_OPERATION.SelectCSVDIALOGIPPFile, progress, cancellationToken)
                            CompareCSVFeaturesList.Add(TempCSVFeatures)

                            Dim tempInspectionFilesToCompare As New ViewModel_InspectionFileToCompare(CSVFeaturesPresenter, TempCSVFeatures, _CSV_File_Info_Fullname, CSVFeaturesPresenter.Operation)
                            CSVFeaturesPresenter.CompareTwoIppFormattedInspectionFilesView.InspectionFilesToCompareList.Add(tempInspectionFilesToCompare)

                        Case ENUM_OPERATION.ImportINS_AND_CVS_File_AND_CompareWithIpp

                            ' Each file yields two entries. The first comes from the comment-based
                            ' lines and is labelled with the INS file info; the second comes from
                            ' reading the file itself and carries its own info. One file thus
                            ' gives two entries to compare.
                            Dim TempCSVFeatures As New ClsCSVFeatures(CSVFeaturesPresenter.VM_CSVSettings._Settings, CSVFeaturesPresenter.Localize)

                            Dim _Ins_File_Info_Fullname As New System.IO.FileInfo(WorkspaceSpacePresenter.BMWImportCVSFileFromComment.FullFileName)

                            TempCSVFeatures.ImportLinesFromCSVFileList = WorkspaceSpacePresenter.BMWImportCVSFileFromComment.CSVFileLines
                            TempCSVFeatures.Einlesen_CSVDatei(_CSV_File_Info_Fullname.FullName, TempCSVFeatures, CSVFeaturesPresenter.VM_CSVSettings._Settings, ENUM_OPERATION.CreateFeaturePPFromImportFile, progress, cancellationToken)

                            CompareCSVFeaturesList.Add(TempCSVFeatures)

                            Dim tempInspectionFilesToCompare As New ViewModel_InspectionFileToCompare(CSVFeaturesPresenter, TempCSVFeatures, _Ins_File_Info_Fullname, CSVFeaturesPresenter.Operation)
                            CSVFeaturesPresenter.CompareTwoIppFormattedInspectionFilesView.InspectionFilesToCompareList.Add(tempInspectionFilesToCompare)

                            TempCSVFeatures = New ClsCSVFeatures(CSVFeaturesPresenter.VM_CSVSettings._Settings, CSVFeaturesPresenter.Localize)
                            TempCSVFeatures.Einlesen_CSVDatei(_CSV_File_Info_Fullname.FullName, TempCSVFeatures, CSVFeaturesPresenter.VM_CSVSettings._Settings, ENUM_OPERATION.SelectCSVDIALOGIPPFile, progress, cancellationToken)

                            CompareCSVFeaturesList.Add(TempCSVFeatures)

                            tempInspectionFilesToCompare = New ViewModel_InspectionFileToCompare(CSVFeaturesPresenter, TempCSVFeatures, _CSV_File_Info_Fullname, CSVFeaturesPresenter.Operation)
                            CSVFeaturesPresenter.CompareTwoIppFormattedInspectionFilesView.InspectionFilesToCompareList.Add(tempInspectionFilesToCompare)

                    End Select

                    ' Checked after every file for every operation, so a cancel stops the loop
                    ' between files.
                    cancellationToken.ThrowIfCancellationRequested()
                Next
            End If

            ' === End core file processing ===

            ' === $SET post-processing: convert dictionary to list ===

            If CSVFeaturesPresenter.CSVFeatures.AreDuplicateFeaturesPresentInTheCSVFiles Then
                ' When duplicates were flagged, the combined list is rebuilt from the dictionary
                ' values, which hold one feature per key.
                CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperations = New ICSVFeatures(CSVFeaturesPresenter.CSVFeatures.FeaturesDictionary.Values.ToList)
            End If

            ' === End $SET post-processing ===

            ' === Execution order creation: create ordered lists for various operations ===

            Select Case CSVFeaturesPresenter.Operation
                ' Only these operations get ordered lists. The measured-results case filters the
                ' list instead, and the export and analysis cases leave it as read.
                Case ENUM_OPERATION.SelectCSVDIALOGIPPFile, ENUM_OPERATION.SelectCSVDIALOGIPPFileONLYCALYPSO, ENUM_OPERATION.CreateFeaturePPFromImportFile, ENUM_OPERATION.ImportDistancesToPlanesForALGCmd

                    ' Abarbeiten der Features:   AllCSVFeaturesAndOperations => TestplanWithOperations(bereich) => Sorting => AllCSVFeaturesAndOperationsInExecutionOrder
                    ' Aus AllCSVFeaturesAndOperationsInExecutionOrder wird dann der FeaturePanel erstellt.

                    ' Create the ordered lists
                    CSVFeaturesPresenter.CSVFeatures.Create_TheExecutionOrderedLists(cancellationToken, progress)

                Case ENUM_OPERATION.ImportBMWCvsWithMeasurementResults
                    ' Keeps only the measured features of the combined list.
                    CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperations = CSVFeaturesPresenter.CSVFeatures.FilterTheMeasuredFeatures(CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperations)

                Case ENUM_OPERATION.BMWExportIPPInspectionFile, ENUM_OPERATION.AnalyzeToleranceComments
                    ' CreatePresentersAsync wird später ausgeführt

            End Select

            ' === End execution order creation ===



            ' === $SET post-processing: verify all OPR are defined completely ===

            Select Case CSVFeaturesPresenter.Operation
                Case ENUM_OPERATION.SelectCSVDIALOGIPPFile, ENUM_OPERATION.CreateFeaturePPFromImportFile, ENUM_OPERATION.ImportDistancesToPlanesForALGCmd
                    ' OPR completeness is checked for these three operations only; the
                    ' Calypso-only import skips it.
                    CSVFeaturesPresenter.CSVFeatures.Verify_ThatAllOPRAreDefinedCompletely(progress, cancellationToken)

            End Select
            cancellationToken.ThrowIfCancellationRequested()


            ' === End: verify all OPR are defined completely ===


            ' === MeasuredFeatures creation: create ViewModel_MeasuredFeature items for ImportBMWCvsWithMeasurementResults ===

            Select Case CSVFeaturesPresenter.Operation
                Case ENUM_OPERATION.ImportBMWCvsWithMeasurementResults
                    ' One status object is reused for every item. Only its progress message and
                    ' position change between reports.
                    Dim statusBarInfo As New ClsStatusBarInfo(CSVFeaturesPresenter.CSVFeatures.AllMeasuredFeatures.Count, True) With {
                        .IsIndeterminate = False,
                        .Message = CSVFeaturesPresenter.Localize.Activity.Activity_ImportBWMIppFileWithMeasurementResults
                    }
                    Dim _Max As Integer = CSVFeaturesPresenter.CSVFeatures.AllMeasuredFeatures.Count
                    For Each Item As ICSVFeature In CSVFeaturesPresenter.CSVFeatures.AllMeasuredFeatures
                        If Item.IsMeasuredFeature Then
                            CSVFeaturesPresenter.VM_MeasuredFeatures.Add(New ViewModel_MeasuredFeature(Item, CSVFeaturesPresenter.VM_MeasuredFeatures))
                        End If
                        cancellationToken.ThrowIfCancellationRequested()
                        ' The position comes from IndexOf, so the third of 200 items reports "3 of
                        ' 200". Items whose IsMeasuredFeature is False still advance the count.
                        Dim _Value As Integer = CSVFeaturesPresenter.CSVFeatures.AllMeasuredFeatures.IndexOf(Item) + 1
                        statusBarInfo.ProgressMessage = $"{_Value} {Localize.Activity.Activity_Of} {_Max}"
                        statusBarInfo.ReportProgressAbsoluteInUpdateInterval(progress, _Value, _Max)
                        If progress IsNot Nothing Then progress.Report(statusBarInfo)
                    Next

                Case ENUM_OPERATION.MergeTwoIppFormattedFiles_WithGPN
                    ' The merge operation orders the compare object separately and hands it to the
                    ' presenter for later use.
                    CSVFeaturesToCompare.Create_TheExecutionOrderedLists(cancellationToken, progress)
                    CSVFeaturesPresenter.CSVFeaturesToCompare = CSVFeaturesToCompare

            End Select


            ' === End: create ViewModel_MeasuredFeature items for ImportBMWCvsWithMeasurementResults ===


            cancellationToken.ThrowIfCancellationRequested()

        Catch ex As OperationCanceledException
            ' Let cancellation propagate up to the caller (ImportTheCSVFilesAsync will catch it)
            Throw
        Catch ex As Exception
            ' Any other error marks the read as failed. The method then returns normally, so the
            ' driver still finalizes, and CreatePresentersAsync can show the error pane.
            IsCSVEinlesenOhneFehler = False
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region


#Region "Async MVVM Read: Properties"

    Public Property AsyncWorker As BackgroundWorker
        Get
            Return _i_AsyncWorker
        End Get
        Set(value As BackgroundWorker)
            _i_AsyncWorker = value
        End Set
    End Property

    ''' <summary>
    ''' Read through to CSVFeaturesPresenter each time, so a replaced settings view model is seen at
    ''' once.
    ''' </summary>
    Public ReadOnly Property CSVSettingsPresenter() As ViewModel_Settings
        Get
            Return CSVFeaturesPresenter.VM_CSVSettings
        End Get
    End Property


#End Region ' Async MVVM Read: Properties


#Region "New"

    ''' <summary>
    ''' Leaves CSVFeaturesPresenter and Localize as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Binds the import to one presenter for its whole life. If the argument is Nothing, reading
    ''' Localize throws, the message box is shown, and the instance stays without a presenter.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

        Dim MethodName As String = $"{ConstClassName} - Sub New()"

        Try

            CSVFeaturesPresenter = _CSVFeaturesPresenter
            ' Localize is copied once here. A later change of the presenter's Localize object is
            ' not seen through this field.
            Localize = CSVFeaturesPresenter.Localize

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region ' New

#Region "Measured Features"

    ''' <summary>
    ''' Returns True if every feature of the measured import is a measured feature.
    ''' </summary>
    Public Function AreAllBMWMeasuredFeatures() As Boolean

        ' The null-conditional chain yields Nothing when the presenter, the measured features
        ' object or its list is missing.
        Dim features As ICSVFeatures = CSVFeaturesPresenter?.CSVFeaturesMeasured?.AllCSVFeaturesAndOperations

        ' An empty or missing list counts as False. Without this check, All over an empty list
        ' would return True.
        If features Is Nothing OrElse features.Count = 0 Then
            Return False
        End If

        ' Each item is inspected by reflection in a fixed order: first the measured-feature
        ' property, then its backing field by name, then IsMeasuredFeature. The first member found
        ' decides. An item with none of them counts as False, and All stops at the first False
        ' item.
        Return features.Cast(Of Object)().All(Function(it)
                                                  Dim itemType As Type = it.GetType()
                                                  ' NonPublic is included so that private members are
                                                  ' found as well.
                                                  Dim prop As PropertyInfo = itemType.GetProperty("IsBMWMeasuredFeature", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                                                  If prop IsNot Nothing Then
                                                      ' Convert.ToBoolean returns False for a Nothing
                                                      ' value, so an unset value counts as not measured.
                                                      Return Convert.ToBoolean(prop.GetValue(it, Nothing))
                                                  End If
                                                  Dim field As FieldInfo = itemType.GetField("_IsBMWMeasuredFeature", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                                                  If field IsNot Nothing Then
                                                      Return Convert.ToBoolean(field.GetValue(it))
                                                  End If
                                                  Dim measuredProp As PropertyInfo = itemType.GetProperty("IsMeasuredFeature", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                                                  If measuredProp IsNot Nothing Then
                                                      Return Convert.ToBoolean(measuredProp.GetValue(it, Nothing))
                                                  End If
                                                  Return False
                                              End Function)

    End Function

#End Region ' Measured Features

#Region "Localize"

    ''' <summary>
    ''' Refreshes the cached activity texts at the start of each import. The strings come by key
    ''' from s_localizationService, so a service set through SetLocalizationService supplies them.
    ''' On failure, the texts read before the error keep their new values and the rest keep the old
    ''' ones.
    ''' </summary>
    Private Sub Localize_Messages()

        Try
            i_sOf = CSVFeaturesPresenter.Localize.Activity.Message_Of
            i_Activity_WritingAutomationCommandsFor = s_localizationService.GetString("Activity_WritingAutomationCommandsFor")
            i_Activity_SortingFeaturesAndOPRInExecutionOrder = s_localizationService.GetString("Activity_SortingFeaturesAndOPRInExecutionOrder")
            i_Activity_MirroringFeaturesAndOPR = s_localizationService.GetString("Activity_MirroringFeaturesAndOPR")
            i_Activity_SortingFeaturesAndOPRBySets = s_localizationService.GetString("Activity_SortingFeaturesAndOPRBySets")
            i_Activity_CreatingTheExecutionOrderedList = s_localizationService.GetString("Activity_CreatingTheExecutionOrderedList")
            i_Activity_AnalyzingTheArmAssignment = s_localizationService.GetString("Activity_AnalyzingTheArmAssignment")
            i_Activity_ProcessingTOLStatements = s_localizationService.GetString("Activity_ProcessingTOLStatements")
            i_Activity_AssigningTGAndTOLStatements = s_localizationService.GetString("Activity_AssigningTGAndTOLStatements")
            i_Activity_AssigningMSTStatements = s_localizationService.GetString("Activity_AssigningMSTStatements")
            i_Activity_AssigningTXTStatements = s_localizationService.GetString("Activity_AssigningTXTStatements")
            i_Activity_AssigningFeaturesToTheOperations = s_localizationService.GetString("Activity_AssigningFeaturesToTheOperations")
            i_Activity_SortingFeaturesInsideOfOperations = s_localizationService.GetString("Activity_SortingFeaturesInsideOfOperations")
            i_Activity_AnalyzingSupportedFeaturesAndOperations = s_localizationService.GetString("Activity_AnalyzingSupportedFeaturesAndOperations")
            i_Activity_VerifiyingThatFeaturesAndOperationsExistsOnlyOnce = s_localizationService.GetString("Activity_VerifiyingThatFeaturesAndOperationsExistsOnlyOnce")
            i_Activity_VerifiyingThatStandardPartArePresent = s_localizationService.GetString("Activity_VerifiyingThatStandardPartArePresent")
            i_Activity_VerifiyingThatMSTStatementsAreComplete = s_localizationService.GetString("Activity_VerifiyingThatMSTStatementsAreComplete")
            i_Activity_VerifiyingTheExistenceOfFeaturesThatAreMarkedToMirror = s_localizationService.GetString("Activity_VerifiyingTheExistenceOfFeaturesThatAreMarkedToMirror")
            i_Activity_VerifiyingThatOPRStatementsAreComplete = s_localizationService.GetString("Activity_VerifiyingThatOPRStatementsAreComplete")
            i_Activity_VerifiyingThatDISTStatementsAreComplete = s_localizationService.GetString("Activity_VerifiyingThatDISTStatementsAreComplete")
            i_Activity_VerifiyingIfFeatureExistsInPP = s_localizationService.GetString("Activity_VerifiyingIfFeatureExistsInPP")
            i_Activity_VerifiyingIfFeatureOrOPRWereModified = s_localizationService.GetString("Activity_VerifiyingIfFeatureOrOPRWereModified")
            i_Activity_Ready = s_localizationService.GetString("Activity_Ready")
        Catch ex As Exception
            ' A literal caption, unlike the MethodName captions used elsewhere in this class.
            CustomMessageBox.Show(ex.Message, "Module_ImportCSV - Localize_Messages()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region ' Localize

End Class
