Imports System.Text.RegularExpressions
Imports PCDLRN
Imports Common.CommonEnumerations

Namespace Common.PCDWrapper.SharedClasses

    ''' <summary>
    ''' The labels the converter writes around an alignment, named from a prefix, the alignment ID and
    ''' the group name. With prefix "" and ID "WKS": WKS_ALIGNMENT_S/E, WKS_START, WKS_DONE, WKS_HRPS,
    ''' WKS_HRPS_CHK, WKS_ALLDONE, WKS_ERROR, WKS_LOOP_CNT and the group WKS_ALIGNMENT_TELRILIN; a
    ''' prefix goes in front as "ALG_WKS_…". ReadFromMeasurementRoutine finds the written commands.
    ''' The Uid properties are filled by whoever writes the labels.
    ''' </summary>
    Public Class ClsAlignmentLabel

        Public Sub New(_Prefix As String, _ID As String, _Group As String)
            Prefix = If(_Prefix, String.Empty)
            AlignmentID = If(_ID, String.Empty)
            Group = If(_Group, String.Empty)
        End Sub

        Public ReadOnly Property Prefix As String
        Public ReadOnly Property AlignmentID As String
        Public ReadOnly Property Group As String

        ''' <summary>The ID of the alignment command: prefix and alignment ID.</summary>
        Public ReadOnly Property ID As String
            Get
                Return If(Prefix.Length = 0, AlignmentID, Prefix & "_" & AlignmentID)
            End Get
        End Property

        Public ReadOnly Property Alignment_Name As String
            Get
                Return ID
            End Get
        End Property

        Public ReadOnly Property Alignment_Reference As String
            Get
                Return ID & "_"
            End Get
        End Property

        ''' <summary>File the alignment is saved to and recalled from.</summary>
        Public ReadOnly Property ALG_ExternalFilename As String
            Get
                Return ID & ".aln"
            End Get
        End Property

        Public ReadOnly Property Label_Alignment_S As String
            Get
                Return ID & "_ALIGNMENT_S"
            End Get
        End Property
        Public ReadOnly Property Label_Alignment_E As String
            Get
                Return ID & "_ALIGNMENT_E"
            End Get
        End Property
        Public ReadOnly Property Label_Group As String
            Get
                Return ID & "_ALIGNMENT_" & Group
            End Get
        End Property
        Public ReadOnly Property Label_Start As String
            Get
                Return ID & "_START"
            End Get
        End Property
        Public ReadOnly Property Label_Done As String
            Get
                Return ID & "_DONE"
            End Get
        End Property
        Public ReadOnly Property Label_HRPS As String
            Get
                Return ID & "_HRPS"
            End Get
        End Property
        Public ReadOnly Property Label_HRPS_CHK As String
            Get
                Return ID & "_HRPS_CHK"
            End Get
        End Property
        Public ReadOnly Property Label_AllDone As String
            Get
                Return ID & "_ALLDONE"
            End Get
        End Property
        Public ReadOnly Property Label_Error As String
            Get
                Return ID & "_ERROR"
            End Get
        End Property
        Public ReadOnly Property Label_LoopCount As String
            Get
                Return ID & "_LOOP_CNT"
            End Get
        End Property

        Public Property UidLabel_S As ClsUID
        Public Property UidLabel_E As ClsUID
        Public Property UidLabel_ALG_Start As ClsUID
        Public Property UidLabel_ALG_Done As ClsUID
        Public Property UidLabel_ALG_Hrps As ClsUID
        Public Property UidLabel_ALG_HrpsChk As ClsUID
        Public Property UidLabel_ALG_AllDone As ClsUID
        Public Property UidLabel_ALG_Error As ClsUID
        Public Property UidGroupStart As ClsUID
        Public Property UidGroupEnd As ClsUID

        Public Property WcmdLabel_S As ClsCommandWrapper
        Public Property WcmdLabel_E As ClsCommandWrapper
        Public Property WcmdStartGroup As ClsCommandWrapper
        ''' <summary>The alignment command (ID = Alignment_Name).</summary>
        Public Property WcmdALGCommand As ClsCommandWrapper

        ''' <summary>
        ''' Looks the labels, the group and the alignment command up in the program. What is found gets
        ''' its identity (and for S, E, group and alignment a wrapper); what is missing becomes Nothing.
        ''' True when both S and E are there.
        ''' </summary>
        Public Function ReadFromMeasurementRoutine(_Cmds As Commands) As Boolean
            UidLabel_S = Find(_Cmds, Label_Alignment_S)
            UidLabel_E = Find(_Cmds, Label_Alignment_E)
            UidLabel_ALG_Start = Find(_Cmds, Label_Start)
            UidLabel_ALG_Done = Find(_Cmds, Label_Done)
            UidLabel_ALG_Hrps = Find(_Cmds, Label_HRPS)
            UidLabel_ALG_HrpsChk = Find(_Cmds, Label_HRPS_CHK)
            UidLabel_ALG_AllDone = Find(_Cmds, Label_AllDone)
            UidLabel_ALG_Error = Find(_Cmds, Label_Error)
            UidGroupStart = Find(_Cmds, Label_Group)
            If UidGroupStart IsNot Nothing AndAlso Not ClsGroupWrapper.IsBeginGroup(UidGroupStart.Cmd) Then UidGroupStart = Nothing
            UidGroupEnd = UidGroupStart?.Group.FindEndGroupUid()
            WcmdLabel_S = Wrap(UidLabel_S)
            WcmdLabel_E = Wrap(UidLabel_E)
            WcmdStartGroup = Wrap(UidGroupStart)
            WcmdALGCommand = Wrap(Find(_Cmds, Alignment_Name))
            Return UidLabel_S IsNot Nothing AndAlso UidLabel_E IsNot Nothing
        End Function

        Friend Shared Function Find(_Cmds As Commands, _ID As String) As ClsUID
            If _Cmds Is Nothing OrElse String.IsNullOrEmpty(_ID) Then Return Nothing
            Dim cmd = _Cmds.Item(_ID)
            If cmd Is Nothing Then Return Nothing
            Return New ClsUID(cmd, _Cmds)
        End Function

        Friend Shared Function Wrap(_Uid As ClsUID) As ClsCommandWrapper
            If _Uid Is Nothing Then Return Nothing
            Dim cmd = _Uid.FindCommandFromUid()
            If cmd Is Nothing Then Return Nothing
            Return New ClsCommandWrapper(cmd, _Uid)
        End Function

    End Class

    ''' <summary>
    ''' The labels around a feature: ID_S and ID_E, the group ID_&lt;group&gt;, the loop ID_DO … ID_DOEND,
    ''' the ESP dimension ESP_ID and the BMW IPP label BMWIPP_ID (all with an optional prefix in front of
    ''' the ID). ReadFromMeasurementRoutine finds the written commands.
    ''' </summary>
    Public Class ClsFeatureLabel

        Public Const BMWIppFeatureLabelIndicator As String = "BMWIPP_"

        Public Sub New(_Prefix As String, _ID As String, _Group As String)
            Prefix = If(_Prefix, String.Empty)
            FeatureID = If(_ID, String.Empty)
            Group = If(_Group, String.Empty)
        End Sub

        Public ReadOnly Property Prefix As String
        Public ReadOnly Property FeatureID As String
        Public ReadOnly Property Group As String

        Private ReadOnly Property Base As String
            Get
                Return If(Prefix.Length = 0, FeatureID, Prefix & "_" & FeatureID)
            End Get
        End Property

        Public ReadOnly Property Label_S As String
            Get
                Return Base & "_S"
            End Get
        End Property
        Public ReadOnly Property Label_E As String
            Get
                Return Base & "_E"
            End Get
        End Property
        Public ReadOnly Property Label_Group As String
            Get
                Return Base & "_" & Group
            End Get
        End Property
        ''' <summary>The cylinder of a hole feature.</summary>
        Public ReadOnly Property Label_SK As String
            Get
                Return Base & "_SK"
            End Get
        End Property
        Public ReadOnly Property Label_Do As String
            Get
                Return Base & "_DO"
            End Get
        End Property
        Public ReadOnly Property Label_DoEnd As String
            Get
                Return Base & "_DOEND"
            End Get
        End Property
        Private ReadOnly Property Label_ESPDimension As String
            Get
                Return "ESP_" & Base
            End Get
        End Property
        Public ReadOnly Property Label_BWMIppFeature As String
            Get
                Return BMWIppFeatureLabelIndicator & Base
            End Get
        End Property

        Public Property uidGroupStart As ClsUID
        Public Property uidLabel_BMWIppFeature As ClsUID
        Public Property uidLabel_Do As ClsUID
        Public Property uidLabel_DoEnd As ClsUID
        Public Property uidLabel_ESPDimension As ClsUID
        ''' <summary>The last END_IF between the ESP dimension and the end of the loop.</summary>
        Public Property uidLabel_ESPDimension_LastEndIf As ClsUID

        ''' <summary>
        ''' Looks the labels up in the program; what is missing becomes Nothing. True when the start or
        ''' the group of the feature is there.
        ''' </summary>
        Public Function ReadFromMeasurementRoutine(_Cmds As Commands) As Boolean
            uidGroupStart = ClsAlignmentLabel.Find(_Cmds, Label_Group)
            If uidGroupStart IsNot Nothing AndAlso Not ClsGroupWrapper.IsBeginGroup(uidGroupStart.Cmd) Then uidGroupStart = Nothing
            uidLabel_BMWIppFeature = ClsAlignmentLabel.Find(_Cmds, Label_BWMIppFeature)
            uidLabel_Do = ClsAlignmentLabel.Find(_Cmds, Label_Do)
            uidLabel_DoEnd = ClsAlignmentLabel.Find(_Cmds, Label_DoEnd)
            uidLabel_ESPDimension = ClsAlignmentLabel.Find(_Cmds, Label_ESPDimension)
            uidLabel_ESPDimension_LastEndIf = Nothing
            If uidLabel_ESPDimension IsNot Nothing Then
                Dim walker = uidLabel_ESPDimension.FindCommandFromUid()
                While walker.Next()
                    If uidLabel_DoEnd IsNot Nothing AndAlso New ClsUID(walker).Equals(uidLabel_DoEnd) Then Exit While
                    If walker.Type = OBTYPE.CMD_ENDIF OrElse walker.Type = OBTYPE.OBTYPE_ENDIF Then uidLabel_ESPDimension_LastEndIf = New ClsUID(walker, _Cmds)
                End While
            End If
            Return uidGroupStart IsNot Nothing OrElse _Cmds?.Item(Label_S) IsNot Nothing
        End Function

    End Class

    ''' <summary>Look-ups of commands the converter needs in several places.</summary>
    Public Class ClsGiveMe

        ''' <summary>The auto feature a pierce point refers to (its first reference ID); Nothing when there is none.</summary>
        Public Shared Function ReferencedAutoFeatureFromPiercePoint(_PiercePoint As Command) As Command
            If _PiercePoint Is Nothing OrElse _PiercePoint.Parent Is Nothing Then Return Nothing
            Dim refID As String = _PiercePoint.GetText(ENUM_FIELD_TYPES.REF_ID, 1)
            If String.IsNullOrEmpty(refID) Then Return Nothing
            Return _PiercePoint.Parent.Item(refID)
        End Function

        ''' <summary>
        ''' The ID of the vector point (PO point) of a feature: "_ID" for MBG, the IPP imports, Mercedes
        ''' and BMWFupa (as the vector point writer names them), else "ID_PO"; a setting point
        ''' (Einstellpunkt) gets "_N" behind it.
        ''' </summary>
        Public Shared Function PO_PointIDBasedOnCompanyName(_Firma As ENUM_COMPANIES, _ID As String, _IsEinstellpunkt As Boolean) As String
            Dim sID As String
            Select Case _Firma
                Case ENUM_COMPANIES.MBG, ENUM_COMPANIES.BMWIpp, ENUM_COMPANIES.MBGIpp, ENUM_COMPANIES.MERCEDES, ENUM_COMPANIES.BMWFupa
                    sID = "_" & _ID
                Case Else
                    sID = _ID & "_PO"
            End Select
            Return If(_IsEinstellpunkt, sID & "_N", sID)
        End Function

        ''' <summary>
        ''' The vector point written for a feature: the PO point under the company's name for it
        ''' (PO_PointIDBasedOnCompanyName, also as a setting point), else under "ID_PO" / "ID_PO_N",
        ''' else the feature command with the feature's ID, else the vector point named ID_X&lt;n&gt;,
        ''' ID_Y&lt;n&gt; or ID_Z&lt;n&gt; (an alignment vector point). The PO point comes before a feature
        ''' of the same ID, so a replace that has just written the feature still finds the old point.
        ''' </summary>
        Public Shared Function VectorPointCommandFromPP(_ICmds As ICommands, _ID As String, Optional _Firma As ENUM_COMPANIES = ENUM_COMPANIES.UNBEKANNT) As ClsCommandWrapper
            Dim _Cmds = TryCast(_ICmds, Commands)
            If _Cmds Is Nothing OrElse String.IsNullOrEmpty(_ID) Then Return Nothing
            Dim cmd As Command
            For Each sName In {PO_PointIDBasedOnCompanyName(_Firma, _ID, False), PO_PointIDBasedOnCompanyName(_Firma, _ID, True), _ID & "_PO", _ID & "_PO_N", _ID}
                cmd = _Cmds.Item(sName)
                If cmd IsNot Nothing AndAlso cmd.IsFeature Then Return New ClsCommandWrapper(cmd, _Cmds)
            Next
            Dim pattern As New Regex("^" & Regex.Escape(_ID) & "_[XYZ]\d+$", RegexOptions.IgnoreCase)
            For n As Integer = 1 To _Cmds.Count
                cmd = _Cmds.Item(n)
                If cmd.IsFeature AndAlso pattern.IsMatch(cmd.ID) Then Return New ClsCommandWrapper(cmd, _Cmds)
            Next
            Return Nothing
        End Function

        ''' <summary>The feature command with the ID in the program, wrapped; Nothing when the program has no feature of that ID.</summary>
        Public Shared Function FeatureCommandFromPP(_ICmds As ICommands, _ID As String) As ClsCommandWrapper
            Dim _Cmds = TryCast(_ICmds, Commands)
            If _Cmds Is Nothing OrElse String.IsNullOrEmpty(_ID) Then Return Nothing
            Dim cmd = _Cmds.Item(_ID)
            If cmd Is Nothing OrElse Not cmd.IsFeature Then Return Nothing
            Return New ClsCommandWrapper(cmd, _Cmds)
        End Function

    End Class

End Namespace
