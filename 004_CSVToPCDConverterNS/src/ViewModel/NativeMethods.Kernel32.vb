Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Namespace ViewModel
    ''' <summary>
    ''' The kernel32 declarations the check of the PC-DMIS process uses (ViewModel_Commands): whether
    ''' a process runs as a 32-bit process under WOW64.
    ''' </summary>
    Partial Friend NotInheritable Class NativeMethods

        ''' <summary>
        ''' Wow64Process becomes True for a 32-bit process on 64-bit Windows. False as return value
        ''' means the call failed; Marshal.GetLastWin32Error then tells why.
        ''' </summary>
        <DllImport("kernel32.dll", SetLastError:=True)>
        Public Shared Function IsWow64Process(ByVal hProcess As IntPtr, <MarshalAs(UnmanagedType.Bool)> ByRef Wow64Process As Boolean) As <MarshalAs(UnmanagedType.Bool)> Boolean
        End Function

        ''' <summary>The pseudo handle of the calling process.</summary>
        <DllImport("kernel32.dll")>
        Public Shared Function GetCurrentProcess() As IntPtr
        End Function

    End Class
End Namespace
