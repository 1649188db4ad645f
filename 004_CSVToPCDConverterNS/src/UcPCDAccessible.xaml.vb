Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Connection indicator with the same 0.2 s red flash as UcBlinkLed. It has only a Blink event and
''' no BlinkOff.
''' </summary>
Public Class UcPCDAccessible
    Inherits UserControl
    Implements INotifyPropertyChanged

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Events which can be raised from the Viewmodel to blink the Led"


    ''' <summary>
    ''' Blink-Event 
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly BlinkEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Blink", RoutingStrategy.Direct,
                                                                                        GetType(RoutedEventHandler), GetType(UcPCDAccessible))
    ''' <summary>
    ''' Blink-Event Call host Windows Event
    ''' </summary>
    ''' <remarks></remarks>
    Public Custom Event Blink As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            ' The event is registered for this type, so UcBlinkLed.Blink handlers are never called
            ' here.
            [AddHandler](BlinkEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedEventHandler)
            [RemoveHandler](BlinkEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            MyBase.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Raise BlinkEvent to switch the led from the view
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RaiseBlinkEvent()
        ' Raising again while the light is red starts the flash over from red.
        Dim newEventArgs As New System.Windows.RoutedEventArgs(UcPCDAccessible.BlinkEvent)
        MyBase.RaiseEvent(newEventArgs)

    End Sub


#End Region


#Region "PropertyChangedEventHandler"

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' A null or empty name tells WPF bindings that every property changed.
    ''' </summary>
    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub


#End Region

End Class
