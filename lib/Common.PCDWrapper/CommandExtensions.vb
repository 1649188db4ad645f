Imports System.Runtime.CompilerServices
Imports PCDLRN

Namespace Common.PCDWrapper

    ''' <summary>Look-ups of the neighbouring commands offered on the host's command itself.</summary>
    Public Module CommandExtensions

        ''' <summary>
        ''' The command in front of _Cmd in its program, as a new object (_Cmd itself stays where it
        ''' is); Nothing for the first command or a command outside a program.
        ''' </summary>
        <Extension()>
        Public Function GetPrev(_Cmd As Command) As Command
            If _Cmd Is Nothing OrElse _Cmd.Parent Is Nothing Then Return Nothing
            Dim n As Integer = _Cmd.Parent.IndexOf(_Cmd)
            If n <= 1 Then Return Nothing
            Return _Cmd.Parent.Item(n - 1)
        End Function

    End Module

End Namespace
