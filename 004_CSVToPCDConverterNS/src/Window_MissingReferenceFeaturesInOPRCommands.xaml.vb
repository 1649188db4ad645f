' Code-behind for a window listing OPR commands whose referenced features are missing. OK shows a
' reminder and closes the window. The print button writes each entry of
' m_AllCSVFeatures.MissingReferenceFeaturesInOPRCommands as a fixed-width row to a user-chosen
' text file and opens it in Notepad.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Media.Animation
Imports ASACommon
Imports BasicUtilities
Imports Common
Imports Common.ProcessINSFile
Imports PCDWrapper
Imports WindowDialogServices


Public Class Window_MissingReferenceFeaturesInOPRCommands
    ''' <summary>
    ''' Finally closes the window even when the reminder dialog throws; any such error is first
    ''' reported under this handler's name.
    ''' </summary>
    Private Sub Btn_OK_Click(sender As Object, e As RoutedEventArgs) Handles Btn_OK.Click
        Try
            DialogService.ShowError("Please take care that all missing referenced features are available either in the part program or in the CSV file", "Missing Referenced Features")
        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Btn_OK_Click")
        Finally
            Me.Close()
        End Try
    End Sub

    Private Sub Btn_PrintList_Click(sender As Object, e As RoutedEventArgs) Handles Btn_PrintList.Click

        Try
            Dim csvFileInfo As New FileInfo(My.Settings.sLastSelectedCSVFile)
            Dim tempString As String = String.Empty
            Dim newFileName() As String
            If csvFileInfo IsNot Nothing Then
                newFileName = csvFileInfo.FullName.Split(New Char() {"."c}, StringSplitOptions.None)
                If newFileName.Length > 0 Then
                    tempString = newFileName(0) + "_MissingReferenceFeaturesInOPRCommands.txt"
                End If
            End If

            Dim dlg As New Microsoft.Win32.SaveFileDialog
            If ((csvFileInfo IsNot Nothing)) Then
                dlg.InitialDirectory = csvFileInfo.DirectoryName
                ' For Parts.csv the last four characters are dropped, so the proposed name is
                ' Parts_MissingReferenceFeaturesInOPRCommands.txt in the CSV file's folder.
                dlg.FileName = csvFileInfo.Name.Substring(0, csvFileInfo.Name.Length - 4) + "_MissingReferenceFeaturesInOPRCommands.txt"
            End If
            dlg.CheckPathExists = True
            dlg.DefaultExt = ".TXT"
            dlg.Title = "Select File to print"
            dlg.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
            dlg.FilterIndex = 1

            If (dlg.ShowDialog() = True) Then

                ' Using disposes the writer on every exit from the block, including when a row
                ' throws and control passes to the outer Catch.
                Using streamWriter1 As New StreamWriter(dlg.FileName)
                    If streamWriter1 IsNot Nothing Then
                        streamWriter1.WriteLine(
                         "OPR ID".PadRight(18) + " | " +
                         "Line #".PadRight(8) + " | " +
                         "OPR Type".PadRight(10) + " | " +
                         "Missing Reference Features")
                        ' The header is 18+3+8+3+10+3+26 = 71 characters, so 71 '=' characters
                        ' underline it exactly.
                        streamWriter1.WriteLine("".PadRight(71, "="c))

                        For Each miss As ProcessINSFile.CSV_OPR In m_AllCSVFeatures.MissingReferenceFeaturesInOPRCommands
                            streamWriter1.WriteLine(
                        miss.Name.PadRight(18, " "c) + " | " +
                        miss.LineNumberInCSVFile.ToString.PadRight(8) + " | " +
                        miss.OperationType.PadRight(10) + " | " +
                        miss.MissingReferenceFeatures.IDs)
                            miss = Nothing
                        Next
                    End If
                    ' Closing inside the Using flushes the file before Notepad reads it; the
                    ' Dispose at End Using then finds an already closed writer.
                    streamWriter1.Close()

                    ' Shell starts Notepad without waiting for it; the quotes keep a path with
                    ' spaces as a single argument.
                    Call Microsoft.VisualBasic.Shell("notepad.exe """ + dlg.FileName + """", vbNormalFocus)
                End Using
            End If
            dlg = Nothing
        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Btn_PrintList_Click")
        End Try
    End Sub
End Class
