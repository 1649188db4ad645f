' Holds one shared localization service, a ResxLocalizationService by default, that can be
' replaced at runtime; GetString forwards each lookup to whichever service is currently set.
Imports Common.Localization
Namespace ViewModel.Services

Public Module EnumerationSourcesLocalization

    Private s_localizationService As ILocalizationService = New ResxLocalizationService()

    Public ReadOnly Property LocalizationService As ILocalizationService
        Get
            Return s_localizationService
        End Get
    End Property

    Public Sub SetLocalizationService(localizationService As ILocalizationService)
        ' A null service is rejected, so GetString never calls through Nothing.
        ArgumentNullException.ThrowIfNull(localizationService, "localizationService")
        s_localizationService = localizationService
    End Sub

    Public Function GetString(resourceKey As String) As String
        Return s_localizationService.GetString(resourceKey)
    End Function

End Module

End Namespace
