' Code-behind for a window that reports incomplete OPR commands found in a CSV file. OK shows a
' reminder and closes the window. The print button writes each entry of
' m_AllCSVFeatures.IncompleteOPRCommands as a fixed-width text row to a file the user picks, then
' opens that file in Notepad, with the suggested folder and name taken from the path in
' My.Settings.sLastSelectedCSVFile.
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


Public Class Window_IncompleteOPRCommands

    ''' <summary>
    ''' The Finally block closes the window whether or not showing the reminder throws, so OK always
    ''' dismisses this window.
    ''' </summary>
    Private Sub Btn_OK_Click(sender As Object, e As RoutedEventArgs) Handles Btn_OK.Click
        Try
            DialogService.ShowError("Please fix all incomplete OPR statements", "Incomplete MST Statements")
        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Btn_OK_Click")
        Finally
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Suggests an output file next to the last selected CSV file, writes one row per incomplete
    ''' OPR command and opens the result; any exception ends in an error dialog titled with this
    ''' handler's name.
    ''' </summary>
    Private Sub Btn_PrintList_Click(sender As Object, e As RoutedEventArgs) Handles Btn_PrintList.Click

        Try
            Dim csvFileInfo As New FileInfo(My.Settings.sLastSelectedCSVFile)
            Dim tempString As String = String.Empty
            Dim newFileName() As String
            If ((csvFileInfo IsNot Nothing)) Then
                newFileName = csvFileInfo.FullName.Split(New Char() {"."c}, StringSplitOptions.None)
                If newFileName.Length > 0 Then
                    tempString = newFileName(0) + "_IncompleteOPRCommands.txt"
                End If
            End If

            Dim dlg As New Microsoft.Win32.SaveFileDialog()
            If ((csvFileInfo IsNot Nothing)) Then
                dlg.InitialDirectory = csvFileInfo.DirectoryName
                ' Drops the last four characters of the CSV name as its extension: for Parts.csv
                ' (9 characters) Substring(0, 5) gives Parts, so the dialog proposes
                ' Parts_IncompleteOPRCommands.txt.
                dlg.FileName = csvFileInfo.Name.Substring(0, csvFileInfo.Name.Length - 4) + "_IncompleteOPRCommands.txt"
            End If
            dlg.CheckPathExists = True
            dlg.DefaultExt = ".TXT"
            dlg.Title = "Select File to print"
            dlg.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
            dlg.FilterIndex = 1
            Dim streamWriter1 As StreamWriter
            If (dlg.ShowDialog() = True) Then

                streamWriter1 = New StreamWriter(dlg.FileName)
                If streamWriter1 IsNot Nothing Then
                    streamWriter1.WriteLine(
                     "OPR ID".PadRight(14) + " | " +
                     "Line #".PadRight(8) + " | " +
                     "Type".PadRight(10) + " | " +
                     "OPR Line in CSV File")
                    streamWriter1.WriteLine("".PadRight(60, "="c))

                    For Each opr As ProcessINSFile.CSV_OPR In m_AllCSVFeatures.IncompleteOPRCommands
                        ' PadRight widens each value to its column width but never cuts longer
                        ' text, so a name over 14 characters pushes the later columns right.
                        streamWriter1.WriteLine(
                                opr.Name.PadRight(14) + " | " +
                                opr.LineNumberInCSVFile.ToString.PadRight(8) + " | " +
                                opr.OperationType.PadRight(10) + " | " +
                                opr.CSVInputLine)
                    Next
                    streamWriter1.Close()

                    ' Shell starts Notepad without waiting for it; the quotes keep a path with
                    ' spaces as one argument.
                    Call Microsoft.VisualBasic.Shell("notepad.exe """ + dlg.FileName + """", vbNormalFocus)
                End If
            End If
            dlg = Nothing
        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Btn_PrintList_Click")
        End Try
    End Sub
End Class
