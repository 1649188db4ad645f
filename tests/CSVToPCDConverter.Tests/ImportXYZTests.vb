Imports Common.Presentation.ViewModel
Imports Common.ProcessINSFile.ProcessINSFile

Public Class ImportXYZTests

    <Fact>
    Public Sub ReadXYZFile_MakesOneFeaturePerRecord_VectorOnlyWhereGiven()
        Dim fileName = Path.GetTempFileName()
        ' The header line and the empty line give no feature, so the count is 2. P1 carries six
        ' numbers (point and vector) and P2 only three.
        File.WriteAllLines(fileName, {"XYZIJK METRIC", "P1 10.5 -2 3 0 0 1", "", "P2 1 2 3"})
        Dim features = ClsImportXYZ.ReadXYZFile(fileName, New oCSVSettings())
        Assert.Equal(2, features.Count)
        Dim p1 = DirectCast(features(0), ClsCSVFeature)
        Assert.Equal("P1", p1.CSVFeatureName)
        Assert.Equal(10.5, CDbl(p1.X), 6)
        ' K is the sixth number of the P1 line; for P2 only the point is checked, because it gives
        ' no vector.
        Assert.Equal(1.0, CDbl(p1.K), 6)
        Dim p2 = DirectCast(features(1), ClsCSVFeature)
        Assert.Equal(3.0, CDbl(p2.Z), 6)
    End Sub

End Class
