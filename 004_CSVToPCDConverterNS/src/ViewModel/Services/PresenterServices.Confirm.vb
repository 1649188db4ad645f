Namespace ViewModel.Services
' The confirmation beside ShowError, for callers that import PresenterServices.
Partial Public Module PresenterServices

    ''' <summary>
    ''' Asks through the dialog service that is current at call time; True when the user agrees.
    ''' </summary>
    Public Function Confirm(message As String, caption As String) As Boolean
        Return s_dialogService.Confirm(message, caption)
    End Function

End Module
End Namespace
