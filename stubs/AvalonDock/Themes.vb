' Part of the stand-in for AvalonDock (docking windows for WPF), which no registry here serves: the
' themes a DockingManager can be given. A theme here is a set of colours: the background around the
' panes, the splitters between them and the title bar of the active tool pane.

Imports System.Windows.Media

Namespace AvalonDock.Themes

    Public MustInherit Class Theme

        Protected Sub New(background As Color, splitter As Color, accent As Color)
            Me.Background = Freeze(New SolidColorBrush(background))
            Me.SplitterBrush = Freeze(New SolidColorBrush(splitter))
            Me.AccentBrush = Freeze(New SolidColorBrush(accent))
        End Sub

        Public ReadOnly Property Background As Brush
        Public ReadOnly Property SplitterBrush As Brush
        Public ReadOnly Property AccentBrush As Brush

        Private Shared Function Freeze(b As SolidColorBrush) As Brush
            b.Freeze()
            Return b
        End Function

    End Class

    Public Class AeroTheme
        Inherits Theme
        Public Sub New()
            MyBase.New(Color.FromRgb(&HE3, &HEA, &HF4), Color.FromRgb(&HC7, &HD3, &HE4), Color.FromRgb(&H3B, &H7B, &HCF))
        End Sub
    End Class

    Public Class MetroTheme
        Inherits Theme
        Public Sub New()
            MyBase.New(Color.FromRgb(&HFF, &HFF, &HFF), Color.FromRgb(&HE5, &HE5, &HE5), Color.FromRgb(&H1B, &HA1, &HE2))
        End Sub
    End Class

    Public Class VS2010Theme
        Inherits Theme
        Public Sub New()
            MyBase.New(Color.FromRgb(&H29, &H39, &H55), Color.FromRgb(&H3E, &H52, &H77), Color.FromRgb(&HFF, &HE8, &HA6))
        End Sub
    End Class

    Public Class ExpressionDarkTheme
        Inherits Theme
        Public Sub New()
            MyBase.New(Color.FromRgb(&H33, &H33, &H33), Color.FromRgb(&H46, &H46, &H46), Color.FromRgb(&H59, &H59, &H59))
        End Sub
    End Class

    Public Class ExpressionLightTheme
        Inherits Theme
        Public Sub New()
            MyBase.New(Color.FromRgb(&HE5, &HE5, &HE5), Color.FromRgb(&HD0, &HD0, &HD0), Color.FromRgb(&HB5, &HB5, &HB5))
        End Sub
    End Class

    Public Class VS2013BlueTheme
        Inherits Theme
        Public Sub New()
            MyBase.New(Color.FromRgb(&HCF, &HD6, &HE5), Color.FromRgb(&HBC, &HC7, &HD8), Color.FromRgb(&HFF, &HF2, &H9D))
        End Sub
    End Class

End Namespace
