Imports System.Resources
Imports System.ComponentModel
Imports System.Globalization

Namespace ViewModel.Services
''' <summary>
''' Lets <see cref="ILocalizationService"/> read through a caller-supplied ResourceManager instead
''' of the generated ResourceCSVConverter class.
''' </summary>
Partial Public NotInheritable Class ResxLocalizationService
    Implements ILocalizationService

#Region " decl's "

    Private ReadOnly _resourceManager As ResourceManager


#End Region


#Region " c'tor "


    ''' <summary>
    ''' Creates a service for the generated ResourceCSVConverter class (no ResourceManager).
    ''' </summary>
    Public Sub New()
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
    ''' Returns the localized string for resourceKey in the current UI culture from the
    ''' ResourceManager given to the constructor.
    ''' </summary>
    Private Function GetStringFromResourceManager(resourceKey As String) As String

        Dim Value As String = _resourceManager.GetString(resourceKey, CultureInfo.CurrentUICulture)

        ' A missing key returns the key in brackets, for example "[Title]", instead of Nothing, so
        ' untranslated entries stay visible. A null resourceKey makes ResourceManager throw.
        Return If(Value, $"[{resourceKey}]")

    End Function 'GetString


#End Region

End Class

End Namespace
