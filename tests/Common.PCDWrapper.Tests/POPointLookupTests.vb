Imports Common.CommonEnumerations
Imports Common.PCDWrapper.SharedClasses
Imports PCDLRN

''' <summary>The PO points the vector point writer leaves in a program are found again by the feature ID and company.</summary>
Public Class POPointLookupTests

    Private Shared Function NewCommands() As Commands
        Return New PCDLRN.Application().PartPrograms.Add("C:\Programs\PO.PRG").Commands
    End Function

    <Fact>
    Public Sub VectorPoint_IsFoundUnderTheNameItsWriterGivesItForTheCompany()
        Dim cmds = NewCommands()
        ' These IDs carry the suffixes _PO, _PO_N and _X1, and one of them has a leading
        ' underscore.
        For Each sID In {"L1_PO", "L2_PO_N", "_L3", "L4_PO", "L5_X1"}
            cmds.Add(OBTYPE.VECPT, True).ID = sID
        Next
        Assert.Equal("L1_PO", ClsGiveMe.VectorPointCommandFromPP(cmds, "L1", ENUM_COMPANIES.TELRILIN).ID)
        Assert.Equal("L2_PO_N", ClsGiveMe.VectorPointCommandFromPP(cmds, "L2", ENUM_COMPANIES.TELRILIN).ID)
        Assert.Equal("_L3", ClsGiveMe.VectorPointCommandFromPP(cmds, "L3", ENUM_COMPANIES.MERCEDES).ID)
        ' The underscored name is found for the company on the line above but not for this one.
        Assert.Null(ClsGiveMe.VectorPointCommandFromPP(cmds, "L3", ENUM_COMPANIES.TELRILIN))
        ' MBG's own name is "_L4"; the vector point writer names it "L4_PO".
        Assert.Equal("L4_PO", ClsGiveMe.VectorPointCommandFromPP(cmds, "L4", ENUM_COMPANIES.MBG).ID)
        ' An ID with an _X1 suffix is also taken as the feature's point.
        Assert.Equal("L5_X1", ClsGiveMe.VectorPointCommandFromPP(cmds, "L5", ENUM_COMPANIES.TELRILIN).ID)
    End Sub

    <Fact>
    Public Sub Replace_FeatureWrittenBesideItsPOPoint_TheLookupStillGivesThePOPoint()
        Dim cmds = NewCommands()
        cmds.Add(OBTYPE.VECPT, True).ID = "L1_PO"
        cmds.Add(OBTYPE.VECPT, True).ID = "L1"
        ' While both exist, the _PO point wins over the command with the plain feature ID; only
        ' after it is removed is the plain one returned.
        Assert.Equal("L1_PO", ClsGiveMe.VectorPointCommandFromPP(cmds, "L1", ENUM_COMPANIES.TELRILIN).ID)
        cmds.Item("L1_PO").Remove()
        Assert.Equal("L1", ClsGiveMe.VectorPointCommandFromPP(cmds, "L1", ENUM_COMPANIES.TELRILIN).ID)
    End Sub

    <Fact>
    Public Sub ReplaceWork_FindsASettingPointAndAnUnderscoredPOPointByTheFeatureID()
        Dim cmds = NewCommands()
        cmds.Add(OBTYPE.VECPT, True).ID = "L2_PO_N"
        cmds.Add(OBTYPE.VECPT, True).ID = "_L3"
        ' No company is given here, and both the _PO_N form and the underscored form are found.
        Assert.Equal("L2_PO_N", Common.PCDWrapper.ClsCommandsWrapper.FindCmdInstanceOfPOPunktByIDAndPositionCursorBehind(cmds, "L2").ID)
        Assert.Equal("_L3", Common.PCDWrapper.ClsCommandsWrapper.FindCmdInstanceOfPOPunktByIDAndPositionCursorBehind(cmds, "L3").ID)
    End Sub

End Class
