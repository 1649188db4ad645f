' ViewModel_PointLine holds no state and has only an empty constructor.
Namespace ViewModel
  Public Class ViewModel_PointLine

    Public Sub New()
    End Sub

  End Class
End Namespace
