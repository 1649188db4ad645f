Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.PCDConnect.ViewModel

Namespace Common.Presentation.StatusBarViewModel

    ''' <summary>Base of the status bar parts: change notification.</summary>
    Public MustInherit Class ClsStatusBarPartPresenter
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub SetValue(Of T)(ByRef member As T, val As T, <CallerMemberName> Optional propertyName As String = Nothing)
            If EqualityComparer(Of T).Default.Equals(member, val) Then Return
            member = val
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>A text field of the status bar.</summary>
    Public Class ClsStatusBarItemPresenter
        Inherits ClsStatusBarPartPresenter

        Private _Text As String = String.Empty
        Private _Visibility As Visibility = Visibility.Visible

        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                SetValue(_Text, If(value, String.Empty))
            End Set
        End Property

        Public Property Visibility As Visibility
            Get
                Return _Visibility
            End Get
            Set(value As Visibility)
                SetValue(_Visibility, value)
            End Set
        End Property
    End Class

    ''' <summary>A progress bar of the status bar.</summary>
    Public Class ClsProgressBarPresenter
        Inherits ClsStatusBarPartPresenter

        Private _Value As String = "0"
        Private _Minimum As Double
        Private _Maximum As Double = 100
        Private _IsIndeterminate As Boolean
        Private _Text As String = String.Empty
        Private _Visibility As Visibility = Visibility.Hidden

        Public Sub New()
        End Sub

        ''' <summary>A visible bar showing the report: value, maximum, text (progress message, else message).</summary>
        Public Sub New(_Info As ClsStatusBarInfo)
            Value = _Info.Value
            Maximum = _Info.PGBMaximum
            IsIndeterminate = _Info.IsIndeterminate
            Text = If(String.IsNullOrEmpty(_Info.ProgressMessage), _Info.Message, _Info.ProgressMessage)
            Visibility = Visibility.Visible
        End Sub

        ''' <summary>The bar position as text of a number, as the callers set it; the view binding reads it as the bar's value.</summary>
        Public Property Value As String
            Get
                Return _Value
            End Get
            Set(value As String)
                SetValue(_Value, value)
            End Set
        End Property

        Public Property Minimum As Double
            Get
                Return _Minimum
            End Get
            Set(value As Double)
                SetValue(_Minimum, value)
            End Set
        End Property

        Public Property Maximum As Double
            Get
                Return _Maximum
            End Get
            Set(value As Double)
                SetValue(_Maximum, value)
            End Set
        End Property

        Public Property IsIndeterminate As Boolean
            Get
                Return _IsIndeterminate
            End Get
            Set(value As Boolean)
                SetValue(_IsIndeterminate, value)
            End Set
        End Property

        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                SetValue(_Text, If(value, String.Empty))
            End Set
        End Property

        Public Property Visibility As Visibility
            Get
                Return _Visibility
            End Get
            Set(value As Visibility)
                SetValue(_Visibility, value)
            End Set
        End Property

        ''' <summary>Back to an empty bar: value 0 of 100, determinate, no text (the visibility stays).</summary>
        Public Sub Reset()
            Value = 0
            Maximum = 100
            IsIndeterminate = False
            Text = String.Empty
        End Sub
    End Class

    ''' <summary>
    ''' The status bar of the main window: the main activity, the progress text, two progress bars, a
    ''' timer text and the cancel button, which cancels the running operation's CancellationTokenSource.
    ''' </summary>
    Public Class ClsStatusBarPresenter
        Inherits ClsStatusBarPartPresenter

        Private _ProgressBarTwo As New ClsProgressBarPresenter
        Private _StatusBarItem1Visibility As Visibility = Visibility.Visible
        Private _CancellationTokenSource As CancellationTokenSource

        Public Sub New(_VM_PCD As ViewModel_PCDConnect)
            VM_PCD = _VM_PCD
            Command_Abbruch = New Common.BasisKlassen.RelayCommand.RelayCommand(
                Sub(o) CancellationTokenSource?.Cancel(),
                Function(o) CancellationTokenSource IsNot Nothing AndAlso Not CancellationTokenSource.IsCancellationRequested)
        End Sub

        ''' <summary>The connection to the host the status bar belongs to.</summary>
        Public ReadOnly Property VM_PCD As ViewModel_PCDConnect

        Public ReadOnly Property Hauptaktivität As New ClsStatusBarItemPresenter
        Public ReadOnly Property Progress As New ClsStatusBarItemPresenter
        Public ReadOnly Property Timer As New ClsStatusBarItemPresenter
        Public ReadOnly Property ProgressBar As New ClsProgressBarPresenter

        Public Property ProgressBarTwo As ClsProgressBarPresenter
            Get
                Return _ProgressBarTwo
            End Get
            Set(value As ClsProgressBarPresenter)
                SetValue(_ProgressBarTwo, value)
            End Set
        End Property

        Public Property StatusBarItem1Visibility As Visibility
            Get
                Return _StatusBarItem1Visibility
            End Get
            Set(value As Visibility)
                SetValue(_StatusBarItem1Visibility, value)
            End Set
        End Property

        ''' <summary>The running operation's cancellation; Nothing when nothing can be cancelled.</summary>
        Public Property CancellationTokenSource As CancellationTokenSource
            Get
                Return _CancellationTokenSource
            End Get
            Set(value As CancellationTokenSource)
                SetValue(_CancellationTokenSource, value)
            End Set
        End Property

        ''' <summary>Cancels the running operation.</summary>
        Public ReadOnly Property Command_Abbruch As Common.BasisKlassen.RelayCommand.RelayCommand

        ''' <summary>The main activity from a report: its Hauptaktivität, else its Text, else its Message.</summary>
        Public Sub UpdateHauptaktivität(_Info As ClsStatusBarInfo)
            If _Info Is Nothing Then Return
            Hauptaktivität.Text = FirstText(_Info.Hauptaktivität, _Info.Text, _Info.Message)
        End Sub

        ''' <summary>
        ''' The main bar from a report: indeterminate or value of maximum, and the progress text (its
        ''' ProgressMessage, else its Message when the activity came from elsewhere).
        ''' </summary>
        Public Sub UpdateProgressBarOne(_Info As ClsStatusBarInfo)
            If _Info Is Nothing Then Return
            ProgressBar.Visibility = Visibility.Visible
            ProgressBar.IsIndeterminate = _Info.IsIndeterminate
            If _Info.IsIndeterminate Then Return
            If _Info.PGBMaximum > 0 Then ProgressBar.Maximum = _Info.PGBMaximum
            ProgressBar.Value = _Info.Value
            Dim activityFromMessage As Boolean = String.IsNullOrEmpty(_Info.Hauptaktivität) AndAlso String.IsNullOrEmpty(_Info.Text)
            Progress.Text = If(Not String.IsNullOrEmpty(_Info.ProgressMessage), _Info.ProgressMessage, If(activityFromMessage, String.Empty, _Info.Message))
            Progress.Visibility = Visibility.Visible
        End Sub

        ''' <summary>The second bar from its part of a report.</summary>
        Public Sub UpdateProgressBarTwo(_Info As ClsProgressbarInfo)
            If _Info Is Nothing Then Return
            If ProgressBarTwo Is Nothing Then ProgressBarTwo = New ClsProgressBarPresenter
            With ProgressBarTwo
                .Visibility = _Info.Visibility
                .IsIndeterminate = _Info.IsIndeterminate
                .Maximum = _Info.Maximum
                .Value = _Info.Value
                .Text = _Info.Text
            End With
        End Sub

        Private Shared Function FirstText(ParamArray _Texts As String()) As String
            Return If(_Texts.FirstOrDefault(Function(t) Not String.IsNullOrEmpty(t)), String.Empty)
        End Function

    End Class

End Namespace
