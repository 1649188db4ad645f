' Reads a text file whose lines hold section headers and semicolon-separated measurement entries,
' and turns the collected entries into a document view in the workspace. The constructor sets up a
' BackgroundWorker, starts it, then pumps UI events until the worker stops, so the caller gets
' control back only after the import has run. The DoWork handler parses the file into
' KeyWordsEntryList. The completion handler hands that list to a new FUM document view model and
' restores the cursor that the constructor set to Wait.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports Common.BasisKlassen
Imports System.Windows.Threading
Imports Common.IXVIVANExportIpp

Friend Class ClsImportFUM
    Private i_cmd As PCDLRN.Command
    Private WorkspaceView As ViewModel.ViewModel_Workspace
    Private CSVFeaturesView As ViewModel.ViewModel_CSVFeatures
    Private MainWindowView As ViewModel.ViewModel_MainWindow
    Private StatusbarView As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Private i_Date1 As DateTime
    Private i_FileNameFUM As String

    Private i_AsyncWorker As BackgroundWorker

    ''' <summary>
    ''' Prefixes that mark an entry line. Each one begins with a different letter, so a line can
    ''' match at most one of them.
    ''' </summary>
    Private FumKeyWords() As String = {"Ebene", "Linie", "Bezug", "Distanz", "Versatz", "Symmetrie", "Position"}
    ''' <summary>
    ''' One inner list per accepted entry line: its 12 fields, then part name, measure type,
    ''' template number and template description, 16 items in all. The worker fills it, and the
    ''' completion handler reads it only after the worker has finished.
    ''' </summary>
    Private KeyWordsEntryList As New List(Of List(Of String))

    Public Sub New(ByRef VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures, sFileName As String)
        Dim Methode As String = String.Format("{0} Sub New()", "ClsImportFUM")
        Try
            i_AsyncWorker = New BackgroundWorker
            Me.CSVFeaturesView = VM_CSVFeatures
            Me.WorkspaceView = CSVFeaturesView.VM_AvalonWorkspace
            Me.MainWindowView = Me.CSVFeaturesView.VM_MainWindow
            Me.i_FileNameFUM = sFileName
            AddHandler i_AsyncWorker.ProgressChanged, AddressOf bwAsync_ProgressChanged_ImportFUM
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted_ImportFUM
            AddHandler i_AsyncWorker.DoWork, AddressOf bwAsync_DoWork_ImportFUM

            i_AsyncWorker.WorkerReportsProgress = True
            i_AsyncWorker.WorkerReportsProgress = True
            ' The wait cursor stays on until the Finally block of the completion handler sets the
            ' arrow again.
            Me.MainWindowView.Cursor = System.Windows.Input.Cursors.Wait
            i_Date1 = DateTime.Now
            ' The worker was created a few lines above and cannot be busy yet, so RunWorkerAsync
            ' is the branch taken.
            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync()
            Else
                i_AsyncWorker.RunWorkerAsync()
            End If
            ' This loop blocks the constructor, but PumpEvents lets the UI keep handling messages
            ' while it waits, including the worker's completion callback.
            While i_AsyncWorker.IsBusy
                ViewModel.Services.PresenterServices.PumpEvents()
            End While

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

    End Sub

    Private Sub bwAsync_DoWork_ImportFUM(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim tempStr As String = String.Empty
        Dim Methode As String = String.Format("{0} - {1}", "ClsImportFUM", "bwAsync_DoWork_ImportFUM")
        Try
            Dim listStr As New List(Of String)
            Dim sr As String
            ' The whole file is read into listStr first, using the system's default ANSI code
            ' page. The parsing below then works only on this in-memory copy.
            Dim fs1 = New System.IO.FileStream(Me.i_FileNameFUM, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Using sr1 = New System.IO.StreamReader(fs1, System.Text.Encoding.Default)
                Dim i = 0
                While sr1.Peek <> -1
                    sr = sr1.ReadLine
                    i += 1
                    listStr.Add(sr)
                End While
            End Using
            fs1.Close()

            Dim SchlüsselWortModul As String = "$$%% MODUL"
            Dim PartName As String = String.Empty
            Dim MeasureType As String = String.Empty
            Dim SchlüsselWortTemplate As String = "$$%% Kap."
            Dim TemplateNr As String = String.Empty
            Dim TemplateDescription As String = String.Empty

            ' Header lines set context that carries forward to every later entry line until
            ' another header of the same kind replaces it. Entry lines that come before any header
            ' get empty strings.
            For Each str As String In listStr
                tempStr = str
                If Not String.IsNullOrEmpty(str) Then
                    If str.StartsWith(SchlüsselWortModul) Then
                        ' For example, a remainder of ` "P1" - Type` splits on '-' into ` "P1" `
                        ' and ` Type`. This gives PartName P1 with spaces and quotes trimmed, and
                        ' MeasureType Type. A header with no '-' makes zw(1) fail, which ends the
                        ' parse through the Catch below.
                        Dim zw As List(Of String) = str.Remove(0, SchlüsselWortModul.Length).Split("-"c).ToList
                        PartName = zw(0).Trim(" "c).Trim(CChar(""""))
                        MeasureType = zw(1).Trim(" "c)
                    End If

                    ' For example, "$$%% Kap. 3.1 - Text" gives zw1 "3.1 - Text" and TemplateNr
                    ' "3.1". Removing "3.1" and then trimming spaces, '-' and spaces again leaves
                    ' TemplateDescription "Text".
                    If str.StartsWith(SchlüsselWortTemplate) Then
                        Dim zw1 As String = str.Remove(0, SchlüsselWortTemplate.Length).Trim
                        Dim zw As List(Of String) = zw1.Split(" "c).ToList
                        TemplateNr = zw(0).Trim(" "c)
                        TemplateDescription = zw1.Remove(0, zw(0).Length).Trim(" "c).Trim("-"c).Trim(" "c)
                    End If

                    For Each Stichwort In Me.FumKeyWords
                        If str.StartsWith(Stichwort) Then
                            Dim KeyWordsEntries = str.Split(";"c).ToList
                            ' Exactly 12 fields means 11 semicolons. Any other count throws, which
                            ' the Catch below turns into a message showing the offending line from
                            ' tempStr. Entries gathered before that line stay in the list, and no
                            ' error reaches e.Error, so the completion handler still builds the
                            ' view.
                            If KeyWordsEntries.Count = 12 Then
                                ' The list is stored by reference, so the four context values
                                ' appended after this call still end up in the stored entry.
                                Me.KeyWordsEntryList.Add(KeyWordsEntries)
                                KeyWordsEntries.Add(PartName)
                                KeyWordsEntries.Add(MeasureType)
                                KeyWordsEntries.Add(TemplateNr)
                                KeyWordsEntries.Add(TemplateDescription)
                            Else
                                Throw New Exception("KewWordEntries.Count = 12 is False")
                            End If
                        End If
                    Next

                End If
            Next

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(String.Format("{0}{1}{1}{2}", ex.Message, Environment.NewLine, tempStr), Methode, MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try

    End Sub

    Private Sub bwAsync_RunWorkerCompleted_ImportFUM(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim tempStr As String = String.Empty
        Dim Methode As String = String.Format("{0} - {1}", "ClsImportFUM", "bwAsync_RunWorkerCompleted_ImportFUM")
        Try
            If (e.Error IsNot Nothing) Then
                Common.WpfCustomControlLib.CustomMessageBox.Show(e.Error.Message)
            ElseIf e.Cancelled Then
            Else
                ' The view model gets the file name, the features view and the complete entry list
                ' collected by the worker.
                Dim viewModel As New ViewModel.ViewModel_FumDatei(Me.i_FileNameFUM, Me.CSVFeaturesView, KeyWordsEntryList)
                WorkspaceView._files.Add(viewModel)

                Dim i_Date2 As DateTime = DateTime.Now
                ' The elapsed time is formatted as hh:mm:ss from the Hours, Minutes and Seconds
                ' components. For example, 75 seconds gives "00:01:15".
                Dim tenthr As TimeSpan = New TimeSpan(i_Date2.Ticks - i_Date1.Ticks)
                Dim strTime As String = "Time for creating the FUM View :"

                tempStr += strTime + vbCrLf
                tempStr += vbCrLf
                tempStr += "      " + tenthr.Hours.ToString.PadLeft(2, CChar("0")) + ":" + tenthr.Minutes.ToString.PadLeft(2, CChar("0")) + ":" + tenthr.Seconds.ToString.PadLeft(2, CChar("0"))

            End If

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, Methode, MessageBoxButton.OK, MessageBoxImage.Warning)

        Finally

            ' This runs after success, error or cancellation, so the Wait cursor from the
            ' constructor is always undone here.
            Me.MainWindowView.Cursor = System.Windows.Input.Cursors.Arrow
        End Try
    End Sub

    ''' <summary>
    ''' Puts the reported percentage into the status-bar progress bar and makes the bar visible.
    ''' </summary>
    Private Sub bwAsync_ProgressChanged_ImportFUM(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            With Me.StatusbarView.ProgressBar
                .Value = e.ProgressPercentage
                .Visibility = Visibility.Visible
            End With
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "bwAsync_ProgressChanged_ImportFUM", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

End Class
