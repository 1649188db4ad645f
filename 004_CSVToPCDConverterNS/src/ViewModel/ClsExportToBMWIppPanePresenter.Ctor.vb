Imports Common.BMWExportIpp

Namespace ViewModel

    Partial Public Class ClsExportToBMWIppPanePresenter

        ''' <summary>
        ''' The export pane of the feature list: its commands (Command_ExportToBMWIpp), its workspace
        ''' and a new BMWIppExport for the export to fill.
        ''' </summary>
        Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
            Me._CSVFeaturesPresenter = _CSVFeaturesPresenter
            _CommandsPresenter = _CSVFeaturesPresenter?.VM_Commands
            WorkspacePresenter = _CSVFeaturesPresenter?.VM_AvalonWorkspace
            BMWIppExport = New BMWIppExport
            ContentId = NameOf(ClsExportToBMWIppPanePresenter)
            Title = "BMW IPP Export"
        End Sub

    End Class

End Namespace
