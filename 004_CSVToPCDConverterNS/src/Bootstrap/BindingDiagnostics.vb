' Routes WPF data-binding errors into a single BindingErrorListener and turns what it collects
' into text reports on disk and in message boxes. Enable must run first: it stores the report
' directory and the listener in shared fields that every later call reads. Until then, ShowErrors
' and ShowDetailedErrors do nothing and GenerateFixCode returns Nothing. ShowErrors works on the
' listener's raw log text. ShowDetailedErrors and GenerateFixCode work on its parsed
' BindingErrorInfo entries and reuse their fix suggestions.
Imports System.IO
Imports System.Diagnostics
Imports System.Windows
Imports CSVToPCDConverter_NS.Helper
Imports Common.WpfCustomControlLib
Imports System.Text

Namespace Bootstrap
''' <summary>
''' Utility-Klasse zur Aktivierung und Auswertung von Binding-Fehlern
''' </summary>
Public NotInheritable Class BindingDiagnostics

    Private Sub New()
    End Sub

    Private Shared s_listener As BindingErrorListener
    Private Shared s_reportDirectory As DirectoryInfo

    ''' <summary>
    ''' Aktiviert das Binding-Error-Tracking und erstellt automatisch einen Report
    ''' </summary>
    ''' <param name="reportDirectory">Verzeichnis für Fehler-Reports</param>
    Public Shared Sub Enable(ByVal reportDirectory As DirectoryInfo)
        ' <See cref="CSVToPCDConverter_NS.Bootstrap.BindingDiagnostics"/> Damit kann der Name und der Pfad später aufgelöst werden (IDE Feature)
        ' <seealso cref="CSVToPCDConverter_NS.Bootstrap.BindingDiagnostics.ShowDetailedErrors"/>

        If reportDirectory Is Nothing Then
            ' Thrown before any shared field is assigned, so a Nothing argument leaves an earlier
            ' configuration untouched.
            Throw New ArgumentNullException(NameOf(reportDirectory))
        End If

        s_reportDirectory = reportDirectory

        Try
            s_listener = New BindingErrorListener()

            ' Listener hinzufügen
            PresentationTraceSources.DataBindingSource.Listeners.Clear()
            ' Clear removes every listener previously attached to the data-binding source, so from
            ' here on binding messages reach only this listener.
            PresentationTraceSources.DataBindingSource.Listeners.Add(s_listener)
            ' With the switch at Error, warning and information events are filtered at the source
            ' and never reach the listener.
            PresentationTraceSources.DataBindingSource.Switch.Level = SourceLevels.Error

            Trace.WriteLine("✅ Binding-Error-Tracking aktiviert")

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Zeigt alle erfassten Binding-Fehler als Report an
    ''' </summary>
    Public Shared Sub ShowErrors()
        If s_listener IsNot Nothing Then
            Dim errors As String = s_listener.GetErrors()

            ' An empty log means no message passed the listener's filter since Enable created it.
            If String.IsNullOrEmpty(errors) Then
                CustomMessageBox.Show(
                "Keine Binding-Fehler gefunden! 👍",
                "Binding-Fehler-Report",
                MessageBoxButton.OK,
                MessageBoxImage.Information)
            Else
                ' In Datei speichern
                Dim reportPath As String = Path.Combine(
                s_reportDirectory.FullName,
                $"BindingErrors_{DateTime.Now:yyyyMMdd_HHmmss}.txt")

                ' The file name has one-second resolution, and WriteAllText replaces an existing
                ' file, so two reports within the same second share one file.
                File.WriteAllText(reportPath, errors)

                ' Anzeigen
                CustomMessageBox.Show(
                $"Binding-Fehler wurden protokolliert:{Environment.NewLine}{Environment.NewLine}{errors}{Environment.NewLine}{Environment.NewLine}Vollständiger Report: {reportPath}",
                "Binding-Fehler-Report",
                MessageBoxButton.OK,
                MessageBoxImage.Warning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Zeigt detaillierte Fehleranalyse mit Fix-Vorschlägen
    ''' </summary>
    Public Shared Sub ShowDetailedErrors()
        If s_listener Is Nothing Then Exit Sub

        ' This is the listener's live list, not a copy, so it can grow while the report is being
        ' built.
        Dim errors As List(Of BindingErrorInfo) = s_listener.GetParsedErrors()

        If errors.Count = 0 Then
            CustomMessageBox.Show(
            "Keine Binding-Fehler gefunden! 👍",
            "Binding-Fehler-Report",
            MessageBoxButton.OK,
            MessageBoxImage.Information)
            Exit Sub
        End If

        ' Detaillierter Report mit Fix-Vorschlägen
        Dim detailReport As New StringBuilder()
        detailReport.AppendLine("╔════════════════════════════════════════════════════════════╗")
        detailReport.AppendLine($"║  BINDING-FEHLER-ANALYSE ({errors.Count} Fehler gefunden)")
        detailReport.AppendLine("╚════════════════════════════════════════════════════════════╝")
        detailReport.AppendLine()

        For i As Integer = 0 To errors.Count - 1
            Dim err As BindingErrorInfo = errors(i)

            ' The index is shown 1-based, so the first entry reads "FEHLER #1".
            detailReport.AppendLine($"═══ FEHLER #{i + 1} ═══════════════════════════════════════════")
            detailReport.AppendLine($"Zeit: {err.Timestamp:HH:mm:ss.fff}")
            detailReport.AppendLine($"ViewModel: {err.ViewModelType}")
            detailReport.AppendLine($"Fehlende Property: {err.MissingProperty}")
            detailReport.AppendLine($"Binding-Pfad: {err.BindingPath}")
            detailReport.AppendLine()

            ' Entries lacking either the type or the property name are still listed, but get no
            ' suggestion.
            If err.IsPropertyNotFound Then
                detailReport.AppendLine(err.GetFixSuggestion())
            End If

            detailReport.AppendLine()
        Next

        ' Report in Datei speichern
        Dim reportPath As String = Path.Combine(
        s_reportDirectory.FullName,
        $"BindingErrors_Detailed_{DateTime.Now:yyyyMMdd_HHmmss}.txt")

        File.WriteAllText(reportPath, detailReport.ToString())

        ' Kurze Zusammenfassung anzeigen
        Dim summary As New StringBuilder()
        summary.AppendLine($"🔍 {errors.Count} Binding-Fehler gefunden:")
        summary.AppendLine()

        ' The message box lists at most five entries; with 8 errors it shows five bullets and then
        ' "... und 3 weitere".
        For Each err As BindingErrorInfo In errors.Take(5)
            summary.AppendLine($"• {err.ViewModelType}.{err.MissingProperty}")
        Next

        If errors.Count > 5 Then
            summary.AppendLine($"... und {errors.Count - 5} weitere")
        End If

        summary.AppendLine()
        summary.AppendLine("📄 Detaillierter Report mit Fix-Vorschlägen:")
        summary.AppendLine(reportPath)

        CustomMessageBox.Show(
        summary.ToString(),
        "Binding-Fehler-Analyse",
        MessageBoxButton.OK,
        MessageBoxImage.Warning)

        ' Optional: Report im Editor öffnen
        If CustomMessageBox.Show(
        "Möchten Sie den detaillierten Report öffnen?",
        "Report öffnen?",
        MessageBoxButton.YesNo,
        MessageBoxImage.Question) = MessageBoxResult.Yes Then

            ' The detailed file is opened in Notepad only when the user answers Yes.
            Process.Start("notepad.exe", reportPath)
        End If
    End Sub

    ''' <summary>
    ''' Generiert Fix-Code für alle gefundenen Fehler
    ''' </summary>
    Public Shared Function GenerateFixCode() As Dictionary(Of String, String)
        ' Returns Nothing rather than an empty dictionary when Enable was never called.
        If s_listener Is Nothing Then Return Nothing

        Dim fixes As New Dictionary(Of String, String)()
        Dim errors As List(Of BindingErrorInfo) = s_listener.GetParsedErrors()

        For Each err As BindingErrorInfo In errors
            If err.IsPropertyNotFound Then
                Dim key As String = $"{err.ViewModelType}.{err.MissingProperty}"

                ' The key is "Type.Property". Repeated errors for the same pair keep only the
                ' first suggestion, which is identical anyway because it is built from those two
                ' fields alone.
                If Not fixes.ContainsKey(key) Then
                    fixes.Add(key, err.GetFixSuggestion())
                End If
            End If
        Next

        Return fixes
    End Function

End Class
End Namespace
