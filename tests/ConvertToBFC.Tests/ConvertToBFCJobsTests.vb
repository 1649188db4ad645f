Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile

''' <summary>
''' The CSV import and the CoreView export of ConvertToBFC. Its modules run on WPF (message boxes, window, cursors), which does
''' not load under Mono, so these tests make the same library calls as Module_ImportCSV and
''' Module_ExportToCoreView do, in the same order.
''' </summary>
Public Class ConvertToBFCJobsTests

    Public Sub New()
        ' The invariant culture makes the numeric fields parse with "." as the decimal mark.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Writes the lines to a uniquely named temp file. The rules tests share this function.
    ''' </summary>
    Friend Shared Function WriteCSV(ParamArray Lines As String()) As String
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, Lines)
        Return sFile
    End Function

    Private Shared ReadOnly PartFile As String() = {
        "MAP       : 4711",
        "MODEL     : Door",
        "VER,4,1.4,CSVToPCDConverter,1.0.0",
        "SET,S1,1",
        "PLN,E1,0,0,100,0,0,1,,,,,,,,,32,,,,,,,",
        "SET,S2,6",
        "TOL,TOL1_X,10,-0.1,0.1,1",
        "TOL,TOL1_D,4,-0.05,0.05",
        "TG,TG1,TOL1_X,TOL1_D",
        "TXT,TXT1,first comment,second comment",
        "MST,MST1,TELRILIN_DIST_PLANE_PT,2.5,TELRILIN_NUM_PROBING_PTS,4",
        "PT,NLFKA0149_O_AA,10,20,100,0,0,1,,,,,,,,,,1.5,,E1,,MST1",
        "CIR,HOLE1_CA,100,0,100,0,0,1,,,,,,,12,,,,,,,,TXT1,TG1",
        "CIR,HOLE2_CA,200,0,100,0,0,1,,,,,,,8",
        "CIR,HOLE3_CA,300,0,100,0,0,1,,,,,,,8",
        "CIR,BAD_CA,abc,0,100,0,0,1",
        "HEX,NUT1_GA,400,0,100,0,0,1,1,0,0,,,,13",
        "PT,SYM1_VC,250,0,100,0,0,1",
        "OPR,SYM1_VC,SYM,2,HOLE2_CA,HOLE3_CA"}

    ''' <summary>The CSV import as Module_ImportCSV runs it: read each file, order, then planes first.</summary>
    Friend Shared Function ImportAsConvertToBFC(ByRef All As ClsCSVFeatures, ByRef IsReadWithoutError As Boolean) As ICSVFeatures
        ' The worker and event arguments only fill the parameters; they are never run on a
        ' background thread.
        Dim Worker As New BackgroundWorker
        Dim e As New DoWorkEventArgs(Nothing)
        All = New ClsCSVFeatures
        ' The company setting decides the measuring strategy names asserted later.
        Dim Settings As New oCSVSettings With {.Firma = ENUM_COMPANIES.TELRILIN}
        IsReadWithoutError = All.Einlesen_CSVDatei(WriteCSV(PartFile), All, Settings, ENUM_OPERATION.PNIMPORT, Worker, e)
        All.Create_TheExecutionOrderedLists(Worker, e)
        Dim FeaturesInExecutionOrder As New ICSVFeatures
        ' Planes go first, then everything in execution order. The expected item list holds E1
        ' only once, so the ordered list does not repeat the planes.
        For Each Plane In All.PlaneFeatureDictionary
            FeaturesInExecutionOrder.Add(Plane.Value)
        Next
        FeaturesInExecutionOrder.AddRange(All.AllCSVFeaturesAndOperationsInExecutionOrder)
        Return FeaturesInExecutionOrder
    End Function

    <Fact>
    Public Sub ImportsTheFeatureFile_AndReportsTheMalformedLine()
        Dim All As ClsCSVFeatures = Nothing
        Dim IsReadWithoutError As Boolean
        Dim Items = ImportAsConvertToBFC(All, IsReadWithoutError)

        Assert.False(IsReadWithoutError)
        Dim Status = Assert.Single(All.StatusCSVImport)
        Assert.Equal(16, Status.CSVFeature.LineNumberInCSVFile)
        Assert.Contains("abc", Status.Description)
        Assert.Equal({"MAP       : 4711", "MODEL     : Door"}, All.CSVFileHeader)

        ' BAD_CA is dropped. HOLE2_CA and HOLE3_CA appear only inside the operation, and the
        ' SYM1_VC point becomes the operation's own feature.
        Assert.Equal({"E1", "NLFKA0149_O_AA", "HOLE1_CA", "NUT1_GA", "SYM1_VC"}, Items.Select(Function(x) x.ID))
        Dim Plane = DirectCast(Items(0), ClsCSVFeature)
        ' The strategy name ends with the feature's suffix, so "_AA" gives "..._AA". The plane ID
        ' has no suffix and gets underscores instead.
        Assert.Equal("TELRILIN___", Plane.GetMessStrategyName())
        Assert.Equal("S1", Plane.ParentCSV_SET.Name)

        Dim Point = DirectCast(Items(1), ClsCSVFeature)
        Assert.Equal("TELRILIN_AA", Point.GetMessStrategyName())
        Assert.Equal({"10", "20", "100", "0", "0", "1", "1.5", "S2"}, {Point.X, Point.Y, Point.Z, Point.IUnflipped, Point.JUnflipped, Point.KUnflipped, Point.Thick, Point.ParentCSV_SET.Name})
        ' The point's plane field names E1, so the imported plane object itself becomes its
        ' section cut plane.
        Assert.Same(Plane, Point.SectionCutPlane)
        Assert.Equal({"TELRILIN_DIST_PLANE_PT=2.5", "TELRILIN_NUM_PROBING_PTS=4"}, Point.MST.ParamPairs.Select(Function(p) p.ParamName & "=" & p.ParamValue))

        Dim Hole = DirectCast(Items(2), ClsCSVFeature)
        Assert.Equal({"first comment", "second comment"}, Hole.TXT.Items)
        ' TOL1_X carries flag 1. TOL1_D gives none and defaults to 0.
        Assert.Equal({"10:X:-0.1:0.1:1", "4:D:-0.05:0.05:0"}, Hole.TG.TolItems.Select(Function(t) $"{t.Type}:{t.AxisLetter}:{t.Lower}:{t.Upper}:{t.OutputFlag}"))
        Assert.True(Hole.OutputFlags.Is_TolItem_1_ERuleDimension)
        Assert.False(Hole.OutputFlags.Is_TolItem_4_ERuleDimension)

        Dim OPR = DirectCast(Items(4), CSV_OPR)
        Assert.Equal("SYM", OPR.OperationType)
        Assert.Equal("SYM1_VC", OPR.CSVFeature.CSVFeatureName)
        Assert.Equal({"HOLE2_CA", "HOLE3_CA"}, OPR.FeatureInExecutionOrder.Select(Function(x) x.CSVFeatureName))
    End Sub

    <Fact>
    Public Sub ExportsTheItemsToCoreView_AndListsTheUnsupported()
        Dim All As ClsCSVFeatures = Nothing
        ' A literal is passed for the ByRef flag, so its result is discarded.
        Dim Items = ImportAsConvertToBFC(All, False)
        Dim sFile As String = Path.GetTempFileName()
        Dim Failed As New List(Of ClsCSVFeature)

        ' The loop of Module_ExportToCoreView.BackgroundWorker_ExportToCoreView_DoWork.
        Using sw As New StreamWriter(sFile)
            For Each Item In Items
                Dim OPR As CSV_OPR = TryCast(Item, CSV_OPR)
                If OPR IsNot Nothing Then
                    If OPR.OperationType = "DIST" Then
                        Failed.Add(OPR.CSVFeature)
                    ElseIf Not OPR.ExportToCoreView(sw) Then
                        Failed.AddRange(OPR.FeatureInExecutionOrder)
                    End If
                End If
                Dim Feature As ClsCSVFeature = TryCast(Item, ClsCSVFeature)
                If Feature IsNot Nothing AndAlso Not Feature.ExportToCoreView(sw, "") Then Failed.Add(Feature)
            Next
        End Using

        ' HOLE2_CA and HOLE3_CA are written by the operation just before its CONST line. Comments
        ' precede their feature, and each tolerance is followed by its OUTPUT line. NUT1_GA is
        ' missing here and listed as failed instead.
        Assert.Equal({
            "F(E1)=FEAT/PLANE,CART,0,0,100,0,0,1",
            "F(NLFKA0149_O_AA)=FEAT/POINT,CART,10,20,100,0,0,1",
            "$$ first comment",
            "$$ second comment",
            "F(HOLE1_CA)=FEAT/CIRCLE,INNER,CART,100,0,100,0,0,1,12",
            "T(HOLE1_CA_X)=TOL/CORTOL,XAXIS,-0.1,0.1",
            "OUTPUT/FA(HOLE1_CA),TA(HOLE1_CA_X)",
            "T(HOLE1_CA_D)=TOL/DIAM,-0.05,0.05",
            "OUTPUT/FA(HOLE1_CA),TA(HOLE1_CA_D)",
            "F(HOLE2_CA)=FEAT/CIRCLE,INNER,CART,200,0,100,0,0,1,8",
            "F(HOLE3_CA)=FEAT/CIRCLE,INNER,CART,300,0,100,0,0,1,8",
            "CONST/POINT,F(SYM1_VC),MIDPT,FA(HOLE2_CA),FA(HOLE3_CA)"}, File.ReadAllLines(sFile))
        Assert.Equal({"NUT1_GA"}, Failed.Select(Function(x) x.CSVFeatureName))
    End Sub

End Class
