' Four lazily built async commands that all end in ImportCSV.ImportTheCSVFilesAsync with the
' shared workspace, each with a different operation and file source: a file dialog for import or
' compare, the stored recent list, or a file found through a comment in the active part program.
' Each command gets a cancellation token from BeginImportOperation before it awaits the import.
' Cancellation is only traced, and any other exception is shown in an error dialog. Only the
' dialog import and the comment import set IsCSVFileImported and replace
' VM_CSVSettings.ImportedCSVFileList, and they do so only after the await completes.
Option Compare Text
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Common.BasisKlassen.RelayCommand
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Presentation.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports PCDLRN

Namespace ViewModel
Partial Public Class ViewModel_CSVFeatures
    Inherits ViewModelBaseCommon
    Implements IDisposable, INotifyPropertyChanged


    ''' <summary>
    ''' Command_ImportCSV
    ''' </summary>
    Public ReadOnly Property Command_ImportCSV As AsyncRelayCommand
        Get
            ' The command is created on first access and cached in the backing field, so every
            ' binding and caller gets the same instance and the same always-true CanExecute.
            If _Command_ImportCSV Is Nothing Then
                _Command_ImportCSV = New AsyncRelayCommand(
                    Async Function() As Threading.Tasks.Task
                        ' This name is the prefix for trace output and the caption of the error
                        ' dialog below.
                        Dim csFunktionName = $"{ConstClassName} - {NameOf(Command_ImportCSV)}"
                        Try
                            System.Diagnostics.Trace.WriteLine(csFunktionName)
                            ' letzte Einstellungen sichern
                            My.Settings.Save()
                            ' im Settings-File kann ein anderer Pfad eingetragen sein als vorhanden 
                            Dim dirInfo As DirectoryInfo = Nothing
                            ' dirInfo stays Nothing when the stored directory is empty or no
                            ' longer exists, so the dialog then opens without a preset folder.
                            Dim sPathSelectedFile = My.Settings.sLastSelectedCSVFileDirectory
                            If sPathSelectedFile <> String.Empty Then
                                Dim directoryInfo = New DirectoryInfo(sPathSelectedFile)
                                If directoryInfo.Exists Then
                                    dirInfo = directoryInfo
                                End If
                            End If
                            ' Only these three companies may pick several files at once; every
                            ' other company gets a single-file dialog.
                            Dim multipleCsvFiles As Boolean = False
                            Dim csHeader As String
                            Select Case VM_CSVSettings.Firma
                                Case ENUM_COMPANIES.INSP, ENUM_COMPANIES.INSPLASER, ENUM_COMPANIES.DRAVANIX
                                    multipleCsvFiles = True
                            End Select
                            ' The default title is used for every company except BMWIPP, which
                            ' replaces it in the Select below.
                            csHeader = Localize.Title.OpenCSVFile_DCA3
                            Select Case VM_CSVSettings.Firma
                                Case ENUM_COMPANIES.BMWIPP
                                    csHeader = Localize.Title.OpenCSVFile_BMWIPP
                            End Select
                            ' The dialog's result decides everything that follows; an empty list
                            ' skips the import and leaves all settings untouched.
                            Dim selectedCsvFiles As IReadOnlyList(Of FileInfo) = s_fileDialogService.PickOpenFiles(New FileDialogOptions() With {
                                                                           .Title = csHeader,
                                                                           .InitialDirectory = dirInfo,
                                                                           .DefaultExtension = "csv",
                                                                           .LegacyFilter = s_localizationService.GetString("odlgImportSOL_Filter"),
                                                                           .EnsureFileExists = True,
                                                                           .Multiselect = multipleCsvFiles
                                                                       })
                            If selectedCsvFiles.Count > 0 Then
                                ' The flag is cleared before the import starts, so it stays
                                ' cleared even if the import is later cancelled or fails.
                                VM_CSVSettings.IsLastImportIPPDms = False
                                ' The token from BeginImportOperation is passed into the import; a
                                ' cancellation surfaces as OperationCanceledException and lands in
                                ' the first Catch.
                                Dim ct = BeginImportOperation()
                                Dim csvFileArray As String() =
                                    selectedCsvFiles.Select(Function(f) f.FullName).ToArray()
                                ' ConfigureAwait(True) resumes on the captured context, which the
                                ' following property assignments on the view models rely on.
                                Await ImportCSV.ImportTheCSVFilesAsync(VM_AvalonWorkspace, csvFileArray, ENUM_OPERATION.IMPORT, Nothing, ct).ConfigureAwait(True)
                                ' This line and the list update are reached only when the await
                                ' finishes without an exception, so a cancelled or failed import
                                ' leaves both as they were.
                                IsCSVFileImported = True
                                ' --- Liste der importierten CSV-Files im VM setzen (erst nach erfolgreichem Import) ---
                                Dim fileList As New Collections.Generic.List(Of String)()
                                ' The stored list keeps the dialog's order and full paths; picking
                                ' a.csv and b.csv in C:\Data stores "C:\Data\a.csv" and
                                ' "C:\Data\b.csv".
                                For Each csvFileInfo As FileInfo In selectedCsvFiles
                                    fileList.Add(csvFileInfo.FullName)
                                Next
                                ' The previous list is replaced as a whole, not merged.
                                VM_CSVSettings.ImportedCSVFileList = fileList
                                ' --- ende Liste der importierten CSV-Files -------------------------------------------
                            End If
                        Catch ex As OperationCanceledException
                            ' Cancellation is treated as a normal outcome: it is traced, but no
                            ' dialog is shown.
                            System.Diagnostics.Trace.WriteLine($"{csFunktionName} - Operation abgebrochen")
                        Catch ex As Exception
                            ' Any other failure is reported with the exception message and the
                            ' command name as caption; the exception is not rethrown.
                            s_dialogService.ShowError(ex.Message, csFunktionName)
                        End Try
                    End Function,
                    Function() True
                    )
            End If
            Return _Command_ImportCSV
        End Get
    End Property

    ''' <summary>
    ''' Command_ImportRecent
    ''' Importiert die zuletzt verwendeten CSV-Dateien.
    ''' Die Pfade werden aus VM_CSVSettingsTELRILIN.SettingsPresenter.ImportedCSVFileList geholt,
    ''' importiert werden nur die Dateien, die noch vorhanden sind.
    ''' </summary>
    Public ReadOnly Property Command_ImportRecent As AsyncRelayCommand
        Get
            ' Cached like the other commands; its CanExecute is always True.
            If _Command_ImportRecent Is Nothing Then
                _Command_ImportRecent = New AsyncRelayCommand(
                    Async Function() As Threading.Tasks.Task
                        Dim csFunktionName As String = $"{ConstClassName} - {NameOf(Command_ImportRecent)}"
                        Try
                            ' The wait cursor is reset in Finally, so it returns to the arrow on
                            ' success, cancellation and error alike.
                            VM_MainWindow.Cursor = Cursors.Wait
                            System.Diagnostics.Trace.WriteLine(csFunktionName)
                            ' Hole alle importierten CSV-Dateien aus SettingsPresenter
                            Dim oldImportedList = VM_CSVSettingsTELRILIN.SettingsPresenter.ImportedCSVFileList
                            If oldImportedList.Count > 0 Then
                                Dim validFiles As New List(Of String)
                                For Each csvFilePath As String In oldImportedList
                                    ' Empty entries and files that no longer exist are dropped;
                                    ' with three stored paths of which one was deleted, two are
                                    ' imported.
                                    If Not String.IsNullOrEmpty(csvFilePath) AndAlso File.Exists(csvFilePath) Then
                                        validFiles.Add(csvFilePath)
                                    End If
                                Next

                                Dim csvFileArray As String() = validFiles.ToArray()
                                Dim ct = BeginImportOperation()
                                ' The stored list and IsCSVFileImported are not changed by this
                                ' command.
                                Await ImportCSV.ImportTheCSVFilesAsync(VM_AvalonWorkspace, csvFileArray, ENUM_OPERATION.IMPORT, Nothing, ct).ConfigureAwait(True)
                            End If
                        Catch ex As OperationCanceledException
                            System.Diagnostics.Trace.WriteLine($"{csFunktionName} - Operation abgebrochen")
                        Catch ex As Exception
                            s_dialogService.ShowError(ex.Message, csFunktionName)
                        Finally
                            VM_MainWindow.Cursor = Cursors.Arrow
                        End Try
                    End Function,
                    Function() True
                    )
            End If
            Return _Command_ImportRecent
        End Get
    End Property

    ''' <summary>Command_ImportFromIppCSVComment.<para/>
    ''' IPP Programm importieren<para/>
    ''' Import aller G-Befehle
    ''' </summary>
    Public ReadOnly Property Command_ImportFromIppCSVComment As AsyncRelayCommand
        Get
            If _Command_ImportFromIppCSVComment Is Nothing Then
                _Command_ImportFromIppCSVComment = New AsyncRelayCommand(
                    Async Function() As Threading.Tasks.Task
                        Dim csFunktionName = $"{ConstClassName} - {NameOf(Command_ImportFromIppCSVComment)}"
                        Try
                            ' letzte Einstellungen sichern
                            My.Settings.Save()
                            ' The license check comes after the settings are saved and returns
                            ' without importing when it fails.
                            If Not IsLizensePresent() Then Return
                            ' Import des IPP-Programms
                            Dim ippImporter As New ClsImportBMWIppFileFromComment(VM_AvalonWorkspace)
                            ippImporter.Sub_ImportBMWIppFileFromComment(VM_AvalonWorkspace)
                            Dim csvFiles As New Generic.List(Of String)
                            If Not VM_AvalonWorkspace.BMWImportCVSFileFromComment.FullFileName Is Nothing Then
                                csvFiles.Add(VM_AvalonWorkspace.BMWImportCVSFileFromComment.FullFileName)
                            End If
                            ' Without a file name the command returns before BeginImportOperation,
                            ' so neither the import flag nor the stored list changes.
                            If csvFiles.Count = 0 Then
                                Return
                            End If

                            Dim ct = BeginImportOperation()
                            ' The same import routine runs here with the IPP_COMMENTLINE operation
                            ' instead of IMPORT.
                            Await ImportCSV.ImportTheCSVFilesAsync(VM_AvalonWorkspace, csvFiles.ToArray(), ENUM_OPERATION.IPP_COMMENTLINE, Nothing, ct).ConfigureAwait(True)
                            IsCSVFileImported = True
                            ' The stored list is replaced by the single path taken from the
                            ' comment.
                            VM_CSVSettings.ImportedCSVFileList = csvFiles
                        Catch ex As OperationCanceledException
                            System.Diagnostics.Trace.WriteLine($"{csFunktionName} - Operation abgebrochen")
                        Catch ex As Exception
                            s_dialogService.ShowError(ex.Message, csFunktionName)
                        End Try
                    End Function,
                    Function()
                        ' CanExecute clears the field on every evaluation and fills it again only
                        ' when the label is found, so a stale command object never survives a
                        ' failed check.
                        cmdIppFormattedCSVFileContentComment = Nothing
                        ' AndAlso short-circuits, so each link of the chain is tested for Nothing
                        ' before the next is dereferenced; any missing link falls through to
                        ' False.
                        If VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible AndAlso VM_PCD.PCD IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram IsNot Nothing Then
                            Dim pcdCommands = VM_PCD.PCD.ActivePartProgram.Commands
                            ' The command carrying the embedded IPP CSV label is looked up by
                            ' name; a missing label leaves the field Nothing and the command
                            ' disabled.
                            cmdIppFormattedCSVFileContentComment = pcdCommands.Item(Common.BMWExportIpp.BMWIppExport.BMWImbeddedIppCSVFileLabel)
                            If cmdIppFormattedCSVFileContentComment IsNot Nothing Then
                                ' Next is called on the found command, and the IsComment test
                                ' below applies to that command object after the call.
                                cmdIppFormattedCSVFileContentComment.Next()
                                Dim commandWrapper = New Common.PCDWrapper.ClsCommandWrapper(cmdIppFormattedCSVFileContentComment, Nothing)
                                ' The command is enabled only when that object is a comment and
                                ' the selected company is BMWIPP.
                                If cmdIppFormattedCSVFileContentComment.IsComment AndAlso VM_CSVSettings.Firma = ENUM_COMPANIES.BMWIPP Then
                                    Return True
                                End If
                            End If
                        End If
                        ' Reached for every failed condition, including no accessible PCD, no
                        ' active part program or a non-BMWIPP company.
                        Return False
                    End Function
                    )
            End If
            Return _Command_ImportFromIppCSVComment
        End Get
    End Property

    ''' <summary>
    ''' Command_CompareTwoCSVFiles
    ''' Vergleich der Inhalte der ausgewählten CSV-Dateien 
    ''' Dazu wird die älteste der ausgewählten Dateien importiert
    ''' und die neuste (Abfrage) verglichen
    ''' </summary>
    Public ReadOnly Property Command_CompareTwoCSVFiles As AsyncRelayCommand
        Get
            If _Command_CompareTwoCSVFiles Is Nothing Then
                _Command_CompareTwoCSVFiles = New AsyncRelayCommand(
                    Async Function() As Threading.Tasks.Task
                        Dim csFunktionName = $"{ConstClassName} - {NameOf(Command_CompareTwoCSVFiles)}"
                        Try
                            ' letzte Einstellungen sichern
                            My.Settings.Save()
                            ' As with the comment import, no license means a silent return before
                            ' any dialog opens.
                            If Not IsLizensePresent() Then Return
                            ' im Settings-File kann ein anderer Pfad eingetragen sein als vorhanden 
                            Dim dirInfo As DirectoryInfo = Nothing
                            ' Same fallback as the import command: an empty or missing stored
                            ' directory leaves the dialog without a starting folder.
                            Dim sPathSelectedFile = My.Settings.sLastSelectedCSVFileDirectory
                            If sPathSelectedFile <> String.Empty Then
                                Dim directoryInfo = New DirectoryInfo(sPathSelectedFile)
                                If directoryInfo.Exists Then
                                    dirInfo = directoryInfo
                                End If
                            End If
                            ' The two files to compare are picked together. The comparison itself
                            ' runs inside the import under COMPARE_CSVDATA, which needs two files.
                            Dim selectedCsvFiles As IReadOnlyList(Of FileInfo) = s_fileDialogService.PickOpenFiles(New FileDialogOptions() With {
                                                                           .Title = s_localizationService.GetString("Öffnen_NeuerDatenstand_Text"),
                                                       .InitialDirectory = dirInfo,
                                                       .DefaultExtension = "csv",
                                                       .LegacyFilter = s_localizationService.GetString("odlgImportSOL_Filter"),
                                                       .EnsureFileExists = True,
                                                       .Multiselect = True
                                                   })
                            ' Any non-empty selection is handed on; which file serves as base and
                            ' which as query is decided inside the import under COMPARE_CSVDATA.
                            If selectedCsvFiles.Count > 0 Then
                                Dim ct = BeginImportOperation()
                                Dim csvFileArray As String() =
                                    selectedCsvFiles.Select(Function(f) f.FullName).ToArray()
                                ' The compare run neither sets IsCSVFileImported nor replaces the
                                ' stored file list.
                                Await ImportCSV.ImportTheCSVFilesAsync(VM_AvalonWorkspace, csvFileArray, ENUM_OPERATION.COMPARE_CSVDATA, Nothing, ct).ConfigureAwait(True)
                            End If
                        Catch ex As OperationCanceledException
                            System.Diagnostics.Trace.WriteLine($"{csFunktionName} - Operation abgebrochen")
                        Catch ex As Exception
                            s_dialogService.ShowError(ex.Message, csFunktionName)
                        End Try
                    End Function,
                    Function() True
                    )
            End If
            Return _Command_CompareTwoCSVFiles
        End Get
    End Property


End Class
End Namespace
