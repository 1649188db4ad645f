' Drives a command-line conversion from inside a window. The constructor binds a
' ViewModel_MainWindow as DataContext and opens a trace log under the local application data
' folder. It then checks the seven command-line entries, stores the company and the output path on
' the view model, and passes the checked input CSV list with the view model to
' ImportTheCSVFiles_FromBackgroundWorker. The log's FileStream and trace listener live in shared
' fields of Module_ImportCSV, and the catch block closes both before closing the window. Once
' loaded, the window clears the system menu bit from its Win32 style.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports ConvertToBFC_NS.ViewModel

Class Window_ConvertToBFC
    Private _VM_MainWindow As ViewModel_MainWindow
    Public Property VM_MainWindow As ViewModel_MainWindow
        Set(value As ViewModel_MainWindow)
            _VM_MainWindow = value
        End Set
        Get
            Return _VM_MainWindow
        End Get
    End Property

    <DllImport("user32.dll", EntryPoint:="GetWindowLong", SetLastError:=True)>
    Private Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    End Function
    <DllImport("user32.dll", EntryPoint:="SetWindowLong")>
    Private Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    End Function
    ''' <summary>
    ''' GWL_STYLE selects the window's standard style value, and WS_SYSMENU is the style bit for the
    ''' system menu.
    ''' </summary>
    Private Const GWL_STYLE As Integer = -16
    Private Const WS_SYSMENU As Integer = &H80000

    ''' <summary>
    ''' Shared property initialisers run in declaration order, so DILogfile must stay above LogFile,
    ''' which builds its path from it.
    ''' </summary>
    Public Shared Property DILogfile As IO.DirectoryInfo = New IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ExampleVendor\ConvertToFile")
    Public Shared Property LogFile As String = DILogfile.FullName & "\Logfile.txt"

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Try

            ' Created first, because later steps read its Title and assign SelectedFirma,
            ' BFCFileName and FI_OutFile on it.
            VM_MainWindow = New ViewModel_MainWindow(Me)
            Me.DataContext = VM_MainWindow

            ' DirectoryInfo.Create also builds any missing parent folders.
            If Not DILogfile.Exists Then
                DILogfile.Create()
            End If
            Dim FI_Logfile As New IO.FileInfo(LogFile)

            ' FileMode.Create truncates the log from any earlier run, so each start writes a fresh
            ' log.
            Module_ImportCSV.m_FS = New IO.FileStream(LogFile, IO.FileMode.Create)
            Module_ImportCSV.m_TL = New TextWriterTraceListener(Module_ImportCSV.m_FS)
            Trace.Listeners.Add(Module_ImportCSV.m_TL)
            Dim sLogFileCreated As String
            ' Day and year are left unpadded, while hour, minute and second are padded to two
            ' digits; the month name follows the current culture.
            sLogFileCreated = DateAndTime.Day(Date.Now) & " " &
                DateAndTime.MonthName(DateAndTime.Month(Date.Now)) & " " &
                DateAndTime.Year(Date.Now) & " " &
                ("" & DateAndTime.Hour(Date.Now).ToString().PadLeft(2, "0"c)) & ":" &
                ("" & DateAndTime.Minute(Date.Now).ToString().PadLeft(2, "0"c)) & ":" &
                ("" & DateAndTime.Second(Date.Now).ToString().PadLeft(2, "0"c))

            Trace.WriteLine(VM_MainWindow.Title)
            Trace.WriteLine("Logfile created: " & sLogFileCreated)
            ' The two lines written before this point wait in the writer's buffer; from here on
            ' every Trace write is flushed to the file at once.
            Trace.AutoFlush = True

            Dim bCompany As Boolean = False
            Dim bInputFiles As Boolean = False
            Dim bOutputFile As Boolean = False
            Dim straryCommandLineArgs() As String
            ' GetCommandLineArgs puts the program path at index 0, so the six user arguments sit
            ' at indexes 1 to 6 and a valid call has exactly 7 entries.
            straryCommandLineArgs = System.Environment.GetCommandLineArgs()
            Trace.WriteLine("Environment.CommandLine: " & Environment.CommandLine)
            Trace.WriteLine("Environment.CurrentDirectory: " & System.Environment.CurrentDirectory)
            Trace.WriteLine("Environment.Version: " & Environment.Version.ToString)
            For i As Integer = 0 To straryCommandLineArgs.Length - 1
                Trace.WriteLine("CommandLineArgs(" & i & ") = " & straryCommandLineArgs(i))
            Next

            '// CommandLineArgs(1) = -Company
            '// CommandLineArgs(2) = CompanyName
            '// CommandLineArgs(3) = -InputFiles
            '// CommandLineArgs(4) = Inputfilename.csv,Inputfile001.csv,Inputfile002.csv,...
            '// CommandLineArgs(5) = -OutputFile
            '// CommandLineArgs(6) = OutputFilename.bfc
            If straryCommandLineArgs.Length = 7 Then
                ' Switches are matched case-insensitively after trimming, but only by position, so
                ' passing them in a different order fails the check.
                If String.Equals(straryCommandLineArgs(1).Trim().ToUpper(), "-Company".ToUpper()) Then
                    bCompany = True
                End If
                If String.Equals(straryCommandLineArgs(3).Trim().ToUpper(), "-InputFiles".ToUpper()) Then
                    bInputFiles = True
                End If
                If String.Equals(straryCommandLineArgs(5).Trim().ToUpper(), "-OutputFile".ToUpper()) Then
                    bOutputFile = True
                End If
                Trace.WriteLine("IsCompany: " & bCompany.ToString())
                Trace.WriteLine("IsInputFiles: " & bInputFiles.ToString())
                Trace.WriteLine("IsOutputFile: " & bOutputFile.ToString())

                Trace.WriteLine("IsCompany: " & bCompany.ToString())
                If ((bCompany = False) OrElse (bInputFiles = False) OrElse (bOutputFile = False)) Then
                    Trace.WriteLine("CommandLineArgs exception")
                    Me.Close()
                    Return
                End If

                Dim sCompany As String = straryCommandLineArgs(2)
                Trace.WriteLine("Company: " & sCompany)
                ' Enum.Parse here is case-sensitive, accepts a member name or a numeric value, and
                ' throws for any other text, which lands in the catch block.
                VM_MainWindow.SelectedFirma = [Enum].Parse(GetType(Common.CommonEnumerations.ENUM_COMPANIES), sCompany)

                ' All input files arrive as one comma-separated argument, so a path that contains
                ' a comma is split in two; each part is trimmed before the existence check.
                Dim stary As String() = straryCommandLineArgs(4).Split(CType(",", Char()))
                Dim lsFIs As New List(Of String)
                For Each str As String In stary
                    Dim sCVSFile As String = str.Trim()
                    Dim FI_CVSFile As New System.IO.FileInfo(sCVSFile)
                    ' The first missing file closes the window and stops the loop, so the import
                    ' starts only if every listed file exists.
                    If (FI_CVSFile.Exists) Then

                    Else
                        Trace.WriteLine("File does not exist exception: " & FI_CVSFile.FullName)
                        Me.Close()
                        Return
                    End If
                    lsFIs.Add(sCVSFile)
                Next

                ' Only the output file's folder has to exist; the file itself may be new.
                VM_MainWindow.BFCFileName = straryCommandLineArgs(6).Trim()
                VM_MainWindow.FI_OutFile = New IO.FileInfo(VM_MainWindow.BFCFileName)
                If (VM_MainWindow.FI_OutFile.Directory.Exists) Then

                Else
                    ' Thrown rather than closing quietly, so the catch block shows the folder name
                    ' in a message box and closes the log.
                    Throw New Exception("Output directory not found exception: " + VM_MainWindow.FI_OutFile.DirectoryName)
                End If


                ' By this point SelectedFirma, BFCFileName and FI_OutFile are set on the view
                ' model that is passed along.
                ImportTheCSVFiles_FromBackgroundWorker(lsFIs.ToArray(), VM_MainWindow)

            Else
                Trace.WriteLine("CommandLineArgs exception")
                ' With the wrong number of arguments, the window is closed after logging and no
                ' message box is shown.
                Me.Close()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToBFC - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            ' Both log objects are closed so the log file is released when the constructor fails.
            If Module_ImportCSV.m_FS IsNot Nothing Then
                Module_ImportCSV.m_FS.Close()
            End If
            If Module_ImportCSV.m_TL IsNot Nothing Then
                Module_ImportCSV.m_TL.Close()
            End If
            Me.Close()
        End Try

    End Sub

    Private Sub Window_ConvertToBFC_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Removes the system menu with its caption buttons
        Try
            ' The window handle exists by the time Loaded fires.
            Dim hWnd As IntPtr = New Interop.WindowInteropHelper(Me).Handle
            ' And Not clears only the WS_SYSMENU bit and keeps every other style bit as it was.
            Call SetWindowLong(hWnd, GWL_STYLE, GetWindowLong(hWnd, GWL_STYLE) And Not (WS_SYSMENU))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Window_ConvertToBFC - Window_ConvertToBFC_Loaded()", MessageBoxButton.OK)
        End Try
    End Sub

End Class
