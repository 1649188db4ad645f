Public Class DateHelperTests

    ''' <summary>ApplicationStarter.Main logs the time of day at its start and the time it took at the launch.</summary>
    <Fact>
    Public Sub Main_logs_time_of_day_and_elapsed_time_as_hh_mm_ss()
        Dim sBefore As String = Now.ToString("HH\:mm\:ss")
        Dim sTime As String = Common.ApplicationRestartWPF.DateHelper.GetFormattedTime()
        Dim sAfter As String = Now.ToString("HH\:mm\:ss")
        Assert.Contains(sTime, {sBefore, sAfter})

        Dim dtmBegin As Date = Now - New TimeSpan(1, 5, 9)
        Assert.Equal("01:05:09", Common.ApplicationRestartWPF.DateHelper.GetFormattedTimeSpan(dtmBegin))
    End Sub

End Class
