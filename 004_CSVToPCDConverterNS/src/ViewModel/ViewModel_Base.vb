' Gives derived view models one overridable way to raise PropertyChanged for a named property.
Imports System.ComponentModel
Namespace ViewModel

    Public Class ViewModel_Base
        Implements INotifyPropertyChanged
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            ' RaiseEvent does nothing when no handler is subscribed.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace 'CSVToPCDConverter_NS.ViewModel
