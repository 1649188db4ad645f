Imports System.Globalization
Imports System.Threading
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports PCDLRN

''' <summary>What the compare job reads from the change managers of a feature in the program.</summary>
Public Class ChangeManagerTests

    ''' <summary>
    ''' Sets the invariant culture on the test thread, so numbers that the change managers read and
    ''' write use "." as the decimal separator whatever the machine's culture is.
    ''' </summary>
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Adds a measured point whose X, Y and Z become its theoretical centroid, under an ID that the
    ''' dimensions below refer to by name.
    ''' </summary>
    Private Shared Function AddPoint(Cmds As Commands, ID As String, X As Double, Y As Double, Z As Double) As Command
        Dim C = Cmds.Add(OBTYPE.OBJ_MEAS_POINT, True)
        C.ID = ID
        C.FeatureCommand.PutData(New PointData With {.X = X, .Y = Y, .Z = Z}, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
        Return C
    End Function

    ''' <summary>
    ''' Adds a dimension that refers to its features only by ID strings. Nothing here checks that
    ''' those IDs exist, so a test can point a dimension at a feature that was never added.
    ''' </summary>
    Private Shared Function AddDimension(Cmds As Commands, Type As OBTYPE, ID As String, Feat1 As String, Feat2 As String) As Command
        Dim C = Cmds.Add(Type, True)
        C.ID = ID
        C.DimensionCommand.Feat1 = Feat1
        C.DimensionCommand.Feat2 = Feat2
        Return C
    End Function

    <Fact>
    Public Sub DistanceDimension_NominalFromTheFeatures_AlongItsAxisOrInSpace_WithLowerToleranceNegative()
        ' A is at (1, 2, 3) and B is at (4, -2, 3). Along the X axis the distance is |4 - 1| = 3.
        ' In space it is sqrt(3² + 4² + 0²) = 5.
        Dim Cmds = New Application().PartPrograms.Add("t.prg").Commands
        AddPoint(Cmds, "A", 1, 2, 3)
        AddPoint(Cmds, "B", 4, -2, 3)
        Dim DX = AddDimension(Cmds, OBTYPE.OB_DIM_DISTANCE_PT_PT, "ABX", "A", "B")
        DX.DimensionCommand.AXIS = ENUM_DIM_AXISTYPE.D2_X
        DX.DimensionCommand.NOMINAL = 3.2
        DX.DimensionCommand.Plus = 0.2
        DX.DimensionCommand.Minus = 0.1
        Dim D3 = AddDimension(Cmds, OBTYPE.OB_DIM_DISTANCE_PT_PT, "ABD", "A", "B")
        D3.DimensionCommand.AXIS = ENUM_DIM_AXISTYPE.D2_D3
        Dim Gone = AddDimension(Cmds, OBTYPE.OB_DIM_DISTANCE_PT_PT, "AC", "A", "C")

        Dim CMX As New ChangeManager_DistanceDimensionCommand(DX, Cmds, ENUM_WORKPLANE.XY_WORKPLANE)
        Assert.Equal(3.0, CMX.GetCalculatedNominalsFromFeatures(), 9)
        ' Minus is set on the command as 0.1 and is read back as a lower tolerance of -0.1. The
        ' nominal stays the 3.2 set on the command, not the 3.0 taken from the features.
        Assert.Equal({3.2, 0.2, -0.1}, {CMX.Nominal, CMX.UpTol, CMX.LoTol})
        Assert.Equal("ABX B", $"{CMX.ID} {CMX.Feat2.ID}")
        Assert.Equal(5.0, New ChangeManager_DistanceDimensionCommand(D3, Cmds, ENUM_WORKPLANE.XY_WORKPLANE).GetCalculatedNominalsFromFeatures(), 9)
        ' Feature "C" is never added to the program, so the nominal calculated for AC falls back
        ' to 0.
        Assert.Equal(0.0, New ChangeManager_DistanceDimensionCommand(Gone, Cmds, ENUM_WORKPLANE.XY_WORKPLANE).GetCalculatedNominalsFromFeatures())
    End Sub

    <Fact>
    Public Sub LocationDimension_TakesTextsFromItsComments_AndTurnsNegativeCoordinatesUnderPositiveReporting()
        Dim Cmds = New Application().PartPrograms.Add("t.prg").Commands
        AddPoint(Cmds, "P", -5, 7, 0)
        Dim Options = Cmds.Add(OBTYPE.OB_OPTIONS, True)
        Dim Comment = Cmds.Add(OBTYPE.CMD_EDIT_COMMENT, True)
        ' The comment lines are separated by vbLf, and each line starts with a number. The
        ' expected T1 to T3 are the same lines without their leading number.
        Comment.CommentCommand.Comment = "1 first" & vbLf & "2 second" & vbLf & "3 third"
        Dim Start = AddDimension(Cmds, OBTYPE.OB_DIM_1D_POS_LOCATION, "LOC1", "P", "")
        Dim Feature As New ClsVWFeature(Cmds.Item("P"))

        Dim Plain As New ChangeManager_LocationDimensionCommand(Nothing, Nothing) With {.DIMENSION_START_LOCATION = Start.DimensionCommand}
        ' The start location refers to P at X = -5 and Y = 7. With positive reporting, the X
        ' multiplier becomes -1 and the Y multiplier stays 1. Without positive reporting, both
        ' multipliers stay 1.
        Dim Positive As New ChangeManager_LocationDimensionCommand(Nothing, New oPositiveReporting(Options)) With {.DIMENSION_START_LOCATION = Start.DimensionCommand}
        Assert.Equal({1, 1}, {Plain.MultiplierPosReporting_X, Plain.MultiplierPosReporting_Y})
        Assert.Equal({-1, 1}, {Positive.MultiplierPosReporting_X, Positive.MultiplierPosReporting_Y})

        ' The texts come from the comment in front of the dimension; the axis added later gives its tolerances to the feature.
        Assert.True(Feature.GetLoctionDimensionAndComments(New Common.PCDWrapper.ClsCommandWrapper(Start), Nothing, Nothing))
        Dim CM = Assert.Single(Feature.ChangeManagerLocationDimensionCommands)
        Assert.Equal({"first", "second", "third"}, {Feature.T1, Feature.T2, Feature.T3})
        ' The lower tolerance of -0.25 is stored on the new axis command as a positive Minus of
        ' 0.25. The new command also becomes the dimension's X location.
        Dim X = CM.AddMissingDimensionAxis("X", New IppDMSServiceLibraryNS.IppDMSwh.QCSingle With {.UpperTolerance = 0.4, .LowerTolerance = -0.25}, -5)
        Assert.Same(X, CM.DIMENSION_X_LOCATION)
        Assert.Equal({-5, 0.4, 0.25}, {X.NOMINAL, X.Plus, X.Minus})
        ' RefreshDimensions copies the axis onto the feature with its signs restored: UpTol 0.4
        ' and LoTol -0.25.
        Assert.True(New ChangeManager_VWFeatureInPCD(Feature, Nothing, Nothing).RefreshDimensions())
        Assert.Equal({0.4, -0.25}, {Feature.DimAxis_X.UpTol, Feature.DimAxis_X.LoTol})
    End Sub

    <Fact>
    Public Sub FeatureInPCD_SortsTheUnitsOfAFeature_AndRewritesItsCSVComment()
        Dim Cmds = New Application().PartPrograms.Add("t.prg").Commands
        ' Each unit is one group of commands. The alignment unit holds four commands, from the
        ' alignment start to its end, and only the first one is given the ID A1.
        Dim Units As New PCDCommandsClass
        Dim Alignment As New PCDCommandClass
        For Each T In {OBTYPE.OB_ALIGNMENT, OBTYPE.OB_ROT_OFFSET, OBTYPE.OB_TRANS_ALGN, OBTYPE.OB_ALIGNMENT_END}
            Alignment.Add(Cmds.Add(T, True))
        Next
        Alignment(0).ID = "A1"
        Units.Add(Alignment)
        Dim Point = AddPoint(Cmds, "P", 0, 0, 0)
        Units.Add(New PCDCommandClass From {Point})
        Dim Comment = Cmds.Add(OBTYPE.CMD_EDIT_COMMENT, True)
        ' Only the lines that start with "CSVFDS " count as CSV input lines, with that prefix
        ' removed. The OPR line is also exposed separately, and the line "other" is ignored.
        Comment.CommentCommand.Comment = "CSVFDS PT,P,0,0,0" & vbLf & "other" & vbLf & "CSVFDS OPR,O,SYM,1,P"
        Units.FidesComment = New Common.PCDWrapper.ClsCommandWrapper(Comment)
        Dim Feature As New ClsVWFeature(Point)

        ' The constructor registers itself on the feature. It splits the two units into alignment
        ' commands and feature commands and finds the last rotating alignment by its start ID.
        Dim CM As New ChangeManager_VWFeatureInPCD(Feature, Nothing, Units)
        Assert.Same(CM, Feature.CM_VWFeatureInPCD)
        Assert.Equal(2, CM.CM_VWFeatureCommands.Count)
        Assert.Equal("A1", CM.CM_AlignCmds.Aln_NominalShift.START_ALIGN.ID)
        Assert.Same(CM.CM_AlignCmds.Single(), CM.CM_VWFeatureCommands.FindAlgnCmdByID("A1"))
        Assert.Equal("A1", CM.CM_VWFeatureCommands.FindLastRotAlgnID())
        Assert.Equal("P", CM.CM_FeatCmds.PCDCmd.ID)
        Assert.Equal({"PT,P,0,0,0", "OPR,O,SYM,1,P"}, CM.CM_FidesComment.CSVInputLines)
        Assert.Equal("OPR,O,SYM,1,P", CM.CM_FidesComment.OPRInputLine)

        ' The update replaces only the CSV lines. The comment text that is not CSV, here "other",
        ' stays in the command.
        Assert.True(CM.CM_FidesComment.UpdateFidesComment(New List(Of String) From {"PT,P,1,0,0"}))
        Assert.Equal({"PT,P,1,0,0"}, CM.CM_FidesComment.CSVInputLines)
        Assert.Contains("other", Comment.CommentCommand.Comment)
    End Sub

End Class
