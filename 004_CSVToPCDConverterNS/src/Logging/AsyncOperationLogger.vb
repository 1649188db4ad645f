Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading

Namespace Logging
''' <summary>
''' Zentrales Logging-Modul für asynchrone Operationen.
''' Schreibt in Output-Fenster (Trace.WriteLine) und in die Logdatei.
''' </summary>
Public Module AsyncOperationLogger

    Private _logFilePath As String = Nothing
    Private ReadOnly _lockObject As New Object()

    ''' <summary>
    ''' Initialisiert das Logging mit dem Pfad zur Logdatei.
    ''' </summary>
    ''' <param name="logFilePath">Vollständiger Pfad zur Logdatei</param>
    Public Sub Initialize(logFilePath As String)
        ' A Nothing or empty path skips the file listener and turns off the file writes in
        ' WriteLog.
        _logFilePath = logFilePath

        ' Sicherstellen, dass das Verzeichnis existiert
        Dim directoryPath = Path.GetDirectoryName(logFilePath)
        ' A bare file name has no folder part and is skipped here; otherwise the folder must exist
        ' before the listener opens the file.
        If Not String.IsNullOrEmpty(directoryPath) AndAlso Not Directory.Exists(directoryPath) Then
            Directory.CreateDirectory(directoryPath)
        End If

        ' TraceListener für Logdatei hinzufügen
        If Not String.IsNullOrEmpty(logFilePath) Then
            Dim fileTraceListener As New TextWriterTraceListener(logFilePath) With {
                .TraceOutputOptions = TraceOptions.DateTime Or TraceOptions.ThreadId
            }
            Trace.Listeners.Add(fileTraceListener)
            ' Each trace line reaches the file at once instead of waiting in a buffer.
            Trace.AutoFlush = True
        End If

        LogInfo("AsyncOperationLogger initialized", "AsyncOperationLogger.Initialize")
    End Sub

    ''' <summary>
    ''' Schreibt eine Info-Meldung ins Log.
    ''' </summary>
    Public Sub LogInfo(message As String, <CallerMemberName> Optional memberName As String = "")
        ' The caller's name is filled in unless passed explicitly, as Initialize does.
        WriteLog("INFO", message, memberName)
    End Sub

    ''' <summary>
    ''' Schreibt eine Warnung ins Log.
    ''' </summary>
    Public Sub LogWarning(message As String, <CallerMemberName> Optional memberName As String = "")
        WriteLog("WARN", message, memberName)
    End Sub

    ''' <summary>
    ''' Schreibt einen Fehler ins Log.
    ''' </summary>
    Public Sub LogError(message As String, <CallerMemberName> Optional memberName As String = "")
        WriteLog("ERROR", message, memberName)
    End Sub

    ''' <summary>
    ''' Schreibt eine Exception ins Log.
    ''' </summary>
    Public Sub LogException(ex As Exception, <CallerMemberName> Optional memberName As String = "")
        ' Writes the type, message and stack trace of this exception only, on separate lines.
        WriteLog("ERROR", $"Exception: {ex.GetType().Name} - {ex.Message}{vbCrLf}StackTrace:{vbCrLf}{ex.StackTrace}", memberName)
    End Sub

    ''' <summary>
    ''' Loggt den Start einer asynchronen Operation.
    ''' </summary>
    Public Sub LogAsyncOperationStart(operationName As String, <CallerMemberName> Optional memberName As String = "")
        WriteLog("ASYNC_START", operationName, memberName)
    End Sub

    ''' <summary>
    ''' Loggt das Ende einer asynchronen Operation.
    ''' </summary>
    Public Sub LogAsyncOperationEnd(operationName As String, <CallerMemberName> Optional memberName As String = "")
        WriteLog("ASYNC_END", operationName, memberName)
    End Sub

    ''' <summary>
    ''' Interne Methode zum Schreiben von Log-Einträgen.
    ''' </summary>
    Private Sub WriteLog(level As String, message As String, memberName As String)
        ' Milliseconds such as 14:03:07.250 plus the thread id keep interleaved entries of
        ' parallel operations apart.
        Dim timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
        Dim threadId = Thread.CurrentThread.ManagedThreadId
        Dim formattedMessage = $"[{timestamp}] [{level}] [Thread:{threadId}] [{memberName}] {message}"

        ' Schreiben in das Output-Fenster (Trace.WriteLine)
        Trace.WriteLine(formattedMessage)

        ' Schreiben in die Logdatei (thread-safe)
        If Not String.IsNullOrEmpty(_logFilePath) Then
            Try
                ' The lock stops threads calling WriteLog from appending at the same moment; it
                ' guards only the writes made here.
                SyncLock _lockObject
                    File.AppendAllText(_logFilePath, formattedMessage & Environment.NewLine)
                End SyncLock
            Catch
                ' Ignorieren falls Datei nicht beschreibbar
            End Try
        End If
    End Sub

End Module
End Namespace
