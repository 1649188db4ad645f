' Part of the stand-in for the licence reader program Common.ReadLicense.exe: the log file the reader
' writes on every run. Its place is fixed (%APPDATA%\ReadLicense\Logfile.txt), so the program that started
' the reader can find it through the Shared LogfileFullName and copy it into its own trace.

Public NotInheritable Class LogfileWriter

    Public Shared ReadOnly Property LogfileFullName As String =
        System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ReadLicense", "Logfile.txt")

    Public Shared Sub WriteLine(_Text As String)
        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(LogfileFullName))
        System.IO.File.AppendAllText(LogfileFullName, _Text & Environment.NewLine)
    End Sub

End Class
