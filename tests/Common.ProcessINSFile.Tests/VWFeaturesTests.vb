Imports System.Globalization
Imports System.Threading
Imports Common.ProcessINSFile.ProcessINSFile
Imports PCDLRN

''' <summary>The ES features of a part program read into a VW feature list, as the read job builds it.</summary>
Public Class VWFeaturesTests

    ''' <summary>
    ''' The command type of the ES features in these tests. AddES creates commands of this type, and
    ''' the read loop expects them.
    ''' </summary>
    Private Const Toolkit As OBTYPE = CType(32000, OBTYPE)

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Stores the measuring principle under the toolkit key "VWMP". The read loop below uses that
    ''' string to tell contour points from points.
    ''' </summary>
    Private Shared Function AddES(Cmds As Commands, ID As String, VWMP As String) As Command
        Dim C = Cmds.Add(Toolkit, True)
        C.ID = ID
        C.PutToolkitData(VWMP, "VWMP")
        Return C
    End Function

    <Fact>
    Public Sub ESFeatures_WrittenAndReadBack_FormTheList_WithContourPointsAndWithoutPOPoints()
        Dim Cmds = New Application().PartPrograms.Add("t.prg").Commands
        ' The first TXT item is later read back as the RPS comment. The tolerance TZ, lower -0.3
        ' and upper 0.5, later shows up as the Z axis tolerances of the read feature.
        Dim CSV As New ClsCSVFeature With {.CSVFeatureType = "PT", .CSVFeatureName = "P1_AA", .X = "1.5", .Y = "-2", .Z = "3", .I = "0", .J = "0", .K = "1",
                                           .TXT = New CSV_TXT With {.Name = "T", .Items = New List(Of String) From {"RPS_12_FXZ", "text 2"}},
                                           .TG = New CSV_TG With {.Name = "G"}}
        CSV.TG.TolItems.Add(New CSV_TOL With {.Name = "TZ", .Type = "12", .Lower = "-0.3", .Upper = "0.5"})
        Dim PointCmd = AddES(Cmds, "P1_AA", "VWAA")
        ' Writing with principle VWAA succeeds. An empty VW_Point written with principle VWAC into
        ' the same command returns False.
        Assert.True(New VW_Point(ClsVWFeature.CreateFromCSVFeature(CSV, ""), Nothing).Update_VWPointFeature(PointCmd, "VWAA", Nothing))
        Assert.False(New VW_Point().Update_VWPointFeature(PointCmd, "VWAC", CSV))

        Dim ContourCmd = AddES(Cmds, "E1_BA", "VWBA")
        ' Only the DP1, PPP1 and SP1 slots are given features. DP3 has no feature and keeps an
        ' empty ID.
        Dim Slots As New VWFeatures From {New ClsVWFeature With {.ID = "E1_DP", .RoleName = ClsVWFeature.ENUM_ROLE.DP1},
                                          New ClsVWFeature With {.ID = "E1_PP", .RoleName = ClsVWFeature.ENUM_ROLE.PPP1},
                                          New ClsVWFeature With {.ID = "E1_SP", .RoleName = ClsVWFeature.ENUM_ROLE.SP1}}
        Dim Contour As New VWContourPoint(Slots, "VWBA", Nothing)
        Assert.Equal("", Contour.DP3.ID)
        Assert.True(Contour.Update_VWContourPoint(ContourCmd, Nothing))
        ' Adds a PO point that has the same principle as P1_AA. The plain measured point has no
        ' toolkit data and is no ES feature.
        AddES(Cmds, "P1_AA_PO", "VWAA")
        Dim Plain = Cmds.Add(OBTYPE.OBJ_MEAS_POINT, True)

        Dim List As New VWFeatures
        ' Builds the list as the read job builds it. Commands that are no ES features are skipped,
        ' and the principle string decides between a contour point and a point.
        For Each C As Command In Cmds
            If Not VerifyIf.IsESFeatureForVW(C) Then Continue For
            If VerifyIf.IsVWContourPoint(CStr(C.GetToolkitData("VWMP"))) Then
                Dim CP As New VWContourPoint(CStr(C.GetToolkitData("VWMP")), Nothing)
                Assert.True(CP.Read_VWContourPoint_FromCommand(C, False))
                List.Add(CP)
            Else
                Dim P As New VW_Point(New oCSVSettings)
                Assert.True(P.Read_FromCommand_VWPointFeature(C))
                List.Add(P)
            End If
        Next
        Assert.False(New VW_Point().Read_FromCommand_VWPointFeature(Plain))

        ' The list holds P1_AA, E1_BA and P1_AA_PO. The lookup by ID returns the point itself.
        Dim Point = Assert.IsType(Of VW_Point)(List.FindByFeatureID("P1_AA"))
        Assert.Equal({1.5, -2, 3, 1}, {Point.Feature.THEO.X, Point.Feature.THEO.Y, Point.Feature.THEO.Z, Point.Feature.THEO.K})
        Assert.Equal({0.5, -0.3}, {Point.Feature.DimAxis_Z.UpTol, Point.Feature.DimAxis_Z.LoTol})
        Assert.Equal("RPS_12_FXZ", Point.ReadTheRPSComment(PointCmd))
        Assert.Equal("VWAA", Point.Feature.MP)
        Dim Row = Point.Convert_ToCSVFeature()
        ' Converting the point back gives type PT and the strategy name TELRILIN_AA for principle
        ' VWAA.
        Assert.Equal("PT P1_AA TELRILIN_AA", $"{Row.CSVFeatureType} {Row.CSVFeatureName} {Row.MST.StrategyName}")

        ' The slots keep their features; a sub-feature leads to its contour point.
        Dim CP1 = Assert.IsType(Of VWContourPoint)(List.FindParentFeatureByID("E1_DP"))
        Assert.Equal({"E1_PP", "E1_DP"}, {CP1.PPP1.ID, CP1.DP1.ID})
        Assert.Equal("", CP1.DP3.ID)
        ' The OPR lists PPP1 before DP1. E1_SP is not part of it.
        Assert.Equal({"PPP1:E1_PP", "DP1:E1_DP"}, CP1.Convert_ToCSV_OPR().FeatureInExecutionOrder.Select(Function(x) $"{x.RoleName}:{x.CSVFeatureName}"))

        Assert.Equal(3, List.Count)
        ' Filtering out the PO points removes P1_AA_PO, so three entries become two.
        Assert.Equal({"P1_AA", "E1_BA"}, List.GetListWithoutPOPointFeatures().Select(Function(x) x.ID))
    End Sub

    <Fact>
    Public Sub SectionCutPlane_WrittenAsPlane_IsReadBackWithItsPointAndVector()
        Dim Cmds = New Application().PartPrograms.Add("t.prg").Commands
        Dim CSV As New ClsCSVFeature With {.CSVFeatureType = "PLN", .CSVFeatureName = "SCP1", .X = "10", .Y = "-20", .Z = "30", .I = "0", .J = "1", .K = "0"}
        ' Written as the section cut planes write it, read as the change manager reads a feature.
        Dim Plane = New ClsSchreibeNachPCD(CSV).Feature.AutoPlane(Cmds.LastCommand)
        Dim VW As New ClsVWFeature(Plane)
        ' Only the feature and the plane command are given; every other argument is Nothing.
        ClsVWFeature.Read_VWFeatureFromIsFeatureCmd(Nothing, VW, Nothing, Nothing, Nothing, Nothing, Plane, Nothing, Nothing)
        Assert.Equal({10.0, -20, 30, 0, 1, 0}, {VW.THEO.X, VW.THEO.Y, VW.THEO.Z, VW.THEO.I, VW.THEO.J, VW.THEO.K})
    End Sub

End Class
