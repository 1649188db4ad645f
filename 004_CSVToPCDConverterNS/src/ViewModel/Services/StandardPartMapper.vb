' Makes a required standard-part view model point at an existing part by copying its ID, a clone
' of its Normteil and its Typ, while keeping the required part's own FuerCSVFeature link. Returns
' False instead of throwing when the copy fails.
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common

Namespace ViewModel.Services
Public Module StandardPartMapper
    Public Function Map_Benötigtes_With_Vorhandenem_StandardPart(
     VM_Benötigt As ViewModel_StandardPart, VM_Vorhanden As ViewModel_StandardPart) As Boolean

        ArgumentNullException.ThrowIfNull(VM_Benötigt, NameOf(VM_Benötigt))
        ArgumentNullException.ThrowIfNull(VM_Vorhanden, NameOf(VM_Vorhanden))

        Try
            ' On failure the catch returns False, but assignments already made, starting with this
            ' ID, are not undone.
            VM_Benötigt.ID = VM_Vorhanden.ID

            ' Captured before Normteil is replaced, because the clone carries the existing part's
            ' FuerCSVFeature.
            Dim Ta4csv As String = VM_Benötigt.Normteil.FuerCSVFeature
            VM_Benötigt.Normteil = CType(VM_Vorhanden.Normteil.Clone(), ProcessINSFile.ProcessINSFile.Normteil)

            VM_Benötigt.FuerCSVFeature = Ta4csv
            VM_Benötigt.Normteil.FuerCSVFeature = Ta4csv
            ' Keeps the inner Normteil ID in step with the view model ID set above.
            VM_Benötigt.Normteil.ID = VM_Benötigt.ID

            VM_Benötigt.Typ = VM_Vorhanden.Typ

            Return True
        Catch
            Return False
        End Try
    End Function
End Module
End Namespace
