Imports System.Threading
Imports Common.BMWExportIpp
Imports Common.CommonEnumerations
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.WriteToPCD
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports PCDLRN

Public Class WriteToPCDTests

    ''' <summary>A new program (its start-up alignment) with one label to write behind.</summary>
    Private Shared Function NewProgram() As Command
        ' A new program already holds the start-up alignment begin and end. The START label makes
        ' three commands, which is the count that the quality test relies on.
        Dim pp = New Application().PartPrograms.Add("Test.PRG")
        Dim start = pp.Commands.Add(OBTYPE.LABEL, True)
        start.ID = "START"
        Return start
    End Function

    ''' <summary>
    ''' All values are strings, as they come from the CSV file.
    ''' </summary>
    Private Shared Function Feature(sType As String, sID As String, x As String, y As String, z As String, i As String, j As String, k As String) As ClsCSVFeature
        Return New ClsCSVFeature() With {.CSVFeatureType = sType, .CSVFeatureName = sID, .X = x, .Y = y, .Z = z, .I = i, .J = j, .K = k}
    End Function

    ''' <summary>
    ''' Lists the command types in program order so that a whole layout can be compared in one
    ''' assert.
    ''' </summary>
    Private Shared Function Types(cmds As Commands) As List(Of OBTYPE)
        Return cmds.Cast(Of Command).Select(Function(c) c.Type).ToList()
    End Function

    <Fact>
    Public Sub Feature_IsWrittenWithTipAutoFeatureAndDimension_InThatOrder()
        Dim cmd = NewProgram()
        ' The feature vector is +X, and the tip angles are derived from it.
        Dim f = Feature("CIR", "H1", "10.5", "20", "-3", "1", "0", "0")
        ' Var1 is taken as the circle diameter, as the asserts below expect, giving 8.0.
        f.Var1 = "8"
        f.ArmAssignment = ENUM_ARMASSIGNMENT.SLAVE
        f.TG = New CSV_TG()
        ' By the asserts, type 10 becomes the X location dimension with nominal 10.5 and limits
        ' +0.5 and -0.5. Type 4 supplies the D limits +0.2 and -0.1.
        f.TG.TolItems.Add(New CSV_TOL With {.Type = "10", .Lower = "-0.5", .Upper = "0.5"})
        f.TG.TolItems.Add(New CSV_TOL With {.Type = "4", .Lower = "-0.1", .Upper = "0.2"})
        f.TXT.Items.Add("Bohrung links")

        Dim writer As New ClsWritePCDCommandsFromCSVFeature(f, Nothing)
        ' Each Schreibe_ call moves anchor on to the last command it wrote, so the next call
        ' writes behind it. In the end anchor is the tenth, and last, command.
        Dim anchor = cmd
        ' The 2 appears in the tip ID as "T2".
        writer.Schreibe_Taster(anchor, 2, 15)
        writer.Schreibe_AutoFeature(anchor)
        writer.Schreibe_DimensionComment(anchor)
        writer.Schreibe_Dimension(anchor)

        Dim cmds = cmd.Parent
        ' Expected order: the start-up alignment pair, START, then tip, circle, comment, the
        ' dimension start, the X and D lines, and one type given only by its number.
        Assert.Equal(New OBTYPE() {OBTYPE.OB_ALIGNMENT, OBTYPE.OB_ALIGNMENT_END, OBTYPE.LABEL, OBTYPE.SET_ACTIVE_TIP, OBTYPE.eFeatAutoCircle, OBTYPE.OBTYPE_COMMENT, OBTYPE.DIMENSION_START_LOCATION,
                      OBTYPE.DIMENSION_X_LOCATION, OBTYPE.DIMENSION_D_LOCATION, CType(1001, OBTYPE)}, Types(cmds).ToArray())
        ' The tip angles follow the feature vector.
        Assert.Equal("T2A90B90", cmds.Item(4).ActiveTipCommand.TipID)

        Dim circle = cmds.Item("H1")
        Assert.True(circle.SlaveArm)
        Dim p As New PointData, d As New PointData
        circle.FeatureCommand.GetData(p, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
        circle.FeatureCommand.GetData(d, FDATA_TYPES.FD_DIA, FDATA_DATASET.FDATA_THEO)
        Assert.Equal({10.5, 20.0, -3.0, 8.0}, {p.X, p.Y, p.Z, d.X})

        ' The comment line carries the TXT item prefixed with its number.
        Assert.Equal("1 Bohrung links", cmds.Item(6).CommentCommand.GetLine(1))
        Dim dimX = cmds.Item(8).DimensionCommand
        Assert.Equal({10.5, 0.5, -0.5}, {dimX.NOMINAL, dimX.Plus, dimX.Minus})
        ' The D values are checked on the writer's CM_DimensionCommand rather than on a program
        ' command.
        Assert.Equal({8.0, 0.2, -0.1}, {writer.CM_DimensionCommand.DIMENSION_D_LOCATION.NOMINAL, writer.CM_DimensionCommand.D_UpTol, writer.CM_DimensionCommand.D_LoTol})
        Assert.Same(anchor.Parent, cmds)
        Assert.Equal(10, cmds.IndexOf(anchor))
    End Sub

    <Fact>
    Public Sub BMWIppHoleAndSlot_AreWrittenAsCircleAndSlotWithDiameterAndLength()
        Dim csv = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(csv, {"IPE.Name;IPE.Type;IPE.Origin.X;IPE.Origin.Y;IPE.Origin.Z;IPE.MainAxis.X;IPE.MainAxis.Y;IPE.MainAxis.Z;IPE.Characteristic.1;IPE.Characteristic.2",
                                 "KRE_2002_L;KRE;1830;-655;310;0;0;1;12;", "LLO_3003_R;LLO;2400;640;1420;0;0;-1;8;20"})
        ' A semicolon-separated file with IPE column names is read through the Ipp dialog
        ' operation. The Characteristic columns carry the size values.
        Dim all As New ClsCSVFeatures(New oCSVSettings)
        Assert.True(all.Einlesen_CSVDatei(csv, all, all.CSVSettings, ENUM_OPERATION.SelectCSVDIALOGIPPFile))
        Dim cmd = NewProgram()
        For Each f In all.FeaturesDictionary.Values
            ' "Call" is needed because a VB statement cannot begin with New. Every feature is
            ' written behind the same cmd.
            Call New ClsWritePCDCommandsFromCSVFeature(f, Nothing).Schreibe_AutoFeature(cmd)
        Next

        Dim hole = cmd.Parent.Item("KRE_2002_L"), slot = cmd.Parent.Item("LLO_3003_R")
        Dim d As New PointData, l As New PointData
        hole.FeatureCommand.GetData(d, FDATA_TYPES.FD_DIA, FDATA_DATASET.FDATA_THEO)
        slot.FeatureCommand.GetData(l, FDATA_TYPES.FDATA_LENGTH, FDATA_DATASET.FDATA_THEO)
        Assert.Equal({OBTYPE.eFeatAutoCircle, OBTYPE.RDSLOT}, {hole.Type, slot.Type})
        ' The hole diameter 12 comes from Characteristic.1. The slot length 20 comes from
        ' Characteristic.2, and the slot's empty second characteristic is not used.
        Assert.Equal({12.0, 20.0}, {d.X, l.X})
    End Sub

    <Fact>
    Public Sub Operation_WritesFourDistancesWithNominalsFromTheProgram()
        Dim cmd = NewProgram()
        Dim f1 = Feature("PT", "A", "0", "0", "0", "0", "0", "1")
        ' B lies at (3, 4, 12) from A, so the axis distances are 3, 4 and 12. The 3D distance is
        ' sqrt(9 + 16 + 144) = 13.
        Dim f2 = Feature("PT", "B", "3", "4", "12", "0", "0", "1")
        For Each f In {f1, f2}
            Dim w As New ClsWritePCDCommandsFromCSVFeature(f, Nothing)
            w.Schreibe_AutoFeature(cmd)
        Next
        Dim opr As New CSV_OPR With {.Name = "D1", .OperationType = "DIST", .CSVFeature = Feature("PT", "D1", "0", "0", "0", "0", "0", "1")}
        opr.FeatureInExecutionOrder.AddRange({f1, f2})

        ' Writes four distance dimensions behind cmd and returns the last of them. Their IDs are
        ' the operation name followed by X, Y, Z and 3D.
        Dim last = Schreibe_AlleVierAbstandMerkmale(cmd, opr, opr.CSVFeature, True)

        Dim cmds = cmd.Parent
        ' Skip(5) passes over the alignment pair, START and the two points.
        Assert.Equal({"D1X", "D1Y", "D1Z", "D13D"}, cmds.Cast(Of Command).Skip(5).Select(Function(c) c.ID).ToArray())
        Assert.Equal({3.0, 4.0, 12.0, 13.0}, cmds.Cast(Of Command).Skip(5).Select(Function(c) c.DimensionCommand.NOMINAL).ToArray())
        Assert.Equal(OBTYPE.DIM_DISTANCE, last.Type)
        Assert.Equal({"A", "B"}, {last.DimensionCommand.Feat1, last.DimensionCommand.Feat2})
        ' An operation without features throws ArgumentException before anything is written.
        Assert.Throws(Of ArgumentException)(Function() Schreibe_AlleVierAbstandMerkmale(cmd, New CSV_OPR With {.Name = "X"}, opr.CSVFeature))
    End Sub

    <Fact>
    Public Sub FlowControl_BlocksNestAndAreFoundAgain()
        Dim cmd = NewProgram()
        Dim uS As ClsUID = Nothing, uE As ClsUID = Nothing, uIf As ClsUID = Nothing, uEndIf As ClsUID = Nothing
        ' Each Schreibe_ function returns the command to write behind. Reassigning cmd therefore
        ' nests each later command inside the block opened before it. The ByRef uids receive the
        ' block's start and end.
        cmd = Write_FlowControlCommands.Schreibe_GROUP_Block(cmd, "ALG_GRP", uS, uE)
        cmd = Write_FlowControlCommands.Schreibe_LABEL_CMD(cmd, "ALG_S")
        cmd = Write_FlowControlCommands.Schreibe_IF_ENDIF_Block(cmd, "CHK == 1", uIf, uEndIf)
        cmd = Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, "CHK", "0")
        cmd = Write_FlowControlCommands.Schreibe_GOTO_COMMANDEx(cmd, "ALG_S")

        Dim cmds = cmd.Parent
        ' END_GROUP and ENDIF are written together with their starts. Later commands go in front
        ' of them, which gives the IF inside the group and the ASSIGNMENT and GOTO inside the IF.
        Assert.Equal(New OBTYPE() {OBTYPE.OB_ALIGNMENT, OBTYPE.OB_ALIGNMENT_END, OBTYPE.LABEL, OBTYPE.CMD_EDIT_BEGIN_GROUP, OBTYPE.LABEL, OBTYPE.OBTYPE_IF, OBTYPE.OBTYPE_ASSIGNMENT, OBTYPE.OBTYPE_GOTO,
                      OBTYPE.OBTYPE_ENDIF, OBTYPE.CMD_EDIT_END_GROUP}, Types(cmds).ToArray())
        Assert.Equal("CHK == 1", uIf.Cmd.FlowControlCommand.Expression)
        Assert.Equal("ALG_S", cmds.Item(8).FlowControlCommand.Label)
        Assert.Equal({"CHK", "0"}, {cmds.Item(7).FlowControlCommand.GetLeftSideOfExpression(), cmds.Item(7).FlowControlCommand.GetRightSideOfExpression()})
        ' The group's end uid is found again from its start uid.
        Assert.Equal(uE, uS.Group.FindEndGroupUid())
    End Sub

    <Fact>
    Public Sub Update_FindsTheStartUpAlignment_NotTheGroupStartInFrontOfTheFeature()
        ' A feature written into a new program, in a group started as ClsGroupCommands starts it.
        Dim cmd = NewProgram()
        Dim cmds = cmd.Parent
        ' A 3-2-1 alignment is placed behind START and directly in front of the feature.
        cmds.Add(OBTYPE.ALIGNMENT_G_321, True).ID = "P1_TELRILIN"
        Dim writer As New ClsWritePCDCommandsFromCSVFeature(Feature("PT", "P1", "1", "2", "3", "0", "0", "1"), Nothing)
        writer.Schreibe_AutoFeature(cmds.CurrentCommand)

        ' The update (ClsUpdate) takes the CAD values into the alignment in effect at the feature.
        cmds.InsertionPointAfter(cmds.Item("P1"))
        Dim alignment As Command = cmds.CurrentAlignment
        Assert.Equal(2, cmds.IndexOf(alignment))
        ' The alignment's CAD-to-part matrix must accept a point transformation. The enumeration
        ' arguments are given as raw 0 values.
        Assert.True(alignment.AlignmentCommand.CadToPartMatrix.TransformDataForward(New PointData With {.X = 1}, CType(0, ENUM_TRANSFORMATION_TYPES), CType(0, ENUM_PLANE_TYPE)))
    End Sub

    <Fact>
    Public Sub SkipFlag_WrittenInFrontOfTheFeature_IsFoundAgainAndRemoved()
        Dim cmd = NewProgram()
        Dim writer As New ClsWritePCDCommandsFromCSVFeature(Feature("PT", "P1", "1", "2", "3", "0", "0", "1"), Nothing)
        writer.Schreibe_AutoFeature(cmd)
        Dim cmds = cmd.Parent

        ' As ClsChangeManagerPPFlag inserts it: a skip labelled <ID>_NOCM directly in front of the feature.
        Dim feat = cmds.Item("P1")
        ' The index check below expects the skip directly before P1, so the insertion point must
        ' lie in front of the feature.
        feat.Prev()
        cmds.InsertionPointAfter(feat)
        cmds.Add(OBTYPE.obICFLOWCONTROL_SKIP, True).FlowControlCommand.Label = "P1_NOCM"

        Dim flag = cmds.Item("P1_NOCM")
        Assert.Equal(cmds.IndexOf(cmds.Item("P1")) - 1, cmds.IndexOf(flag))
        ' Remove reports success, and the lookup by label then returns Nothing.
        Assert.True(flag.Remove())
        Assert.Null(cmds.Item("P1_NOCM"))
    End Sub

    <Fact>
    Public Sub QualityCriterion_OnlyForFeaturesWithTolerances()
        Dim cmd = NewProgram()
        Dim f = Feature("PT", "P1", "1", "2", "3", "0", "0", "1")
        ' Without a tolerance group nothing is written. The function returns Nothing and the
        ' program keeps its three start commands.
        Assert.Null(Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, f, Nothing, ENUM_DIM_OUTPUTTYPE.DIM_BOTH))
        Assert.Equal(3, cmd.Parent.Count)

        f.TG = New CSV_TG()
        f.TG.TolItems.Add(New CSV_TOL With {.Type = "12", .Lower = "-1", .Upper = "1"})
        ' By the asserts, tolerance type 12 yields the axis list {"Z"}. The ID is "DIM_" plus the
        ' feature name.
        Dim info = Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, f, "P1_PO", ENUM_DIM_OUTPUTTYPE.DIM_BOTH)
        Assert.Equal("DIM_P1", info.ID)
        Assert.Equal({"Z"}, info.AxisList)
        ' The dimension refers to the name passed in, P1_PO, not to the feature ID.
        Assert.Equal("P1_PO", cmd.Parent.Item(5).DimensionCommand.Feat1)
    End Sub

    <Fact>
    Public Sub BMWIpp_WrittenHeaderAndFileAreExportedWithActualValues()
        Dim cmd = NewProgram()
        Dim cmds = cmd.Parent
        ' The part number "Part4711" checked below is taken from this file name, so the name is
        ' fixed rather than random.
        Dim csv = Path.Combine(Path.GetTempPath(), "Part4711.csv")
        File.WriteAllLines(csv, {"VER,IPP,1", "PT,P1,1,2,3,0,0,1", "PT,P2,5,5,5,0,0,1", "HEX,H1,0,0,0,0,0,1"})
        Dim files As New ClsInspectionFiles(ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_BMW, New List(Of String) From {csv})

        ' The header assignments and the import comments that embed the file are written before
        ' any feature.
        Schreibe_BMWIpp.Schreibe_BMWIppHeaderAssignments(cmds.LastCommand, Nothing, files)
        Schreibe_BMWIpp.Schreibe_BMWIppImportComments(cmds, Nothing, ENUM_ARMASSIGNMENT.MASTER, Nothing, files)
        ' The label the BMW IPP export command of 004 looks for before it offers the export.
        Assert.NotNull(cmds.Item(Global.Common.ProcessThePPCommands.SharedPattern.SharedStrings.BMWIppImportLabelIndicator))
        ' Only P1 is written as a feature. P2 is missing from the program and the HEX type is
        ' unsupported, which gives the two errors expected below in that order.
        Dim p1 = Schreibe_AutoVectorFeature_WithACTLThickness(Feature("PT", "P1", "1", "2", "3", "0", "0", "1"), cmds.LastCommand, "1", "2", "3", "0", "0", "1")
        ' An actual X of 1.25 shows as 1.250 in the export line, and the vector is written with
        ' six decimals.
        p1.FeatureCommand.PutData(New PointData With {.X = 1.25, .Y = 2, .Z = 3}, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_ACTUAL)
        p1.FeatureCommand.PutData(New PointData With {.K = 1}, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_ACTUAL)

        Dim export As New BMWIppExport
        Dim headerErrors As New List(Of BMWIppExport.ENUM_ERROR)
        export.Process_BMWIppHeader(cmds, headerErrors)
        Assert.Empty(headerErrors)
        Assert.Equal({"Part4711", "CSV_BMW"}, {export.PartNumber, export.InspectionCategory})

        export.Init(Path.Combine(Path.GetTempPath(), "out.csv"), cmds.Application, True)
        ' .Result blocks until the asynchronous export finishes.
        Dim result = export.ExportToBMWIppAsync(Nothing, CancellationToken.None).Result
        Assert.Equal(New BMWIppExport.ENUM_ERROR() {BMWIppExport.ENUM_ERROR.UNSUPPORTEDFEATURETYPES, BMWIppExport.ENUM_ERROR.COMMANDNOTFOUNDINTHEPPLIST}, result.ToArray())
        Assert.Equal("PT,P1,1.250,2.000,3.000,0.000000,0.000000,1.000000", export.CSVLinesForExport(1))
        Assert.Equal({"P2"}, export.CommandNotPresentInPPList)
        Assert.Equal({"HEX"}, export.UnsupportedFeatureTypes)

        ' The embedded copy gives back the full path and all four lines of the written file.
        Dim embedded As New ClsImportBMWIppCSVFileFromComment(cmds.Parent)
        Assert.Equal(New FileInfo(csv).FullName, embedded.FullFileName)
        Assert.Equal(4, embedded.CSVFileLines.Count)

        Dim empty = NewProgram().Parent
        Dim missing As New List(Of BMWIppExport.ENUM_ERROR)
        ' A program with only its start commands gives three header errors.
        export.Process_BMWIppHeader(empty, missing)
        Assert.Equal(3, missing.Count)
    End Sub

End Class
