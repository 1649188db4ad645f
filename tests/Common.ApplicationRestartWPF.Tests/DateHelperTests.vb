Public Class DateHelperTests

    <Fact>
    Public Sub FormatTimeSpan_PadsEachPartToTwoDigitsAndDropsDays()
        Assert.Equal("01:05:09", Common.ApplicationRestartWPF.DateHelper.FormatTimeSpan(New TimeSpan(1, 5, 9)))
        Assert.Equal("02:00:00", Common.ApplicationRestartWPF.DateHelper.FormatTimeSpan(New TimeSpan(1, 2, 0, 0)))
    End Sub

End Class
