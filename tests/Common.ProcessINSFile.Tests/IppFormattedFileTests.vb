Imports System.Globalization
Imports System.Threading
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile

''' <summary>IPP-formatted files (Data\BMWIpp_A.csv with ";", Data\BMWIpp_B.csv with ",") read as the import and the two compares read them.</summary>
Public Class IppFormattedFileTests

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Private Shared ReadOnly FileA As String = Path.Combine(Path.GetDirectoryName(GetType(IppFormattedFileTests).Assembly.Location), "Data", "BMWIpp_A.csv")
    Private Shared ReadOnly FileB As String = Path.Combine(Path.GetDirectoryName(GetType(IppFormattedFileTests).Assembly.Location), "Data", "BMWIpp_B.csv")

    ''' <summary>The import (company BMW) and the compare of two files: a file picked in the dialog.</summary>
    <Fact>
    Public Sub IppFile_EachLineIsAFeatureWithItsFieldsUnderTheHeaderNames()
        Dim All As New ClsCSVFeatures(New oCSVSettings With {.Firma = ENUM_COMPANIES.BMW})
        Assert.True(All.Einlesen_CSVDatei(FileA, All, All.CSVSettings, ENUM_OPERATION.SelectCSVDIALOGIPPFile, Nothing, CancellationToken.None))

        Dim Features = All.AllCSVFeaturesAndOperations.Cast(Of ClsCSVFeature).ToList()
        Assert.Equal({"KPT_1001_L", "KRE_2002_L", "LLO_3003_R", "ABS_4004"}, Features.Select(Function(x) x.CSVFeatureName))
        Assert.Equal({"KPT", "KRE", "LLO", "ABS"}, Features.Select(Function(x) x.CSVFeatureType))
        Assert.All(Features, Sub(x) Assert.Equal(ENUM_IMPORT_FROM.BMWIPP, x.ImportType))
        Dim Hole = Features(1)
        Assert.Equal(File.ReadLines(FileA).First().Split(";"c), Hole.ImportDictionary.Keys)
        Assert.Equal("X/Y/1", Hole.ImportDictionary("QC.GeoObjectDetail"))
        Assert.Equal("0.1", Hole.ImportDictionary("TolCharacteristic1.UpperToleranceValue"))
        Assert.Equal("Hole sill", Hole.ImportDictionary("IPE.Comment.Text"))
        Assert.Equal("1830 -655.4 310.75 0 0 1", String.Join(" ", Hole.X, Hole.Y, Hole.Z, Hole.I, Hole.J, Hole.K))
        Assert.Equal("1 0 0", String.Join(" ", Features(0).I1, Features(0).J1, Features(0).K1))
        ' The import then orders them and builds the feature list from them.
        All.Create_TheExecutionOrderedLists(CancellationToken.None, Nothing)
        Assert.Equal(Features, All.AllCSVFeaturesAndOperationsInExecutionOrder.Cast(Of ClsCSVFeature))
    End Sub

    ''' <summary>The compare with the plan kept in the program: the internal file is the lines kept in the program's comment, here separated by ",".</summary>
    <Fact>
    Public Sub IppLinesKeptInAComment_AreReadInsteadOfTheFile()
        Dim All As New ClsCSVFeatures(New oCSVSettings With {.Firma = ENUM_COMPANIES.BMW}) With {.ImportLinesFromCSVFileList = File.ReadAllLines(FileB).ToList()}
        Assert.True(All.Einlesen_CSVDatei(Path.Combine(Path.GetTempPath(), "internal.csv"), All, All.CSVSettings, ENUM_OPERATION.CreateFeaturePPFromImportFile, Nothing, CancellationToken.None))

        Assert.Equal({"KPT_1001_L", "KRE_2002_L", "ABS_4004", "FPT_5005_R"}, All.FeaturesDictionary.Keys)
        Assert.Equal("X/Y/Z/1", All.FindCSVFeatureByName("KRE_2002_L").ImportDictionary("QC.GeoObjectDetail"))
        Assert.Equal("350.5", All.FindCSVFeatureByName("FPT_5005_R").Y)
    End Sub

    <Fact>
    Public Sub IppFile_ANameReadTwice_IsLeftOutAndKeptForTheBMWMessage()
        Dim Lines = File.ReadAllLines(FileA)
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, {Lines(0), Lines(1), Lines(1).Replace("1250.5", "1")})
        Dim All As New ClsCSVFeatures(New oCSVSettings)
        Assert.False(All.Einlesen_CSVDatei(sFile, All, All.CSVSettings, ENUM_OPERATION.SelectCSVDIALOGIPPFile))

        Assert.Equal("1250.5", Assert.Single(All.FeaturesDictionary.Values).X)
        Assert.Equal("KPT_1001_L", Assert.Single(All.EinlesenBMWCSV.DuplicateFeaturesList).ID)
    End Sub

    ''' <summary>The feature list leaves measured features out and a BMW import of measured features only switches to the measured results.</summary>
    <Fact>
    Public Sub FeaturesAndOperationsOfAPlan_AreNoMeasuredFeatures()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, {"PT,F1,0,0,0,0,0,1", "CIR,P1,1,0,0,0,0,1,,,,,,,5", "OPR,P1,SYM,1,F1"})
        Dim All As New ClsCSVFeatures(New oCSVSettings With {.Firma = ENUM_COMPANIES.BMW})
        Assert.True(All.Einlesen_CSVDatei(sFile, All, All.CSVSettings, ENUM_OPERATION.SelectCSVDIALOGIPPFile))

        Assert.Equal(3, All.AllCSVFeaturesAndOperations.Count)
        Assert.Empty(All.FilterTheMeasuredFeatures(All.AllCSVFeaturesAndOperations))
    End Sub

End Class
