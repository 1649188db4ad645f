' Launches a file named on the command line after a delay, optionally deleting listed files first,
' and returns 0 only once the launch has started, -1 otherwise. ParseArgument fills the shared
' presenter, which the wait window binds to. Main then waits while pumping the dispatcher, deletes
' the listed files, refuses to launch when a process with the file's base name already runs, and
' starts the file through the shell. Errors go to message boxes, and the Finally closes the window
' and the log.
Imports System.IO
Imports System.Windows.Threading
Imports Common.ApplicationRestartWPF.Presenter
Imports System.Windows

Module ApplicationStarter
    Private Const ConstClassName As String = "ApplicationStarter"
    Friend friendTraceListener As TextWriterTraceListener
    Private ApplicationStarterPresenter As New ClsApplicationStarterPresenter
    ''' <summary>
    ''' Resolved through DirAppData, which creates the folder first, so CreateLogFile can open the
    ''' file.
    ''' </summary>
    Private LogFileName = Path.Combine(DirAppData, "Logfile.txt")
    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        Dim iReturnCode As Integer = -1
        Dim sMethodName As String = $"{ConstClassName} - Main"
        Dim WindowWaitForLaunch As Window_WaitForLaunch = Nothing
        Try

            Dim dtmBeginProgram = Now
            ' Runs before any Trace call so parsing and every later step reach the log.
            CreateLogFile()


            Dim sMessage = $"{sMethodName} {DateHelper.GetFormattedTime}"
            Trace.WriteLine(sMessage)
            ' Without arguments nothing is launched; Exit Try still runs the Finally.
            If args.Length = 0 Then
                If MessageBox.Show("Arguments are missing" + Environment.NewLine + Environment.NewLine + "Press OK to open the Logfile", sMessage, MessageBoxButton.OKCancel, MessageBoxImage.Information) = MessageBoxResult.OK Then
                    Process.Start(LogFileName)
                End If
                iReturnCode = -1
                Exit Try
            End If

            ' Its result is ignored; if no file was set, FIFileToLaunch.Exists throws and the
            ' Catch reports it.
            ParseArgument(args)
            WindowWaitForLaunch = New Window_WaitForLaunch(ApplicationStarterPresenter)
            WindowWaitForLaunch.ShowInTaskbar = True
            WindowWaitForLaunch.Show()

            ' Waits about SleepInterval milliseconds, measured by elapsed time rather than by
            ' counting passes of Sleep(1). DoEvents keeps the window painted. Zero or a negative
            ' value skips the wait.
            Dim swWait = Stopwatch.StartNew()
            Do While swWait.ElapsedMilliseconds < ApplicationStarterPresenter.SleepInterval
                System.Threading.Thread.Sleep(1)
                DoEvents()
            Loop

            sMessage = $"{sMethodName}  Sleepinterval : {ApplicationStarterPresenter.SleepInterval}"
            Trace.WriteLine(sMessage)

            ' A Delete that throws goes to the Catch, so nothing is launched.
            For Each fi In ApplicationStarterPresenter.FIListOfFilesToDelete
                fi.Delete()
            Next

            Dim FIFileToLaunch = ApplicationStarterPresenter.FIFileToLaunch
            If FIFileToLaunch.Exists = False Then
                Throw New Exception($"File not found : {FIFileToLaunch.Name}")
            End If

            ' Drops the last four characters to get the name GetProcessesByName expects:
            ' "Tool.exe" gives "Tool".
            Dim sProcessName = FIFileToLaunch.Name.Substring(0, FIFileToLaunch.Name.Length - 4)
            If Process.GetProcessesByName(sProcessName).Length <> 0 Then
                MessageBox.Show($"Process.GetProcessesByName({sProcessName}).Length <> 0 {sProcessName}{Environment.NewLine}
                                {Environment.NewLine}
                                Can't launch : {FIFileToLaunch.Name}", ConstClassName, MessageBoxButton.OK, MessageBoxImage.Error)
                iReturnCode = -1
                Exit Try
            End If
            Dim Proc1 As New Process()
            Dim psinfo As New ProcessStartInfo With {
                .FileName = FIFileToLaunch.FullName,
                 .UseShellExecute = True
                }
            Proc1.StartInfo = psinfo
            Proc1.Start()
            iReturnCode = 0
            Trace.WriteLine($"{sMessage} {DateHelper.GetFormattedTimeSpan(dtmBeginProgram)}")

        Catch ex As Exception
            MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            If WindowWaitForLaunch IsNot Nothing Then WindowWaitForLaunch.Close()
            Trace.WriteLine($"{sMethodName} Finally")
            If friendTraceListener IsNot Nothing Then
                friendTraceListener.Close()
            End If

        End Try

        Return iReturnCode
    End Function

    ''' <summary>
    ''' Pushes a nested frame that ends only when the queued Background callback clears Continue,
    ''' which happens after higher-priority work such as rendering and input has run.
    ''' </summary>
    Private Sub DoEvents()
        Dim Frame = New DispatcherFrame()
        Dim ExitFrameCallback = New DispatcherOperationCallback(Function(f)
                                                                    CType(f, DispatcherFrame).Continue = False
                                                                    Return Nothing
                                                                End Function)

        Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, ExitFrameCallback, Frame)
        Dispatcher.PushFrame(Frame)
    End Sub

    ''' <summary>
    ''' args(0) is the file to launch, args(1) the wait in milliseconds, and one argument starting
    ''' with -delete holds a braced, comma-separated file list; returns False after a reported
    ''' exception.
    ''' </summary>
    Private Function ParseArgument(ByVal _args() As String) As Boolean
        Dim bParseArgument = False
        Dim sMethodName As String = $"{ConstClassName} - ParseArgument"
        Try

            For Each Item In _args
                Trace.WriteLine($"{sMethodName} Item: {Item}")
            Next

            If _args IsNot Nothing AndAlso _args.Length > 0 Then
                Dim sFileName = _args(0)

                If String.IsNullOrEmpty(sFileName) Then
                    Throw New Exception($"String.IsNullOrEmpty(sFileName)")
                End If
                ApplicationStarterPresenter.FIFileToLaunch = New FileInfo(sFileName)
                If _args.Length > 1 Then
                    Dim sSleepInterval = _args(1)
                    ' TryParse writes back even on failure, so a non-numeric second argument such
                    ' as a -delete entry sets the wait to 0.
                    Integer.TryParse(sSleepInterval, ApplicationStarterPresenter.SleepInterval)
                End If

                Dim sMessage = $"{sMethodName}  Sleepinterval : {ApplicationStarterPresenter.SleepInterval}"

            End If

            Dim sArguments = _args

            ' SingleOrDefault throws on two -delete arguments, which the Catch reports.
            Dim sFileDelete = sArguments.Where(Function(x) x.StartsWith("-delete")).SingleOrDefault()

            If sFileDelete IsNot Nothing Then
                Dim sDelimiter = {"{"c, "}"c}
                Dim s1 = sFileDelete.Split(sDelimiter)

                ' "-delete{a.txt, b.txt}" splits into "-delete", "a.txt, b.txt" and an empty
                ' string; other layouts leave the list empty.
                If s1.Length = 3 Then
                    ApplicationStarterPresenter.FIListOfFilesToDelete = GetFilesToDelete(s1(1))

                End If

            End If

            bParseArgument = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return bParseArgument
    End Function
    Public Sub CreateLogFile()
        Dim sMethodName As String = $"{ConstClassName} - CreateLogFile"
        Try

            ' FileMode.Create truncates the previous log; if opening fails, friendTraceListener
            ' stays Nothing and Main skips closing it.
            Dim Fs1 As New FileStream(LogFileName, FileMode.Create)
            friendTraceListener = New TextWriterTraceListener(Fs1)
            Trace.Listeners.Add(friendTraceListener)
            ' AutoFlush writes each line immediately rather than waiting for the listener to
            ' close.
            Trace.AutoFlush = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try


    End Sub
    ''' <summary>
    ''' Keeps only trimmed entries that exist on disk; missing files are dropped silently, and an
    ''' exception keeps what was collected so far.
    ''' </summary>
    Private Function GetFilesToDelete(_sFilesToDelete As String) As List(Of FileInfo)
        Dim lstFilesToDelete As New List(Of FileInfo)
        Dim sMethodName As String = $"{ConstClassName} - GetFilesToDelete"
        Try
            Dim sFileList = _sFilesToDelete.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            For Each sFileName In sFileList.ToList
                sFileName = sFileName.Trim()
                Dim FI1 As New FileInfo(sFileName)
                If FI1.Exists Then lstFilesToDelete.Add(FI1)
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return lstFilesToDelete
    End Function

    Public ReadOnly Property DirAppData() As String
        Get
            ' Creation errors are swallowed, so the path is returned even when the folder could
            ' not be made.
            Dim sAppDataDir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & Path.DirectorySeparatorChar & "ApplicationRestartWPF"
            Try
                If Not Directory.Exists(sAppDataDir) Then
                    Directory.CreateDirectory(sAppDataDir)
                End If
            Catch
            End Try

            Return sAppDataDir
        End Get
    End Property

End Module
