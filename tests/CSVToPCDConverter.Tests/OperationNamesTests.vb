Imports Common.CommonEnumerations
Imports CSVConverter.Common

''' <summary>The operation names the callers pass carry the value whose branch in the worker handles them.</summary>
Public Class OperationNamesTests

    ''' <summary>
    ''' GetNames returns aliases as separate names, and Parse maps each one back to its value, so
    ''' every name sharing _Value is kept. Sorting makes the result independent of declaration
    ''' order.
    ''' </summary>
    Private Shared Function NamesOf(_Value As ENUM_OPERATION) As String()
        Return [Enum].GetNames(GetType(ENUM_OPERATION)).Where(Function(n) [Enum].Parse(GetType(ENUM_OPERATION), n).Equals(_Value)).OrderBy(Function(n) n).ToArray()
    End Function

    <Fact>
    Public Sub ReplacePOPoints_EachCallersNameIsAnOperationTheReplaceAndExamineBranchesHandle()
        ' Each pair proves that the two names are one value. For example, a caller passing
        ' MEASUREMENT_ROUTINE reaches the same branch as MoveTo.
        Assert.Equal({"MEASUREMENT_ROUTINE", "MoveTo"}, NamesOf(ENUM_OPERATION.MoveTo))
        Assert.Equal({"CNC_FEATURES_AND_ALIGNMENT", "Updating"}, NamesOf(ENUM_OPERATION.Updating))
        Assert.Equal({"HAUPT_FEATURE_REPLACE_BESTFIT", "WRITE_ALIGNMEMT"}, NamesOf(ENUM_OPERATION.HAUPT_FEATURE_REPLACE_BESTFIT))
        Assert.Equal({"Add2IsFictius", "Analyze", "Replace_Popunkt_By_Feature_At_EINSTELLPUNKT"}, NamesOf(ENUM_OPERATION.Add2IsFictius))
    End Sub

    <Fact>
    Public Sub UndoAddedCommands_TheWritesStartAndEndAreTheWorkspacesRecordAndIdleOperations()
        Assert.Equal({"SKB_FILE", "WRITE_TO_PCD"}, NamesOf(ENUM_OPERATION.SKB_FILE))
        Assert.Equal({"NONE", "Ready"}, NamesOf(ENUM_OPERATION.Ready))
    End Sub

    <Fact>
    Public Sub VerifyAll_BothCallersNamesAreOperation4AndNoOtherNameIs()
        ' The value is chosen by its number. Exactly these two names map to 4.
        Assert.Equal({"Verify_All", "VerifyAll"}, NamesOf(CType(4, ENUM_OPERATION)))
    End Sub

    <Fact>
    Public Sub ALGIterationWrite_TakesTheBranchThatAddsSettingPointsToTheAlignmentInTheProgram()
        ' Both members belong to one enum, so equality compares their underlying values and proves
        ' the two names are aliases.
        Assert.Equal(ENUM_EINSTELLPUNKTE_SCHREIBEN.An_Vorhandener_Ausrichtung_In_PP, ENUM_EINSTELLPUNKTE_SCHREIBEN.OnlyOnNonAlignmentFeatures)
    End Sub

End Class
