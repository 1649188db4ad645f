Option Strict On
Option Explicit On
Option Infer Off

Imports System.Globalization

Namespace ViewModel.Services

    ''' <summary>
    ''' Ressourcenzugriff. ResourceManager noch Globalisation.CurrentUICulture setzen.
    ''' </summary>
    Public Interface ILocalizationService

        ''' <summary>
        ''' Lokale Texte abrufen
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns></returns>
        Function GetString(ByVal key As String) As String

        ''' <summary>
        ''' Sprache wechseln
        ''' </summary>
        ''' <param name="culture"></param>
        Sub ChangeCulture(ByVal culture As CultureInfo)

        ''' <summary>
        ''' Strings already returned by GetString stay in the old language. Views need this event to
        ''' reread text after ChangeCulture.
        ''' </summary>
        Event CultureChanged As EventHandler

    End Interface

End Namespace
