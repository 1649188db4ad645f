' Rebuilds the list of required standard-part view models and refreshes missing-part flags on the
' feature view. Verify clears the required list and wraps each required Normteil. It marks a part
' not ready when the existing parts have no match, and links it to the feature or operation whose
' ID equals its FuerCSVFeature. Only after the list is complete does it run the caller's mapping
' callback, then it refreshes the ordered lists. UpdateIsNormteilMissingView refreshes a
' ListCollectionView and clears the missing flag on entries whose CSV features all have their
' standard parts.
Imports System.Windows.Data
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel.Services
Public NotInheritable Class StandardPartsVerifier

    Public Shared Sub Verify(vmCsvFeatures As ViewModel_CSVFeatures,
                             vmFeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder,
                             vmVorhandeneNormteile As ViewModel_StandardParts,
                             vmBenoetigteNormteile As ViewModel_StandardParts,
                             benoetigteNormteile As Normteile,
                             mapBenoetigtVorhanden As Action)

        ' vmFeaturesAndOperations is not checked because Nothing is allowed there and only skips
        ' feature linking.
        ArgumentNullException.ThrowIfNull(vmCsvFeatures, NameOf(vmCsvFeatures))
        ArgumentNullException.ThrowIfNull(vmVorhandeneNormteile, NameOf(vmVorhandeneNormteile))
        ArgumentNullException.ThrowIfNull(vmBenoetigteNormteile, NameOf(vmBenoetigteNormteile))
        ArgumentNullException.ThrowIfNull(benoetigteNormteile, NameOf(benoetigteNormteile))

        Dim vorhandeneNormteile As Normteile = vmVorhandeneNormteile.Normteile
        ' The required list is rebuilt from scratch on every call, so earlier entries and their
        ' states are dropped.
        vmBenoetigteNormteile.Clear()

        For Each normteil As Normteil In benoetigteNormteile
            Dim vmStandardPart As New ViewModel_StandardPart(normteil, vmBenoetigteNormteile, vmCsvFeatures)

            ' Readiness is only ever set to False here; parts that are found keep the value the
            ' constructor gave them.
            If vorhandeneNormteile.FindByID(normteil) Is Nothing Then
                vmStandardPart.IsReadyForMeasurement = False
            End If

            If vmFeaturesAndOperations IsNot Nothing AndAlso Not String.IsNullOrEmpty(normteil.FuerCSVFeature) Then
                ' Matching is an ordinal, case-sensitive equality of IDs; when nothing matches,
                ' FeatAndOprView is set to Nothing.
                Dim featureAndOperation As ViewModel_FeatureAndOperation = vmFeaturesAndOperations.FirstOrDefault(Function(x) String.Equals(x.ID, normteil.FuerCSVFeature))
                vmStandardPart.FeatAndOprView = featureAndOperation
            End If

            vmBenoetigteNormteile.Add(vmStandardPart)
        Next

        ' Runs after all required parts are added so that the mapping sees the complete list; a
        ' Nothing callback skips mapping.
        mapBenoetigtVorhanden?.Invoke()

        ' Called last so the ordered lists reflect both the new entries and any changes made by
        ' the mapping.
        vmBenoetigteNormteile.Refresh_OrderedLists()
    End Sub

    Public Shared Function UpdateIsNormteilMissingView(view As ListCollectionView) As Boolean
        ArgumentNullException.ThrowIfNull(view, NameOf(view))

        ' Refreshed first so the loop walks the view's current filtered and sorted contents.
        view.Refresh()

        For Each featureAndOperation As ViewModel_FeatureAndOperation In view
            If featureAndOperation.VM_Operation IsNot Nothing Then
                Dim csvFeatures As ObjectModel.ObservableCollection(Of ViewModel_CSVFeature) = featureAndOperation.VM_Operation.VM_CSVFeaturesList
                ' The flag is only cleared, never set, here; entries without an operation, or with
                ' any feature still missing a part, keep their current value.
                If Not csvFeatures.Any(Function(item) item.IsNormteilMissing) Then
                    featureAndOperation.IsNormteilMissing = False
                End If
            End If
        Next

        ' Always True; the result carries no information about what changed.
        Return True
    End Function

End Class
End Namespace
