Imports System.IO
Imports System.Windows

Namespace Common.Helper

    Public NotInheritable Class Validiere
        Public NotInheritable Class Filename
            ''' <summary>True when the name holds a character that a file name may not contain.</summary>
            Public Shared Function HasInvalidFileNameChars(_Name As String) As Boolean
                ' Nothing and an empty name give False. Path separators are invalid file name
                ' characters, so a path with folders gives True.
                Return _Name IsNot Nothing AndAlso _Name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0
            End Function
        End Class
    End Class

    ''' <summary>
    ''' Attached property for windows: with Enabled = True the window is kept inside the visible desktop
    ''' (it is moved back and, if larger, shrunk to it) whenever it is shown, moved or resized.
    ''' </summary>
    Public NotInheritable Class BoundsBehavior

        ''' <summary>
        ''' Default False; the callback runs only when the value changes, so the handlers are added
        ''' once per switch to True and removed once per switch back.
        ''' </summary>
        Public Shared ReadOnly EnabledProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Enabled", GetType(Boolean), GetType(BoundsBehavior), New PropertyMetadata(False, AddressOf OnEnabledChanged))

        Public Shared Function GetEnabled(obj As DependencyObject) As Boolean
            Return CBool(obj.GetValue(EnabledProperty))
        End Function

        Public Shared Sub SetEnabled(obj As DependencyObject, value As Boolean)
            obj.SetValue(EnabledProperty, value)
        End Sub

        Private Shared Sub OnEnabledChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim w = TryCast(d, Window)
            ' Targets other than a Window are ignored.
            If w Is Nothing Then Exit Sub
            If CBool(e.NewValue) Then
                AddHandler w.Loaded, AddressOf KeepInside
                AddHandler w.LocationChanged, AddressOf KeepInside
                AddHandler w.SizeChanged, AddressOf KeepInside
            Else
                RemoveHandler w.Loaded, AddressOf KeepInside
                RemoveHandler w.LocationChanged, AddressOf KeepInside
                RemoveHandler w.SizeChanged, AddressOf KeepInside
            End If
        End Sub

        Private Shared Sub KeepInside(sender As Object, e As EventArgs)
            Dim w = DirectCast(sender, Window)
            ' Maximized or minimized windows, and those whose position is not yet set (NaN), are
            ' left alone.
            If w.WindowState <> WindowState.Normal OrElse Double.IsNaN(w.Left) OrElse Double.IsNaN(w.Top) Then Exit Sub
            Dim left = SystemParameters.VirtualScreenLeft, top = SystemParameters.VirtualScreenTop
            Dim width = SystemParameters.VirtualScreenWidth, height = SystemParameters.VirtualScreenHeight
            ' Shrinking raises SizeChanged, which runs this again with the new size.
            If w.ActualWidth > width Then w.Width = width
            If w.ActualHeight > height Then w.Height = height
            ' The left edge is clamped between the screen's left edge and its right edge minus the
            ' window width. With a screen of 0 to 1920 and an 800-wide window at Left 1500:
            ' Min(1500, 1120) = 1120, then Max(0, 1120) = 1120.
            Dim newLeft = System.Math.Max(left, System.Math.Min(w.Left, left + width - System.Math.Min(w.ActualWidth, width)))
            Dim newTop = System.Math.Max(top, System.Math.Min(w.Top, top + height - System.Math.Min(w.ActualHeight, height)))
            ' Assigns only on a change, since each assignment raises LocationChanged and re-enters
            ' this handler.
            If newLeft <> w.Left Then w.Left = newLeft
            If newTop <> w.Top Then w.Top = newTop
        End Sub

    End Class

End Namespace
