' A XAML markup extension that turns a key into a one-way binding on the shared ResxLocalization
' indexer, so the text refreshes whenever that object signals a change.
Imports System.Windows.Data
Imports System.Windows.Markup

Namespace CSVToPCDConverter.Localization
Public Class LocExtension
    Inherits MarkupExtension

#Region "Properties"

    Public Property Key As String

#End Region ' Properties

#Region "Constructor"

    Public Sub New()
    End Sub

    Public Sub New(ByVal key As String)
        Me.Key = key
    End Sub

#End Region ' Constructor

    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        Dim binding = New Binding($"Item[{Key}]") With
        {
            .Source = ResxLocalization.Instance,
            .Mode = BindingMode.OneWay
        }
        ' Shown when the binding cannot produce a value; for example, key Title displays !Title!.
        binding.FallbackValue = $"!{Key}!"

        Return binding.ProvideValue(serviceProvider)
    End Function
End Class
End Namespace
