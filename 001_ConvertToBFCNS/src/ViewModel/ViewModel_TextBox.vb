' Holds the text and visibility of a bound text box as a view model: each property setter stores
' the new value in its protected field and then raises PropertyChanged with the property's name,
' so WPF bindings refresh. Visibility starts as Visible in the constructor, while Text starts as
' Nothing.
Imports System.ComponentModel
Imports System.Windows

Namespace ViewModel
    Public Class ViewModel_TextBox
        Implements INotifyPropertyChanged

#Region "Property Changed"
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            ' RaiseEvent does nothing when no handler is attached, so setting a property before
            ' any binding exists raises nothing.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region 'Property Changed

        Protected _Text As String
        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = value
                ' The event is raised even when the new value equals the old one, and the string
                ' must match the property name exactly or bound targets will not update.
                OnPropertyChanged("Text")
            End Set
        End Property

        Protected _Visibility As Visibility
        Public Property Visibility As Visibility
            Get
                Return _Visibility
            End Get
            Set(value As Visibility)
                _Visibility = value
                OnPropertyChanged("Visibility")
            End Set
        End Property

        Public Sub New()
            Try
                _Visibility = Visibility.Visible
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ViewModel_StatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

    End Class
End Namespace
