' HullLicenseHelper stands in for the query of the Hull licence service (a separate licensing system
' that can be switched on in the App.config). That service is not available here, so the check ALWAYS
' refuses; nothing can pass it.

''' <summary>The product features the Hull licence service is asked for, and the (refusing) check.</summary>
Public NotInheritable Class HullLicenseHelper
    Public Const HullBaseProductFeature As String = "BASE_PRODUCT"
    Public Const HullAutoMessFeature As String = "AUTOMESS_CONVERTER"

    ''' <summary>Whether both features are licensed. The service is not available: always False.</summary>
    Public Shared Function CheckHullLicense(_BaseProductFeature As String, _ConverterProductFeature As String) As Boolean
        Trace.WriteLine($"HullLicenseHelper - CheckHullLicense({_BaseProductFeature}, {_ConverterProductFeature}): no licence service, refused")
        Return False
    End Function
End Class
