' Gives access to the application's windows through Application.Current, with empty results when
' no application is running. GetMainWindow prefers the single docking-host window, Avalon_Window,
' over Application.MainWindow. EnumerateOpenWindows returns a snapshot list.
' CloseDockingOverlayWindows closes every AvalonDock OverlayWindow that is currently open.
Imports System.Windows
Imports System.Windows.Controls
Imports AvalonDock.Controls
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel.Services
Public Class WpfShellWindowService
    Implements IShellWindowService

    ''' <summary>
    ''' Returns the primary application window.
    ''' </summary>
    Public Function GetMainWindow() As Window Implements IShellWindowService.GetMainWindow
        Dim currentApp As Application = Application.Current
        If currentApp Is Nothing Then
            Return Nothing
        End If
        ' SingleOrDefault throws InvalidOperationException when more than one Avalon_Window is
        ' open, and gives Nothing when there is none.
        Dim avalonWindow As Avalon_Window = currentApp.Windows.OfType(Of Avalon_Window)().SingleOrDefault()

        If avalonWindow IsNot Nothing Then
            Return avalonWindow
        End If
        ' Fallback: Application.MainWindow
        Return currentApp.MainWindow
    End Function

    ''' <summary>
    ''' Enumerates all open windows in the application.
    ''' </summary>
    Public Function EnumerateOpenWindows() As IEnumerable(Of Window) Implements IShellWindowService.EnumerateOpenWindows
        Dim currentApp As Application = Application.Current
        If currentApp Is Nothing Then
            Return Enumerable.Empty(Of Window)()
        End If
        ' ToList takes a snapshot, so callers can close windows while they iterate without the
        ' list changing under them.
        Return currentApp.Windows.OfType(Of Window)().ToList()
    End Function

    ''' <summary>
    ''' Closes all open docking overlay windows.
    ''' </summary>
    Public Sub CloseDockingOverlayWindows() Implements IShellWindowService.CloseDockingOverlayWindows
        Dim currentApp As Application = Application.Current
        If currentApp Is Nothing Then
            Return
        End If

        ' The snapshot is needed because closing a window removes it from Application.Windows
        ' while the loop is still running.
        For Each overlay As OverlayWindow In currentApp.Windows.OfType(Of OverlayWindow)().ToList()
            overlay.Close()
        Next
    End Sub

End Class
End Namespace
