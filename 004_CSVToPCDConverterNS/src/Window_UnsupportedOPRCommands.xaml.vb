' Code-behind for a dialog about OPR commands that cannot be imported. OK shows a fixed English
' notice and closes the window. Print List proposes a file next to the last selected CSV file,
' writes m_AllCSVFeatures.IncompleteOPRCommands as a pipe-separated table, and opens it in
' Notepad.
Imports System.IO
Imports System.Windows
Imports Common.ProcessINSFile
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.VB_Extensions_CSVConverter
Imports Microsoft.Win32
Imports WindowDialogServices

''' <summary>
''' Lists OPR statements that cannot be imported. The constructor sets no DataContext, so the grid's
''' VM_CSVFeatures.CSVFeatures binding depends on the caller setting one.
''' </summary>
Public Class Window_UnsupportedOPRCommands

    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        InitializeComponent()

        Dim MethodBase As String = $"{NameOf(Window_FeaturesThatFailedToImport)} - {"Sub New()"}"

        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
        Catch ex As Exception
            DialogService.ShowError(ex.Message, MethodBase)
        End Try
    End Sub

    Private Sub Btn_OK_Click(sender As Object, e As RoutedEventArgs) Handles Btn_OK.Click
        Try
            ' The notice is hard-coded English, and Finally closes the window whether or not it
            ' displays.
            DialogService.ShowError("The unsupported OPR statements will not import to the part program.", "Unsupported OPR Statements")
        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Btn_OK_Click")
        Finally
            Me.Close()
        End Try
    End Sub

#Region "Btn_PrintList_Click"

    Private Sub Btn_PrintList_Click(sender As Object, e As RoutedEventArgs) Handles Btn_PrintList.Click
        Try
            ' An empty or malformed settings path makes FileInfo throw into the catch before the
            ' dialog appears.
            Dim lastSelectedCSVFile As FileInfo = New FileInfo(My.Settings.sLastSelectedCSVFile)

            Dim outFileName As String = String.Empty

            If lastSelectedCSVFile IsNot Nothing Then
                Dim elements As String() = lastSelectedCSVFile.FullName.Split("."c)

                If elements.Length > 0 Then
                    outFileName = elements(0) & "_UnsupportedOPRCommands.txt"
                End If
            End If
            ' This uses the Windows API Code Pack dialog, so the proposed name goes in
            ' DefaultFileName and success is checked against CommonFileDialogResult.Ok.
            Dim cSFD As Microsoft.WindowsAPICodePack.Dialogs.CommonSaveFileDialog = New Microsoft.WindowsAPICodePack.Dialogs.CommonSaveFileDialog()
            If lastSelectedCSVFile IsNot Nothing Then
                cSFD.InitialDirectory = lastSelectedCSVFile.DirectoryName
                ' Part1.csv becomes Part1_UnsupportedOPRCommands.txt; the cut assumes a
                ' four-character extension and throws for names shorter than four characters.
                cSFD.DefaultFileName = lastSelectedCSVFile.Name.Substring(0, lastSelectedCSVFile.Name.Length - 4) & "_UnsupportedOPRCommands.txt"
            End If

            cSFD.EnsurePathExists = True
            ' Offers a localized CSV filter for the csv extension plus the library's standard
            ' text-file filter.
            cSFD.Filters.Add(New Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogFilter(ViewModel.Services.MiscViewModelLocalization.GetString("CommonDialog_CSV_Filter"), "csv"))
            cSFD.Filters.Add(Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogStandardFilters.TextFiles)

            If cSFD.ShowDialog() = Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogResult.Ok Then

                Dim sWriter As StreamWriter = New StreamWriter(cSFD.FileName)
                If sWriter IsNot Nothing Then

                    ' Header widths 12, 8 and 10 match the data rows; the last column holds the
                    ' raw CSV line and is not padded.
                    sWriter.WriteLine("OPR ID".PadRight(12) & " | " & "Line #".PadRight(8) & " | " & "Type".PadRight(10) & " | OPR Line in CSV File")
                    sWriter.WriteLine("".PadRight(60, "="c))

                    For Each feature As ProcessINSFile.CSV_OPR In m_AllCSVFeatures.IncompleteOPRCommands
                        ' PadRight never truncates, so an OPR name longer than 12 characters
                        ' shifts the remaining columns of that row.
                        sWriter.WriteLine(feature.Name.PadRight(12) & " | " & feature.LineNumberInCSVFile.ToString.PadRight(8) & " | " & feature.OperationType.PadRight(10) & " | " & feature.CSVInputLine)

                    Next

                    ' Closing flushes the writer so Notepad sees the complete file.
                    sWriter.Close()
                    Microsoft.VisualBasic.Shell("notepad.exe " & cSFD.FileName, AppWinStyle.NormalFocus)
                End If

            End If

            cSFD = Nothing

        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Btn_PrintList_Click")
        End Try
    End Sub
#End Region

End Class
