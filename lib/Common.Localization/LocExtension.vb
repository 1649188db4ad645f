Imports System.Windows.Data
Imports System.Windows.Markup
Imports Common.Localization.CSVKonverter.Resources

''' <summary>
''' The texts of ResourceCSVConverter by key, for bindings. Raises PropertyChanged for all keys when
''' ResourceCSVConverter.Culture changes, so bound texts switch language at once.
''' </summary>
Public NotInheritable Class TranslationSource
    Implements INotifyPropertyChanged

    Public Shared ReadOnly Property Instance As New TranslationSource()

    Private Sub New()
        AddHandler ResourceCSVConverter.CultureChanged, Sub(s, e) RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Empty))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The text of key, or Nothing when the resources have no such key.
    ''' </summary>
    Default Public ReadOnly Property Item(key As String) As String
        Get
            Return ResourceCSVConverter.GetText(key)
        End Get
    End Property

End Class

''' <summary>
''' {loc:Loc Key=...}: binds a property to the text of Key in ResourceCSVConverter. A key without
''' text shows FallbackValue, else FallbackText, else !Key!.
''' </summary>
<MarkupExtensionReturnType(GetType(Object))>
Public Class LocExtension
    Inherits MarkupExtension

    Public Sub New()
    End Sub

    Public Sub New(key As String)
        Me.Key = key
    End Sub

    Public Property Key As String

    Public Property FallbackText As String

    Public Property FallbackValue As Object

    ''' <summary>
    ''' Kept as XAML sets them; every Loc reads the one shared ResourceCSVConverter.
    ''' </summary>
    Public Property IsGlobal As Boolean = True

    Public Property ServiceID As String

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Dim fallback As Object = If(FallbackValue, If(FallbackText, CObj($"!{Key}!")))
        Dim binding As New Binding($"[{Key}]") With {
            .Source = TranslationSource.Instance,
            .Mode = BindingMode.OneWay,
            .FallbackValue = fallback,
            .TargetNullValue = fallback
        }
        Return binding.ProvideValue(serviceProvider)
    End Function

End Class
