' Holds a message, a progress percentage and status bar information for a comparison run.
Namespace ViewModel

Public Class ClsCompareProgressInfo

    Public Property Message As String
    Public Property ProgressPercentage As Integer

    Public Property StatusBarInfo As Common.BasisKlassen.ClsStatusBarInfo
End Class


End Namespace
