''' <summary>
''' Sources the licence reader is asked in, formatted by name into its ORDER= argument.
''' IsAutomessConverterLicensePresent asks LMS first, then the dongle.
''' </summary>
Public Enum ENUM_READ_LICENSE
    LMS
    DONGLE
    IsAutomessConverterLicensePresent
End Enum

''' <summary>
''' Module number of a licensed product, e.g. 127 (MTA/CSV converter) and 72 (BMW).
''' </summary>
Public Enum ENUM_MODULE_NUMBER As Integer
    None = 0
End Enum

''' <summary>
''' Product and option kinds handed on to WaiLicensing.WaiLicense.GetOptions and GetOptionTypeName.
''' </summary>
Public Enum Product As Integer
    None = 0
End Enum

Public Enum OptionType As Integer
    None = 0
End Enum

''' <summary>
''' Wraps a WaiLicensing.LicenseOption, which is only known at run time.
''' </summary>
Public Class LicenseOptionHelper
    Public ReadOnly Property Item As Object

    Public Sub New(item As Object)
        Me.Item = item
    End Sub
End Class
