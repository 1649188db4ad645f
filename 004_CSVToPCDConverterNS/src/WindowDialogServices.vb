' Keeps one dialog service and one localization service that the windows share. Each starts as a
' message-box or resource-file implementation. Its setter can replace it, and every later read of
' the property returns the replacement.
Option Explicit On
Option Strict On
Option Infer Off

Imports CSVToPCDConverter_NS.ViewModel.Services

Friend Module WindowDialogServices
    Private s_dialog As IUserDialogService = New MessageBoxUserDialogService()
    Private s_localization As ILocalizationService = New ResxLocalizationService()

    Friend ReadOnly Property DialogService As IUserDialogService
        Get
            Return s_dialog
        End Get
    End Property

    Friend ReadOnly Property LocalizationService As ILocalizationService
        Get
            Return s_localization
        End Get
    End Property

    Friend Sub SetDialogService(dialogService As IUserDialogService)
        ' Rejecting Nothing here means DialogService and LocalizationService never hand Nothing to
        ' their callers.
        ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
        s_dialog = dialogService
    End Sub

    Friend Sub SetLocalizationService(localizationService As ILocalizationService)
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localization = localizationService
    End Sub
End Module
