Imports System.IO
Imports Common.ProcessINSFile
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.Module_GlobalDeclarations

''' <summary>
''' Interaction logic for Window_FeaturesExistsAlreadyInPP.xaml
''' </summary>
Partial Public Class Window_FeaturesExistsAlreadyInPP
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Me.InitializeComponent()
        Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
    End Sub

    Private Sub Btn_OK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Btn_OK.Click
        Try
            WindowDialogServices.DialogService.ShowError("These features will NOT be re-written to the pp.", "Features Already Exists In current PP")
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Btn_OK_Click")
        Finally
            ' Closing is in Finally, so the window closes even if showing the notice fails.
            Me.Close()
        End Try
    End Sub

    Private Sub Btn_PrintList_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Btn_PrintList.Click
        Try
            ' The save location comes from the last selected CSV file. An empty setting makes
            ' FileInfo throw, which is reported below.
            Dim fiSource As New IO.FileInfo(My.Settings.sLastSelectedCSVFile)
            Dim PrintList As String = String.Empty


            If fiSource IsNot Nothing Then
                Dim strExportFilePath() As String = fiSource.FullName.Split(CChar("."))
                If strExportFilePath.Length > 0 Then
                    PrintList = strExportFilePath(0) & "_FeaturesExistsAlreadyInPP.txt"
                End If
            End If

            Dim dlg As New Microsoft.WindowsAPICodePack.Dialogs.CommonSaveFileDialog
            If fiSource IsNot Nothing Then
                dlg.InitialDirectory = fiSource.DirectoryName
                ' Drops the last four characters, assuming a three-letter extension: "Parts.csv"
                ' gives "Parts_FeaturesExistsAlreadyInPP.txt". A name under four characters
                ' throws.
                dlg.DefaultFileName = fiSource.Name.Substring(0, fiSource.Name.Length - 4) & "_FeaturesExistsAlreadyInPP.txt"
            End If
            dlg.EnsureFileExists = False
            dlg.Filters.Add(New Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogFilter(ViewModel.Services.MiscViewModelLocalization.GetString("CommonDialog_CSV_Filter"), "csv"))
            dlg.Filters.Add(Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogStandardFilters.TextFiles)
            If dlg.ShowDialog() = Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogResult.Ok Then
                Dim objWriter As New StreamWriter(dlg.FileName)
                If objWriter IsNot Nothing Then
                    ' Columns are 18 and 8 wide to match the rows below. PadRight never truncates,
                    ' so longer feature IDs push the line number right.
                    objWriter.WriteLine("Feature ID".PadRight(18) & " | " & "Line #".PadRight(8))
                    objWriter.WriteLine("".PadRight(30, "="c))
                    ' Lists the module-level m_AllCSVFeatures collection, not the view model
                    ' passed to the constructor.
                    For Each m_PCDFeature As ProcessINSFile.ClsCSVFeature In m_AllCSVFeatures.FeaturesThatExistsAlreadyInPP
                        objWriter.WriteLine(m_PCDFeature.CSVFeatureName.PadRight(18, CChar(" ")) & " | " & m_PCDFeature.LineNumberInCSVFile.ToString.PadRight(8))
                    Next

                    ' The writer is closed before Notepad opens so the text is flushed. Shell does
                    ' not wait for Notepad to exit.
                    objWriter.Close()
                    Microsoft.VisualBasic.Shell("notepad.exe """ & dlg.FileName & """", AppWinStyle.NormalFocus, False)

                End If

            End If
            dlg = Nothing
        Catch ex As Exception
            WindowDialogServices.DialogService.ShowError(ex.Message, "Btn_PrintList_Click")
        End Try

    End Sub
End Class
