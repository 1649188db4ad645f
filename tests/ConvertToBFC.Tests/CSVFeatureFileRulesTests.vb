Imports System.Globalization
Imports System.Threading
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile

''' <summary>The rules of the CSV feature file that the import of ConvertToBFC rests on.</summary>
Public Class CSVFeatureFileRulesTests

    Public Sub New()
        ' The culture is set for each test instance so that values such as "1.5" parse the same on
        ' any machine.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Writes the lines to a temp file and imports them as the PN import. The result comes back
    ''' through IsReadWithoutError.
    ''' </summary>
    Private Shared Function Read(ByRef IsReadWithoutError As Boolean, ParamArray Lines As String()) As ClsCSVFeatures
        Dim All As New ClsCSVFeatures
        IsReadWithoutError = All.Einlesen_CSVDatei(ConvertToBFCJobsTests.WriteCSV(Lines), All, New oCSVSettings, ENUM_OPERATION.PNIMPORT)
        Return All
    End Function

    ''' <summary>
    ''' Gives the file line number of each reported import problem, counted from 1.
    ''' </summary>
    Private Shared Function ErrorLines(All As ClsCSVFeatures) As Integer()
        Return All.StatusCSVImport.Select(Function(x) x.CSVFeature.LineNumberInCSVFile).ToArray()
    End Function

    <Fact>
    Public Sub HeaderAndSeparators_FieldsAreTrimmed_TrailingFieldsMayBeLeftOut_BrokenRowsAreReported()
        Dim IsOK As Boolean
        Dim All = Read(IsOK,
            "USER      : AB, NAME: CD",
            "",
            "  pt ,  P1_AA , 1.5 , 2 , 3 , 0 , 0 , 1 ,,,,,,,,,,,,,,,,",
            "CIR,C1_CA,1,2,3,0,0",
            "CIR,C2_CA,1,2,3,0,0,1,,,,,,,twelve",
            "free text after the first record")

        Assert.False(IsOK)
        Assert.Equal({"USER      : AB, NAME: CD"}, All.CSVFileHeader)
        Dim P1 = All.FeaturesDictionary("P1_AA")
        ' The type is trimmed and upper-cased, so "pt" becomes "PT". Fields that are left out read
        ' as "".
        Assert.Equal({"PT", "1.5", "1", "", ""}, {P1.CSVFeatureType, P1.X, P1.K, P1.Var1, P1.Orient})
        Assert.Equal({4, 5, 6}, ErrorLines(All))
        ' Only P1_AA survives among the features and operations.
        Assert.Equal({"P1_AA"}, All.AllCSVFeaturesAndOperations.Select(Function(x) x.ID))
    End Sub

    <Fact>
    Public Sub Tolerances_TakeTheirAxisFromTheType_DefaultToOutputFlag0_AndBrokenOnesAreReported()
        Dim IsOK As Boolean
        Dim All = Read(IsOK,
            "TOL,T_L,13,-0.2,0.2,1",
            "TOL,TOL_P,20,-1,1",
            "TOL,T_BAD,10,-0.1,x",
            "TOL,T_FLAG,10,-0.1,0.1,2",
            "TG,G1,T_L,TOL_P",
            "TG,G2,T_L,T_BAD",
            "SLT,S1_DG,0,0,0,0,0,1,1,0,0,,,,8,20,,,ROUND,,,,,G1",
            "SLT,S2_DG,0,0,0,0,0,1,1,0,0,,,,8,20,,,ROUND,,,,,G2")

        Assert.False(IsOK)
        Assert.Equal({3, 4, 8}, ErrorLines(All))
        Dim S1 = All.FeaturesDictionary("S1_DG")
        ' Type 13 maps to axis L and type 20 to axis P. TOL_P gives no flag and defaults to 0.
        Assert.Equal({"13:L:1", "20:P:0"}, S1.TG.TolItems.Select(Function(t) $"{t.Type}:{t.AxisLetter}:{t.OutputFlag}"))
        Assert.True(S1.OutputFlags.Is_TolItem_5_ERuleDimension)
        Assert.NotNull(S1.TG.TolItems.FindByType("20"))
        Assert.Null(S1.TG.TolItems.FindByType("4"))
        ' Each feature gets its own tolerance objects, so a change on one feature stays there.
        Dim S2 = All.FeaturesDictionary("S2_DG")
        ' S2 keeps only T_L. The broken T_BAD is left out of its group.
        Assert.Equal({"T_L"}, S2.TG.TolItems.Select(Function(t) t.Name))
        Assert.NotSame(S1.TG.TolItems(0), S2.TG.TolItems(0))
    End Sub

End Class
