' Exports the items selected for export either to a BFC file or to a CoreView text file, depending
' on the extension picked in a save dialog. The public entry method remembers the chosen path and
' format. A BFC export is converted and written at once on the calling thread. Any other extension
' opens a file and hands its StreamWriter to a BackgroundWorker. DoWork writes a header, each
' item's CoreView output and a trailer, and collects items that failed. ProgressChanged updates
' the status bar, and RunWorkerCompleted reports errors or failures and restores the cursor and
' progress display. The handlers read the worker and main-window fields that the entry method
' sets, so it must run first.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Localization
Imports Common.Math
Imports Common.PCDConnect.ViewModel
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Microsoft.Windows.Themes


Public Class ClsExportToCoreView

   ''' <summary>
   ''' Created anew on each export call, with all three handlers attached to the new instance.
   ''' </summary>
   Private i_AsyncWorker As BackgroundWorker

   Private i_VM_MainWindow As ViewModel_MainWindow
   Private i_VM_StatusBar As ClsStatusBarPresenter

   Private i_IsExportOnlyMarkedFum As Boolean

   Private locStatusBarInfo As New ClsStatusBarInfo

   Private i_FI_CoreView As FileInfo

   Private i_IsExportAllItems As Boolean

   Private Const ConstClassName As String = "ClsExportToCoreView"

   Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
   Private ReadOnly SettingsPresenter As ViewModel_Settings
   Private ReadOnly WritePCDCommands As ClsWritePCDCommands
   ''' <summary>
   ''' Cleared at the start of each DoWork run, filled while items are written, and shown after
   ''' completion if not empty.
   ''' </summary>
   Private i_CSVFeaturesThatFailedToIPExport As New List(Of ClsCSVFeature)


   ''' <summary>
   ''' Shared by all instances. It defaults to the resx-based service until SetLocalizationService
   ''' replaces it.
   ''' </summary>
   Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()

   ''' <summary>
   ''' A null argument throws before assignment, so the previous service stays in place.
   ''' </summary>
   Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
      ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
      s_localizationService = localizationService
   End Sub

   ''' <summary>
   ''' If anything here throws, only a message box is shown, and the read-only fields may stay
   ''' Nothing.
   ''' </summary>
   Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

      Dim Method As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")

      Try
         CSVFeaturesPresenter = _CSVFeaturesPresenter
         SettingsPresenter = CSVFeaturesPresenter.VM_CSVSettings
         WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)

      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

   End Sub


   ''' <summary>
   ''' Returns without writing anything when the dialog is cancelled or the BFC validation fails.
   ''' Otherwise the BFC file is written before returning, while a CoreView file is only started
   ''' here and finished asynchronously.
   ''' </summary>
   Public Sub ExportToCoreView_FromBackgroundWorker(IsExportAllItems As Boolean)
      Dim Method As String = String.Format("{0} - {1}", ConstClassName, "ExportToCoreView_FromBackgroundWorker")

      Try

         Me.i_AsyncWorker = New BackgroundWorker
         Me.i_VM_MainWindow = CSVFeaturesPresenter.VM_MainWindow
         Me.i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
         Me.i_IsExportAllItems = IsExportAllItems

         AddHandler Me.i_AsyncWorker.ProgressChanged, AddressOf Me.BackgroundWorker_ExportToCoreView_ProgressChanged
         AddHandler Me.i_AsyncWorker.RunWorkerCompleted, AddressOf Me.BackgroundWorker_ExportToCoreView_RunWorkerCompleted
         AddHandler Me.i_AsyncWorker.DoWork, AddressOf Me.BackgroundWorker_ExportToCoreView_DoWork

         ' Without this flag, ReportProgress in DoWork would throw InvalidOperationException.
         Me.i_AsyncWorker.WorkerReportsProgress = True


         Dim SaveDialog As New Windows.Forms.SaveFileDialog
         Dim directoryPath As String = My.Settings.sLastSelectedCoreViewExportFile
         ' Falls back to the user's Documents folder when no previous export path is stored.
         If directoryPath = String.Empty Then directoryPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

         With SaveDialog
            .Title = s_localizationService.GetString("CoreView_Datei_Title")
            ' The stored setting holds a full file path. If that file still exists the dialog
            ' starts in its folder; otherwise the value is used as the folder itself.
            If IO.File.Exists(directoryPath) Then
               Dim FI As New FileInfo(directoryPath)
               .InitialDirectory = FI.DirectoryName
            Else
               .InitialDirectory = directoryPath
            End If

            .AddExtension = True
            .CheckPathExists = True
            .DefaultExt = "*.DMCV"
            .Filter = $"{s_localizationService.GetString("CoreView_Datei_Filter")} (*.DMCV)|*.DMCV"
            .Filter &= $"|{s_localizationService.GetString("CoreView_Datei_Filter")} (*.BFC)|*.BFC"
            ' Preselects the BFC filter (index 2) when the last export was BFC. For example, a
            ' stored ".BFC" lowercases to ".bfc" and selects index 2.
            If CSVFeaturesPresenter.VM_CSVSettings.LastFileFormatForCoreViewExport.ToLower = ".bfc" Then
               SaveDialog.FilterIndex = 2
            Else
               SaveDialog.FilterIndex = 1
            End If

         End With

         Dim ResultDialog As Windows.Forms.DialogResult = SaveDialog.ShowDialog

         If ResultDialog = Windows.Forms.DialogResult.Cancel Then Return
         If ResultDialog = Windows.Forms.DialogResult.OK Then
            ' Saved before any writing, so the path is remembered even if the export later fails.
            My.Settings.sLastSelectedCoreViewExportFile = SaveDialog.FileName
            My.Settings.Save()

            i_FI_CoreView = New FileInfo(SaveDialog.FileName)

            ' An existing file is only replaced when a new file is actually written.
            CSVFeaturesPresenter.VM_CSVSettings.LastFileFormatForCoreViewExport = i_FI_CoreView.Extension.ToLower
            ' BFC export runs synchronously on the calling thread and does not use the background
            ' worker.
            If i_FI_CoreView.Extension.ToLower.Equals(".bfc") Then
               Dim BFC_Features As New List(Of RshKernel.Feature.IMMFeature)

               Dim CSVFeatures = New ICSVFeatures
               ' The check runs before any file is touched, so a failed validation leaves an
               ' existing file intact.
               If Not WritePCDCommands.Validate_ThatReferencedFeaturesAreSelected(CSVFeaturesPresenter, Nothing, ClsWritePCDCommands.ENUM_RMEAS_WRITECASE.BFC_FILE) Then Return
               WritePCDCommands.Verify_ThatAllRMEASFeaturesAreAvailable(CSVFeaturesPresenter, CSVFeaturesPresenter.VM_ItemsToExport, Nothing, False, ClsWritePCDCommands.ENUM_RMEAS_WRITECASE.BFC_FILE)


               ' Plane features are added first, followed by the items in RMEAS order; the
               ' converter receives them in that sequence.
               For Each CSVFeature In CSVFeaturesPresenter.CSVFeatures.PlaneFeatureDictionary
                  CSVFeatures.Add(CSVFeature.Value)
               Next

               For Each FeatureOrOperation In CSVFeaturesPresenter.VM_FeaturesInRMEASOrder
                  CSVFeatures.Add(FeatureOrOperation.FeatureOrOperation)
               Next

               ' When RMEAS features are not to be written, no file is created and no message is
               ' shown.
               If CSVFeaturesPresenter.IsWriteRMEASFeatures Then
                  BFC_Features = New ConvertToBFC_NS.ConvertToSDK().ConvertICSVFeatureList(CSVFeatures, Nothing)
                  If i_FI_CoreView.Exists Then i_FI_CoreView.Delete()

                  ' On success the written file is attached to the execution-order view model and
                  ' confirmed. A False result shows no message.
                  If ConvertToBFC_NS.ConvertToSDK.WriteBFCFile(i_FI_CoreView.FullName, BFC_Features) Then
                     CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_FileInfo_ExportBFC = New ViewModel_FileInfo(i_FI_CoreView, CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder, Nothing)
                     CustomMessageBox.Show("Features were successfully written to:" & vbCrLf & vbCrLf & i_FI_CoreView.Name, "Export to BFC", MessageBoxButton.OK, MessageBoxImage.Information)

                  End If
               End If
            Else

               ' Opens the path just saved from the dialog. FileMode.Create truncates an existing
               ' file. The writer is handed to the worker, which closes it.
               Dim FileStream_CoreView As New FileStream(My.Settings.sLastSelectedCoreViewExportFile, FileMode.Create, FileAccess.Write)
               Dim CoreViewStreamWriter As New StreamWriter(FileStream_CoreView)

               If Me.i_AsyncWorker.IsBusy Then
                  Me.i_AsyncWorker.CancelAsync()
               Else
                  ' The busy cursor is reset in the Finally block of RunWorkerCompleted.
                  PresenterServices.SetCursorBusy(Me.i_VM_MainWindow)
                  Me.i_AsyncWorker.RunWorkerAsync(CoreViewStreamWriter)
               End If
            End If
         End If

      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

   End Sub

   ''' <summary>
   ''' Runs on the worker thread and receives the StreamWriter as e.Argument.
   ''' </summary>
   Public Sub BackgroundWorker_ExportToCoreView_DoWork(sender As Object, e As DoWorkEventArgs)
      Dim Method As String = String.Format("{0} - {1}", ConstClassName, "BackgroundWorker_ExportToCoreView_DoWork")

      Try

         i_CSVFeaturesThatFailedToIPExport.Clear()

         Dim Worker As BackgroundWorker = CType(sender, BackgroundWorker)
         Dim CoreViewStreamWriter As StreamWriter = CType(e.Argument, StreamWriter)
         ' Requires the writer to wrap a FileStream, which holds for the writer created by the
         ' entry method.
         Dim CoreViewFileStream As FileStream = DirectCast(CoreViewStreamWriter.BaseStream, FileStream)

         Dim ICoreViewFI As New FileInfo(CoreViewFileStream.Name)

         Dim locStatusBarInfo As New ClsStatusBarInfo
         Dim StatusMessage As String = "Exporting to CoreView File     "
         Dim OperationIndex As Integer = 0
         Dim OperationsCount As Integer = CSVFeaturesPresenter.VM_ItemsToExport.Count

         ' The header records the running assembly's major.minor.build version.
         CoreViewStreamWriter.WriteLine($"$$ CoreView Export - CSV Converter {Assembly.GetExecutingAssembly().GetName().Version.Major}.{Assembly.GetExecutingAssembly().GetName().Version.Minor}.{Assembly.GetExecutingAssembly().GetName().Version.Build}")
         CoreViewStreamWriter.WriteLine()

         CoreViewStreamWriter.WriteLine($"FILNAM / '{i_FI_CoreView.Name}'")
         CoreViewStreamWriter.WriteLine("UNITS / MM, ANGDEC")

         ' Each item may be an operation, a feature, or neither. Both casts are tried
         ' independently, and items matching neither are only counted.
         For Each FeatureOrOperation As ViewModel_FeatureAndOperation In CSVFeaturesPresenter.VM_ItemsToExport

            Dim Geom_Operation As Object = FeatureOrOperation.FeatureOrOperation
            Dim CSVOperation As CSV_OPR = TryCast(Geom_Operation, CSV_OPR)

            If CSVOperation IsNot Nothing Then
               ' DIST operations are not written and are always listed as failed. Option Compare
               ' Text makes this match case-insensitive.
               If CSVOperation.OperationType = "DIST" Then
                  Me.i_CSVFeaturesThatFailedToIPExport.Add(CSVOperation.CSVFeature)
               Else
                  ' When an operation fails, every feature in its execution order is listed, not
                  ' only the operation's own feature.
                  If Not CSVOperation.ExportToCoreView(CoreViewStreamWriter) Then
                     For Each CSVFeature As ClsCSVFeature In CSVOperation.FeatureInExecutionOrder
                        Me.i_CSVFeaturesThatFailedToIPExport.Add(CSVFeature)
                     Next
                  End If
               End If
            End If

            Dim geom_feature As ClsCSVFeature = TryCast(Geom_Operation, ClsCSVFeature)
            If geom_feature IsNot Nothing Then
               If Not geom_feature.ExportToCoreView(CoreViewStreamWriter, "") Then
                  Me.i_CSVFeaturesThatFailedToIPExport.Add(geom_feature)
               End If
            End If

            OperationIndex += 1
            locStatusBarInfo = New ClsStatusBarInfo
            locStatusBarInfo.Message = $"{StatusMessage} {FeatureOrOperation.ID} ... {OperationIndex} of {OperationsCount}"
            ' The percentage is rounded by CInt. For example, item 3 of 8 gives 37.5, which rounds
            ' to 38. An empty list skips the loop, so the division is never reached.
            Worker.ReportProgress(CInt((OperationIndex / OperationsCount) * 100), locStatusBarInfo)

         Next

         CoreViewStreamWriter.WriteLine()
         CoreViewStreamWriter.WriteLine("ENDFIL")

         ' Close flushes the writer and closes the underlying FileStream. Exceptions are rethrown
         ' from DoWork, so RunWorkerCompleted sees them in e.Error.
         CoreViewStreamWriter.Close()

      Catch ex As Exception
         ' Rethrowing lets the BackgroundWorker pass the exception to RunWorkerCompleted in
         ' e.Error.
         Throw
      Finally
         ' Closes the file when an exception skipped the Close above. A second Close after a
         ' normal run has no effect.
         TryCast(e.Argument, StreamWriter)?.Close()
      End Try

   End Sub

   ''' <summary>
   ''' Raised after DoWork ends. Errors show only their message, and a cancelled run shows nothing.
   ''' </summary>
   Public Sub BackgroundWorker_ExportToCoreView_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
      Dim Method As String = String.Format("{0} - {1}", ConstClassName, "BackgroundWorker_ExportToCoreView_RunWorkerCompleted")

      Try

         If e.Error IsNot Nothing Then
            CustomMessageBox.Show(e.Error.Message)
         ElseIf e.Cancelled Then
         Else
            Me.i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready

            If Me.i_CSVFeaturesThatFailedToIPExport.Count > 0 Then
               ' The failed features are shown modally before the success message, which still
               ' follows.
               Dim FailedFeaturesWindow = New Window_FeaturesThatFailedToImport(CSVFeaturesPresenter, Window_FeaturesThatFailedToImport.ENUM_FILEOPERATION.IPEXPORT) With {.DataContext = Me.i_CSVFeaturesThatFailedToIPExport}
               FailedFeaturesWindow.ShowDialog()
            End If

            CustomMessageBox.Show(CSVFeaturesPresenter.Localize.Activity.Messagbox_SuccessfullyExportedToCoreView_Message, CSVFeaturesPresenter.Localize.Activity.Messagbox_SuccessfullyExportedToCoreView_Caption, MessageBoxButton.OK, MessageBoxImage.Information)

         End If

      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Error)
      Finally
         ' Runs on every outcome, so the progress display hidden here is shown again only by
         ' ProgressChanged on the next export.
         Me.i_VM_MainWindow.VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
         Me.i_VM_MainWindow.VM_StatusBar.Progress.Visibility = Visibility.Hidden
         PresenterServices.SetCursorDefault(Me.i_VM_MainWindow)
      End Try

   End Sub

   Public Sub BackgroundWorker_ExportToCoreView_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
      Dim Method As String = String.Format("{0} - {1}", ConstClassName, "BackgroundWorker_ExportToCoreView_ProgressChanged")

      Try

         ' The text fields are updated only when the user state is present. DoWork always passes a
         ' ClsStatusBarInfo.
         Dim locStatusBarInfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)

         If locStatusBarInfo IsNot Nothing Then
            Me.i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = CStr(locStatusBarInfo.Message)
            Me.i_VM_MainWindow.VM_StatusBar.Progress.Text = e.ProgressPercentage & "%"
         End If

         With Me.i_VM_MainWindow.VM_StatusBar.ProgressBar
            .Value = CStr(e.ProgressPercentage)
            ' Made visible on each report because RunWorkerCompleted hides it at the end of every
            ' run.
            .Visibility = Visibility.Visible
         End With

      Catch ex As Exception
         CustomMessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
   End Sub

End Class
