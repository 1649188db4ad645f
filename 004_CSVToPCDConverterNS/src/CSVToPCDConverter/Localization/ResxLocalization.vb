' Serves localized strings through a default indexer that reads from a replaceable
' ILocalizationService, and tells bindings to re-read everything when the culture or the service
' changes. The shared Instance is the binding source. Its constructor subscribes to the default
' service's CultureChanged event, and SetService moves that subscription to the new service.
Imports System.ComponentModel

Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace CSVToPCDConverter.Localization
Public Class ResxLocalization
    Implements INotifyPropertyChanged

#Region "Fields"

    Private s_service As ILocalizationService = New ResxLocalizationService()

    Public Shared ReadOnly Instance As New ResxLocalization()

#End Region ' Fields

    Private Sub OnCultureChanged(sender As Object, e As EventArgs)
        ' An empty property name tells WPF that all properties changed, so every Item[key] binding
        ' refreshes at once.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Empty))
    End Sub

#Region "Implementation of INotifyPropertyChanged"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region ' Implementation of INotifyPropertyChanged

#Region "Public Methods"

    Public Sub New()
        AddHandler s_service.CultureChanged, AddressOf OnCultureChanged
    End Sub

    Public Sub SetService(ByVal service As ILocalizationService)
        ArgumentNullException.ThrowIfNull(service, NameOf(service))
        ' Unsubscribing first stops the old service from triggering refreshes on this instance.
        RemoveHandler s_service.CultureChanged, AddressOf OnCultureChanged
        s_service = service
        AddHandler s_service.CultureChanged, AddressOf OnCultureChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Empty))
    End Sub

    Public Sub ChangeCulture(ByVal culture As Globalization.CultureInfo)
        s_service.ChangeCulture(culture)
    End Sub

    Default Public ReadOnly Property Item(ByVal key As String) As String
        Get
            Return s_service.GetString(key)
        End Get
    End Property

#End Region ' Public Methods

End Class
End Namespace
