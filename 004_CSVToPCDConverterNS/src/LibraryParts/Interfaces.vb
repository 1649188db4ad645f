' Interfaces of the maker's libraries that 004's view models implement. Their members are those
' that every implementing class of 004 has.

Namespace Global.Common.BasisKlassen.Interfaces

    ''' <summary>The alignment axes a feature takes part in.</summary>
    Public Interface Interface_AlignmentStatus
        Property IsAln_X As Boolean
        Property IsAln_Y As Boolean
        Property IsAln_Z As Boolean
    End Interface

End Namespace

Namespace Global.Common.SerializableCommentClasses.Interfaces

    ''' <summary>An item that can be mapped to an I++ DMS feature: its system ID, name and the UID of its command.</summary>
    Public Interface IMappenItem
        Property SystemID As String
        Property Name As String
        Property PCDUidLo As Integer
        Property PCDUidHi As Integer
    End Interface

End Namespace
