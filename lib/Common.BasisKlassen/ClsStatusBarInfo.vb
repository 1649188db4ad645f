Imports System.ComponentModel
Imports System.Windows

Namespace Common.BasisKlassen

    ''' <summary>State of one progress bar of the status bar.</summary>
    Public Class ClsProgressbarInfo
        Public Property Value As Integer
        Public Property Maximum As Integer
        Public Property Text As String = String.Empty
        Public Property IsIndeterminate As Boolean
        Public Property Visibility As Visibility = Visibility.Collapsed
    End Class

    ''' <summary>
    ''' Progress report sent from a worker to the status bar: main activity text, value and maximum of
    ''' the main bar, an optional second bar, and any object the receiver needs.
    ''' </summary>
    Public Class ClsStatusBarInfo

        Public Enum ENUM_PROGRESSBAR
            DefaultWert
            ONE
            TWO
            PROGRESSBAR_ONE = ONE
            PROGRESSBAR_TWO = TWO
        End Enum

        Private _LastReportedStep As Integer = -1

        ''' <param name="_PGBMaximum">Maximum of the main bar.</param>
        ''' <param name="_HasAllDefined">True when the report carries a complete state the receiver may apply.</param>
        ''' <param name="_IsIndeterminate">True when the count is unknown.</param>
        Public Sub New(Optional _PGBMaximum As Integer = 0, Optional _HasAllDefined As Boolean = False, Optional _IsIndeterminate As Boolean = False)
            PGBMaximum = _PGBMaximum
            HasAllDefined = _HasAllDefined
            IsIndeterminate = _IsIndeterminate
        End Sub

        Public Property Message As String = String.Empty
        ''' <summary>Fixed part of the activity text that stays while Message changes from step to step.</summary>
        Public Property MessageFix As String = String.Empty
        Public Property ProgressMessage As String = String.Empty
        Public Property Text As String = String.Empty
        Public Property Hauptaktivität As String = String.Empty
        Public Property PGBMaximum As Integer
        Public Property Value As Integer
        Public Property IsIndeterminate As Boolean
        Public Property HasAllDefined As Boolean
        Public Property AnyKindOfObject As Object
        Public Property ForProgressbar As ENUM_PROGRESSBAR = ENUM_PROGRESSBAR.DefaultWert
        Public Property ProgressbarOne As New ClsProgressbarInfo
        Public Property ProgressbarTwo As New ClsProgressbarInfo
        Public Property Two_IsActive As Boolean
        Public Property Two_Maximum As Integer
        Public Property Two_Value As Integer
        Public Property Two_Text As String = String.Empty

        ''' <summary>Number of updates a run of steps is reduced to; smaller runs report every step.</summary>
        Public Property UpdateSteps As Integer = 100

        ''' <summary>
        ''' Sets Value and PGBMaximum and reports the absolute step number when the step starts a new
        ''' update interval (one hundredth of the run), and always for the first and the last step.
        ''' </summary>
        Public Sub ReportProgressAbsoluteInUpdateInterval(_AsyncWorker As BackgroundWorker, _i As Integer, _iMax As Integer)
            If SetStep(_i, _iMax) AndAlso _AsyncWorker IsNot Nothing AndAlso _AsyncWorker.WorkerReportsProgress Then _AsyncWorker.ReportProgress(_i, Me)
        End Sub

        Public Sub ReportProgressAbsoluteInUpdateInterval(_Progress As IProgress(Of ClsStatusBarInfo), _i As Integer, _iMax As Integer)
            If SetStep(_i, _iMax) AndAlso _Progress IsNot Nothing Then _Progress.Report(Me)
        End Sub

        ''' <summary>Reports step <paramref name="_i"/> of <paramref name="_iMax"/> as a percentage (0-100);
        ''' with <paramref name="_OnlyIfChanged"/> only when the percentage differs from the last one reported.</summary>
        Public Sub ReportProgressInPercentage(_AsyncWorker As BackgroundWorker, _i As Integer, _iMax As Integer, Optional _OnlyIfChanged As Boolean = False)
            Value = _i
            PGBMaximum = _iMax
            Dim percent As Integer = If(_iMax > 0, CInt(System.Math.Min(100, System.Math.Max(0, 100.0 * _i / _iMax))), 0)
            If _OnlyIfChanged AndAlso percent = _LastReportedStep Then Exit Sub
            _LastReportedStep = percent
            If _AsyncWorker IsNot Nothing AndAlso _AsyncWorker.WorkerReportsProgress Then _AsyncWorker.ReportProgress(percent, Me)
        End Sub

        ''' <summary>Milliseconds one step took on average so far (elapsed time / Value); 0 before the first step.</summary>
        Public Function CalcExpectedMillisecondsPerStep(_Elapsed As TimeSpan) As Integer
            If Value <= 0 Then Return 0
            Return CInt(_Elapsed.TotalMilliseconds / Value)
        End Function

        ''' <summary>Stores the step and tells whether it is due for a report.</summary>
        Private Function SetStep(_i As Integer, _iMax As Integer) As Boolean
            Value = _i
            PGBMaximum = _iMax
            Dim interval As Integer = System.Math.Max(1, _iMax \ System.Math.Max(1, UpdateSteps))
            Dim stepNo As Integer = _i \ interval
            Dim due As Boolean = _i <= 1 OrElse _i >= _iMax OrElse stepNo <> _LastReportedStep
            If due Then _LastReportedStep = stepNo
            Return due
        End Function

    End Class

End Namespace
