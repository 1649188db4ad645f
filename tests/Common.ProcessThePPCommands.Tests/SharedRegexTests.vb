Imports System.Text.RegularExpressions
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.ProcessThePPCommands.SharedRegex

Public Class SharedRegexTests

    Private Const MP As String = "AB123C45D67E89"

    ''' <summary>The VW measuring point ID and the commands named after it, as the analysis reads them.</summary>
    <Fact>
    Public Sub VWPatterns_FindThePointIDInTheCommandIDs()
        ' Dimension X of the point: the ID is found at the start, the axis follows as 15th character.
        Dim m = SharedCompiledRegex.RegexVW.Match(MP & "X")
        Assert.True(m.Success AndAlso m.Index = 0)
        Assert.Equal(MP, m.Value)
        Assert.Equal(MP, SharedCompiledRegex.RegexVWFeatureDistance.Match(MP & "X").Value.Substring(0, 14))
        Assert.False(SharedCompiledRegex.RegexVWFeatureDistance.IsMatch(MP))
        Assert.False(SharedCompiledRegex.RegexVW.IsMatch("P1"))

        ' Vector point: exactly one match at index 0, also within the pattern for ..._PO_N.
        Assert.Equal(1, SharedCompiledRegex.RegexVWFeature_PO.Matches(MP & "_PO").Count)
        Assert.False(SharedCompiledRegex.RegexVWFeature_PO.IsMatch(MP))
        Assert.True(New Regex(RegexPattern.PatternVWFeatureID_PO & "[_][N]").IsMatch(MP & "_PO_N"))

        ' Labels: the start label is _S only; the structure labels are _S, _SK and _E.
        Assert.True(SharedCompiledRegex.RegexVWFeatureLabel_S.IsMatch(MP & "_S"))
        Assert.False(SharedCompiledRegex.RegexVWFeatureLabel_S.IsMatch(MP & "_SK"))
        Assert.True(SharedCompiledRegex.RegexVWFeatureLabel_E.IsMatch(MP & "_E"))
        Assert.Equal({True, True, True, False}, {"_S", "_SK", "_E", "_PO"}.Select(Function(s) New Regex(RegexPattern.PatternVW_Label).Matches(MP & s).Count = 1))
        ' A DMIS end label is L_, the ID and _DE.
        Dim dmisEnd = "L_" & MP & "_DE"
        Assert.True(New Regex(RegexPattern.PatternVWMP_DMISFeature_Label_E).IsMatch(dmisEnd))
        Assert.False(New Regex(RegexPattern.PatternVWMP_DMISFeature_Label_B).IsMatch(dmisEnd))
    End Sub

    <Fact>
    Public Sub CustomerPatterns_MatchTypicalIDsAndComments()
        ' Lanromex dimension: the feature ID follows DIM and two digits.
        Assert.Equal("P123", SharedCompiledRegex.RegexLanromexFeature.Match("DIM01P123").Value)
        Assert.False(SharedCompiledRegex.RegexLanromexFeature.IsMatch("P123"))
        Assert.Equal(1, SharedCompiledRegex.RegexBMWFeature_PO.Matches("HOLE_1_PO").Count)
        Assert.False(SharedCompiledRegex.RegexBMWFeature_PO.IsMatch("HOLE_1"))
        Assert.Equal(1, New Regex(RegexPattern.m_PatternLanromexID_Label_GRP).Matches("P123_GRP").Count)

        ' Functional dimensions: FM with structure code; a measuring point ID is none.
        Assert.Equal(0, New Regex(RegexPattern.PatternFunktionsMass).Match("FM123A Lage").Index)
        Assert.Equal(1, New Regex(RegexPattern.PatternVWFunktionsMassCSV).Matches("FM123A").Count)
        Assert.Equal(0, New Regex(RegexPattern.PatternVWFunktionsMassCSV).Matches(MP).Count)
        Assert.Equal(1, New Regex(RegexPattern.PatternFunktionsMassJALRALIX).Matches("FM123A_LAGE").Count)
        Assert.True(New Regex(RegexPattern.PatternDistanz).IsMatch("D2"))

        ' RPS comment: the identifier starts the three parts; the axis code names the aligned axes.
        Dim comment = "Aufnahme RPS_23_Fxz"
        Dim id = New Regex(RegexPattern.RPSIndentifier).Match(comment)
        Assert.Equal({"RPS", "23", "Fxz"}, comment.Substring(id.Index).Split("_"c))
        Assert.Equal({"Fxz"}, New Regex(RegexPattern.RPSMainAlignAxis).Matches(comment).Cast(Of Match).Select(Function(x) x.Value))
    End Sub

End Class
