Imports System.Resources
Imports System.ComponentModel
Imports System.Globalization

Namespace ViewModel
''' <summary>
''' Implements <see cref="ILocalizationService"/> using a ResX resource file compiled into the
''' CSVToPCDConverter.Common assembly under the default namespace.
''' </summary>
Public NotInheritable Class ResxLocalizationService
    Implements ILocalizationService

#Region " decl's "

    Private ReadOnly _resourceManager As ResourceManager


#End Region


#Region " c'tor "


    ''' <summary>
    ''' Creates a service for the CSVToPCDConverter resource file.
    ''' </summary>
    Public Sub New()
        ' The base name must match a resource embedded in this class's assembly. Otherwise
        ' GetString throws MissingManifestResourceException.
        _resourceManager = New ResourceManager(
            "CSVToPCDConverter.Common.Resources.CSVToPCDConverter",
            GetType(ResxLocalizationService).Assembly)

    End Sub

    ''' <summary>
    '''  Creates a service backed by a caller-supplied ResourceManager.
    ''' </summary>
    Public Sub New(resourceManager As ResourceManager)
        ArgumentNullException.ThrowIfNull(resourceManager)
        _resourceManager = resourceManager
    End Sub


#End Region


#Region " Custom methods "


    ''' <summary>
    ''' Returns the localized string for resourceKey in the current UI culture.
    ''' </summary>
    Public Function GetString(resourceKey As String) As String Implements ILocalizationService.GetString

        Dim Value As String = _resourceManager.GetString(resourceKey, CultureInfo.CurrentUICulture)

        ' A missing key returns the key in brackets, for example "[Title]", instead of Nothing, so
        ' untranslated entries stay visible. A null resourceKey makes ResourceManager throw.
        Return If(Value, $"[{resourceKey}]")

    End Function 'GetString


#End Region

End Class

End Namespace
