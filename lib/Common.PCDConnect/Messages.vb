Namespace Common.PCDConnect.Messages

    ''' <summary>Sent when the connection to the host program is made (True) or dropped (False).</summary>
    Public Class PCDIsConnectedMessage
        Public Sub New(_IsConnected As Boolean)
            IsConnected = _IsConnected
        End Sub
        Public ReadOnly Property IsConnected As Boolean
    End Class

    ''' <summary>Sent when a command was added to a part program of the host.</summary>
    Public Class PPHasChangedMessage
        Public Sub New(_HasChanged As Boolean)
            HasChanged = _HasChanged
        End Sub
        Public ReadOnly Property HasChanged As Boolean
    End Class

End Namespace

Namespace Common.PCDConnect

    ''' <summary>State shared by all parts of the converter about the host's part programs.</summary>
    Public Class PCDConnect
        ''' <summary>Set when a part program of the host was changed; whoever compares with the program resets it.</summary>
        Public Shared Property IsChangeOnPPDetected As Boolean
    End Class

End Namespace
