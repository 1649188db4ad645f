Namespace ViewModel.Services

''' <summary>
''' Immutable pair of a display name and a filter pattern used to drive an OS file dialog.
''' </summary>
Public NotInheritable Class FileDialogFilterEntry

    Private _DisplayName As String
    Private _Pattern As String

    ''' <summary>
    ''' Values are stored as given, and null is not rejected. Nothing can change them after
    ''' construction.
    ''' </summary>
    Public Sub New(displayName As String, pattern As String)
        _DisplayName = displayName
        _Pattern = pattern
    End Sub

    Public ReadOnly Property DisplayName As String
        Get
            Return _DisplayName
        End Get
    End Property

    Public ReadOnly Property Pattern As String
        Get
            Return _Pattern
        End Get
    End Property

End Class

End Namespace
