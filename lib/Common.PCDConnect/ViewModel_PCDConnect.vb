Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports CommunityToolkit.Mvvm.Messaging
Imports PCDLRN
Imports Common.PCDConnect.Messages
Imports Common.PCDInfo
Imports Common.PCDWrapper

Namespace Common.PCDConnect.ViewModel

    ''' <summary>
    ''' An open part program of the host as the converter follows it: HasChange is set when commands
    ''' were added to it and reset by whoever reads the program again.
    ''' </summary>
    Public Class ClsMessprogrammView
        Implements INotifyPropertyChanged

        ''' <summary>Key of the reason "read the program again because the part programs changed".</summary>
        Public Const Constant_EinlesenMessprommAufgrundGeanderterPartProgramme As String = "EinlesenMessprommAufgrundGeanderterPartProgramme"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New(_Messprogramm As PartProgram)
            Messprogramm = _Messprogramm
        End Sub

        Public ReadOnly Property Messprogramm As PartProgram

        Public ReadOnly Property FullName As String
            Get
                Return Messprogramm?.FullName
            End Get
        End Property

        ''' <summary>Same as FullName.</summary>
        Public ReadOnly Property MessProgramFullName As String
            Get
                Return FullName
            End Get
        End Property

        Private _HasChange As Boolean = True
        ''' <summary>True until the program has been read; set again when commands are added to it.</summary>
        Public Property HasChange As Boolean
            Get
                Return _HasChange
            End Get
            Set(value As Boolean)
                If _HasChange = value Then Return
                _HasChange = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(HasChange)))
            End Set
        End Property

        ''' <summary>Number of commands the program had when last counted; -1 when not known.</summary>
        Public Property CommandsCounter As Integer = -1

        Public Overrides Function ToString() As String
            Return Messprogramm?.FullName
        End Function

    End Class

    ''' <summary>
    ''' The connection of the converter to the CMM host program (through its automation API PCDLRN):
    ''' connects when the switch is turned on, follows the host's part programs and their changes and
    ''' tells the rest of the program through events and messages.
    ''' </summary>
    Public Class ViewModel_PCDConnect
        Implements INotifyPropertyChanged

        Private Const ConstClassName As String = "ViewModel_PCDConnect"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>Raised when the accessibility of an active part program changes (for every instance).</summary>
        Public Shared Event IsPPAccessibleEvent(_IsPPAccessible As Boolean)
        Public Event OpenPartProgramEvent()
        Public Event ClosePartProgramEvent()

        Private ReadOnly _IsConnectEnabled As Boolean
        Private _PCD As PCDLRN.Application
        Private _Events As ApplicationObjectEvents
        Private _ConnectCount As Integer
        Private _LastIsPPAccessible As Boolean

        ''' <param name="_IsConnectEnabled">False: the converter runs without host (no connection is ever made).</param>
        ''' <param name="_IsConnectNow">True: connect at once; otherwise when the switch is turned on.</param>
        Public Sub New(_IsConnectEnabled As Boolean, _IsConnectNow As Boolean)
            Me._IsConnectEnabled = _IsConnectEnabled
            If _IsConnectNow Then IsPCDConnectFromSwitch = True
        End Sub

#Region "Connection"

        Private _IsPCDConnectFromSwitch As Boolean
        ''' <summary>The connection switch: on connects to the host (when allowed), off disconnects.</summary>
        Public Property IsPCDConnectFromSwitch As Boolean
            Get
                Return _IsPCDConnectFromSwitch
            End Get
            Set(value As Boolean)
                _IsPCDConnectFromSwitch = value
                If value Then
                    ConnectToPCD()
                Else
                    DisconnectFromPCD()
                End If
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>The host application; Nothing when not connected.</summary>
        Public ReadOnly Property PCD As PCDLRN.Application
            Get
                Return _PCD
            End Get
        End Property

        ''' <summary>Connects to the running host (through its automation ProgId) unless connected already or not allowed.</summary>
        Public Function ConnectToPCD() As Boolean
            If Not _IsConnectEnabled Then Return False
            If _PCD IsNot Nothing Then Return True
            Try
                _PCD = CType(CreateObject("PCDLRN.Application"), PCDLRN.Application)
            Catch ex As Exception
                Trace.WriteLine($"{ConstClassName} - {NameOf(ConnectToPCD)}: {ex.Message}")
                _PCD = Nothing
                Return False
            End Try
            _ConnectCount += 1
            _Events = _PCD.ApplicationEvents
            AddHandler _Events.OnOpenPartProgram, AddressOf OnOpenPartProgram
            AddHandler _Events.OnClosePartProgram, AddressOf OnClosePartProgram
            AddHandler _Events.OnAddObject, AddressOf OnAddObject
            PCDInfo = New ClsPCDInfo(_PCD.FullName)
            PCDApplicationWrapper = New WrapperPCDApplication(_PCD)
            IsFirstPCDConnectAfterStart = False
            IsPCDAvailabilityHasChangedTheFirstTime = True
            UpdateMessprogrammeView()
            WeakReferenceMessenger.Default.Send(New PCDIsConnectedMessage(True))
            OnPropertyChanged(NameOf(PCD))
            RefreshAccessibility()
            Return True
        End Function

        ''' <summary>Drops the connection: no events of the host are followed any more; the host keeps running.</summary>
        Public Sub DisconnectFromPCD()
            If _PCD Is Nothing Then Return
            If _Events IsNot Nothing Then
                RemoveHandler _Events.OnOpenPartProgram, AddressOf OnOpenPartProgram
                RemoveHandler _Events.OnClosePartProgram, AddressOf OnClosePartProgram
                RemoveHandler _Events.OnAddObject, AddressOf OnAddObject
            End If
            _Events = Nothing
            _PCD = Nothing
            PCDApplicationWrapper = Nothing
            MessprogrammeView.Clear()
            WeakReferenceMessenger.Default.Send(New PCDIsConnectedMessage(False))
            OnPropertyChanged(NameOf(PCD))
            RefreshAccessibility()
        End Sub

        ''' <summary>True while connected for the first time since the start.</summary>
        Public ReadOnly Property IsFirstConnect As Boolean
            Get
                Return _PCD IsNot Nothing AndAlso _ConnectCount = 1
            End Get
        End Property

        ''' <summary>True until the first connection is made (the caller may also reset it).</summary>
        Public Property IsFirstPCDConnectAfterStart As Boolean = True

        ''' <summary>Set when a connection was made; the caller resets it once it has adapted the views.</summary>
        Public Property IsPCDAvailabilityHasChangedTheFirstTime As Boolean

        ''' <summary>True when a part program is open to work on: the host answers and has an active part program.</summary>
        Public ReadOnly Property IsPCDAccessible As Boolean
            Get
                Return ActivePartProgramm IsNot Nothing
            End Get
        End Property

        ''' <summary>True when connected and the host answers.</summary>
        Private ReadOnly Property IsHostAnswering As Boolean
            Get
                If _PCD Is Nothing Then Return False
                Try
                    Return _PCD.PartPrograms IsNot Nothing
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property

        ''' <summary>True when the host has an active part program. A change raises IsPPAccessibleEvent.</summary>
        Public ReadOnly Property IsPPAccessible As Boolean
            Get
                Return RefreshAccessibility()
            End Get
        End Property

        Private Function RefreshAccessibility() As Boolean
            Dim now As Boolean = ActivePartProgramm IsNot Nothing
            If now <> _LastIsPPAccessible Then
                _LastIsPPAccessible = now
                RaiseEvent IsPPAccessibleEvent(now)
            End If
            Return now
        End Function

#End Region

#Region "Host, part programs"

        Public Property PCDInfo As ClsPCDInfo

        ''' <summary>The host with its part programs wrapped; Nothing when not connected.</summary>
        Public Property PCDApplicationWrapper As WrapperPCDApplication

        Public ReadOnly Property PartPrograms As PartPrograms
            Get
                If Not IsHostAnswering Then Return Nothing
                Return _PCD.PartPrograms
            End Get
        End Property

        ''' <summary>The host's active part program; Nothing when there is none or no connection.</summary>
        Public ReadOnly Property ActivePartProgramm As PartProgram
            Get
                If Not IsHostAnswering Then Return Nothing
                Try
                    Return _PCD.ActivePartProgram
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>The open part programs, the active one first.</summary>
        Public ReadOnly Property MessprogrammeView As New ObservableCollection(Of ClsMessprogrammView)

        ''' <summary>The view of the active part program.</summary>
        Public ReadOnly Property ActiveMessprogrammPresenter As ClsMessprogrammView
            Get
                Dim active = ActivePartProgramm
                If active Is Nothing Then Return Nothing
                Return MessprogrammeView.FirstOrDefault(Function(v) v.Messprogramm Is active)
            End Get
        End Property

        ''' <summary>Shows or hides the host's window.</summary>
        Public Property IsPCDVisible As Boolean
            Get
                Return _PCD IsNot Nothing AndAlso _PCD.Visible
            End Get
            Set(value As Boolean)
                If _PCD Is Nothing Then Return
                _PCD.Visible = value
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>Folder where files are exchanged with the host: the folder of the active part program.</summary>
        Public ReadOnly Property sPPExchangePfad As String
            Get
                Dim pp = ActivePartProgramm
                If pp Is Nothing OrElse String.IsNullOrEmpty(pp.FullName) Then Return String.Empty
                Return Path.GetDirectoryName(pp.FullName)
            End Get
        End Property

        ''' <summary>Whether the active program holds the COP command the converter needs (kept by the writers).</summary>
        Public Property IsCOPPresentInPP As Boolean

        ''' <summary>Folder of the host's toolkit (special features, standard parts).</summary>
        Public Property DI_ToolKitFolder As DirectoryInfo
        ''' <summary>The standard part file in the toolkit folder.</summary>
        Public Property FI_StandardPartFile As FileInfo

        ''' <summary>Texts of the host's status bar in its language; Nothing while they are not known.</summary>
        Public Property LocalizedLangStrings As ClsLocalizedLangStrings

        ''' <summary>Builds the view list again from the host's open programs; known views keep their state.</summary>
        Public Sub UpdateMessprogrammeView()
            Dim old = MessprogrammeView.ToList()
            MessprogrammeView.Clear()
            If _PCD Is Nothing Then Return
            Dim active = _PCD.ActivePartProgram
            Dim programs As New List(Of PartProgram)
            For n As Integer = 1 To _PCD.PartPrograms.Count
                programs.Add(_PCD.PartPrograms.Item(n))
            Next
            For Each pp In programs.OrderBy(Function(p) If(p Is active, 0, 1))
                MessprogrammeView.Add(If(old.FirstOrDefault(Function(v) v.Messprogramm Is pp), New ClsMessprogrammView(pp)))
            Next
        End Sub

        Private Sub OnOpenPartProgram(_PP As PartProgram)
            UpdateMessprogrammeView()
            RefreshAccessibility()
            RaiseEvent OpenPartProgramEvent()
        End Sub

        Private Sub OnClosePartProgram(_PP As PartProgram)
            UpdateMessprogrammeView()
            RefreshAccessibility()
            RaiseEvent ClosePartProgramEvent()
        End Sub

        Private Sub OnAddObject(_PP As PartProgram, _Cmd As Command)
            Dim view = MessprogrammeView.FirstOrDefault(Function(v) v.Messprogramm Is _PP)
            If view IsNot Nothing Then view.HasChange = True
            PCDConnect.IsChangeOnPPDetected = True
            WeakReferenceMessenger.Default.Send(New PPHasChangedMessage(True))
        End Sub

#End Region

        Protected Sub OnPropertyChanged(<CallerMemberName> Optional _PropertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(_PropertyName))
        End Sub

    End Class

    ''' <summary>Status bar texts of the host in its language.</summary>
    Public Class ClsLocalizedLangStrings
        Public Property PathLinesCreatedMessage As String = String.Empty
        Public Property HideProbePathLinesMessage As String = String.Empty
    End Class

End Namespace
