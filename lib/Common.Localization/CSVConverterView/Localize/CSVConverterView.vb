Imports Common.Localization.CSVKonverter.Resources

Namespace CSVConverterView.Localize

    ''' <summary>
    ''' Texts that XAML reads with x:Static (LocTranslate + resource key). x:Static reads a text once,
    ''' when the view is loaded, in the culture set at that moment.
    ''' </summary>
    Public NotInheritable Class CSVConverterView

        Private Sub New()
        End Sub

        Private Shared Function Translate(key As String) As String
            Return If(ResourceCSVConverter.GetText(key), key)
        End Function

        Public Shared ReadOnly Property LocTranslateCSVConverter_AvalonDock As String
            Get
                Return Translate("CSVConverter_AvalonDock")
            End Get
        End Property

        Public Shared ReadOnly Property LocTranslateCSVConverter_RightClick_Menu_MessPP_Commands As String
            Get
                Return Translate("CSVConverter_RightClick_Menu_MessPP_Commands")
            End Get
        End Property

        Public Shared ReadOnly Property LocTranslateWindow_PropertyEditor__Buttons_OK As String
            Get
                Return Translate("Window_PropertyEditor__Buttons_OK")
            End Get
        End Property

        Public Shared ReadOnly Property LocTranslateWindow_PropertyEditor__Buttons_Cancel As String
            Get
                Return Translate("Window_PropertyEditor__Buttons_Cancel")
            End Get
        End Property

    End Class

End Namespace
