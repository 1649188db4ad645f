Imports System.Globalization
Imports Common.Localization.CSVKonverter.Resources
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib

Namespace ViewModel

    ''' <summary>
    ''' Builds the drop-down entries of an oCSVSettings enum for the settings grids: one entry per
    ''' defined value (aliases once), labelled with the resource text ENUM_&lt;ENUMNAME&gt;_&lt;MEMBER&gt;
    ''' (e.g. ENUM_JANEIN_JA) in the current UI culture, or with the member name when no such text exists.
    ''' </summary>
    Friend Module EnumItemSourceHelper

        Friend Function ItemsOf(enumType As Type) As IEnumerable(Of SimplePropertyGrid.ItemDescriptor)
            Dim items As New List(Of SimplePropertyGrid.ItemDescriptor)
            For Each value As Object In [Enum].GetValues(enumType).Cast(Of Object)().Distinct()
                items.Add(New SimplePropertyGrid.ItemDescriptor(value, DisplayText(enumType, value)))
            Next
            Return items
        End Function

        Friend Function DisplayText(enumType As Type, value As Object) As String
            Dim member As String = [Enum].GetName(enumType, value)
            If member Is Nothing Then Return Convert.ToString(value, CultureInfo.InvariantCulture)
            Dim key As String = $"{enumType.Name}_{member}".ToUpperInvariant()
            Dim text As String = Nothing
            Try
                text = ResourceCSVConverter.ResourceManager.GetString(key, CultureInfo.CurrentUICulture)
            Catch ex As Resources.MissingManifestResourceException
                text = Nothing
            End Try
            Return If(String.IsNullOrEmpty(text), member, text)
        End Function

    End Module

    ''' <summary>Search-run types (oCSVSettings.ENUM_SUCHLAUF).</summary>
    Public Class EnumSuchlaufTyp
        Implements SimplePropertyGrid.IItemsSource
        Public Function GetValues() As IEnumerable(Of SimplePropertyGrid.ItemDescriptor) Implements SimplePropertyGrid.IItemsSource.GetValues
            Return ItemsOf(GetType(oCSVSettings.ENUM_SUCHLAUF))
        End Function
    End Class

    ''' <summary>Modes of the hole search depth (oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE).</summary>
    Public Class EnumSuchlauftiefe
        Implements SimplePropertyGrid.IItemsSource
        Public Function GetValues() As IEnumerable(Of SimplePropertyGrid.ItemDescriptor) Implements SimplePropertyGrid.IItemsSource.GetValues
            Return ItemsOf(GetType(oCSVSettings.ENUM_LOCHSUCHLAUFTIEFE))
        End Function
    End Class

    ''' <summary>Yes/no (oCSVSettings.ENUM_JANEIN).</summary>
    Public Class EnumJaNein
        Implements SimplePropertyGrid.IItemsSource
        Public Function GetValues() As IEnumerable(Of SimplePropertyGrid.ItemDescriptor) Implements SimplePropertyGrid.IItemsSource.GetValues
            Return ItemsOf(GetType(oCSVSettings.ENUM_JANEIN))
        End Function
    End Class

    ''' <summary>
    ''' Text of a yes/no value for read-only display, the same text as the EnumJaNein drop-down.
    ''' </summary>
    Public NotInheritable Class EnumJaNeinSource
        Private Sub New()
        End Sub
        Public Shared Function GetValue(value As oCSVSettings.ENUM_JANEIN) As String
            Return DisplayText(GetType(oCSVSettings.ENUM_JANEIN), value)
        End Function
    End Class

    ''' <summary>Where new commands are inserted (oCSVSettings.ENUM_INSERTATMODE).</summary>
    Public Class EnumInsertAtModeSource
        Implements SimplePropertyGrid.IItemsSource
        Public Function GetValues() As IEnumerable(Of SimplePropertyGrid.ItemDescriptor) Implements SimplePropertyGrid.IItemsSource.GetValues
            Return ItemsOf(GetType(oCSVSettings.ENUM_INSERTATMODE))
        End Function
    End Class

    ''' <summary>Point types (oCSVSettings.ENUM_POINTTYP).</summary>
    Public Class EnumPointtypSource
        Implements SimplePropertyGrid.IItemsSource
        Public Function GetValues() As IEnumerable(Of SimplePropertyGrid.ItemDescriptor) Implements SimplePropertyGrid.IItemsSource.GetValues
            Return ItemsOf(GetType(oCSVSettings.ENUM_POINTTYP))
        End Function
    End Class

    ''' <summary>Output of dimensions (oCSVSettings.ENUM_OUTPUT).</summary>
    Public Class OuputCaseSource
        Implements SimplePropertyGrid.IItemsSource
        Public Function GetValues() As IEnumerable(Of SimplePropertyGrid.ItemDescriptor) Implements SimplePropertyGrid.IItemsSource.GetValues
            Return ItemsOf(GetType(oCSVSettings.ENUM_OUTPUT))
        End Function
    End Class

End Namespace
