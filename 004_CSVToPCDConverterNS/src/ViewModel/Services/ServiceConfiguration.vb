Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel.Services.Interfaces

Namespace ViewModel.Services
''' <summary>
''' Acts as the composition root: it builds one concrete implementation of each UI, storage,
''' localization, dialog and windowing service, then passes those instances into shared setter
''' methods on view models, commands, a view and PresenterServices. Every consumer that takes a
''' given service gets the same object, so state held inside a service is shared across them. The
''' only state kept here is the once-only flag. RegisterDefaultServices is the sole entry point, and
''' each setter receives its service from within that one call.
''' </summary>
Public Module ServiceConfiguration

    ''' <summary>
    ''' Module-level, so it is shared across the process; it defaults to False, which lets the first
    ''' call do the wiring.
    ''' </summary>
    Private s_initialized As Boolean

    ''' <summary>
    ''' Creates one instance of each service and hands that same instance to every consumer below.
    ''' For example, all view models share one dialog service and one CSV settings repository.
    ''' </summary>
    Public Sub RegisterDefaultServices()
        ' Runs once per process; later calls return at once. The flag is set before any wiring, so
        ' a call made after a failed run still returns early.
        If s_initialized Then Return

        s_initialized = True

        ' ViewModel infrastructure
        Dim dialogService = New MessageBoxUserDialogService()
        ' These locals are typed as interfaces, so setters receive the interface view;
        ' dialogService above is inferred as its concrete class instead.
        Dim standardPartsRepository As IStandardPartsRepository = New XmlStandardPartsRepository()
        Dim csvSettingsRepository As ICsvSettingsRepository = New XmlCsvSettingsRepository()
        Dim fileDialogService As IFileDialogService = New CommonFileDialogService()
        Dim localizationService As ILocalizationService = New ResxLocalizationService()
        Dim dockingManagerService As IDockingManagerService = New AvalonDockManagerService()
        Dim shellWindowService As IShellWindowService = New WpfShellWindowService()
        Dim uiDispatcherService As IUIDispatcherService = New WpfUIDispatcherService()
        Dim uiTimerService As IUITimerService = New WpfUITimerService()
        Dim applicationResourceService As IApplicationResourceService = New WpfApplicationResourceService()
        ' The window service wraps the shell window service, so the shell service must be created
        ' first.
        Dim windowService As IWindowService = New WpfWindowService(shellWindowService)
        ' Created after the window service only by position; neither service takes the other as a
        ' constructor argument.
        Dim cursorService As ICursorService = New WpfCursorService()

        ' ViewModel DI registration
        ViewModel_StandardParts_LayoutDocument.SetDialogService(dialogService)
        ' The layout document receives six services, more than any other view model here.
        ViewModel_StandardParts_LayoutDocument.SetStandardPartsRepository(standardPartsRepository)
        ViewModel_StandardParts_LayoutDocument.SetCsvSettingsRepository(csvSettingsRepository)
        ViewModel_StandardParts_LayoutDocument.SetFileDialogService(fileDialogService)
        ViewModel_StandardParts_LayoutDocument.SetLocalizationService(localizationService)
        ViewModel_StandardParts_LayoutDocument.SetWindowService(windowService)

        ' This is the same window service instance given to the layout document, the cut-planes
        ' view and ClsVerifyAll.
        ViewModel_CSVFeature.SetWindowService(windowService)

        SectionCutPlanesView.SetWindowService(windowService)

        ' It receives the same repository object as the layout document and ViewModel_CSVFeatures,
        ' so settings saved through one are reached through the same instance by the others.
        ViewModel_Settings_TELRILIN.SetCsvSettingsRepository(csvSettingsRepository)

        ViewModel_CSVFeatures.SetDialogService(dialogService)
        ViewModel_CSVFeatures.SetFileDialogService(fileDialogService)
        ViewModel_CSVFeatures.SetLocalizationService(localizationService)
        ViewModel_CSVFeatures.SetCsvSettingsRepository(csvSettingsRepository)
        ViewModel_FeaturesAndOperationsInExecutionOrder.SetDialogService(dialogService)
        ViewModel_FeaturesAndOperationsInExecutionOrder.SetFileDialogService(fileDialogService)
        ViewModel_FeaturesAndOperationsInExecutionOrder.SetLocalizationService(localizationService)
        ViewModel_CompareTwoIppFormattedInspectionFiles.SetDialogService(dialogService)
        ViewModel_CompareTwoIppFormattedInspectionFiles.SetFileDialogService(fileDialogService)
        ViewModel_CompareTwoIppFormattedInspectionFiles.SetLocalizationService(localizationService)

        ClsExportToDCA3Plus.SetDialogService(dialogService)
        ClsExportToDCA3Plus.SetFileDialogService(fileDialogService)
        ClsExportToDCA3Plus.SetLocalizationService(localizationService)
        ' This consumer takes the shell window service directly rather than the window service
        ' that wraps it.
        ClsExportToDCA3Plus.SetShellWindowService(shellWindowService)
        ClsWritePOAlignment.SetDialogService(dialogService)
        ClsWritePOAlignment.SetLocalizationService(localizationService)
        ClsWritePOAlignmentFromCSVFile.SetDialogService(dialogService)
        ClsWritePOAlignmentFromCSVFile.SetLocalizationService(localizationService)
        ClsReplacePOVectorPointsForALGCommand.SetDialogService(dialogService)
        ClsReplacePOVectorPointsForALGCommand.SetLocalizationService(localizationService)
        ClsVerifyAll.SetDialogService(dialogService)
        ClsVerifyAll.SetLocalizationService(localizationService)
        ClsVerifyAll.SetWindowService(windowService)
        ClsVerifyAll.SetUIDispatcherService(uiDispatcherService)
        ' ClsVerifyAll receives both the window service and the shell service it wraps.
        ClsVerifyAll.SetShellWindowService(shellWindowService)
        ' These setters for ClsWritePOAlignment are separate from its earlier two, but all of them
        ' still run in this one call.
        ClsWritePOAlignment.SetUIDispatcherService(uiDispatcherService)
        ClsWritePOAlignment.SetCursorService(cursorService)
        WindowDialogServices.SetDialogService(dialogService)
        WindowDialogServices.SetLocalizationService(localizationService)

        ' ViewModel DI: ViewModel_Workspace
        ViewModel_Workspace.SetDockingManagerService(dockingManagerService)
        ' The workspace is the only consumer here of the docking manager and application resource
        ' services.
        ViewModel_Workspace.SetShellWindowService(shellWindowService)
        ViewModel_Workspace.SetUIDispatcherService(uiDispatcherService)
        ViewModel_Workspace.SetApplicationResourceService(applicationResourceService)
        ViewModel_Workspace.SetDialogService(dialogService)

        ' CSV-to-PCD Converter module
        CSVToPCDConverter_NS.CSVToPCDConverter.Localization.ResxLocalization.Instance.SetService(localizationService)

        ' Presenter services
        PresenterServices.SetCursorService(cursorService)
        PresenterServices.SetUIDispatcherService(uiDispatcherService)
        ' PresenterServices is the only consumer of the timer service created above.
        PresenterServices.SetTimerService(uiTimerService)
        PresenterServices.SetDialogService(dialogService)
    End Sub

End Module
End Namespace
