Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The strings of XmlResource.resx. The program looks the texts up through its localization
    ''' service by these names (NameOf); the values here are the neutral texts.
    ''' </summary>
    Friend NotInheritable Class XmlResource

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("CSVToPCDConverter_NS.XmlResource", GetType(XmlResource).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo

        ''' <summary>"Ready".</summary>
        Friend Shared ReadOnly Property Activity_Ready() As String
            Get
                Return ResourceManager.GetString("Activity_Ready", Culture)
            End Get
        End Property

    End Class

End Namespace
