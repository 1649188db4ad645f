Imports System.ComponentModel
Imports AvalonDock.Presentation.ViewModel
Imports Common.BasisKlassen
Imports CSVConverter.Common

Namespace ViewModel

    ''' <summary>Tool pane of the debug settings; the settings are saved when the workspace closes.</summary>
    Public Class DebugSettingsPresenter
        Inherits ToolViewModel

        ''' <summary>Raised when ShowDebugControls changes, with that property's name.</summary>
        Public Event ShowDebugControlPropertyChanged As PropertyChangedEventHandler
        ''' <summary>Raised when any debug setting changes.</summary>
        Public Event PropertiesChangedEvent(sender As Object)

        ''' <summary>
        ''' The pane's visibility is taken from the stored ShowDebugControls flag once, at
        ''' construction. Later changes made through the ShowDebugControls property do not touch
        ''' IsVisible in this class; they only raise the notifications and events.
        ''' </summary>
        Public Sub New(DebugSettings As DebugSettings, LogfileWriter As LogfileWriter, IsTestView As Boolean, IsPerformanceView As Boolean)
            Me.DebugSettings = DebugSettings
            Me.LogfileWriter = LogfileWriter
            Me.IsTestView = IsTestView
            Me.IsPerformanceView = IsPerformanceView
            Title = "Debug Settings"
            ContentId = NameOf(DebugSettingsPresenter)
            IsVisible = DebugSettings.ShowDebugControls
        End Sub

        ''' <summary>
        ''' The pane keeps no backing fields of its own. Both setting properties below read and
        ''' write this object directly, so whoever else holds the same DebugSettings sees the pane's
        ''' changes.
        ''' </summary>
        Public ReadOnly Property DebugSettings As DebugSettings
        Public ReadOnly Property LogfileWriter As LogfileWriter
        ''' <summary>The program was started as test view (command line).</summary>
        Public ReadOnly Property IsTestView As Boolean
        ''' <summary>The program was started as performance view (command line); MaxNumberOfCommands applies then.</summary>
        Public ReadOnly Property IsPerformanceView As Boolean

        ''' <summary>
        ''' The setter stores the value first and raises the notifications after, so every handler
        ''' already reads the new flag. It raises three notifications: the binding notification, the
        ''' dedicated ShowDebugControlPropertyChanged with the property name, and the general
        ''' PropertiesChangedEvent.
        ''' </summary>
        Public Property ShowDebugControls As Boolean
            Get
                Return DebugSettings.ShowDebugControls
            End Get
            Set(value As Boolean)
                ' Setting the value it already has returns early, so repeated assignments raise no
                ' events.
                If DebugSettings.ShowDebugControls = value Then Return
                DebugSettings.ShowDebugControls = value
                OnPropertyChanged(NameOf(ShowDebugControls))
                RaiseEvent ShowDebugControlPropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ShowDebugControls)))
                RaiseEvent PropertiesChangedEvent(Me)
            End Set
        End Property

        ''' <summary>
        ''' This setter follows the same pattern as ShowDebugControls but raises only
        ''' PropertiesChangedEvent, not ShowDebugControlPropertyChanged. The value has no range
        ''' check, so zero or a negative number is stored as given.
        ''' </summary>
        Public Property MaxNumberOfCommands As Integer
            Get
                Return DebugSettings.MaxNumberOfCommands
            End Get
            Set(value As Integer)
                If DebugSettings.MaxNumberOfCommands = value Then Return
                DebugSettings.MaxNumberOfCommands = value
                OnPropertyChanged(NameOf(MaxNumberOfCommands))
                RaiseEvent PropertiesChangedEvent(Me)
            End Set
        End Property

    End Class

    ''' <summary>Tool pane of the data grid settings.</summary>
    Public Class DatagridSettingsView
        Inherits ToolViewModel

        ''' <summary>
        ''' The DatagridSettings object passed in; the pane reads and writes its flag through it and
        ''' keeps no copy of the value.
        ''' </summary>
        Private ReadOnly _Settings As DatagridSettings

        Public Sub New(DatagridSettings As DatagridSettings)
            _Settings = DatagridSettings
            Title = "Datagrid Settings"
            ContentId = NameOf(DatagridSettingsView)
        End Sub

        ''' <summary>
        ''' Only the binding notification is raised, and only when the value actually changes; this
        ''' pane has no events of its own.
        ''' </summary>
        Public Property IsDeferredScrollingEnabled As Boolean
            Get
                Return _Settings.IsDeferredScrollingEnabled
            End Get
            Set(value As Boolean)
                If _Settings.IsDeferredScrollingEnabled = value Then Return
                _Settings.IsDeferredScrollingEnabled = value
                OnPropertyChanged(NameOf(IsDeferredScrollingEnabled))
            End Set
        End Property

    End Class

End Namespace
