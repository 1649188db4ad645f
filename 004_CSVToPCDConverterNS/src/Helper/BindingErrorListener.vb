Imports System.Diagnostics
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions


Namespace Helper
''' <summary>
''' TraceListener zur Erfassung von Binding-Fehlern
''' </summary>
Public Class BindingErrorListener
    Inherits TraceListener

    Private ReadOnly _errorLog As New StringBuilder()
    Private ReadOnly _parsedErrors As New List(Of BindingErrorInfo)()

    ''' <summary>
    ''' The header text that TraceListener.TraceEvent emits through Write is dropped; only WriteLine
    ''' messages are recorded.
    ''' </summary>
    Public Overrides Sub Write(ByVal message As String)
        ' Leer lassen - wird von WriteLine behandelt
    End Sub

    ''' <summary>
    ''' Messages accumulate without limit until ClearErrors.
    ''' </summary>
    Public Overrides Sub WriteLine(ByVal message As String)
        ' Ignoriere leere Nachrichten
        If String.IsNullOrEmpty(message) Then Return

        ' ⌐ FILTERUNG: Ignoriere harmlose Binding-Warnungen
        If IsHarmlessBindingError(message) Then Return

        ' Erfasse nur ECHTE Fehler
        If message.Contains("System.Windows.Data Error") OrElse
       message.Contains("BindingExpression") Then

            ' Zur Fehlerliste hinzufügen
            _errorLog.AppendLine($"[{DateTime.Now:HH:mm:ss}] {message}")

            ' Parsed-Fehler erstellen
            Dim errorInfo As BindingErrorInfo = Me.ParseBindingError(message)
            ' ParseBindingError returns Nothing only on an exception. Otherwise an entry is added
            ' even when no field was extracted, and its properties stay Nothing.
            If errorInfo IsNot Nothing Then
                _parsedErrors.Add(errorInfo)
            End If
        End If
    End Sub


#Region "Filterung von Binding-Fehler"

    ''' <summary>
    ''' Prüft, ob es sich um harmlose Binding-Warnungen handelt
    ''' </summary>
    Private Shared Function IsHarmlessBindingError(ByVal message As String) As Boolean
        ' Ignoriere Fehler mit Level 4 (Performance-Warnung)
        If message.Contains("System.Windows.Data Error: 4") Then
            Return True
        End If

        ' Ignoriere Fehler ohne DataContext-Zugriff (Expander-Header)
        If message.Contains("DataItem=null") AndAlso
       message.Contains("FindAncestor") Then
            Return True
        End If

        Return False
    End Function

#End Region

    Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer)
        ' Event id 4 is dropped before formatting, so it reaches neither Write nor WriteLine.
        If id = 4 Then Return ' Performance-Warnung ignorieren
        MyBase.TraceEvent(eventCache, source, eventType, id)
    End Sub

    Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, message As String)
        If id = 4 Then Return
        MyBase.TraceEvent(eventCache, source, eventType, id, message)
    End Sub

    Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, format As String, ParamArray args() As Object)
        If id = 4 Then Return
        MyBase.TraceEvent(eventCache, source, eventType, id, format, args)
    End Sub

    ''' <summary>
    ''' Parst einen Binding-Fehler in strukturierte Daten
    ''' </summary>
    Private Function ParseBindingError(ByVal errorMessage As String) As BindingErrorInfo
        Try
            Dim info As New BindingErrorInfo With {
                .FullMessage = errorMessage,
                .Timestamp = DateTime.Now
            }

            ' Extrahiere fehlende Property
            Dim classMatch As Match = Regex.Match(errorMessage, "'([^']+)'\s+property not found")
            If classMatch.Success Then
                info.MissingProperty = classMatch.Groups(1).Value
            End If

            ' Extrahiere ViewModel-Typ aus "object ''ViewModel_...''"
            Dim vmMatch As Match = Regex.Match(errorMessage, "on 'object' ''([^']+)'")
            ' Captures the text after the doubled single quote following "on 'object' " up to the next quote. Without a
            ' match, ViewModelType stays Nothing and IsPropertyNotFound is False.
            If vmMatch.Success Then
                info.ViewModelType = vmMatch.Groups(1).Value
            End If

            ' Extrahiere Binding-Pfad
            Dim pathMatch As Match = Regex.Match(errorMessage, "BindingExpression:Path=([^;]+)")
            ' The path runs up to the first semicolon and is trimmed.
            If pathMatch.Success Then
                info.BindingPath = pathMatch.Groups(1).Value.Trim()
            End If

            Return info

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetErrors() As String
        Return Me._errorLog.ToString()
    End Function

    Public Function GetParsedErrors() As List(Of BindingErrorInfo)
        ' Returns the live list, not a copy, so callers see later additions and ClearErrors
        ' empties it.
        Return Me._parsedErrors
    End Function

    Public Sub ClearErrors()
        Me._errorLog.Clear()
        Me._parsedErrors.Clear()
    End Sub

End Class
End Namespace
