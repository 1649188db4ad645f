' Holds one binding error split into fields, and can turn it into a suggested property
' declaration. IsPropertyNotFound is the gate for that: only when both the view-model type and the
' property name were filled in does GetFixSuggestion return text. In every other case it returns
' an empty string. The suggestion is plain text that names a file after the type and declares a
' String property with a backing field and a change notification.
Imports System.Text

Namespace Helper
''' <summary>
''' Strukturierter Fehler-Eintrag
''' </summary>
Public Class BindingErrorInfo
    Property FullMessage As String
    Property Timestamp As DateTime
    Property MissingProperty As String
    Property ViewModelType As String
    Property BindingPath As String

    Public ReadOnly Property IsPropertyNotFound As Boolean
        Get
            ' Both names must be non-empty; BindingPath and FullMessage play no part in this test.
            Return Not String.IsNullOrEmpty(MissingProperty) AndAlso Not String.IsNullOrEmpty(ViewModelType)
        End Get
    End Property

    ''' <summary>
    ''' Generiert Fix-Vorschlag für diesen Fehler
    ''' </summary>
    Public Function GetFixSuggestion() As String
        ' This check also protects the Substring calls below from a Nothing or empty property
        ' name.
        If Not IsPropertyNotFound Then Return String.Empty

        Dim suggestion As New StringBuilder()
        suggestion.AppendLine($"💡 FIX-VORSCHLAG für '{ViewModelType}.{MissingProperty}':")
        suggestion.AppendLine()
        suggestion.AppendLine($"1. Öffne die Datei: {ViewModelType}.vb")
        suggestion.AppendLine($"2. Füge folgende Eigenschaft hinzu:")
        suggestion.AppendLine()
        ' The backing field lower-cases only the first character; for MissingProperty "Name" the
        ' field is "_name".
        suggestion.AppendLine($"Private _{MissingProperty.Substring(0, 1).ToLower()}{MissingProperty.Substring(1)} As String")
        suggestion.AppendLine()
        suggestion.AppendLine($"Public Property {MissingProperty} As String")
        suggestion.AppendLine("    Get")
        suggestion.AppendLine($"        Return _{MissingProperty.Substring(0, 1).ToLower()}{MissingProperty.Substring(1)}")
        suggestion.AppendLine("    End Get")
        suggestion.AppendLine("    Set(value As String)")
        suggestion.AppendLine($"        If _{MissingProperty.Substring(0, 1).ToLower()}{MissingProperty.Substring(1)} <> value Then")
        suggestion.AppendLine($"            _{MissingProperty.Substring(0, 1).ToLower()}{MissingProperty.Substring(1)} = value")
        suggestion.AppendLine($"            OnPropertyChanged(NameOf({MissingProperty}))")
        suggestion.AppendLine("        End If")
        suggestion.AppendLine("    End Set")
        suggestion.AppendLine("End Property")

        Return suggestion.ToString()
    End Function

    ''' <summary>
    ''' The format has no date part, so entries from different days look alike; missing fields
    ''' simply appear as empty text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"[{Timestamp:HH:mm:ss}] {ViewModelType}.{MissingProperty} - {BindingPath}"
    End Function
End Class
End Namespace
