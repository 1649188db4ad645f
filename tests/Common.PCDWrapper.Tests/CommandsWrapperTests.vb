Imports System.Threading
Imports PCDLRN

''' <summary>Reading a part program into wrappers and finding its commands again through their identity.</summary>
Public Class CommandsWrapperTests

    ''' <summary>A program: its start-up alignment, comment, label L1, a group G1 holding feature F1, the feature F2.</summary>
    Private Shared Function NewProgram(ByRef _Cmds As Commands) As PartProgram
        Dim app As New PCDLRN.Application()
        Dim pp = app.PartPrograms.Add("C:\Programs\Test.PRG")
        _Cmds = pp.Commands
        ' The two commands the new program already holds come before this comment, so it is
        ' Item(3), with Item counting from 1.
        _Cmds.Add(OBTYPE.PCD_OB_COM, True).CommentCommand.SetLine(1, "FIDES header")
        _Cmds.Add(OBTYPE.LABEL, True).ID = "L1"
        _Cmds.Add(OBTYPE.CMD_EDIT_BEGIN_GROUP, True).ID = "G1"
        _Cmds.Add(OBTYPE.VECPT, True).ID = "F1"
        _Cmds.Add(OBTYPE.CMD_EDIT_END_GROUP, True)
        _Cmds.Add(OBTYPE.VECPT, True).ID = "F2"
        Return pp
    End Function

    <Fact>
    Public Sub WrappedCommand_IsFoundAgainByItsUid_AfterTheProgramChanged()
        Dim cmds As Commands = Nothing
        Dim pp = NewProgram(cmds)
        Dim wrapped = Common.PCDWrapper.ClsCommandsWrapper.CreateAsync(pp, Nothing, CancellationToken.None).Result

        Assert.Equal({"STARTUP", "", "", "L1", "G1", "F1", "", "F2"}, wrapped.Select(Function(w) w.ID).ToArray())
        Assert.Equal({0, 1, 2, 3, 4, 5, 6, 7}, wrapped.Select(Function(w) w.I).ToArray())
        ' F1 lies between G1 and its end and F2 lies behind that end, so of the two only F1
        ' belongs to a group.
        Assert.Equal("G1", wrapped(5).BelongingGroup)
        Assert.Equal("", wrapped(7).BelongingGroup)
        ' Of the wrapped commands only the label enters the label list.
        Assert.Equal({"L1"}, wrapped.LabelListWrapped.Select(Function(w) w.ID).ToArray())

        ' Commands inserted in front move F1 back; its identity still finds it.
        Dim uidF1 = wrapped(5).Uid
        cmds.InsertionPointAfter(Nothing)
        ' NEW goes in as Item(2), which moves F1 from Item(6) to Item(7), the one-based IndexInPP
        ' asserted below.
        cmds.InsertionPointAfter(cmds.Item(1))
        cmds.Add(OBTYPE.LABEL, True).ID = "NEW"
        Assert.Equal("F1", uidF1.FindCommandFromUid().ID)
        Assert.Equal(7, uidF1.IndexInPP)
        Assert.True(uidF1.Equals(New Common.PCDWrapper.ClsUID(cmds.Item("F1"))))
        ' The identity compares equal through Equals and through the = and <> operators alike.
        Assert.True(uidF1 = New Common.PCDWrapper.ClsUID(cmds.Item("F1")) AndAlso uidF1 <> New Common.PCDWrapper.ClsUID(cmds.Item("F2")))

        ' The cursor behind F1: the next command follows it; above F1: the next one precedes it.
        uidF1.FindCommandAndPositionCursorBehindIt()
        cmds.Add(OBTYPE.LABEL, True).ID = "BEHIND"
        uidF1.FindCommandAndPositionCursorAboveIt()
        cmds.Add(OBTYPE.LABEL, True).ID = "ABOVE"
        ' BEHIND went in at 8, behind F1; ABOVE then went in at 7, which pushed F1 to 8 and BEHIND
        ' to 9.
        Assert.Equal({"G1", "ABOVE", "F1", "BEHIND"}, Enumerable.Range(6, 4).Select(Function(n) cmds.Item(n).ID).ToArray())

        ' Once F1 is removed its identity finds nothing.
        Assert.True(uidF1.Remove())
        Assert.Null(uidF1.FindCommandFromUid())
        ' With the command gone, IndexInPP is Nothing rather than an old position.
        Assert.Null(uidF1.IndexInPP)
    End Sub

    <Fact>
    Public Sub ReadingTheOpenPrograms_TheActiveProgramsWrapperHoldsItsCommands()
        Dim cmds As Commands = Nothing
        Dim pp = NewProgram(cmds)
        ' As ClsEinlesenMessprogramm wraps the open programs: not asking for every program's commands.
        Dim wrapped = Common.PCDWrapper.ClsPPsWrapper.CreateAsync(False, pp.Parent, Nothing, CancellationToken.None).Result
        Assert.Equal("F2", wrapped.WrappedPPList.Single().WrappedCommands.Last().ID)
    End Sub

    <Fact>
    Public Sub Group_EndIsFoundOverNestedGroups_AndDeleteRemovesTheWholeGroup()
        Dim cmds As Commands = Nothing
        NewProgram(cmds)
        ' A second group nested in G1, behind F1.
        cmds.InsertionPointAfter(cmds.Item("F1"))
        cmds.Add(OBTYPE.CMD_EDIT_BEGIN_GROUP, True).ID = "G2"
        cmds.Add(OBTYPE.CMD_EDIT_END_GROUP, True).ID = "G2_END"
        ' After G2 and G2_END at 7 and 8, Item(9) is the end of G1.
        Dim outerEnd = cmds.Item(9)

        Dim uidG1 As New Common.PCDWrapper.ClsUID(cmds.Item("G1"))
        ' The search has to pass G2_END, the nearer group end, and stop at the end of the outer
        ' group.
        Assert.True(uidG1.Group.FindEndGroupUid().Equals(New Common.PCDWrapper.ClsUID(outerEnd)))

        Assert.True(uidG1.DeleteGroup())
        ' Everything from the begin at 5 through the end at 9 is gone, F1 and the nested group
        ' included.
        Assert.Equal({"STARTUP", "", "", "L1", "F2"}, Enumerable.Range(1, cmds.Count).Select(Function(n) cmds.Item(n).ID).ToArray())
    End Sub

    <Fact>
    Public Sub CommandWrapper_ReadsAndWritesFieldsAndCommentOfItsCommand()
        Dim cmds As Commands = Nothing
        NewProgram(cmds)
        Dim f2 As New Common.PCDWrapper.ClsCommandWrapper(cmds.Item("F2"), cmds)
        ' REF_ID index 1 of F2 now names F1; GetText without an index reads that same first entry,
        ' and the constructed feature lists it as its reference.
        f2.PutText("F1", ENUM_FIELD_TYPES.REF_ID, 1)
        f2.SetToggleString(2, ENUM_FIELD_TYPES.FT_HIDE_NOT)
        Assert.Equal("F1", cmds.Item("F2").GetText(ENUM_FIELD_TYPES.REF_ID, 1))
        Assert.Equal("F1", f2.GetText(ENUM_FIELD_TYPES.REF_ID))
        Assert.Equal(2, f2.GetToggleValue(ENUM_FIELD_TYPES.FT_HIDE_NOT))
        Assert.Equal({"F1"}, f2.WFeature.WConstructedFeature.ReferencedFeatures)
        ' F2 is a feature, so it has no comment wrapper.
        Assert.Null(f2.WComment)

        ' A comment's text is its lines joined with LF; a shorter text leaves no old lines behind.
        Dim comment = New Common.PCDWrapper.ClsCommandWrapper(cmds.Item(3), cmds).WComment
        ' The header text written by NewProgram makes IsFidesComment true; once the comment is
        ' overwritten with x it is false.
        Assert.True(comment.IsFidesComment)
        comment.Comment = "a" & vbLf & "b" & vbLf & "c"
        Assert.Equal("b", cmds.Item(3).CommentCommand.GetLine(2))
        comment.Comment = "x"
        Assert.Equal("x", comment.Comment)
        Assert.False(comment.IsFidesComment)
    End Sub

    <Fact>
    Public Sub ReadAreas_SplitPositionsOneToCountIntoNearlyEqualParts()
        Dim areas = Common.PCDWrapper.ClsReadArea.CreateReadAreas(10, 3)
        ' 10 positions in 3 parts: 10 = 3 * 3 + 1, and the extra position goes to the first part,
        ' giving 4, 3 and 3.
        Assert.Equal({"1-4", "5-7", "8-10"}, areas.Select(Function(a) a.ToString()).ToArray())
        ' With more parts than positions, each position gets a part of its own and no empty parts
        ' appear.
        Assert.Equal({"1-1", "2-2"}, Common.PCDWrapper.ClsReadArea.CreateReadAreas(2, 5).Select(Function(a) a.ToString()).ToArray())
        Assert.Empty(Common.PCDWrapper.ClsReadArea.CreateReadAreas(0, 3))
        ' Zero parts still gives one part holding all positions.
        Assert.Equal({"1-3"}, Common.PCDWrapper.ClsReadArea.CreateReadAreas(3, 0).Select(Function(a) a.ToString()).ToArray())
    End Sub

End Class
