' Looks up localized UI strings by key and lets the culture be switched at run time. When a
' resource manager is present the lookup goes to it. Otherwise the key is treated as the name of a
' public static property on the generated ResourceCSVConverter class, found by reflection and
' cached per key. ChangeCulture sets the culture on that class and then raises CultureChanged so
' listeners can reload their texts.
Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.Reflection
Imports Common.Localization.CSVKonverter.Resources

Namespace ViewModel.Services

Public NotInheritable Class ResxLocalizationService
    Implements ILocalizationService

    Private Shared ReadOnly s_resourceType As Type = GetType(Common.Localization.CSVKonverter.Resources.ResourceCSVConverter)
    ''' <summary>
    ''' Shared across instances; it caches property metadata, not text, so cached entries stay valid
    ''' after a culture change.
    ''' </summary>
    Private Shared ReadOnly s_propertyCache As New ConcurrentDictionary(Of String, PropertyInfo)

    Public Event CultureChanged As EventHandler Implements ILocalizationService.CultureChanged

    Public Function GetString(key As String) As String Implements ILocalizationService.GetString
        ' An empty or null key gives an empty string instead of a placeholder.
        If String.IsNullOrEmpty(key) Then Return String.Empty
        If _resourceManager IsNot Nothing Then Return GetStringFromResourceManager(key)

        Try
            ' GetOrAdd also stores a Nothing result, so an unknown key is looked up by reflection
            ' only once.
            Dim prop As PropertyInfo = s_propertyCache.GetOrAdd(
                key,
                Function(k) s_resourceType.GetProperty(k, BindingFlags.Static Or BindingFlags.Public))

            If prop IsNot Nothing Then
                Return TryCast(prop.GetValue(Nothing), String)
            End If
            ' Unknown keys come back marked, for example key "Foo" gives "!Foo!", so missing
            ' resources show up in the UI.
            Return $"!{key}!"
        Catch ex As Exception
            ' Any reflection failure is returned as text instead of thrown, so callers always
            ' receive a string.
            Return ex.Message
        End Try
    End Function

    Public Sub ChangeCulture(culture As CultureInfo) Implements ILocalizationService.ChangeCulture
        ' This culture belongs to the shared generated class, so it affects every instance of this
        ' service and every direct use of ResourceCSVConverter.
        ResourceCSVConverter.Culture = culture
        RaiseEvent CultureChanged(Me, EventArgs.Empty)
    End Sub
End Class
End Namespace
