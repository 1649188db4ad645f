Imports System.Globalization
Imports System.Threading
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile

''' <summary>The rules of the CSV feature file that the import of ConvertToBFC rests on.</summary>
Public Class CSVFeatureFileRulesTests

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Private Shared Function Read(ByRef IsReadWithoutError As Boolean, ParamArray Lines As String()) As ClsCSVFeatures
        Dim All As New ClsCSVFeatures
        IsReadWithoutError = All.Einlesen_CSVDatei(ConvertToBFCJobsTests.WriteCSV(Lines), All, New oCSVSettings, ENUM_OPERATION.PNIMPORT)
        Return All
    End Function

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
        Assert.Equal({"PT", "1.5", "1", "", ""}, {P1.CSVFeatureType, P1.X, P1.K, P1.Var1, P1.Orient})
        Assert.Equal({4, 5, 6}, ErrorLines(All))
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
        Assert.Equal({"13:L:1", "20:P:0"}, S1.TG.TolItems.Select(Function(t) $"{t.Type}:{t.AxisLetter}:{t.OutputFlag}"))
        Assert.True(S1.OutputFlags.Is_TolItem_5_ERuleDimension)
        Assert.NotNull(S1.TG.TolItems.FindByType("20"))
        Assert.Null(S1.TG.TolItems.FindByType("4"))
        ' Each feature gets its own tolerance objects, so a change on one feature stays there.
        Dim S2 = All.FeaturesDictionary("S2_DG")
        Assert.Equal({"T_L"}, S2.TG.TolItems.Select(Function(t) t.Name))
        Assert.NotSame(S1.TG.TolItems(0), S2.TG.TolItems(0))
    End Sub

    <Fact>
    Public Sub Operations_TakeRolesAndFeatures_IncompleteOnesAreLeftOut_AndPointsAreCheckedAgainstTheSectionCutPlane()
        Dim IsOK As Boolean
        Dim All = Read(IsOK,
            "PLN,E1,0,0,100,0,0,1",
            "PT,EDGE1_P1,0,0,100,1,0,0",
            "PT,EDGE1_BA,5,0,100.5,1,0,0,,,,,,,,,,,,E1",
            "PT,P9,9,0,0,0,0,1",
            "OPR,EDGE1_BA,TELRILIN_EDGE,2,TELRILIN_PRE_PROBING_PT1,EDGE1_P1,TELRILIN_FORM_PT1,EDGE1_BA",
            "OPR,EDGE1_BA2,TELRILIN_EDGE,2,EDGE1_P1",
            "OPR,X1,SYM,2,P9,MISSING",
            "PT,X1,1,1,1,0,0,1",
            "OPR,NOROW,SYM,1,P9")
        Dim Distances As New MemoryStream
        All.StreamWriter_DistancesToSectionCutPlanes = New StreamWriter(Distances)
        All.Create_TheExecutionOrderedLists()
        All.StreamWriter_DistancesToSectionCutPlanes.Flush()

        Assert.False(IsOK)
        Assert.Equal({6, 7, 9}, ErrorLines(All))
        Dim OPR = Assert.Single(All.AllCSVFeaturesAndOperationsInExecutionOrder.OfType(Of CSV_OPR))
        Assert.Equal({"TELRILIN_PRE_PROBING_PT1", "TELRILIN_FORM_PT1"}, OPR.FeatureInExecutionOrder.Select(Function(x) x.RoleName))
        Assert.Equal("TELRILIN_BA", OPR.CSVFeature.GetMessStrategyName())
        ' The features of the operations left out stand on their own; the plane goes to the planes.
        Assert.Equal({"P9", "EDGE1_BA", "X1"}, All.AllCSVFeaturesAndOperationsInExecutionOrder.Select(Function(x) x.ID))
        Assert.Equal({"E1"}, All.PlaneFeatureDictionary.Keys)
        Assert.Equal({"E1;EDGE1_P1;0.000", "E1;EDGE1_BA;0.500"}, Text.Encoding.UTF8.GetString(Distances.ToArray()).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        Assert.False(All.Verify_ThatAllPointsLayInSectionCutPlane(OPR.CSVFeature.SectionCutPlane, OPR.FeatureInExecutionOrder, Nothing))
    End Sub

    <Fact>
    Public Sub References_AreResolvedPerFeature_AndDuplicatesOrMissingDefinitionsAreReported()
        Dim IsOK As Boolean
        Dim All = Read(IsOK,
            "MST,M1,TELRILIN_OFFSET_PROBING_PT,3",
            "MST,M1,TELRILIN_OFFSET_PROBING_PT,4",
            "MST,M2,TELRILIN_OFFSET_PROBING_PT",
            "TXT,T1,only line",
            "PT,P1_AA,0,0,0,0,0,1,,,,,,,,,,,,,,M1,T1",
            "PT,P1_AA,1,0,0,0,0,1",
            "PT,P2_AA,0,0,0,0,0,1,,,,,,,,,,,,,,M9")

        Assert.False(IsOK)
        Assert.Equal({2, 3, 6, 7}, ErrorLines(All))
        Dim P1 = All.FeaturesDictionary("P1_AA")
        Assert.Equal("0", P1.X)
        Assert.Equal({"TELRILIN_OFFSET_PROBING_PT=3"}, P1.MST.ParamPairs.Select(Function(p) p.ParamName & "=" & p.ParamValue))
        Assert.Equal({"only line"}, P1.TXT.Items)
        Assert.Null(All.FeaturesDictionary("P2_AA").MST)
    End Sub

End Class
