Imports System.Resources

Namespace CSVKonverter.Resources

    ''' <summary>
    ''' Strongly typed access to the texts of ResourceCSVConverter.resx. The neutral file holds the
    ''' English texts; a culture without its own file (or a key missing there) falls back to them.
    ''' The key properties themselves are in ResourceCSVConverter.Designer.vb, one per resx entry.
    ''' </summary>
    Partial Public Class ResourceCSVConverter

        Private Shared s_resourceMan As ResourceManager
        Private Shared s_resourceCulture As CultureInfo

        ''' <summary>
        ''' Raised after Culture was set, so that views holding texts can read them again.
        ''' </summary>
        Friend Shared Event CultureChanged As EventHandler

        Public Shared ReadOnly Property ResourceManager As ResourceManager
            Get
                If s_resourceMan Is Nothing Then
                    s_resourceMan = New ResourceManager("Common.Localization.CSVKonverter.Resources.ResourceCSVConverter",
                                                        GetType(ResourceCSVConverter).Assembly)
                End If
                Return s_resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The culture every text of this class is read in. Nothing means the thread's
        ''' CurrentUICulture.
        ''' </summary>
        Public Shared Property Culture As CultureInfo
            Get
                Return s_resourceCulture
            End Get
            Set(value As CultureInfo)
                s_resourceCulture = value
                RaiseEvent CultureChanged(Nothing, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>
        ''' The text of key in Culture, or Nothing when the resx has no such key.
        ''' </summary>
        Friend Shared Function GetText(key As String) As String
            If String.IsNullOrEmpty(key) Then Return Nothing
            Return ResourceManager.GetString(key, s_resourceCulture)
        End Function

    End Class

End Namespace
