''' <summary>
''' The program's message box: same arguments and results as System.Windows.MessageBox, shown in
''' the program's own window (CustomMessageBoxWindow). May be called from any thread; the box is
''' shown on the UI thread of the application.
''' </summary>
Public NotInheritable Class CustomMessageBox

    Private Sub New()
    End Sub

    Public Shared Function Show(messageBoxText As String,
                                Optional caption As String = "",
                                Optional button As MessageBoxButton = MessageBoxButton.OK,
                                Optional icon As MessageBoxImage = MessageBoxImage.None,
                                Optional defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
        Return Show(Nothing, messageBoxText, caption, button, icon, defaultResult)
    End Function

    ''' <summary>
    ''' Shows the box modal to owner; without an owner, modal to the application's active window.
    ''' </summary>
    Public Shared Function Show(owner As Window,
                                messageBoxText As String,
                                Optional caption As String = "",
                                Optional button As MessageBoxButton = MessageBoxButton.OK,
                                Optional icon As MessageBoxImage = MessageBoxImage.None,
                                Optional defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
        Return ShowCore(owner, messageBoxText, caption, button, icon, defaultResult, Nothing)
    End Function

    ''' <summary>
    ''' As Show, with the window's background painted in the given brush (e.g. a colour that marks
    ''' the kind of message); Nothing keeps the normal background.
    ''' </summary>
    Public Shared Function Show(messageBoxText As String,
                                caption As String,
                                button As MessageBoxButton,
                                icon As MessageBoxImage,
                                background As Media.Brush) As MessageBoxResult
        Return ShowCore(Nothing, messageBoxText, caption, button, icon, MessageBoxResult.None, background)
    End Function

    Private Shared Function ShowCore(owner As Window, messageBoxText As String, caption As String, button As MessageBoxButton,
                                     icon As MessageBoxImage, defaultResult As MessageBoxResult, background As Media.Brush) As MessageBoxResult
        Dim app As Application = Application.Current
        If app IsNot Nothing AndAlso Not app.Dispatcher.CheckAccess() Then
            Return app.Dispatcher.Invoke(Function() ShowCore(owner, messageBoxText, caption, button, icon, defaultResult, background))
        End If

        If owner Is Nothing AndAlso app IsNot Nothing Then
            owner = app.Windows.OfType(Of Window)().FirstOrDefault(Function(w) w.IsActive)
        End If

        Dim box As New CustomMessageBoxWindow(messageBoxText, caption, button, icon, defaultResult)
        If background IsNot Nothing Then box.Background = background
        If owner IsNot Nothing AndAlso owner.IsVisible AndAlso owner IsNot box Then
            box.Owner = owner
            box.WindowStartupLocation = WindowStartupLocation.CenterOwner
        End If
        box.ShowDialog()
        Return box.Result
    End Function

End Class
