Imports System.Windows
Imports System.Windows.Input

Namespace Common.BasisKlassen.Messages

    ''' <summary>
    ''' Asks the listener of the main program to show a message box. The listener writes the user's choice
    ''' into MessageBoxResult, so the sender reads it once Send has returned.
    ''' </summary>
    Public Class SentMessagboxMessage
        Public Sub New()
        End Sub
        Public Sub New(_Message As String, _Caption As String, _MessageBoxButton As MessageBoxButton, _MessageBoxImage As MessageBoxImage)
            Message = _Message
            Caption = _Caption
            MessageBoxButton = _MessageBoxButton
            MessageBoxImage = _MessageBoxImage
        End Sub
        Public Property Message As String = String.Empty
        Public Property Caption As String = String.Empty
        Public Property MessageBoxButton As MessageBoxButton = MessageBoxButton.OK
        Public Property MessageBoxImage As MessageBoxImage = MessageBoxImage.None
        Public Property MessageBoxResult As MessageBoxResult = MessageBoxResult.None
    End Class

    ''' <summary>Carries a status bar state to the listener that owns the status bar.</summary>
    Public Class UpdateStatusBarMessage
        Public Sub New(_StatusBarInfo As ClsStatusBarInfo)
            StatusBarInfo = _StatusBarInfo
        End Sub
        Public Property StatusBarInfo As ClsStatusBarInfo
    End Class

    ''' <summary>Tells the listener that a timed operation has finished.</summary>
    Public Class TimeItTakesMessage
        Public Sub New(_TimeItTakes As ClsTimeItTakes)
            TimeItTakes = _TimeItTakes
        End Sub
        Public Property TimeItTakes As ClsTimeItTakes
    End Class

    ''' <summary>Result of writing a CSV file together with the features left over.</summary>
    Public Enum ENUM_IMPORT_ERRORS
        Sucessfull
        Sucessfull_With_LeftFeatures
        Failed
    End Enum

End Namespace

Namespace Common.BasisKlassen.BasisMessages

    ''' <summary>Asks the main window to show the given cursor (e.g. Cursors.Wait during a long run).</summary>
    Public Class SwitchCursor
        Public Sub New(_Cursor As Cursor)
            Cursor = _Cursor
        End Sub
        Public Property Cursor As Cursor
    End Class

End Namespace
