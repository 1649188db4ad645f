' Stand-in for the TaskDialogInterop library (a WPF wrapper of the Vista task dialog), which no
' registry here serves. TaskDialog.Show(TaskDialogOptions) builds the dialog as a plain WPF window:
' icon, main instruction, content (with <a href="...">links</a>), command buttons, an expandable
' details text, a verification check box, common and custom buttons and a footer. The callback
' receives the notifications Created, HyperlinkClicked and VerificationClicked.

Imports System.Text.RegularExpressions
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Namespace TaskDialogInterop

    ''' <summary>
    ''' This stub numbers Information, Warning and Error 1, 2 and 3 and has no shield icon. The
    ''' Win32 task dialog instead uses the stock resource ids -3 for information, -1 for warning, -2
    ''' for error and -4 for shield.
    ''' </summary>
    Public Enum VistaTaskDialogIcon
        None = 0
        Information = 1
        Warning = 2
        [Error] = 3
    End Enum

    ''' <summary>The common buttons, combinable as flags.</summary>
    <Flags>
    Public Enum TaskDialogCommonButtons
        None = 0
        OK = 1
        Cancel = 2
        Close = 4
        OKCancel = OK Or Cancel
    End Enum

    ''' <summary>How the dialog was left.</summary>
    Public Enum TaskDialogSimpleResult
        None = 0
        Ok = 1
        Cancel = 2
        Close = 3
        ''' <summary>A command button was chosen; its index is in CommandButtonResult.</summary>
        Command = 4
        ''' <summary>A custom button was chosen (CommandButtonResult stays -1).</summary>
        Custom = 5
    End Enum

    ''' <summary>
    ''' This stub has only three notifications, numbered 0 to 2. The Win32 task dialog also sends
    ''' navigated, button-clicked, timer, destroyed, radio-button, constructed, help and expando
    ''' notifications, and it numbers hyperlink-clicked 3 and verification-clicked 8.
    ''' </summary>
    Public Enum VistaTaskDialogNotification
        Created = 0
        HyperlinkClicked = 1
        HyperlinkClick = HyperlinkClicked
        VerificationClicked = 2
    End Enum

    ''' <summary>The open dialog, as the callback receives it.</summary>
    Public Interface IActiveTaskDialog
    End Interface

    Public Class VistaTaskDialogNotificationArgs
        Public Property Notification As VistaTaskDialogNotification
        ''' <summary>The href of the clicked link (HyperlinkClicked).</summary>
        Public Property Hyperlink As String
        ''' <summary>The state of the verification check box (VerificationClicked).</summary>
        Public Property VerificationFlagChecked As Boolean
    End Class

    ''' <summary>Called on each notification. The return value is not used by this stand-in.</summary>
    Public Delegate Function TaskDialogCallback(dialog As IActiveTaskDialog, args As VistaTaskDialogNotificationArgs, callbackData As Object) As Boolean

    Public Class TaskDialogOptions
        Public Property Owner As Window
        Public Property Title As String
        Public Property MainInstruction As String
        Public Property Content As String
        Public Property ExpandedInfo As String
        Public Property ExpandedByDefault As Boolean
        ''' <summary>Shows the expanded info in the footer area instead of below the content.</summary>
        Public Property ExpandToFooter As Boolean
        Public Property FooterText As String
        Public Property FooterIcon As VistaTaskDialogIcon
        Public Property VerificationText As String
        Public Property MainIcon As VistaTaskDialogIcon
        Public Property CommandButtons As String()
        Public Property CustomButtons As String()
        Public Property CommonButtons As TaskDialogCommonButtons
        ''' <summary>Lets Escape and the window's close box end the dialog.</summary>
        Public Property AllowDialogCancellation As Boolean
        Public Property Callback As TaskDialogCallback
        Public Property CallbackData As Object

        ''' <summary>Same as TaskDialog.Show.</summary>
        Public Shared Function Show(options As TaskDialogOptions) As TaskDialogResult
            Return TaskDialog.Show(options)
        End Function
    End Class

    Public Class TaskDialogResult
        Public Property Result As TaskDialogSimpleResult
        ''' <summary>Index of the chosen command button, -1 when none was chosen.</summary>
        Public Property CommandButtonResult As Integer = -1
    End Class

    Public NotInheritable Class TaskDialog

        Private Sub New()
        End Sub

        ''' <summary>Shows the dialog modally (on the calling UI thread) and returns how it was left.</summary>
        Public Shared Function Show(options As TaskDialogOptions) As TaskDialogResult
            If options Is Nothing Then Throw New ArgumentNullException(NameOf(options))
            Dim dlg As New TaskDialogWindow(options)
            dlg.ShowDialog()
            Return dlg.TaskResult
        End Function

    End Class

    Friend Class TaskDialogWindow
        Inherits Window
        Implements IActiveTaskDialog

        Private ReadOnly _options As TaskDialogOptions
        Private _answered As Boolean
        Friend ReadOnly TaskResult As New TaskDialogResult With {.Result = TaskDialogSimpleResult.None}

        Friend Sub New(options As TaskDialogOptions)
            _options = options
            Title = If(options.Title, String.Empty)
            SizeToContent = SizeToContent.WidthAndHeight
            MinWidth = 360
            MaxWidth = 640
            ResizeMode = ResizeMode.NoResize
            ShowInTaskbar = False
            If options.Owner IsNot Nothing AndAlso options.Owner.IsLoaded Then
                Owner = options.Owner
                WindowStartupLocation = WindowStartupLocation.CenterOwner
            Else
                WindowStartupLocation = WindowStartupLocation.CenterScreen
            End If

            Dim root As New DockPanel With {.LastChildFill = True}

            ' Footer (bottom-most), then the button row above it.
            Dim footer = BuildFooter()
            If footer IsNot Nothing Then
                DockPanel.SetDock(footer, Dock.Bottom)
                root.Children.Add(footer)
            End If
            Dim buttonRow = BuildButtonRow()
            DockPanel.SetDock(buttonRow, Dock.Bottom)
            root.Children.Add(buttonRow)

            ' Main area: icon, instruction, content, command buttons, details.
            Dim main As New DockPanel With {.Margin = New Thickness(12), .Background = Brushes.White}
            Dim icon = MakeIcon(options.MainIcon, 32)
            If icon IsNot Nothing Then
                icon.Margin = New Thickness(0, 0, 12, 0)
                icon.VerticalAlignment = VerticalAlignment.Top
                DockPanel.SetDock(icon, Dock.Left)
                main.Children.Add(icon)
            End If
            Dim texts As New StackPanel
            If Not String.IsNullOrEmpty(options.MainInstruction) Then
                texts.Children.Add(New TextBlock With {.Text = options.MainInstruction, .FontSize = 15,
                                   .Foreground = New SolidColorBrush(Color.FromRgb(&H0, &H33, &H99)),
                                   .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 0, 0, 8)})
            End If
            If Not String.IsNullOrEmpty(options.Content) Then
                texts.Children.Add(MakeText(options.Content))
            End If
            If options.CommandButtons IsNot Nothing Then
                For i = 0 To options.CommandButtons.Length - 1
                    Dim index = i
                    Dim b As New Button With {.Content = ChrW(&H2192) & "  " & options.CommandButtons(i),
                                              .HorizontalContentAlignment = HorizontalAlignment.Left,
                                              .Padding = New Thickness(8, 6, 8, 6), .Margin = New Thickness(0, 6, 0, 0)}
                    AddHandler b.Click, Sub() Answer(TaskDialogSimpleResult.Command, index)
                    texts.Children.Add(b)
                Next
            End If
            If Not String.IsNullOrEmpty(options.ExpandedInfo) AndAlso Not options.ExpandToFooter Then
                texts.Children.Add(New Expander With {.Header = "Details", .IsExpanded = options.ExpandedByDefault,
                                   .Content = MakeText(options.ExpandedInfo), .Margin = New Thickness(0, 8, 0, 0)})
            End If
            main.Children.Add(texts)
            root.Children.Add(main)

            Content = root
            AddHandler Loaded, Sub() Notify(New VistaTaskDialogNotificationArgs With {.Notification = VistaTaskDialogNotification.Created})
            AddHandler KeyDown, Sub(s, e)
                                    If e.Key = Key.Escape AndAlso _options.AllowDialogCancellation Then
                                        Answer(TaskDialogSimpleResult.Cancel, -1)
                                    End If
                                End Sub
        End Sub

        Private Function BuildButtonRow() As FrameworkElement
            Dim row As New DockPanel With {.Margin = New Thickness(12, 8, 12, 8)}
            If Not String.IsNullOrEmpty(_options.VerificationText) Then
                Dim cb As New CheckBox With {.Content = _options.VerificationText, .VerticalAlignment = VerticalAlignment.Center}
                AddHandler cb.Click, Sub()
                                         Notify(New VistaTaskDialogNotificationArgs With {
                                                .Notification = VistaTaskDialogNotification.VerificationClicked,
                                                .VerificationFlagChecked = cb.IsChecked.GetValueOrDefault()})
                                     End Sub
                DockPanel.SetDock(cb, Dock.Left)
                row.Children.Add(cb)
            End If
            Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
            If _options.CustomButtons IsNot Nothing Then
                For i = 0 To _options.CustomButtons.Length - 1
                    buttons.Children.Add(MakeButton(_options.CustomButtons(i), Sub() Answer(TaskDialogSimpleResult.Custom, -1)))
                Next
            End If
            ' When there are no common, custom or command buttons, this row stays empty and the
            ' close box then gives Cancel. The Win32 task dialog shows an OK button by default in
            ' that case.
            Dim common = _options.CommonButtons
            If (common And TaskDialogCommonButtons.OK) <> 0 Then
                buttons.Children.Add(MakeButton("OK", Sub() Answer(TaskDialogSimpleResult.Ok, -1), isDefault:=True))
            End If
            If (common And TaskDialogCommonButtons.Close) <> 0 Then
                buttons.Children.Add(MakeButton("Close", Sub() Answer(TaskDialogSimpleResult.Close, -1)))
            End If
            If (common And TaskDialogCommonButtons.Cancel) <> 0 Then
                buttons.Children.Add(MakeButton("Cancel", Sub() Answer(TaskDialogSimpleResult.Cancel, -1), isCancel:=True))
            End If
            row.Children.Add(buttons)
            Return row
        End Function

        Private Function BuildFooter() As FrameworkElement
            Dim hasDetails = _options.ExpandToFooter AndAlso Not String.IsNullOrEmpty(_options.ExpandedInfo)
            If String.IsNullOrEmpty(_options.FooterText) AndAlso Not hasDetails Then Return Nothing
            Dim panel As New StackPanel With {.Margin = New Thickness(12, 6, 12, 10)}
            If Not String.IsNullOrEmpty(_options.FooterText) Then
                Dim line As New DockPanel
                Dim icon = MakeIcon(_options.FooterIcon, 16)
                If icon IsNot Nothing Then
                    icon.Margin = New Thickness(0, 0, 6, 0)
                    DockPanel.SetDock(icon, Dock.Left)
                    line.Children.Add(icon)
                End If
                line.Children.Add(MakeText(_options.FooterText))
                panel.Children.Add(line)
            End If
            If hasDetails Then
                panel.Children.Add(New Expander With {.Header = "Details", .IsExpanded = _options.ExpandedByDefault,
                                   .Content = MakeText(_options.ExpandedInfo), .Margin = New Thickness(0, 6, 0, 0)})
            End If
            Return New Border With {.BorderBrush = Brushes.LightGray, .BorderThickness = New Thickness(0, 1, 0, 0), .Child = panel}
        End Function

        Private Shared Function MakeButton(text As String, onClick As Action, Optional isDefault As Boolean = False, Optional isCancel As Boolean = False) As Button
            Dim b As New Button With {.Content = text, .MinWidth = 75, .Margin = New Thickness(6, 0, 0, 0),
                                      .Padding = New Thickness(8, 2, 8, 2), .IsDefault = isDefault, .IsCancel = isCancel}
            AddHandler b.Click, Sub() onClick()
            Return b
        End Function

        ''' <summary>A text block; &lt;a href="x"&gt;text&lt;/a&gt; becomes a link that raises HyperlinkClicked with x.</summary>
        Private Function MakeText(text As String) As TextBlock
            Dim tb As New TextBlock With {.TextWrapping = TextWrapping.Wrap}
            Dim pos = 0
            For Each m As Match In Regex.Matches(text, "<a\s+href\s*=\s*""([^""]*)""\s*>(.*?)</a>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If m.Index > pos Then tb.Inlines.Add(New Run(text.Substring(pos, m.Index - pos)))
                Dim href = m.Groups(1).Value
                Dim link As New Hyperlink(New Run(m.Groups(2).Value))
                AddHandler link.Click, Sub() Notify(New VistaTaskDialogNotificationArgs With {
                                                    .Notification = VistaTaskDialogNotification.HyperlinkClicked, .Hyperlink = href})
                tb.Inlines.Add(link)
                pos = m.Index + m.Length
            Next
            If pos < text.Length Then tb.Inlines.Add(New Run(text.Substring(pos)))
            Return tb
        End Function

        Private Shared Function MakeIcon(kind As VistaTaskDialogIcon, size As Double) As FrameworkElement
            Dim fill As Brush, glyph As String
            Select Case kind
                Case VistaTaskDialogIcon.Information : fill = Brushes.RoyalBlue : glyph = "i"
                Case VistaTaskDialogIcon.Warning : fill = Brushes.Goldenrod : glyph = "!"
                Case VistaTaskDialogIcon.Error : fill = Brushes.Firebrick : glyph = "X"
                Case Else : Return Nothing
            End Select
            Dim g As New Grid With {.Width = size, .Height = size}
            g.Children.Add(New Ellipse With {.Fill = fill})
            g.Children.Add(New TextBlock With {.Text = glyph, .Foreground = Brushes.White, .FontWeight = FontWeights.Bold,
                           .FontSize = size * 0.6, .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Center})
            Return g
        End Function

        Private Sub Notify(args As VistaTaskDialogNotificationArgs)
            _options.Callback?.Invoke(Me, args, _options.CallbackData)
        End Sub

        Private Sub Answer(result As TaskDialogSimpleResult, commandIndex As Integer)
            TaskResult.Result = result
            TaskResult.CommandButtonResult = commandIndex
            _answered = True
            Close()
        End Sub

        Protected Overrides Sub OnClosing(e As ComponentModel.CancelEventArgs)
            If Not _answered Then
                ' The close box counts as Cancel; it is refused when cancellation is not allowed
                ' and the dialog has buttons to answer with.
                Dim hasButtons = _options.CommonButtons <> TaskDialogCommonButtons.None OrElse
                                 (_options.CommandButtons IsNot Nothing AndAlso _options.CommandButtons.Length > 0) OrElse
                                 (_options.CustomButtons IsNot Nothing AndAlso _options.CustomButtons.Length > 0)
                ' In this stub, a Cancel common button does not let the close box end the dialog
                ' unless cancellation is allowed. The Win32 task dialog accepts Alt+F4 and the
                ' close box whenever a Cancel button is present, whether or not cancellation is
                ' allowed.
                If Not _options.AllowDialogCancellation AndAlso hasButtons Then
                    e.Cancel = True
                    Return
                End If
                TaskResult.Result = TaskDialogSimpleResult.Cancel
            End If
            MyBase.OnClosing(e)
        End Sub

    End Class

End Namespace
