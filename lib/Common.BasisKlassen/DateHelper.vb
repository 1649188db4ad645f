Namespace Common.BasisKlassen

    ''' <summary>
    ''' Time stamps for traces and the timing list: both give "hh:mm:ss" (hours 0-23, days dropped).
    ''' </summary>
    Public Class DateHelper

        ''' <summary>Time of day now, e.g. "14:05:09".</summary>
        Public Shared Function GetFormattedTime() As String
            Return Now.TimeOfDay.ToString("hh\:mm\:ss")
        End Function

        ''' <summary>Time passed since <paramref name="_DateTimeBefore"/>, e.g. "00:01:30".</summary>
        Public Shared Function GetFormattedTimeSpan(_DateTimeBefore As Date) As String
            Return (Now - _DateTimeBefore).ToString("hh\:mm\:ss")
        End Function

    End Class

End Namespace
