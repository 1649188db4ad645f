Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen.BasisMessages

Namespace Common.Presentation.ViewModel

    ''' <summary>Base of the converter's view models: change notification and the wait cursor.</summary>
    Public MustInherit Class ViewModelBaseCommon
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Overridable Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>Stores the value and tells the change, unless the value is the same.</summary>
        Protected Overridable Sub SetProperty(Of T)(ByRef member As T, val As T, <CallerMemberName> Optional propertyName As String = Nothing)
            If EqualityComparer(Of T).Default.Equals(member, val) Then Return
            member = val
            OnPropertyChanged(propertyName)
        End Sub

        ''' <summary>Asks the main window to show the cursor (e.g. Cursors.Wait during a long run).</summary>
        Protected Sub SwitchCursorInBase(_Cursor As Cursor)
            WeakReferenceMessenger.Default.Send(New SwitchCursor(_Cursor))
        End Sub

    End Class

End Namespace
