Imports System.Windows

Public Class DateHelper

    Public Shared Function GetDateAndTime() As String
        ' The result begins with this single space, followed by the date in the current culture's
        ' short date pattern and the time in its long time pattern.
        Const sZero As String = " "

        Return sZero & Date.Now.ToLocalTime.ToShortDateString & " " & Date.Now.ToLocalTime.ToLongTimeString
    End Function

    Public Shared Function GetTime() As String
        Const sZero As String = " "

        ' Same leading space, followed only by the culture's long time pattern.
        Return sZero & Date.Now.ToLocalTime.ToLongTimeString
    End Function

    ''' <summary>
    ''' Each part is padded to two digits, so 1 h 5 min 9 s gives "01:05:09". Days are dropped.
    ''' </summary>
    Public Shared Function FormatTimeSpan(ByVal Timespan As TimeSpan) As String
        ' Hours, Minutes and Seconds are components rather than totals, so 90 seconds gives
        ' "00:01:30".
        Dim sZeroHours As String = Timespan.Hours.ToString.PadLeft(2, "0"c)
        Dim sZeroMinutes As String = Timespan.Minutes.ToString.PadLeft(2, "0"c)
        Dim sZeroSeconds As String = Timespan.Seconds.ToString.PadLeft(2, "0"c)

        Return String.Format("{0}:{1}:{2}", sZeroHours, sZeroMinutes, sZeroSeconds)
    End Function

    Public Shared Function GetFormattedTimeSpan(_DateTimeBefore As Date) As String
        Dim sFormattedResult As String
        ' A moment later than now gives a negative span, and the custom format below prints it
        ' without a minus sign.
        Dim TimeSpan As TimeSpan = Now - _DateTimeBefore
        ' "hh" is the hours component, 0 to 23, so 25 hours shows as "01:00:00".
        sFormattedResult = TimeSpan.ToString("hh\:mm\:ss")
        Return sFormattedResult
    End Function

    Public Shared Function GetFormattedTime() As String
        Dim sFormattedResult As String
        ' Time of day is always under 24 hours, so "hh" shows it in full, e.g. 9:05:07 gives
        ' "09:05:07".
        Dim TimeSpan As TimeSpan = Now.TimeOfDay
        sFormattedResult = TimeSpan.ToString("hh\:mm\:ss")
        Return sFormattedResult
    End Function


End Class
