''' <summary>
''' The licence state of one module as the external licence reader reports it. The constructor asks the
''' reader once, through GetLicenseFromModuleNumber, in the given order of sources. ReadOk tells whether
''' the reader answered for at least one source; IsLicensePresent whether a source has the licence.
''' </summary>
Public Class QuavoRioClass

    Public Sub New(_ModuleNumber As Integer, _ServerName As String, _LicenseReaderApp As String, _ReadOrder As ENUM_READ_LICENSE)
        ModuleNumber = _ModuleNumber
        ServerName = _ServerName
        Dim onLMS As Boolean? = Nothing
        Dim onDongle As Boolean? = Nothing
        IsLicensePresent = QuavoRioHelper.GetLicenseFromModuleNumber(_ModuleNumber, _ServerName, _LicenseReaderApp, onLMS, onDongle, _ReadOrder)
        IsLicenseOnLMS = onLMS
        IsLicenseOnDongle = onDongle
        ReadOk = onLMS.HasValue OrElse onDongle.HasValue
    End Sub

    Public ReadOnly Property ModuleNumber As Integer
    Public ReadOnly Property ServerName As String
    Public ReadOnly Property ReadOk As Boolean
    Public ReadOnly Property IsLicensePresent As Boolean
    ''' <summary>Nothing when the source was not asked.</summary>
    Public ReadOnly Property IsLicenseOnLMS As Boolean?
    Public ReadOnly Property IsLicenseOnDongle As Boolean?

End Class
