Imports System.Collections.Specialized
Imports System.Windows.Threading
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services

''' <summary>
''' Offers features from the execution-order view: features placed directly and features used by
''' operations, each only once.
''' </summary>
Public Class FeatureOrOPRSuggestionProvider
    Inherits Common.WpfCustomControlLib.SearchBox.SearchProviderBase(Of CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature)

    Protected Overrides Function BuildSnapshot(ByRef changeNotifier As INotifyCollectionChanged) As List(Of ViewModel_CSVFeature)

        ' Set first so every early return reports no change notifier.
        changeNotifier = Nothing

        Dim workspace = ApplicationContextAccessor.Current?.WorkspaceView
        If workspace Is Nothing Then
            Trace.WriteLine($"{NameOf(FeatureOrOPRSuggestionProvider)}.{NameOf(BuildSnapshot)} - Workspace noch nicht verfuegbar; Return Nothing")
            ' Returning Nothing means no snapshot yet; an empty view gives an empty list instead.
            Return Nothing
        End If

        Dim vmCsvFeatures = workspace.VM_CSVFeatures
        If vmCsvFeatures Is Nothing Then
            Trace.WriteLine($"{NameOf(FeatureOrOPRSuggestionProvider)}.{NameOf(BuildSnapshot)} - VM_CSVFeatures Nothing; Return Nothing")
            Return Nothing
        End If

        Dim vmFaoExec = vmCsvFeatures.VM_FeaturesAndOperationsInExecutionOrder
        If vmFaoExec Is Nothing OrElse vmFaoExec.CollectionView_FeatureAndOperation Is Nothing Then
            Trace.WriteLine($"{NameOf(FeatureOrOPRSuggestionProvider)}.{NameOf(BuildSnapshot)} - VM_FeaturesAndOperations oder CollectionView Nothing; Return Nothing")
            Return Nothing
        End If

        ' Einstellung einmalig
        SearchOnComments = If(vmCsvFeatures.VM_CSVSettings?.IsSearchOnCommentsEnabled, True)

        ' Heartbeat: View wird vom Provider live beobachtet
        changeNotifier = vmFaoExec

        ' SnapShot auf dem UI-Thread
        Dim app = System.Windows.Application.Current
        ' The list follows the order of the view; when a feature occurs more than once, its first
        ' position is kept.
        Dim buildList As Func(Of List(Of CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature)) =
            Function()
                Dim features As New List(Of CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature)
                Dim seen As New HashSet(Of CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature)

                ' Top-Level: ViewModel_FeatureAndOperation
                For Each wrapperObj In vmFaoExec.CollectionView_FeatureAndOperation
                    Dim wrapper = TryCast(wrapperObj, ViewModel_FeatureAndOperation)
                    ' Items of any other type in the view are skipped.
                    If wrapper Is Nothing Then Continue For

                    ' Feature
                    Dim f = TryCast(wrapper.VM, ViewModel_CSVFeature)
                    If f IsNot Nothing AndAlso seen.Add(f) Then
                        ' Wenn das ViewModel_FeatureAndOperation ein Feature enthält
                        ' und das Feature noch nicht in der Liste ist, füge es hinzu
                        features.Add(f)
                    End If

                    ' Operation: beisteuerndes Feature
                    Dim o = TryCast(wrapper.VM, ViewModel_CSV_OPR)
                    If o IsNot Nothing Then

                        ' Beisteuerndes "Hauptfeature" der Operation
                        If o.VM_CSVFeature IsNot Nothing AndAlso seen.Add(o.VM_CSVFeature) Then
                            ' Wenn das Operation ein Feature enthält
                            ' und das Feature noch nicht in der Liste ist, füge es hinzu
                            features.Add(o.VM_CSVFeature)
                        End If

                        ' Beitragende Features der Operation
                        If Not o.VM_CSVFeaturesList Is Nothing Then
                            ' Wenn die Operation Features in ihrer Liste enthält
                            ' und das Feature noch nicht in der Liste ist, füge es hinzu
                            For Each feature In o.VM_CSVFeaturesList
                                ' seen.Add returns False for a feature already taken, whether it
                                ' came from a wrapper or from another operation.
                                If feature Is Nothing OrElse Not seen.Add(feature) Then Continue For
                                features.Add(feature)
                            Next

                        End If
                    End If
                Next

                Return features
            End Function

        ' Without an application or dispatcher, or when already on the UI thread, build directly;
        ' otherwise Invoke blocks until the UI thread has enumerated the view.
        If app Is Nothing OrElse app.Dispatcher Is Nothing OrElse app.Dispatcher.CheckAccess() Then
            Return buildList()
        Else
            Return app.Dispatcher.Invoke(buildList)
        End If
    End Function

End Class
