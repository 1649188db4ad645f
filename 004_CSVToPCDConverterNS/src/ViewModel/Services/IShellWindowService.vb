Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows

Namespace ViewModel.Services

    ''' <summary>
    ''' Low-Level-Zugriff auf “shell” windows oder globale Fensterfand ohne Bezug auf Diensterfinder.
    ''' </summary>
    Public Interface IShellWindowService

        ''' <summary>
        ''' Liefert top level window (Application.MainWindow or just first running shell window).
        ''' </summary>
        ''' <returns></returns>
        Function GetMainWindow() As Window

        ''' <summary>
        ''' Alle nicht main windows... Beispielsweise für setzen cursor etc.
        ''' </summary>
        ''' <returns></returns>
        Function EnumerateOpenWindows() As IEnumerable(Of Window)

        ''' <summary>
        ''' Overlay update treat ohne main windows account für docking updates.
        ''' </summary>
        Sub CloseDockingOverlayWindows()

    End Interface

End Namespace
