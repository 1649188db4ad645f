' Code-behind for a dialog that lists OPR commands whose referenced features are missing, bound to
' the workspace view model for its texts and grid. OK shows a localized notice and closes the
' window. Print List proposes a file next to the last selected CSV file, writes
' m_AllCSVFeatures.MissingReferenceFeaturesInOPRCommands as a pipe-separated fixed-width table,
' and opens the result in Notepad.
Imports Common.ProcessINSFile
Imports System.IO
Imports System.Windows
Imports CSVToPCDConverter_NS.VB_Extensions_CSVConverter
Imports CSVToPCDConverter_NS.ViewModel
Imports AvalonDock.Layout
Imports WindowDialogServices

Public Class Window_MissingReferenceFeaturesInOPRCommandsNew
    ''' <summary>
    ''' Presenter for errors in CSV file
    ''' </summary>
    Public Property VM_Workspace As ViewModel_Workspace

#Region "Sub New"
    Public Sub New(_VM_Workspace As ViewModel_Workspace)

        ' This call is required by the designer.
        InitializeComponent()
        Trace.WriteLine("Window_MissingReferenceFeaturesInOPRCommandsNew - Sub New()")

        Try
            VM_Workspace = _VM_Workspace
            ' XAML bindings resolve against this, including the Localize texts and
            ' VM_CSVFeatures.CSVFeatures.MissingReferenceFeaturesInOPRCommands.
            Me.DataContext = _VM_Workspace
            ' This runs after DataContext is set, so a null workspace throws here and is reported
            ' by the catch rather than failing in the caller.
            LayoutDocument_MissingReferenceFeaturesOnOPR.Title = VM_Workspace.Localize.Title.LayoutDocument_MissingReferenceFeaturesOnOPR
        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Window_MissingReferenceFeaturesInOPRCommandsNew - Sub New()")
        Finally
            Trace.WriteLine("Window_MissingReferenceFeaturesInOPRCommandsNew - Finally()")
        End Try

    End Sub

#End Region

    Private Sub Btn_OK_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Btn_OK.Click
        Try
            ' The notice appears on every OK click, and Finally closes the window even if showing
            ' it throws.
            DialogService.ShowError(VM_Workspace.Localize.Activity.Messagbox_MissingReferencedFeatureOnOPR_Message, VM_Workspace.Localize.Title.Window_MissingReferenceFeaturesInOPRCommands)
        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Btn_OK_Click")
        Finally
            Me.Close()
        End Try
    End Sub

#Region "Btn_PrintList_Click"

    Private Sub Btn_PrintList_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Btn_PrintList.Click
        Try
            ' The path comes from user settings; an empty or malformed value makes FileInfo throw,
            ' which lands in the catch before any dialog opens.
            Dim lastSelectedCSVFile As FileInfo = New FileInfo(My.Settings.sLastSelectedCSVFile)

            Dim outFileName As String = String.Empty

            If lastSelectedCSVFile IsNot Nothing Then
                Dim elements As String() = lastSelectedCSVFile.FullName.Split("."c)

                If elements.Length > 0 Then
                    outFileName = elements(0) & "_MissingReferenceFeaturesInOPRCommands.txt"
                End If
            End If
            Dim cSFD As Microsoft.Win32.SaveFileDialog = New Microsoft.Win32.SaveFileDialog()
            If lastSelectedCSVFile IsNot Nothing Then
                cSFD.InitialDirectory = lastSelectedCSVFile.DirectoryName
                ' Dropping the last four characters assumes a dot and a three-letter extension, so
                ' Part1.csv becomes Part1_MissingReferenceFeaturesInOPRCommands.txt; a name
                ' shorter than four characters makes Substring throw.
                cSFD.FileName = lastSelectedCSVFile.Name.Substring(0, lastSelectedCSVFile.Name.Length - 4) & "_MissingReferenceFeaturesInOPRCommands.txt"
            End If

            cSFD.CheckPathExists = True
            cSFD.DefaultExt = ".TXT"
            cSFD.Title = VM_Workspace.Localize.Title.SelectFileToPrint
            cSFD.Filter = VM_Workspace.Localize.Filter.TxtAllFiles
            cSFD.FilterIndex = 1

            ' ShowDialog returns a nullable Boolean, and Cancel or closing the dialog yields
            ' False, so no file is written.
            If cSFD.ShowDialog() Then

                Dim HeaderLine As String = "".PadRight(118, "="c)

                Using sWriter As StreamWriter = New StreamWriter(cSFD.FileName)
                    If sWriter IsNot Nothing Then

                        sWriter.WriteLine(HeaderLine)

                        ' Column widths 20, 8, 10 and 18 match the data rows below; PadRight never
                        ' truncates, so longer values push later columns to the right.
                        sWriter.WriteLine("| " & "OPR".PadRight(20) & " | " & VM_Workspace.Localize.Header.Column_LineNumber.PadRight(8) & " | " & VM_Workspace.Localize.Header.Column_Type.PadRight(10) & " | " & VM_Workspace.Localize.Header.MissingFeature.PadRight(18) & " | " & VM_Workspace.Localize.Header.Column_FileName)

                        sWriter.WriteLine(HeaderLine)

                        For Each feature As ProcessINSFile.CSV_OPR In m_AllCSVFeatures.MissingReferenceFeaturesInOPRCommands
                            ' Each command gets one row, with the missing referenced feature IDs
                            ' in the fourth column and the source CSV file name last.
                            sWriter.WriteLine("| " & feature.Name.PadRight(20, " "c) & " | " & feature.LineNumberInCSVFile.ToString.PadRight(8) & " | " & feature.OperationType.PadRight(10) & " | " & feature.MissingReferenceFeatures.IDs.PadRight(18) & " | " & feature.CSVFileName)

                        Next

                    End If

                    ' Closing flushes the text before Notepad opens the file; the later Dispose
                    ' from Using on an already closed writer does nothing.
                    sWriter.Close()
                    Microsoft.VisualBasic.Shell("notepad.exe " & cSFD.FileName, AppWinStyle.NormalFocus)
                End Using

            End If

            cSFD = Nothing

        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Btn_PrintList_Click")
        End Try
    End Sub
#End Region

End Class
