Namespace ViewModel

    Partial Public Class ClsAktivesMessprogrammPresenter

        ''' <summary>
        ''' The pane of the given program. The views are built by InitializeAsync; the feature list,
        ''' localisation and workspace are those of the program (Messprogramm.CSVFeaturesPresenter).
        ''' </summary>
        Public Sub New(_Messprogramm As ClsMessprogramm)
            Messprogramm = _Messprogramm
            CSVFeaturesPresenter = _Messprogramm?.CSVFeaturesPresenter
            ContentId = ConstClassName
            Title = If(CSVFeaturesPresenter?.Localize?.Title.Messprogramm, _Title)
            CanClose = True
            _SettingsPresenter = New ClsAktivesMessprogrammSettingsPresenter(Me)
        End Sub

    End Class

End Namespace
