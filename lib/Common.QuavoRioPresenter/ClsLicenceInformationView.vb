Imports AvalonDock.Presentation.ViewModel
Imports Common.QuavoRio

Namespace Common.QuavoRioPresenter.ViewModel

    ''' <summary>One line of the licence information: what was asked and what the answer was.</summary>
    Public Class ClsLicenceInformationItem
        Public Property Name As String
        Public Property State As String
    End Class

    ''' <summary>
    ''' The document pane with the licence information: the state of the CSV (MTA) and BMW converter
    ''' modules as the licence reader reported them, the Hull licence and the measurement host in use.
    ''' It only shows the results of checks made elsewhere.
    ''' </summary>
    Public Class ClsLicenceInformationView
        Inherits PaneViewModel

        Public Sub New(_LicenseModuleCSV As QuavoRioClass, _LicenseModuleBMW As QuavoRioClass, _HullLicense As HullLicenseViewModel,
                       _Title As String, _PCD As PCDLRN.Application)
            Title = _Title
            ContentId = NameOf(ClsLicenceInformationView)
            LicenseModuleCSV = _LicenseModuleCSV
            LicenseModuleBMW = _LicenseModuleBMW
            HullLicense = _HullLicense
            PCDApplicationName = If(_PCD Is Nothing, String.Empty, _PCD.FullName)
            Items.Add(ItemOf("CSV converter", _LicenseModuleCSV))
            Items.Add(ItemOf("BMW converter", _LicenseModuleBMW))
            If _HullLicense IsNot Nothing Then
                Items.Add(New ClsLicenceInformationItem With {.Name = $"Hull {_HullLicense.BaseProductFeature} / {_HullLicense.ConverterProductFeature}",
                                                             .State = If(_HullLicense.IsLicensed, "licensed", "not licensed")})
            End If
        End Sub

        Public ReadOnly Property LicenseModuleCSV As QuavoRioClass
        Public ReadOnly Property LicenseModuleBMW As QuavoRioClass
        Public ReadOnly Property HullLicense As HullLicenseViewModel
        Public ReadOnly Property PCDApplicationName As String
        Public ReadOnly Property Items As New List(Of ClsLicenceInformationItem)

        Private Shared Function ItemOf(_Name As String, _Module As QuavoRioClass) As ClsLicenceInformationItem
            If _Module Is Nothing Then Return New ClsLicenceInformationItem With {.Name = _Name, .State = "not checked"}
            Dim sState As String = If(Not _Module.ReadOk, "licence reader gave no answer",
                                      If(_Module.IsLicensePresent, "licensed", "not licensed"))
            Return New ClsLicenceInformationItem With {.Name = $"{_Name} (module {_Module.ModuleNumber})", .State = sState}
        End Function

    End Class

End Namespace
