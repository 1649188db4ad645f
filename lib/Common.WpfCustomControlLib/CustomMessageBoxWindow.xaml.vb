Imports System.Windows.Interop
Imports System.Windows.Media.Imaging

''' <summary>
''' The window of CustomMessageBox: text, icon and the buttons of a MessageBoxButton value.
''' </summary>
Partial Public Class CustomMessageBoxWindow

    ''' <summary>
    ''' The button that closed the window. Closed without a button it is Cancel where the box has
    ''' one, else OK for an OK box and No for a Yes/No box.
    ''' </summary>
    Public Property Result As MessageBoxResult

    ''' <summary>
    ''' The constructor adds one button per result of the chosen button set. Each click stores that
    ''' button's result and sets DialogResult to True, which closes a window shown with ShowDialog.
    ''' </summary>
    Public Sub New(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage, defaultResult As MessageBoxResult)
        InitializeComponent()
        Title = caption
        MessageText.Text = messageBoxText

        Dim results As MessageBoxResult()
        ' Any value not listed here, including OK, gets a single OK button.
        Select Case button
            Case MessageBoxButton.OKCancel
                results = {MessageBoxResult.OK, MessageBoxResult.Cancel}
            Case MessageBoxButton.YesNo
                results = {MessageBoxResult.Yes, MessageBoxResult.No}
            Case MessageBoxButton.YesNoCancel
                results = {MessageBoxResult.Yes, MessageBoxResult.No, MessageBoxResult.Cancel}
            Case Else
                results = {MessageBoxResult.OK}
        End Select

        ' This is the preset result for closing without a button. For example, a YesNo box has no
        ' Cancel, so closing it from the title bar gives No.
        Result = If(results.Contains(MessageBoxResult.Cancel), MessageBoxResult.Cancel,
                    If(button = MessageBoxButton.YesNo, MessageBoxResult.No, MessageBoxResult.OK))
        ' A default that the box cannot show, such as Cancel on a YesNo box or None, falls back to
        ' the first button (Yes or OK).
        If Not results.Contains(defaultResult) Then defaultResult = results(0)

        For Each r In results
            Dim choice = r
            ' Enter triggers the default button. Escape triggers the Cancel button, or the only
            ' button of an OK box.
            Dim b As New Button With {
                .Content = ButtonText(choice),
                .MinWidth = 80,
                .Margin = New Thickness(6, 0, 0, 0),
                .Padding = New Thickness(8, 2, 8, 2),
                .IsDefault = (choice = defaultResult),
                .IsCancel = (choice = MessageBoxResult.Cancel OrElse (results.Length = 1))
            }
            AddHandler b.Click, Sub()
                                    Result = choice
                                    DialogResult = True
                                End Sub
            ButtonPanel.Children.Add(b)
            ' Focus is set on Loaded so that the default button has keyboard focus once the window
            ' is shown.
            If b.IsDefault Then AddHandler Loaded, Sub() b.Focus()
        Next

        ' The enum's aliases share values with the listed members (Hand and Stop with Error,
        ' Exclamation with Warning, Asterisk with Information), so they get the same icons.
        Dim systemIcon As System.Drawing.Icon = IconOf(icon)
        If systemIcon Is Nothing Then
            ' With no icon the image is collapsed, so it takes no space beside the text.
            IconImage.Visibility = Visibility.Collapsed
        Else
            ' Empty Int32Rect.Empty takes the whole icon at its own size.
            IconImage.Source = Imaging.CreateBitmapSourceFromHIcon(systemIcon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
        End If
    End Sub

    Private Shared Function ButtonText(result As MessageBoxResult) As String
        Select Case result
            Case MessageBoxResult.Cancel : Return "Cancel"
            ' The underscores make Y and N access keys.
            Case MessageBoxResult.Yes : Return "_Yes"
            Case MessageBoxResult.No : Return "_No"
            Case Else : Return "OK"
        End Select
    End Function

    Private Shared Function IconOf(icon As MessageBoxImage) As System.Drawing.Icon
        Select Case icon
            Case MessageBoxImage.Error : Return System.Drawing.SystemIcons.Error
            Case MessageBoxImage.Question : Return System.Drawing.SystemIcons.Question
            Case MessageBoxImage.Warning : Return System.Drawing.SystemIcons.Warning
            Case MessageBoxImage.Information : Return System.Drawing.SystemIcons.Information
            Case Else : Return Nothing
        End Select
    End Function

End Class
