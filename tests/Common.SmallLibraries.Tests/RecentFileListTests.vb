Imports RecentFileListLib_NS.Common

Public Class RecentFileListTests

    <Fact>
    Public Sub RecentFiles_NewestFirst_NoDoubles_AtMostTheLimit_KeptInTheFile()
        ' A fresh GUID directory keeps each run's store apart from others. The store file itself
        ' is not created here.
        Dim store = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "recent.txt")
        Dim list As New RecentFileList(store) With {.MaxNumberOfFiles = 3}
        For Each f In {"a.csv", "b.csv", "c.csv", "d.csv"}
            list.InsertFile(f)
        Next
        ' With a limit of 3, inserting a, b, c and d leaves d, c, b. Inserting "B.CSV" replaces
        ' b.csv, which shows that matching ignores case. The new spelling moves to the front,
        ' giving B.CSV, d.csv, c.csv.
        list.InsertFile("B.CSV")
        Assert.Equal({"B.CSV", "d.csv", "c.csv"}, list.RecentFiles)
        list.RemoveFile("d.csv")
        ' A new instance over the same store sees the removal, so every change is written to the
        ' file.
        Assert.Equal({"B.CSV", "c.csv"}, New RecentFileList(store).RecentFiles)
        ' A list over a different store file starts out empty.
        Assert.Empty(New RecentIppDmsFileList(Path.Combine(Path.GetDirectoryName(store), "ipp.txt")).RecentFiles)
    End Sub

End Class
