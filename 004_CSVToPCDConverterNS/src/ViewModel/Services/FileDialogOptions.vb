' Plain settings object describing a file dialog (title, start folder, default name and extension,
' filter, existence check, multi-selection, legacy filter string), with no behaviour of its own.
Namespace ViewModel.Services
Public NotInheritable Class FileDialogOptions
    Public Property Title As String
    Public Property InitialDirectory As System.IO.DirectoryInfo
    Public Property DefaultFileName As String
    Public Property DefaultExtension As String
    Public Property FilterDisplayName As String
    Public Property FilterPattern As String
    Public Property EnsureFileExists As Boolean
    Public Property Multiselect As Boolean
    Public Property LegacyFilter As String
End Class
End Namespace
