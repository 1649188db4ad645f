' Holds an AvalonEdit TextEditor with placeholder text, and the full path of a file name, which is
' kept only when that file exists.
Imports ICSharpCode.AvalonEdit
Imports Common.WpfCustomControlLib
Imports System.Windows

Namespace ViewModel
Public Class ViewModel_AvalonEdit

    Public Sub New(sFileName As String)
        Try
            TextEditor.Text = "My Firts Text"
            Dim FIFileName As New IO.FileInfo(sFileName)
            ' A missing file leaves FileName as Nothing. A malformed path makes FileInfo throw,
            ' and the warning box catches it.
            If FIFileName IsNot Nothing AndAlso FIFileName.Exists Then FileName = FIFileName.FullName

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_AvalonEdit - Sub New()",
                                  MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' This auto-property is separate from TextEditor.Text; setting one does not change the other.
    ''' </summary>
    Public Property Text As String

    Public Property FileName As String

    Dim _TextEditor As New TextEditor
    Public Property TextEditor As TextEditor
        Get
            Return _TextEditor
        End Get
        Set(ByVal value As TextEditor)
            _TextEditor = value
        End Set
    End Property


End Class
End Namespace
