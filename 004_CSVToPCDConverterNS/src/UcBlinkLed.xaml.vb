Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Round status light. Each Blink turns it red and sets it back to DarkSeaGreen after 0.2 s through
''' the storyboard in the XAML.
''' </summary>
Public Class UcBlinkLed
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
                                                                                        GetType(RoutedEventHandler), GetType(UcBlinkLed))
    ''' <summary>
    ''' Blink-Event Call host Windows Event
    ''' </summary>
    ''' <remarks></remarks>
    Public Custom Event Blink As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            ' Handlers are kept in the WPF routed-event store, not in a delegate field, so XAML
            ' triggers and code subscribers share one list.
            [AddHandler](BlinkEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedEventHandler)
            [RemoveHandler](BlinkEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            ' The sender argument is ignored. With Direct routing, only handlers on this control
            ' receive the event and it does not bubble to the parent.
            MyBase.RaiseEvent(e)
        End RaiseEvent
    End Event


    ''' <summary>
    ''' Blink-Event 
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly BlinkOffEvent As RoutedEvent = EventManager.RegisterRoutedEvent("BlinkOff", RoutingStrategy.Direct,
                                                                                        GetType(RoutedEventHandler), GetType(UcBlinkLed))
    ''' <summary>
    ''' Blink-Event Call host Windows Event
    ''' </summary>
    ''' <remarks></remarks>
    Public Custom Event BlinkOff As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            [AddHandler](BlinkOffEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedEventHandler)
            [RemoveHandler](BlinkOffEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            ' The XAML starts no animation for BlinkOff, so only external subscribers react to it.
            MyBase.RaiseEvent(e)
        End RaiseEvent
    End Event
    ''' <summary>
    ''' Raise BlinkEvent to switch the led from the view
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RaiseBlinkEvent()
        ' The event identity travels in the args, so raising it needs no sender.
        Dim newEventArgs As New System.Windows.RoutedEventArgs(UcBlinkLed.BlinkEvent)
        MyBase.RaiseEvent(newEventArgs)

    End Sub


    ''' <summary>
    ''' Raise the Event that led is switched off (to switch the led from the view)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RaiseLedIsOffEvent()
        ' Works like RaiseBlinkEvent but raises BlinkOffEvent.
        Dim newEventArgs As New System.Windows.RoutedEventArgs(UcBlinkLed.BlinkOffEvent)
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
