Namespace Common.Helper.nRelayCommand

    ''' <summary>The helper library's command type; it behaves like Common.BasisKlassen's RelayCommand.</summary>
    Public Class RelayCommand
        Inherits Common.BasisKlassen.RelayCommand.RelayCommand
        Public Sub New(execute As Action(Of Object), Optional canExecute As Predicate(Of Object) = Nothing)
            ' Both delegates go to the base unchanged; an omitted canExecute passes Nothing.
            MyBase.New(execute, canExecute)
        End Sub
    End Class

    Public Class RelayCommand(Of T)
        Inherits Common.BasisKlassen.RelayCommand.RelayCommand(Of T)
        Public Sub New(execute As Action(Of T), Optional canExecute As Predicate(Of T) = Nothing)
            ' The typed form hands the base delegates that take T, not Object.
            MyBase.New(execute, canExecute)
        End Sub
    End Class

End Namespace
