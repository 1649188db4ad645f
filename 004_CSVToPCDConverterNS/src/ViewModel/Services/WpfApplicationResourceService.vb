' Adds a resource dictionary to the running WPF application's merged dictionaries, at most once
' per source Uri. It does nothing when no application or resource set exists.
Imports System.Windows

Namespace ViewModel.Services
Public Class WpfApplicationResourceService
    Implements IApplicationResourceService

    Public Sub AddMergedDictionary(resourceUri As System.Uri) Implements IApplicationResourceService.AddMergedDictionary

        ArgumentNullException.ThrowIfNull(resourceUri, NameOf(resourceUri))

        Dim currentApp As Application = Application.Current
        If currentApp Is Nothing OrElse currentApp.Resources Is Nothing Then
            Return
        End If

        ' Duplicates are detected by equal Source Uri; merged dictionaries without a Source are
        ' never counted as matches.
        If currentApp.Resources.MergedDictionaries.Any(Function(d) d.Source IsNot Nothing AndAlso d.Source.Equals(resourceUri)) Then
            Return
        End If

        Dim dict As New ResourceDictionary() With {.Source = resourceUri}
        currentApp.Resources.MergedDictionaries.Add(dict)

    End Sub
End Class
End Namespace
