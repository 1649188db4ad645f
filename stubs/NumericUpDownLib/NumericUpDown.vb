' Stand-in for NumericUpDownLib (a WPF numeric up/down control), which no registry here serves.
' NumericUpDown is a text box for a number: the arrow keys and the mouse wheel step the value by 1,
' Enter or leaving the box takes the typed number as Value, and LastEditingNumericValue is the
' number as it stands in the box while it is being edited.

Imports System.Globalization
Imports System.Windows.Input

Namespace NumericUpDownLib

    Public Class NumericUpDown
        Inherits TextBox

        Public Shared ReadOnly ValueProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(Value), GetType(Double), GetType(NumericUpDown),
                New FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                              Sub(d, e) DirectCast(d, NumericUpDown).ShowValue()))

        Public Sub New()
            ShowValue()
        End Sub

        Public Property Value As Double
            Get
                Return CDbl(GetValue(ValueProperty))
            End Get
            Set(value As Double)
                SetValue(ValueProperty, value)
            End Set
        End Property

        ''' <summary>The number currently typed in the box; Value while the text is no number.</summary>
        Public ReadOnly Property LastEditingNumericValue As Double
            Get
                Dim typed As Double
                If Double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, typed) Then Return typed
                Return Value
            End Get
        End Property

        Private Sub ShowValue()
            Text = Value.ToString(CultureInfo.CurrentCulture)
        End Sub

        Private Sub Commit()
            Value = LastEditingNumericValue
            ShowValue()
        End Sub

        Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
            Select Case e.Key
                Case Key.Up : Value = LastEditingNumericValue + 1 : e.Handled = True
                Case Key.Down : Value = LastEditingNumericValue - 1 : e.Handled = True
                Case Key.Enter : Commit()
            End Select
            MyBase.OnPreviewKeyDown(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseWheelEventArgs)
            If IsKeyboardFocusWithin Then
                Value = LastEditingNumericValue + Math.Sign(e.Delta)
                e.Handled = True
            End If
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
            Commit()
            MyBase.OnLostKeyboardFocus(e)
        End Sub

    End Class

End Namespace
