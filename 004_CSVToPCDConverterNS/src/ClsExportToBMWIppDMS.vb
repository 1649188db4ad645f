Option Compare Text
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.Presentation.StatusBarViewModel
Imports CSVToPCDConverter_NS.Messages
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports PCDLRN

''' <summary>
''' Export of a part program made from an I++ DMS inspection plan: for every element of the plan
''' that the IPE-UID table of the program (ClsIPEMappenItems, in its own comment) assigns to a
''' command, one line with the element's uuid and name and the actual position and vector of the
''' command. Asks for the target file, builds the lines on a BackgroundWorker, writes them when it
''' completes and then sends OpenBMWIppDMSFileOrFolderTaskDialog for the file.
''' </summary>
Public Class ClsExportToBMWIppDMS

    Private Const ConstClassName As String = "ClsExportToBMWIppDMS"

    ''' <summary>The first line of the file: the columns of the element lines.</summary>
    Private Const HeaderLine As String = "SystemID;Name;X;Y;Z;I;J;K"

    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private MainWindowPresenter As ViewModel_MainWindow
    Private StatusBarPresenter As ClsStatusBarPresenter
    Private i_AsyncWorker As BackgroundWorker
    Private FIOutputFile As FileInfo

    ''' <summary>The lines the last export built, header first.</summary>
    Private ReadOnly CSVLinesForExport As New List(Of String)

    ''' <summary>Names of the assigned elements whose command is no longer in the program or is no feature.</summary>
    Private ReadOnly CommandNotPresentInPPList As New List(Of String)

    Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
    Private Shared s_fileDialogService As IFileDialogService = New CommonFileDialogService()
    Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()

    Public Delegate Sub OpenFileOrFolderDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)

    ''' <summary>Offers the written file to the user; ClsMessageListener invokes it for OpenBMWIppDMSFileOrFolderTaskDialog.</summary>
    Public ReadOnly Property DelegateOpenFileOrFolder As OpenFileOrFolderDelegate = AddressOf TaskDialog_OpenFileOrFolder

    ''' <summary>Errors are shown, not rethrown, so the instance can exist without its presenter.</summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, $"{ConstClassName} - Sub New()")
        End Try
    End Sub

    ''' <summary>
    ''' Asks for the target file and starts the export on a worker. A cancelled dialog changes
    ''' nothing. The chosen file is remembered for the next dialog.
    ''' </summary>
    Public Sub ExportToBMWIppDMS_FromBackgroundWorker()
        Dim st_Kennung = $"{ConstClassName} - {NameOf(ExportToBMWIppDMS_FromBackgroundWorker)}"
        Try
            MainWindowPresenter = CSVFeaturesPresenter.VM_MainWindow
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar

            Dim sLastFile As String = My.Settings.sLastSelectedBMWIppExportFile
            Dim diLast As DirectoryInfo = Nothing
            If File.Exists(sLastFile) Then
                diLast = New FileInfo(sLastFile).Directory
            ElseIf Not String.IsNullOrEmpty(sLastFile) AndAlso Directory.Exists(sLastFile) Then
                diLast = New DirectoryInfo(sLastFile)
            Else
                diLast = New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
            End If

            Dim fileInfo = s_fileDialogService.PickSaveFile(New FileDialogOptions With {
                    .Title = CSVFeaturesPresenter.Localize.Title.SaveAsDialog_BMWIppDatei_Title,
                    .InitialDirectory = diLast,
                    .DefaultExtension = "*.csv",
                    .FilterDisplayName = CSVFeaturesPresenter.Localize.Title.SaveAsDialog_BMWIppDatei_Filter,
                    .FilterPattern = "*.csv"})
            If fileInfo Is Nothing Then Exit Sub

            My.Settings.sLastSelectedBMWIppExportFile = fileInfo.FullName
            My.Settings.Save()
            FIOutputFile = fileInfo

            i_AsyncWorker = New BackgroundWorker With {.WorkerReportsProgress = True}
            AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted

            MainWindowPresenter.Cursor = Cursors.Wait
            StatusBarPresenter.Hauptaktivität.Text = "I++ DMS Export ..."
            i_AsyncWorker.RunWorkerAsync(ReadMappenItems())
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, st_Kennung)
        End Try
    End Sub

    ''' <summary>
    ''' The IPE-UID table: the one already read into the feature list, otherwise the one in the
    ''' comment of the program; Nothing when there is none.
    ''' </summary>
    Private Function ReadMappenItems() As ClsIPEMappenItems
        If CSVFeaturesPresenter.MappenItems IsNot Nothing Then Return CSVFeaturesPresenter.MappenItems
        Dim cmdMappen = CSVFeaturesPresenter.AccessTheInspectionFilesComment?.CmdIPEUIDMappenComment
        If cmdMappen Is Nothing Then Return Nothing
        Return ClsIPEMappenItems.ReadFromComment(New Common.PCDWrapper.ClsCommandWrapper(cmdMappen).WComment.Comment)
    End Function

    Private Sub BwAsync_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim cmds As Commands = CSVFeaturesPresenter.VM_PCD?.PCD?.ActivePartProgram?.Commands
        BuildLines(TryCast(e.Argument, ClsIPEMappenItems), cmds)
    End Sub

    ''' <summary>
    ''' Fills CSVLinesForExport: the header, then one line per assigned element (PCDUidHi not -1)
    ''' in the order of the table, with the actual centroid and vector of its command. Elements whose
    ''' command is missing or no feature go to CommandNotPresentInPPList instead.
    ''' </summary>
    Private Sub BuildLines(_MappenItems As ClsIPEMappenItems, _Cmds As Commands)
        CSVLinesForExport.Clear()
        CommandNotPresentInPPList.Clear()
        CSVLinesForExport.Add(HeaderLine)
        If _MappenItems Is Nothing OrElse _Cmds Is Nothing Then Return
        Dim inv = CultureInfo.InvariantCulture
        For Each item In _MappenItems.IPEMappedItemList
            If item Is Nothing OrElse item.PCDUidHi = -1 Then Continue For
            Dim cmd = _Cmds.FindByUniqueID(item.PCDUidHi, item.PCDUidLo)
            If cmd Is Nothing OrElse Not cmd.IsFeature Then
                CommandNotPresentInPPList.Add(item.IPEName)
                Continue For
            End If
            Dim p As New PointData, v As New PointData
            cmd.FeatureCommand.GetData(p, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_ACTUAL)
            cmd.FeatureCommand.GetData(v, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_ACTUAL)
            CSVLinesForExport.Add(String.Join(";", {item.IPESystemID, item.IPEName,
                                                   p.X.ToString("0.000", inv), p.Y.ToString("0.000", inv), p.Z.ToString("0.000", inv),
                                                   v.I.ToString("0.000000", inv), v.J.ToString("0.000000", inv), v.K.ToString("0.000000", inv)}))
        Next
    End Sub

    ''' <summary>Writes the file on the UI thread and offers it; the cursor and status text are reset in any case.</summary>
    Private Sub BwAsync_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim st_Kennung = $"{ConstClassName} - {NameOf(BwAsync_RunWorkerCompleted)}"
        Try
            If e.Error IsNot Nothing Then
                s_dialogService.ShowError(e.Error.Message, st_Kennung)
                Exit Sub
            End If
            If e.Cancelled Then Exit Sub

            File.WriteAllLines(FIOutputFile.FullName, CSVLinesForExport)

            If CommandNotPresentInPPList.Count > 0 Then
                s_dialogService.ShowInformation("These elements are not present in the measurement routine:" & Environment.NewLine & Environment.NewLine &
                                                String.Join(", ", CommandNotPresentInPPList), "I++ DMS Export - Missing features")
            End If

            If New FileInfo(FIOutputFile.FullName).Exists Then
                WeakReferenceMessenger.Default.Send(New OpenBMWIppDMSFileOrFolderTaskDialog(Me, CSVFeaturesPresenter))
            End If
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, st_Kennung)
        Finally
            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
            MainWindowPresenter.Cursor = Cursors.Arrow
        End Try
    End Sub

    ''' <summary>Asks whether to open the written file or its folder, and opens the one chosen.</summary>
    Private Sub TaskDialog_OpenFileOrFolder(VM_CSVFeatures As ViewModel_CSVFeatures)
        Try
            Dim result = TaskDialogInterop.TaskDialog.Show(New TaskDialogInterop.TaskDialogOptions With {
                .AllowDialogCancellation = True,
                .Owner = Application.Current.MainWindow,
                .Title = VM_CSVFeatures.VM_MainWindow.Title,
                .MainInstruction = "I++ DMS Export",
                .Content = $"{s_localizationService.GetString("TaskDialog_OpenBMWIppFileOrFolder_Content_1")} :{Environment.NewLine}{Environment.NewLine}{FIOutputFile.Name}",
                .CommandButtons = {s_localizationService.GetString("MenuItem_OpenFile_Header"), s_localizationService.GetString("MenuItem_OpenFileFolder_Header")},
                .MainIcon = TaskDialogInterop.VistaTaskDialogIcon.Information,
                .CommonButtons = TaskDialogInterop.TaskDialogCommonButtons.Cancel})
            ' CommandButtonResult is the index of the chosen button, -1 after Cancel.
            Dim target As String = Nothing
            Select Case result.CommandButtonResult
                Case 0 : target = FIOutputFile.FullName
                Case 1 : target = FIOutputFile.DirectoryName
            End Select
            If target IsNot Nothing Then Process.Start(New ProcessStartInfo With {.FileName = target, .UseShellExecute = True, .ErrorDialog = True})
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, $"{ConstClassName} - {NameOf(TaskDialog_OpenFileOrFolder)}")
        End Try
    End Sub

End Class
