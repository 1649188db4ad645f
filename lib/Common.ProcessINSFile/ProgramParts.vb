Imports Common.BasisKlassen
Imports Common.PCDWrapper
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>What the analysis of the active program found: its VW features and its toolkit feature commands.</summary>
    Public Class oPPInfo
        Public Property IVWFeatures As New VWFeatures
        Public Property ToolKitFeatures As New List(Of Command)
    End Class

    ''' <summary>
    ''' A message of the error and warning lists: the feature ID, the line and file it comes from,
    ''' the text, and its type (a number of one of the message enumerations).
    ''' </summary>
    Public Class clsErrorWarningMessage
        Public Property ID As String
        Public Property Line As Integer
        Public Property Description As String
        Public Property Type As Integer
        Public Property File As String
        Public Property AdditionalInformation As String
        ''' <summary>The message of the import or check this one was made from, if any.</summary>
        Public Property StatusFeature As ClsStatusFeature

        Public Sub New(_ID As String, _Line As Integer, _Description As String, _Type As Integer, _File As String, _AdditionalInformation As String)
            ID = _ID
            Line = _Line
            Description = _Description
            Type = _Type
            File = _File
            AdditionalInformation = _AdditionalInformation
        End Sub

        ''' <summary>The message of a status of the import or check, with the feature's file and line.</summary>
        Public Sub New(_StatusFeature As ClsStatusFeature)
            Me.New(_StatusFeature.CSVFeature?.CSVFeatureName, If(_StatusFeature.CSVFeature?.LineNumberInCSVFile, 0), _StatusFeature.Description,
                   _StatusFeature.Type, _StatusFeature.CSVFeature?.CSVFileName, _StatusFeature.AdditionalInformation)
            StatusFeature = _StatusFeature
        End Sub
    End Class

    ''' <summary>The tolerance types of the inspection plan that could not be written, by name.</summary>
    Public Class ErrorHandling
        Public Property UnsupportedToleranceTypeDictionary As New Dictionary(Of String, Type)
    End Class

    ''' <summary>A program attached to the active one: its file and, when it is open, the program itself.</summary>
    Public Class AttachPP
        Public Property ID As String
        Public Property FileName As String
        Public Property Name As String
        ''' <summary>The open program; its PP is Nothing for a program known by its file only.</summary>
        Public Property WPp As ClsPPWrapper

        Public ReadOnly Property FI As FileInfo
            Get
                Return If(String.IsNullOrEmpty(FileName), Nothing, New FileInfo(FileName))
            End Get
        End Property

        Public Sub New()
            Me.New(CType(Nothing, PartProgram))
        End Sub

        Public Sub New(_ID As String, _FileName As String, _Name As String)
            ID = _ID
            FileName = _FileName
            Name = _Name
            WPp = New ClsPPWrapper(Nothing)
        End Sub

        Public Sub New(_PP As PartProgram)
            WPp = New ClsPPWrapper(_PP)
            ID = String.Empty
            FileName = _PP?.FullName
            Name = _PP?.Name
        End Sub
    End Class

    ''' <summary>The point (PMP) of an alignment loop, identified by its command.</summary>
    Public Class PMPFeature
        Public Property UID As New ClsUID
    End Class

    ''' <summary>A feature with the axes of the dimension written for it.</summary>
    Public Class DimensionAxisInfo
        Public Property ID As String
        Public Property CSVFeature As ClsCSVFeature
        Public Property AxisList As New List(Of String)
    End Class

    ''' <summary>Asks the user what to do with the features whose type cannot be flipped.</summary>
    Public Delegate Sub UnsupportedFeaturesForFlipOperationDelegate(ByRef VM_CSVFeatures As Object)

    ''' <summary>
    ''' A group of the program: its begin and end command (as read, and as written by the
    ''' converter), its ID and labels, and whether it was folded in the edit window.
    ''' </summary>
    Public Class PCDMISGroup
        Public Property GroupID As String
        Public Property StartLabelID As String
        Public Property EndLabelID As String
        Public Property IsGroupedAlready As Boolean
        Public Property UidGroupStart As New ClsUID
        Public Property GroupEndAt As New ClsUID
        Public Property WrittenGroupStartAt As New ClsUID
        Public Property WrittenGroupEndAt As New ClsUID
        ''' <summary>The commands of the group, begin and end included; filled by FindEndGroupCommand.</summary>
        Public Property AllUidsInGroup As New ClsUIDs
        ''' <summary>True when the group was folded before ExpandGroup opened it.</summary>
        Public Property WasGroupCollapsed As Boolean

        Public Sub New()
        End Sub

        ''' <summary>The group that begins with the command.</summary>
        Public Sub New(_BeginCmd As Command)
            If _BeginCmd Is Nothing Then Return
            UidGroupStart = New ClsUID(_BeginCmd, _BeginCmd.Parent)
            GroupID = _BeginCmd.ID
            IsGroupedAlready = ClsGroupWrapper.IsBeginGroup(_BeginCmd)
        End Sub

        ''' <summary>Opens the group in the edit window and notes whether it was folded.</summary>
        Public Sub ExpandGroup()
            Dim BeginCmd = UidGroupStart.FindCommandFromUid()
            If Not ClsGroupWrapper.IsBeginGroup(BeginCmd) Then Return
            WasGroupCollapsed = BeginCmd.GetToggleValue(ENUM_FIELD_TYPES.FT_HIDE_NOT, 0) = 0
            Call New ClsGroupWrapper(UidGroupStart).Open()
        End Sub

        ''' <summary>Folds the group in the edit window.</summary>
        Public Sub CollapseGroup()
            Call New ClsGroupWrapper(UidGroupStart).Close()
        End Sub

        ''' <summary>
        ''' Finds the end command of the group (nested groups counted) and lists the group's
        ''' commands in AllUidsInGroup. Returns the number of commands; 0 when the group has no end.
        ''' </summary>
        Public Function FindEndGroupCommand(StatusBarInfo As ClsStatusBarInfo) As Integer
            AllUidsInGroup.Clear()
            Dim EndUid = New ClsGroupWrapper(UidGroupStart).FindEndGroupUid()
            If EndUid Is Nothing Then Return 0
            GroupEndAt = EndUid
            EndLabelID = EndUid.Cmd?.ID
            Dim Walker = UidGroupStart.FindCommandFromUid()
            Do
                AllUidsInGroup.Add(New ClsUID(Walker, UidGroupStart.Cmds))
                If New ClsUID(Walker).Equals(EndUid) Then Exit Do
            Loop While Walker.Next()
            If StatusBarInfo IsNot Nothing Then StatusBarInfo.Message = $"{GroupID}: {AllUidsInGroup.Count}"
            Return AllUidsInGroup.Count
        End Function
    End Class

End Namespace
