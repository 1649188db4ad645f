' Stand-in for the licence reader program Common.ReadLicense.exe that Common.QuavoRio (part 003) starts as
' "MODULE=<n> ORDER=<LMS|DONGLE> SERVERNAME=<servers>". Exit code 1 would mean "licensed"; the real reader
' asks a licence server or a dongle. This stand-in has neither and ALWAYS refuses: it never exits with 1.

Module ReadLicenseProgram

    Function Main(args As String()) As Integer
        Dim sLine As String = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} No licence: " & String.Join(" ", args)
        Console.WriteLine(sLine)
        Try
            LogfileWriter.WriteLine(sLine)
        Catch ex As Exception
            Console.WriteLine("Log file not written: " & ex.Message)
        End Try
        Return 0
    End Function

End Module
