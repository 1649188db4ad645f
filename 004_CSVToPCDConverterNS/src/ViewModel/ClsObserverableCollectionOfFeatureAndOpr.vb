' Behaves exactly like an ObservableCollection of feature view models, because the insert and
' remove overrides only forward to the base, which raises the change notifications.
Imports System.Collections.ObjectModel

Namespace ViewModel
    Public Class ClsObserverableCollectionOfFeatureAndOpr
        Inherits ObservableCollection(Of ViewModel_FeatureAndOperation)

        Public Sub New()
        End Sub
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ViewModel_FeatureAndOperation)
            MyBase.InsertItem(index, item)
        End Sub
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)

        End Sub
    End Class

End Namespace
