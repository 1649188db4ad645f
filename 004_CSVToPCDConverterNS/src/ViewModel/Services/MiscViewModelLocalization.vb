' Module-wide entry point for localized strings, backed by one replaceable ILocalizationService
' that starts as a ResxLocalizationService. GetString always asks the service that is current at
' call time.
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel.Services
Public Module MiscViewModelLocalization

    Private s_localizationService As ILocalizationService = New ResxLocalizationService()

    Public ReadOnly Property LocalizationService As ILocalizationService
        Get
            Return s_localizationService
        End Get
    End Property

    ''' <summary>
    ''' Rejecting Nothing keeps s_localizationService non-null, so GetString never dereferences
    ''' Nothing; the replacement affects every later caller of this module.
    ''' </summary>
    Public Sub SetLocalizationService(localizationService As ILocalizationService)
        If localizationService Is Nothing Then Throw New ArgumentNullException(NameOf(localizationService))
        s_localizationService = localizationService
    End Sub

    Public Function GetString(resourceKey As String) As String
        Return s_localizationService.GetString(resourceKey)
    End Function

End Module
End Namespace
