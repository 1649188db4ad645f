Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Text.RegularExpressions

Namespace Common.BasisKlassen

    ''' <summary>The log file of the program: where it is and opening it in the program registered for .txt.</summary>
    Public Class LogfileWriter
        Public Sub New(_LogfileFullName As String)
            LogfileFullName = _LogfileFullName
        End Sub
        Public Property LogfileFullName As String

        Public Sub OpenLogfile()
            If String.IsNullOrEmpty(LogfileFullName) OrElse Not IO.File.Exists(LogfileFullName) Then
                Throw New IO.FileNotFoundException("The log file does not exist.", LogfileFullName)
            End If
            Process.Start(New ProcessStartInfo(LogfileFullName) With {.UseShellExecute = True})
        End Sub
    End Class

    ''' <summary>Assembly information of the running program, as My.Application.Info gives it.</summary>
    Public NotInheritable Class MyApplication
        Private Shared _Info As ApplicationServices.AssemblyInfo
        Public Shared ReadOnly Property Info As ApplicationServices.AssemblyInfo
            Get
                If _Info Is Nothing Then _Info = New ApplicationServices.AssemblyInfo(If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly()))
                Return _Info
            End Get
        End Property
    End Class

    Namespace SharedMethods

        Public NotInheritable Class StringRemove
            ''' <summary>Removes a number at the start of the text and the blanks after it: "12 Bohrung" gives "Bohrung".</summary>
            Public Shared Function leftNumber(_Text As String) As String
                If _Text Is Nothing Then Return String.Empty
                Return Regex.Replace(_Text, "^\s*[-+]?\d+([.,]\d+)?\s*", String.Empty)
            End Function
        End Class

        Public NotInheritable Class WindowTitle
            ''' <summary>"Name Major.Minor.Build.Revision", with " 64" or " 86" for the process width when asked.</summary>
            Public Shared Function GetWindowTitle(_Name As String, Optional _WithProcessWidth As Boolean = False) As String
                With MyApplication.Info.Version
                    Dim sTitle As String = $"{_Name} {.Major}.{.Minor}.{.Build}.{.Revision}"
                    If _WithProcessWidth Then sTitle &= If(Environment.Is64BitProcess, " 64", " 86")
                    Return sTitle
                End With
            End Function
        End Class

    End Namespace

    Namespace Interfaces
        ''' <summary>An item that can be marked to be written to the measurement program.</summary>
        Public Interface Interface_StatusInPCD
            Property IsMarkedForWriteToPCD As Boolean
        End Interface
    End Namespace

    Namespace MeasurePreformance

        ''' <summary>
        ''' Collects timings by name: Timings adds up the milliseconds of every call (threads may add in
        ''' parallel), WallClockTimings keeps the milliseconds of steps measured once. Nothing is collected
        ''' while IsEnabled is False.
        ''' </summary>
        Public Class ClsMeasurePreformance
            Public Property IsEnabled As Boolean = True
            Public ReadOnly Property Timings As New ConcurrentDictionary(Of String, Long)
            Public ReadOnly Property WallClockTimings As New ConcurrentDictionary(Of String, Long)

            Public Sub AddTiming(_Name As String, _Milliseconds As Long)
                If IsEnabled Then Timings.AddOrUpdate(_Name, _Milliseconds, Function(k, old) old + _Milliseconds)
            End Sub

            Public Sub AddWallClockTiming(_Name As String, _Milliseconds As Long)
                If IsEnabled Then WallClockTimings.AddOrUpdate(_Name, _Milliseconds, Function(k, old) old + _Milliseconds)
            End Sub
        End Class

    End Namespace

End Namespace
