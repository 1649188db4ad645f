Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Threading

Namespace Common.MTObservableCollection

    ''' <summary>
    ''' ObservableCollection that may be changed from any thread: its change notifications are raised on
    ''' the synchronization context of the thread that created it (the UI thread for collections shown in
    ''' views), so bound views are always told on their own thread. Without such a context, or when the
    ''' change happens on that context already, they are raised directly.
    ''' </summary>
    Public Class MTObservableCollection(Of T)
        Inherits ObservableCollection(Of T)

        Private ReadOnly _Context As SynchronizationContext = SynchronizationContext.Current
        Private ReadOnly _OwnerThreadId As Integer = Thread.CurrentThread.ManagedThreadId
        Private _IsModified As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>Marks the content as changed against its source (e.g. the program it was read from).</summary>
        Public Property IsModified As Boolean
            Get
                Return _IsModified
            End Get
            Set(value As Boolean)
                If _IsModified = value Then Exit Property
                _IsModified = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsModified)))
            End Set
        End Property

        Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
            If IsOnOwnContext() Then
                MyBase.OnCollectionChanged(e)
            Else
                _Context.Send(Sub(state) MyBase.OnCollectionChanged(e), Nothing)
            End If
        End Sub

        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            If IsOnOwnContext() Then
                MyBase.OnPropertyChanged(e)
            Else
                _Context.Send(Sub(state) MyBase.OnPropertyChanged(e), Nothing)
            End If
        End Sub

        Private Function IsOnOwnContext() As Boolean
            Return _Context Is Nothing OrElse Thread.CurrentThread.ManagedThreadId = _OwnerThreadId
        End Function

    End Class

    ''' <summary>Grouping of the feature list in the BMW view.</summary>
    Public Enum ENUM_FILTER_BMW
        AUS
        DATEI
        FEATURE_TYPE
        MESSPROGRAMM
        ANTASTRICHTUNG
        AUSRICHTUNG
        BEREICH
        BYCOLOR
        PCDFEATURETYPE
    End Enum

    ''' <summary>How the next change of the selection marks features.</summary>
    Public Enum ENUM_MARKMODE
        UNKNOW
        MARK_SELECTED
    End Enum

End Namespace
