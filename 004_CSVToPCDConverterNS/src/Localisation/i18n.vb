Imports Common.Localization.CSVKonverter.Resources

Namespace Localisation.i18n

    ''' <summary>The texts i18n.T gives; each name without its leading "s" is the resource key.</summary>
    Public Enum TextID
        sCADAccessView
    End Enum

    ''' <summary>The program's texts in the language of the user interface (ResourceCSVConverter.Culture).</summary>
    Public NotInheritable Class i18n

        Private Sub New()
        End Sub

        ''' <summary>The text of the ID; its name when the resources have no text for it.</summary>
        Public Shared Function T(_ID As TextID) As String
            Dim Key As String = _ID.ToString().Substring(1)
            Dim Text As String = ResourceCSVConverter.ResourceManager.GetString(Key, ResourceCSVConverter.Culture)
            Return If(String.IsNullOrEmpty(Text), Key, Text)
        End Function

    End Class

End Namespace
