Namespace ViewModel

    Partial Public Class ViewModel_ErrorWarningMessage

        ''' <summary>A row for a message about a status item; the CSV feature is the one of its StatusFeature.</summary>
        Public Sub New(ByRef _ErrorWarningMessage As Common.ProcessINSFile.ProcessINSFile.clsErrorWarningMessage, _VM_CSVFeatures As ViewModel_CSVFeatures)
            Me.New(_ErrorWarningMessage, _ErrorWarningMessage?.StatusFeature?.CSVFeature, _VM_CSVFeatures)
        End Sub

    End Class

End Namespace
