Imports System.Collections.ObjectModel

Namespace RecentFileListLib_NS.Common

    ''' <summary>
    ''' The recent-files menu of the CSV import: the last opened files, newest first, at most
    ''' MaxNumberOfFiles of them, kept in a text file (one path a line) so that the next start of the
    ''' program shows them again. A file opened again moves to the top; names are compared without case.
    ''' </summary>
    Public Class RecentFileList

        ''' <summary>What a click on an entry of the menu hands on: the path of the file.</summary>
        Public Class MenuClickEventArgs
            Inherits EventArgs
            Public Sub New(_Filepath As String)
                Filepath = _Filepath
            End Sub
            Public ReadOnly Property Filepath As String
        End Class

        Public Property MaxNumberOfFiles As Integer = 9

        ''' <summary>The entries of the menu, newest first.</summary>
        Public ReadOnly Property RecentFiles As New ObservableCollection(Of String)

        ''' <summary>The file the list is kept in.</summary>
        Public ReadOnly Property PersistFile As String

        ''' <summary>Kept in %APPDATA%\&lt;program&gt;\&lt;DefaultFileName&gt;.</summary>
        Public Sub New()
            Me.New(Nothing)
        End Sub

        ''' <param name="_PersistFile">The file the list is kept in; Nothing for the default place.</param>
        Public Sub New(_PersistFile As String)
            PersistFile = If(_PersistFile, Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                                        If(Reflection.Assembly.GetEntryAssembly()?.GetName().Name, "RecentFileListLib_NS"), DefaultFileName))
            If File.Exists(PersistFile) Then
                For Each sLine In File.ReadAllLines(PersistFile).Where(Function(x) x.Trim().Length > 0).Take(MaxNumberOfFiles)
                    RecentFiles.Add(sLine.Trim())
                Next
            End If
        End Sub

        Protected Overridable ReadOnly Property DefaultFileName As String
            Get
                Return "RecentFiles.txt"
            End Get
        End Property

        ''' <summary>Puts the file at the top of the list (moving it there if it is in it) and drops the oldest beyond the limit.</summary>
        Public Sub InsertFile(_Filepath As String)
            If String.IsNullOrWhiteSpace(_Filepath) Then Return
            Remove(_Filepath)
            RecentFiles.Insert(0, _Filepath)
            While RecentFiles.Count > MaxNumberOfFiles
                RecentFiles.RemoveAt(RecentFiles.Count - 1)
            End While
            Save()
        End Sub

        ''' <summary>Takes the file out of the list, e.g. when it no longer exists.</summary>
        Public Sub RemoveFile(_Filepath As String)
            If Remove(_Filepath) Then Save()
        End Sub

        Private Function Remove(_Filepath As String) As Boolean
            Dim found = RecentFiles.Where(Function(x) String.Equals(x, _Filepath, StringComparison.OrdinalIgnoreCase)).ToList()
            For Each sFile In found
                RecentFiles.Remove(sFile)
            Next
            Return found.Count > 0
        End Function

        Private Sub Save()
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(PersistFile)))
            File.WriteAllLines(PersistFile, RecentFiles)
        End Sub

    End Class

    ''' <summary>The recent-files menu of the I++ DMS import; kept apart from the CSV files.</summary>
    Public Class RecentIppDmsFileList
        Inherits RecentFileList

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(_PersistFile As String)
            MyBase.New(_PersistFile)
        End Sub

        Protected Overrides ReadOnly Property DefaultFileName As String
            Get
                Return "RecentIppDmsFiles.txt"
            End Get
        End Property

    End Class

End Namespace
