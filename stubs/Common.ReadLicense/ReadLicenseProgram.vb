' Stand-in for the licence reader program Common.ReadLicense.exe that Common.QuavoRio (part 003) starts as
' "MODULE=<n> ORDER=<LMS|DONGLE> SERVERNAME=<servers>". Exit code 1 would mean "licensed"; the real reader
' asks a licence server or a dongle. This stand-in has neither and ALWAYS refuses: it never exits with 1.

Module ReadLicenseProgram

    Function Main(args As String()) As Integer
        Console.WriteLine("No licence: " & String.Join(" ", args))
        Return 0
    End Function

End Module
