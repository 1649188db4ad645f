' Code-behind for a window listing CSV features whose referenced features could not be found. OK
' shows a reminder and closes the window. The print button writes one row per entry of
' m_AllCSVFeatures.MissingReferenceFeatures, with the feature's MST data and missing IDs, to a
' user-chosen text file and then opens that file in Notepad.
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


Public Class Window_MissingReferenceFeatures

    ''' <summary>
    ''' The Finally block closes the window even if the reminder dialog throws, after the error has
    ''' been reported under this handler's name.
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

    ''' <summary>
    ''' Suggests a file in the CSV file's folder; for Parts.csv the last four characters are dropped
    ''' and the dialog proposes Parts_MissingReferenceFeatures.txt.
    ''' </summary>
    Private Sub Btn_PrintList_Click(sender As Object, e As RoutedEventArgs) Handles Btn_PrintList.Click

        Try
            Dim csvFileInfo As New FileInfo(My.Settings.sLastSelectedCSVFile)
            Dim tempString As String = String.Empty
            Dim newFileName() As String
            If ((csvFileInfo IsNot Nothing)) Then
                newFileName = csvFileInfo.FullName.Split(New Char() {"."c}, StringSplitOptions.None)
                If newFileName.Length > 0 Then
                    tempString = newFileName(0) + "_IncompleteMSTCommands.txt"
                End If
            End If

            Dim dlg As New Microsoft.Win32.SaveFileDialog
            If ((csvFileInfo IsNot Nothing)) Then
                dlg.InitialDirectory = csvFileInfo.DirectoryName
                dlg.FileName = csvFileInfo.Name.Substring(0, csvFileInfo.Name.Length - 4) + "_MissingReferenceFeatures.txt"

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
                    ' This inner Try/Finally closes the file even when writing a row throws, for
                    ' instance if member access on miss.MST fails; the exception then reaches the
                    ' outer Catch, so Notepad is not launched.
                    Try
                        streamWriter1.WriteLine(
                         "Feature ID".PadRight(18) + " | " +
                         "Line #".PadRight(8) + " | " +
                         "MST ID".PadRight(10) + " | " +
                         "MST Line #".PadRight(12) + " | " +
                         "Strategy".PadRight(10) + " | " +
                         "Missing Reference Features")
                        ' The header is 18+3+8+3+10+3+12+3+10+3+26 = 99 characters wide, so 100
                        ' '=' characters cover it.
                        streamWriter1.WriteLine("".PadRight(100, "="c))

                        For Each miss As ProcessINSFile.ClsCSVFeature In m_AllCSVFeatures.MissingReferenceFeatures
                            ' Each row holds the feature name and its CSV line number, then the
                            ' name, CSV line index and strategy of its MST, and last the IDs text
                            ' of its missing references; the pad widths match the header so
                            ' shorter values line up.
                            streamWriter1.WriteLine(
                            miss.CSVFeatureName.PadRight(18, " "c) + " | " +
                            miss.LineNumberInCSVFile.ToString.PadRight(8) + " | " +
                            miss.MST.MSTName.PadRight(10) + " | " +
                            miss.MST.IndexOfLineInCSVFile.ToString.PadRight(12) + " | " +
                            miss.MST.StrategyName.PadRight(10) + " | " +
                            miss.MissingReferenceFeatures.IDs)
                            ' Assigning Nothing clears only the loop variable; the collection
                            ' entry stays as it is and the next iteration rebinds the variable.
                            miss = Nothing
                        Next
                    Finally
                        streamWriter1.Close()
                    End Try

                    Call Microsoft.VisualBasic.Shell("notepad.exe """ + dlg.FileName + """", vbNormalFocus)
                End If
            End If
            dlg = Nothing
        Catch ex As Exception
            DialogService.ShowError(ex.Message, "Btn_PrintList_Click")
        End Try
    End Sub
End Class
