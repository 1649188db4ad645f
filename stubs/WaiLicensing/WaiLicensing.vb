' Stand-in for WaiLicensing.dll, the licensing library that Common.QuavoRio (part 003) loads by reflection
' from its own folder. The real library asks a dongle or a licence server; this stand-in has neither and
' ALWAYS refuses: no module is licensed, the dongle is never ok, no option is delivered.

Public Class WaiLicense

    Public Shared Sub Init(useLms As Boolean, servers As String)
    End Sub

    Public Shared Function ModuleIsLicensed(moduleNumber As Object, param As Object) As Boolean
        Return False
    End Function

    ''' <summary>Non-zero means the dongle is not ok.</summary>
    Public Shared Function HaspIsOk() As Integer
        Return 1
    End Function

    Public Shared Function GetOptions(product As Object, optionType As Object, options As IList) As Boolean
        Return False
    End Function

    Public Shared Function GetOptionTypeName(optionType As Object) As String
        Return Convert.ToString(optionType)
    End Function

End Class

Public Class LicenseOption
End Class
