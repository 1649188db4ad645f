Namespace ViewModel

    ''' <summary>
    ''' The settings pane of the BMW company: the callers' name for ViewModel_Settings_IXVIVAN, whose
    ''' properties it shows. Its own ContentId is the one the workspace restores and orders it by.
    ''' </summary>
    Public Class ViewModel_Settings_BMW
        Inherits ViewModel_Settings_IXVIVAN

        Public Sub New(ByRef _SettingsPresenter As ViewModel_Settings, ByRef parent As ViewModel_CSVFeatures)
            MyBase.New(_SettingsPresenter, parent)
            Me.ContentId = "ViewModel_Settings_BMW"
        End Sub

    End Class
End Namespace
