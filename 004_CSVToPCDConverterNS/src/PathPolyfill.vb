''' <summary>
''' Path.GetRelativePath of newer .NET, which .NET Framework 4.8 lacks. Called as
''' PathPolyfill.GetRelativePath with the same arguments and the same result.
''' </summary>
Friend Module PathPolyfill

    ''' <summary>
    ''' The path of path relative to the folder relativeTo, e.g. C:\Data and C:\Data\a\b.csv give
    ''' "a\b.csv", C:\Data\x and C:\Data\a.csv give "..\a.csv", equal paths give ".". Both are made
    ''' full first; on another root (drive) path comes back full. Names compare case-insensitively,
    ''' as on Windows.
    ''' </summary>
    Public Function GetRelativePath(relativeTo As String, path As String) As String
        If relativeTo Is Nothing Then Throw New System.ArgumentNullException(NameOf(relativeTo))
        If path Is Nothing Then Throw New System.ArgumentNullException(NameOf(path))
        Dim fullBase As String = IO.Path.GetFullPath(relativeTo)
        Dim fullPath As String = IO.Path.GetFullPath(path)
        If Not String.Equals(IO.Path.GetPathRoot(fullBase), IO.Path.GetPathRoot(fullPath), StringComparison.OrdinalIgnoreCase) Then
            Return fullPath
        End If

        Dim separators As Char() = {IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar}
        Dim baseParts As String() = fullBase.Substring(IO.Path.GetPathRoot(fullBase).Length).Split(separators, StringSplitOptions.RemoveEmptyEntries)
        Dim pathParts As String() = fullPath.Substring(IO.Path.GetPathRoot(fullPath).Length).Split(separators, StringSplitOptions.RemoveEmptyEntries)

        Dim common As Integer = 0
        While common < baseParts.Length AndAlso common < pathParts.Length AndAlso
              String.Equals(baseParts(common), pathParts(common), StringComparison.OrdinalIgnoreCase)
            common += 1
        End While

        Dim parts As New List(Of String)
        For i As Integer = common To baseParts.Length - 1
            parts.Add("..")
        Next
        For i As Integer = common To pathParts.Length - 1
            parts.Add(pathParts(i))
        Next
        If parts.Count = 0 Then Return "."
        Return String.Join(IO.Path.DirectorySeparatorChar.ToString(), parts)
    End Function

End Module
