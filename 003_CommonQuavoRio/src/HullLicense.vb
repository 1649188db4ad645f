''' <summary>The result of a Hull licence check as the licence information shows it.</summary>
Public Class HullLicenseViewModel
    Public Sub New(_BaseProductFeature As String, _ConverterProductFeature As String, _IsLicensed As Boolean)
        BaseProductFeature = _BaseProductFeature
        ConverterProductFeature = _ConverterProductFeature
        IsLicensed = _IsLicensed
    End Sub

    Public ReadOnly Property BaseProductFeature As String
    Public ReadOnly Property ConverterProductFeature As String
    Public ReadOnly Property IsLicensed As Boolean
End Class
