Imports System.Globalization
Imports System.Threading
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile

''' <summary>The reading as the converter calls it, the links it makes and the checks the converter runs after it.</summary>
Public Class CSVFeaturesChecksTests

    Public Sub New()
        ' Numbers such as 0.000 and -1.000 below are written with a point because each test's
        ' constructor sets the invariant culture.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Private Shared Function WriteCSV(ParamArray Lines As String()) As String
        ' A fresh GUID name for each call keeps the files of different tests apart.
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, Lines)
        Return sFile
    End Function

    Private Shared ReadOnly Lines As String() = {
        "MST,M1,TELRILIN_MEASURE_REF,REF1,TELRILIN_ZZ,P2_AA",
        "MST,M2,TELRILIN_STANDARDPART,,TELRILIN_OFFSET_PROBING_PT,3",
        "PT,P1_AA,0,0,0,0,0,1,,,,,,,,,,,,,,M1",
        "PT,P2_AA,1,0,0,0,0,1,,,,,,,,,,,,,,M2",
        "PT,F1,2,0,0,1,0,0",
        "PT,E1_BA,2,0,0,1,0,0,,,,,,,,,,,,PL1",
        "OPR,E1_BA,EDGE,2,TELRILIN_PRE_PROBING_PT1,F1,TELRILIN_FORM_PT1,P2_AA",
        "OPR,X9,SYM,2,P1_AA,MISSING",
        "OPR,NOROW,SYM,1,P1_AA",
        "PT,P1_AA,5,5,5,0,0,1",
        "ALG,A1,RPS,WKS,1,5,0.01",
        "RFT,A1,P1_AA,X",
        "OPR,E1_BA2,EDGE,2,F1",
        "MST,M2,TELRILIN_OFFSET_PROBING_PT,4",
        "MST,M3,TELRILIN_OFFSET_PROBING_PT",
        "PLN,PL1,2,0,0,1,0,0"}

    <Fact>
    Public Sub Reading_LinksOperationsAndReferences_AndKeepsWhatItLeavesOut()
        Dim All As New ClsCSVFeatures(New oCSVSettings With {.Firma = ENUM_COMPANIES.VW})
        Dim IsOK = All.Einlesen_CSVDatei(WriteCSV(Lines), All, All.CSVSettings, ENUM_OPERATION.SelectCSVDIALOGIPPFile, Nothing, CancellationToken.None)
        Dim Distances As New MemoryStream
        ' The writer wraps a memory stream so the distances written by the next call can be read
        ' back.
        All.StreamWriter_DistancesToSectionCutPlanes = New StreamWriter(Distances)
        All.Create_TheExecutionOrderedLists(CancellationToken.None, Nothing)
        ' Without Flush the buffered text could still sit in the writer, and the stream would read
        ' short.
        All.StreamWriter_DistancesToSectionCutPlanes.Flush()

        Assert.False(IsOK)
        ' The duplicate feature, the operation with too few fields, the MST defined twice and the MST
        ' with an odd field count are reported while reading; the operations left out after it.
        Assert.Equal({10, 13, 14, 15, 8, 8, 9}, All.StatusCSVImport.Select(Function(x) x.CSVFeature.LineNumberInCSVFile))
        ' The features of the operations left out stand on their own; the plane goes to the planes.
        Assert.Equal({"P1_AA", "E1_BA"}, All.AllCSVFeaturesAndOperationsInExecutionOrder.Select(Function(x) x.ID))
        Assert.Equal({"PL1"}, All.PlaneFeatureDictionary.Keys)
        Dim OPR = Assert.Single(All.AllCSVFeaturesAndOperationsInExecutionOrder.OfType(Of CSV_OPR))
        ' PL1 is x = 2 with the normal (1,0,0): F1 at x 2 is 0.000 away and P2_AA at x 1 is
        ' -1.000, signed by its side.
        Assert.Equal({"PL1;F1;0.000", "PL1;P2_AA;-1.000"}, Text.Encoding.UTF8.GetString(Distances.ToArray()).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        ' P2_AA lies 1 off the plane, so the check fails.
        Assert.False(All.Verify_ThatAllPointsLayInSectionCutPlane(OPR.CSVFeature.SectionCutPlane, OPR.FeatureInExecutionOrder, Nothing))
        Assert.Equal({"TELRILIN_PRE_PROBING_PT1:F1", "TELRILIN_FORM_PT1:P2_AA"}, OPR.Pairs.Select(Function(p) $"{p.RoleName}:{p.FeatureName}"))
        Assert.Same(OPR, All.FindCSVFeatureByName("F1").OPR)
        Assert.Same(OPR, OPR.CSVFeature.OPR)
        ' The feature given for the alignment is the one of the second pair, P2_AA.
        Assert.Same(All.FindCSVFeatureByName("P2_AA"), OPR.GetCSVFeatureForAlignment())
        ' P1_AA belongs to no complete operation.
        Assert.Null(All.FindCSVFeatureByName("P1_AA").OPR)
        Assert.Equal("X9:MISSING", String.Join(";", All.MissingReferenceFeaturesInOPRCommands.Select(Function(x) $"{x.Name}:{x.MissingReferenceFeatures.IDs}")))
        Assert.Equal({"NOROW"}, All.IncompleteOPRCommands.Select(Function(x) x.Name))
        Assert.False(All.Verify_ThatAllOPRAreDefinedCompletely())
        Assert.Equal({"P1_AA"}, All.DuplicateFeaturesDictionary.Keys)
        Assert.Equal("0", All.FindCSVFeatureByName("P1_AA").X)
        Assert.True(All.AreDuplicateFeaturesPresentInTheCSVFiles)
        Dim RFT = Assert.Single(Assert.Single(All.allALGCommands).RFTFeatureCommandList)
        Assert.Equal("P1_AA X", RFT.ReferenceFeature & " " & String.Join(" ", RFT.Parameters))
        ' P1_AA names P2_AA as its ZZ reference; the MST takes the strategy of the feature.
        Assert.Equal({"P1_AA"}, All.FindCSVFeatureByName("P2_AA").ReferencedZZCSVFeatures.Select(Function(x) x.CSVFeatureName))
        Assert.Equal("TELRILIN_AA", All.FindCSVFeatureByName("P1_AA").MST.StrategyName)
    End Sub

    <Fact>
    Public Sub VerifyAll_ListsIncompleteMSTs_MissingReferences_AndFeaturesAlreadyInTheProgram()
        Dim All As New ClsCSVFeatures(New oCSVSettings)
        All.Einlesen_CSVDatei(WriteCSV(Lines), All, All.CSVSettings, ENUM_OPERATION.SelectCSVDIALOGIPPFile)
        Dim Cmds = (New PCDLRN.Application).PartPrograms.Add("test.prg").Commands
        ' A label F1_S counts as F1 being present, though its ID is not F1 itself.
        Cmds.Add(PCDLRN.OBTYPE.LABEL, True).ID = "F1_S"

        Assert.False(All.Verify_All(Cmds, ENUM_OPERATION.SelectCSVDIALOGIPPFile))
        Assert.Equal({"P2_AA"}, All.IncompleteMSTCommands.Select(Function(x) x.CSVFeatureName))
        Dim Missing = Assert.Single(All.MissingReferenceFeatures)
        ' M1, the MST of P1_AA, names REF1, which no line of the file defines.
        Assert.Equal("P1_AA REF1", Missing.CSVFeatureName & " " & Missing.MissingReferenceFeatures.IDs)
        Assert.Equal({"F1"}, All.FeaturesThatExistsAlreadyInPP.Select(Function(x) x.CSVFeatureName))
        Assert.True(All.FindCSVFeatureByName("F1").IsAlreadyPresentInPP)
    End Sub

    <Fact>
    Public Sub Reading_StopsWhenCancelled_AndReadsTheKeptLinesOfAnImportFile()
        ' Progress is not reported here: the status bar info it reports is a WPF type.
        Dim sFile = WriteCSV("PT,P1_AA,0,0,0,0,0,1", "PT,P2_AA,1,0,0,0,0,1")
        Dim Cancelled As New CancellationTokenSource
        ' Cancelling before the call is enough to make reading throw.
        Cancelled.Cancel()
        Dim Target As New ClsCSVFeatures
        Assert.Throws(Of OperationCanceledException)(Function() Target.Einlesen_CSVDatei(sFile, Target, New oCSVSettings, ENUM_OPERATION.SelectCSVDIALOGIPPFile, Nothing, Cancelled.Token))

        ' For an import file the lines kept in the program stand for the file.
        Dim FromProgram As New ClsCSVFeatures With {.ImportLinesFromCSVFileList = New List(Of String) From {"PT,K1_AA,0,0,0,0,0,1"}}
        FromProgram.Einlesen_CSVDatei(sFile, FromProgram, New oCSVSettings, ENUM_OPERATION.CreateFeaturePPFromImportFile)
        ' The file holds P1_AA and P2_AA, yet only K1_AA from the kept lines is read.
        Assert.Equal({"K1_AA"}, FromProgram.FeaturesDictionary.Keys)
    End Sub

    <Fact>
    Public Sub Flipping_TurnsTheVectorAgainstTheFile_AndTheSideDecidesArmAndMirror()
        Dim Feature As New ClsCSVFeature With {.CSVFeatureName = "HOLE_L_CA", .Y = "-3", .I = "0", .J = "-1", .K = "0.5", .IUnflipped = "0", .JUnflipped = "-1", .KUnflipped = "0.5"}
        ' Each component string is negated: 0 stays 0, -1 becomes 1 and 0.5 becomes -0.5.
        Feature.FlipVector()
        Assert.Equal({"0", "1", "-0.5"}, {Feature.I, Feature.J, Feature.K})
        Assert.True(Feature.Verify_IfVectorIsFlipped(0, 1, -0.5, Nothing))
        ' The reset copies the vector back from the Unflipped fields set above.
        Feature.ResetToUnflippedVector()
        Assert.Equal({"0", "-1", "0.5"}, {Feature.I, Feature.J, Feature.K})
        ' J, at -1, has the largest magnitude, so the level axis is minus Y.
        Assert.Equal(PCDLRN.ENUM_AXIS_TYPE.MINUSY, Feature.Get_FeaturePCDLevelAxis())

        ' Y -3 gives SLAVE and Y 3 gives MASTER, so the sign of Y decides the arm.
        Assert.Equal(ENUM_ARMASSIGNMENT.SLAVE, ClsCSVFeatures.Get_ArmAssignment(Feature))
        Feature.Y = "3"
        Assert.Equal(ENUM_ARMASSIGNMENT.MASTER, ClsCSVFeatures.Get_ArmAssignment(Feature))
        ' The _L_ marker turns into _R_; a name with no side marker has no mirror and gives
        ' Nothing.
        Assert.Equal("HOLE_R_CA", ClsCSVFeatures.Get_MirroredFeatureID(Feature.CSVFeatureName))
        Assert.Null(ClsCSVFeatures.Get_MirroredFeatureID("HOLE_CA"))
    End Sub

End Class
