Namespace Common.BasisKlassen

    ''' <summary>One entry of the timing list: which operation ran, when it started and ended, how long it took.</summary>
    Public Class ClsTimeItTakes
        Public Property Operation As String = String.Empty
        Public Property StartAt As String = String.Empty
        Public Property EndAt As String = String.Empty
        Public Property TimeItTake As String = String.Empty
    End Class

End Namespace
