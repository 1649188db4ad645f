' Declares the user32 window and input functions that callers reach through platform invoke, along
' with the constants, enum values and RECT layout those calls take. A caller first gets a window
' handle from FindWindow, FindWindowEx or GetWindow. It then reads that window's class, text,
' style or rectangle, or drives it with SendMessage, SetWindowText and mouse_event.
Option Explicit On
Option Strict On

Imports System.Resources
Imports System.Runtime.InteropServices

Namespace ViewModel
    Friend NotInheritable Class NativeMethods

        <DllImport("user32.dll")>
        Public Shared Function FindWindow(ByVal ClassName As String, ByVal WindowTitle As String) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function FindWindowEx(ByVal hwndParent As IntPtr, ByVal hwndChildAfter As IntPtr, ByVal ClassName As String, ByVal WindowTitle As String) As IntPtr
        End Function

        ''' <summary>
        ''' With VBByRefStr the string is passed as a writable buffer, so it must already hold at
        ''' least nMaxCount characters before the call, and the return value is the number of
        ''' characters written into it.
        ''' </summary>
        <DllImport("user32.dll")>
        Public Shared Function GetClassName(ByVal hwnd As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpClassName As String, ByVal nMaxCount As Integer) As Integer
        End Function

        <DllImport("user32.dll")>
        Public Shared Function GetDesktopWindow() As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function GetWindow(ByVal hwnd As IntPtr, ByVal wCmd As Integer) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function GetWindowLong(ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Integer
        End Function

        ''' <summary>
        ''' The same buffer rule as GetClassName applies: size currentText to maxTextLength first,
        ''' then keep only as many characters as the call returns.
        ''' </summary>
        <DllImport("user32.dll")>
        Public Shared Function GetWindowText(ByVal hWnd As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef currentText As String, ByVal maxTextLength As Integer) As Integer
        End Function

        <DllImport("user32.dll")>
        Public Shared Function SetWindowText(ByVal hWnd As IntPtr, ByVal newText As String) As Integer
        End Function

        <DllImport("user32.dll")>
        Public Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        End Function

        ''' <summary>
        ''' Flags are combined with Or, for example LEFTDOWN Or LEFTUP for a click. With ABSOLUTE
        ''' set, dx and dy are normalized screen coordinates rather than a relative move.
        ''' </summary>
        <DllImport("User32.dll")>
        Public Shared Sub mouse_event(dwFlags As Mouse_event_Flags, dx As Integer, dy As Integer, cButtons As Integer,
                          dwExtraInfo As Integer)
        End Sub

        <DllImport("User32.dll")>
        Public Shared Function GetWindowRect(ByVal hwnd As IntPtr, ByRef lpRect As RECT) As Integer
        End Function

        Public Enum GetWindowConstants As Integer
            GW_HWNDFIRST = 0
            GW_HWNDLAST = 1
            GW_HWNDNEXT = 2
            GW_HWNDPREV = 3
            GW_OWNER = 4
            GW_CHILD = 5
        End Enum

        Public Enum Mouse_event_Flags As Integer
            MOUSEEVENTF_LEFTDOWN = &H2
            MOUSEEVENTF_LEFTUP = &H4
            MOUSEEVENTF_MIDDLEDOWN = &H20
            MOUSEEVENTF_MIDDLEUP = &H40
            MOUSEEVENTF_MOVE = &H1
            MOUSEEVENTF_ABSOLUTE = &H8000
            MOUSEEVENTF_RIGHTDOWN = &H8
            MOUSEEVENTF_RIGHTUP = &H10
        End Enum

        ''' <summary>
        ''' Pass GWL_STYLE to GetWindowLong and test the result with And WS_VISIBLE. A nonzero
        ''' result means the window has the visible style.
        ''' </summary>
        Public Const GWL_STYLE As Integer = (-16)
        Public Const WS_VISIBLE As Integer = &H10000000

        Public Const WM_MOUSEMOVE As Integer = &H200
        Public Const WM_LBUTTONDOWN As Integer = &H201
        Public Const WM_LBUTTONUP As Integer = &H202

        ''' <summary>
        ''' The constructor is private, so the class is only used through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The field order Left, Top, Right, Bottom matches the Win32 RECT that GetWindowRect fills
        ''' by reference.
        ''' </summary>
        Public Structure RECT
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure
    End Class
End Namespace
