Imports System.Collections.ObjectModel
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.ProcessThePPCommands.SharedPattern
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>Whether a comparison found a change, and why (one reason a line).</summary>
    Public Class oChangeMangerBase
        Public Property IsChangeDetected As Boolean
        Public Property IsChangeReason As New List(Of String)
    End Class

#Region "Commands of a feature"

    ''' <summary>
    ''' Commands of a part program that belong to one feature and are changed together (a unit of
    ''' the analysis): the first is PCDCmd unless another is set.
    ''' </summary>
    Public Class ChangeManager_Command
        Inherits PCDCommandClass

        Private _PCDCmd As Command

        Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD

        Public Property PCDCmd As Command
            Get
                Return If(_PCDCmd, cmdPCD)
            End Get
            Set(value As Command)
                _PCDCmd = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Sub New(_Commands As IEnumerable(Of Command), _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            If _Commands IsNot Nothing Then AddRange(_Commands)
            CM_VWFeatureInPCD = _CM_VWFeatureInPCD
        End Sub
    End Class

    ''' <summary>The feature command of a feature with its hits and moves.</summary>
    Public Class ChangeManager_VWFeatureInPCD_CMD
        Inherits ChangeManager_Command

        Public Sub New()
        End Sub

        Public Sub New(_Commands As IEnumerable(Of Command), _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            MyBase.New(_Commands, _CM_VWFeatureInPCD)
        End Sub
    End Class

    Public Class ChangeManager_FeatCmds
        Inherits ChangeManager_VWFeatureInPCD_CMD

        Public Sub New()
        End Sub

        Public Sub New(_Commands As IEnumerable(Of Command), _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            MyBase.New(_Commands, _CM_VWFeatureInPCD)
        End Sub

        ''' <summary>
        ''' Writes the value as the nominal diameter (Var1) of every feature command of the unit
        ''' and evaluates it. False when the unit has no feature command.
        ''' </summary>
        Public Function UpdateVar1(_PointData As ClsPCDPointDataWrapper) As Boolean
            Dim IsDone As Boolean = False
            For Each C In Me.Where(Function(x) x IsNot Nothing AndAlso x.IsFeature)
                C.FeatureCommand.PutData(_PointData, FDATA_TYPES.FD_DIA, FDATA_DATASET.FD_NOMINAL)
                C.FeatureCommand.Evaluate()
                C.ReDraw()
                IsDone = True
            Next
            Return IsDone
        End Function
    End Class

    ''' <summary>A dimension of a feature with the trace fields that follow it.</summary>
    Public Class ChangeManager_DimCmd
        Inherits ChangeManager_Command

        Public Property TraceFields As PCDCommandClass
        Public Property CM_DimCmds As ChangeManager_DimCmds

        ''' <summary>The K fields the CSV feature of the dimension's feature asks for.</summary>
        Public ReadOnly Property KFieldsFromCSV As ClsKFieldsPerFeature
            Get
                Return CM_VWFeatureInPCD?.VWFeature?.CSVFeature?.LanromexIDAttributes?.KFieldsPerFeature
            End Get
        End Property

        ''' <summary>The value of the first trace field of the dimension; "" without one.</summary>
        Public ReadOnly Property TraceFieldValue As String
            Get
                If TraceFields Is Nothing OrElse TraceFields.Count = 0 Then Return String.Empty
                Return TraceFields(0).GetText(ENUM_FIELD_TYPES.efValue, 1)
            End Get
        End Property

        Public Sub New(_Commands As IEnumerable(Of Command), _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD, _CM_DimCmds As ChangeManager_DimCmds)
            MyBase.New(_Commands, _CM_VWFeatureInPCD)
            CM_DimCmds = _CM_DimCmds
        End Sub
    End Class

    Public Class ChangeManager_DimCmds
        Inherits List(Of ChangeManager_DimCmd)
    End Class

    ''' <summary>The trace field values (K fields) of the dimensions of a feature.</summary>
    Public Class ChangeManager_TraceFieldCmds
        Inherits List(Of ClsKFieldsPerFeature)
    End Class

    ''' <summary>
    ''' A comment of a feature. Lines that carry the CSV line marker ("CSVFDS ") hold the CSV lines
    ''' of the feature; the last of them that starts with "OPR," is its operation line.
    ''' </summary>
    Public Class ChangeManager_CommentCmdClass
        Inherits ChangeManager_Command

        Private Const LineMarker As String = SharedStrings.CSVFidesLineIndicator & " "

        Public Sub New(_Cmd As Command, _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            MyBase.New(If(_Cmd Is Nothing, Nothing, {_Cmd}), _CM_VWFeatureInPCD)
        End Sub

        Private ReadOnly Property CommentCmd As Comment
            Get
                Return If(PCDCmd Is Nothing, Nothing, PCDCmd.CommentCommand)
            End Get
        End Property

        Public ReadOnly Property CSVInputLines As List(Of String)
            Get
                Dim Lines As New List(Of String)
                If CommentCmd Is Nothing Then Return Lines
                For Each sLine In CommentCmd.Comment.Split({vbCrLf, vbLf}, StringSplitOptions.None)
                    If sLine.StartsWith(LineMarker) Then Lines.Add(sLine.Substring(LineMarker.Length).Trim())
                Next
                Return Lines
            End Get
        End Property

        Public ReadOnly Property OPRInputLine As String
            Get
                Return CSVInputLines.LastOrDefault(Function(x) x.StartsWith("OPR,"))
            End Get
        End Property

        ''' <summary>Replaces the CSV lines of the comment by the given ones, keeping its other lines.</summary>
        Public Function UpdateFidesComment(_CSVInputLines As List(Of String)) As Boolean
            If CommentCmd Is Nothing Then Return False
            Dim Kept = CommentCmd.Comment.Split({vbCrLf, vbLf}, StringSplitOptions.None).Where(Function(x) Not x.StartsWith(LineMarker) AndAlso x.Length > 0)
            Dim NewLines = Kept.Concat(If(_CSVInputLines, New List(Of String)).Select(Function(x) LineMarker & x))
            CommentCmd.Comment = String.Join(Environment.NewLine, NewLines)
            PCDCmd.ReDraw()
            Return True
        End Function
    End Class

    ''' <summary>A flow control command (label) of a feature.</summary>
    Public Class ChangeManager_FlowCmdClass
        Inherits ChangeManager_Command
    End Class

    ''' <summary>An alignment of a feature from its start to its end command.</summary>
    Public Class ChangeManager_AlignCmd
        Inherits ChangeManager_Command

        Public Sub New()
        End Sub

        Public Sub New(_Commands As IEnumerable(Of Command), _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            MyBase.New(_Commands, _CM_VWFeatureInPCD)
        End Sub

        Public ReadOnly Property START_ALIGN As Command
            Get
                Return Me.FirstOrDefault(Function(x) x.Type = OBTYPE.OB_ALIGNMENT)
            End Get
        End Property

        Public ReadOnly Property END_ALIGN As Command
            Get
                Return Me.LastOrDefault(Function(x) x.Type = OBTYPE.OB_ALIGNMENT_END)
            End Get
        End Property

        ''' <summary>The translations of the alignment that shift the nominals.</summary>
        Public ReadOnly Property ListOfTransAlgns As List(Of Command)
            Get
                Return Me.Where(Function(x) x.Type = OBTYPE.OB_TRANS_ALGN).ToList()
            End Get
        End Property

        Public ReadOnly Property IsRotateOffset As Boolean
            Get
                Return Me.Any(Function(x) x.Type = OBTYPE.OB_ROT_OFFSET)
            End Get
        End Property
    End Class

    Public Class ChangeManager_AlignCmds
        Inherits List(Of ChangeManager_AlignCmd)

        ''' <summary>The alignment that shifts the nominals (the last one with a translation).</summary>
        Public ReadOnly Property Aln_NominalShift As ChangeManager_AlignCmd
            Get
                Return Me.LastOrDefault(Function(x) x.ListOfTransAlgns.Count > 0)
            End Get
        End Property

        Public Function FindByAlignmentID(_ID As String) As ChangeManager_AlignCmd
            Return Me.FirstOrDefault(Function(x) x.START_ALIGN IsNot Nothing AndAlso String.Equals(x.START_ALIGN.ID, _ID))
        End Function
    End Class

    ''' <summary>An alignment that rotates by an offset, from its start to its end.</summary>
    Public Class ChangeManager_RotateOffset_AlignCmd
        Public Property START_ALIGN As Command
        Public Property END_ALIGN As Command
        Public Property ROT_OFFSET As Command
    End Class

    Public Class ChangeManager_RotateOffset_AlignCmds
        Inherits List(Of ChangeManager_RotateOffset_AlignCmd)

        Public Function FindByAlignmentID(_ID As String) As ChangeManager_RotateOffset_AlignCmd
            Return Me.FirstOrDefault(Function(x) x.START_ALIGN IsNot Nothing AndAlso String.Equals(x.START_ALIGN.ID, _ID))
        End Function
    End Class

    ''' <summary>The units of a feature in program order.</summary>
    Public Class ChangeManager_VWFeatureCommands
        Inherits Collection(Of ChangeManager_Command)

        Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD

        ''' <summary>The ID of the last alignment of the feature that rotates by an offset.</summary>
        Public Function FindLastRotAlgnID() As String
            Dim Last = Me.OfType(Of ChangeManager_AlignCmd).LastOrDefault(Function(x) x.IsRotateOffset AndAlso x.START_ALIGN IsNot Nothing)
            Return If(Last Is Nothing, Nothing, Last.START_ALIGN.ID)
        End Function

        Public Function FindAlgnCmdByID(_ID As String) As ChangeManager_AlignCmd
            Return Me.OfType(Of ChangeManager_AlignCmd).FirstOrDefault(Function(x) x.START_ALIGN IsNot Nothing AndAlso String.Equals(x.START_ALIGN.ID, _ID))
        End Function

        ''' <summary>Reads the nominal data of the feature again from its feature command.</summary>
        Public Function RefreshVWFeature() As Boolean
            Dim VW As ClsVWFeature = CM_VWFeatureInPCD?.VWFeature
            If VW Is Nothing OrElse VW.PCDCmd Is Nothing Then Return False
            ClsVWFeature.Read_VWFeatureFromIsFeatureCmd(VW.CSVFeature, VW, Nothing, Nothing, Nothing, Nothing, VW.PCDCmd, VW.UpdateCase, Nothing)
            Return True
        End Function
    End Class

#End Region

#Region "Alignments"

    ''' <summary>
    ''' An alignment the nominals of a feature are taken in: its start and end, the translation
    ''' offsets per axis, its translations, and the point read before it.
    ''' </summary>
    Public Class ChangeManager_AlignmentCommand
        Public Property Commands As Commands
        Public Property START_ALIGN As AlignCmnd
        Public Property END_ALIGN As AlignCmnd
        Public Property TRANSOFF_ALIGN_X As AlignCmnd
        Public Property TRANSOFF_ALIGN_Y As AlignCmnd
        Public Property TRANSOFF_ALIGN_Z As AlignCmnd
        Public Property READ_POINT As Command
        Public Property ListTransAlignments As New List(Of Command)

        Public Sub New(_Commands As Commands)
            Commands = _Commands
        End Sub
    End Class

    ''' <summary>A translation offset of the alignment that sets the thickness of a feature.</summary>
    Public Class ChangeManager_ThicknessAlignmentCommand
        Public Property TRANSOFF_ALIGN As AlignCmnd

        Public Sub New(_TransOffset As AlignCmnd)
            TRANSOFF_ALIGN = _TransOffset
        End Sub
    End Class

    ''' <summary>
    ''' A translation offset of an alignment that moves the points of a contour point, with the
    ''' commands of the alignment it belongs to.
    ''' </summary>
    Public Class ChangeManager_TransOffset_AlignCmd
        Inherits ChangeManager_Command

        Private _TRANSOFF_ALIGN As Command

        Public Sub New()
        End Sub

        Public Sub New(_Alignment As PCDCommandClass, _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD)
            MyBase.New(_Alignment, _CM_VWFeatureInPCD)
        End Sub

        ''' <summary>The ID of the alignment the offset belongs to (its start command, else the offset command).</summary>
        Public ReadOnly Property ID As String
            Get
                Dim Start As Command = Me.FirstOrDefault(Function(x) x.Type = OBTYPE.OB_ALIGNMENT)
                If Start IsNot Nothing Then Return Start.ID
                Return If(TRANSOFF_ALIGN Is Nothing, String.Empty, TRANSOFF_ALIGN.ID)
            End Get
        End Property

        Public Property TRANSOFF_ALIGN As Command
            Get
                Return If(_TRANSOFF_ALIGN, Me.FirstOrDefault(Function(x) x.Type = OBTYPE.OB_TRANS_OFFSET))
            End Get
            Set(value As Command)
                _TRANSOFF_ALIGN = value
            End Set
        End Property
    End Class

    ''' <summary>The translation offsets of a contour point per axis.</summary>
    Public Class ChangeManager_TransOffset_AlignCmds
        Inherits List(Of ChangeManager_TransOffset_AlignCmd)

        Public Property Alignment As PCDCommandClass
        Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
        Public ReadOnly Property TransOffsetAlignDictionary As New Dictionary(Of ENUM_AXIS_TYPE, ChangeManager_TransOffset_AlignCmd)

        Public Sub New(_Alignment As PCDCommandClass, _CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD,
                       _ByAxis As Dictionary(Of ENUM_AXIS_TYPE, ChangeManager_TransOffset_AlignCmd))
            Alignment = _Alignment
            CM_VWFeatureInPCD = _CM_VWFeatureInPCD
            If _ByAxis IsNot Nothing Then
                For Each kv In _ByAxis
                    TransOffsetAlignDictionary(kv.Key) = kv.Value
                    Add(kv.Value)
                Next
            End If
        End Sub

        ''' <summary>The translation offset command of the axis: the one kept for it, else one of the alignment.</summary>
        Public Function Find_TransOffsetAlign_ByAxis(_Axis As ENUM_AXIS_TYPE) As Command
            Dim CM As ChangeManager_TransOffset_AlignCmd = Nothing
            If TransOffsetAlignDictionary.TryGetValue(_Axis, CM) AndAlso CM.TRANSOFF_ALIGN IsNot Nothing Then Return CM.TRANSOFF_ALIGN
            If Alignment Is Nothing Then Return Nothing
            Return Alignment.FirstOrDefault(Function(x) x.Type = OBTYPE.OB_TRANS_OFFSET AndAlso x.AlignmentCommand.AXIS = _Axis)
        End Function
    End Class

#End Region

#Region "The feature in the program"

    ''' <summary>
    ''' A feature in the part program with all commands that belong to it, sorted by kind: the
    ''' units collected for it (feature, alignments, dimensions, comments, labels) and the customer
    ''' comments and labels. The feature's CM_VWFeatureInPCD is set to it.
    ''' </summary>
    Public Class ChangeManager_VWFeatureInPCD

        Public Property VWFeature As ClsVWFeature
        Public Property PCDCommand As PCDCommandClass
        Public Property PCDCommands As PCDCommandsClass
        Public Property PCDCurrentCommand As Command
        Public Property CM_VWFeatureCommands As New ChangeManager_VWFeatureCommands
        Public Property CM_FeatCmds As ChangeManager_FeatCmds
        Public Property CM_DimCmds As New ChangeManager_DimCmds
        Public Property CM_TraceFieldCmds As New ChangeManager_TraceFieldCmds
        Public Property CM_AlignCmds As New ChangeManager_AlignCmds
        Public Property CM_RotateOffset_AlignCmds As New ChangeManager_RotateOffset_AlignCmds
        Public Property CM_TransOffset_AlignCmds_Kontourpoint As ChangeManager_TransOffset_AlignCmds
        Public Property CM_FidesComment As ChangeManager_CommentCmdClass
        Public Property CM_IXVIVANIppFeatureComment As ChangeManager_CommentCmdClass
        Public Property CM_IXVIVANIppFeatureLabel As ChangeManager_FlowCmdClass
        Public Property CM_BMWIppFeatureLabel As ChangeManager_CommentCmdClass
        Public ReadOnly Property CM_PPCmds As New PCDCommandClass

        Public Sub New(_VWFeature As ClsVWFeature, _PCDCommand As PCDCommandClass, _PCDCommands As PCDCommandsClass)
            VWFeature = _VWFeature
            PCDCommand = _PCDCommand
            PCDCommands = _PCDCommands
            CM_VWFeatureCommands.CM_VWFeatureInPCD = Me
            If VWFeature IsNot Nothing Then VWFeature.CM_VWFeatureInPCD = Me
            FillVWFeatureInPCD_FromBackgroundWorker()
        End Sub

        ''' <summary>Sorts the collected units by kind into the lists of this object.</summary>
        Public Function FillVWFeatureInPCD_FromBackgroundWorker() As Boolean
            CM_VWFeatureCommands.Clear()
            CM_AlignCmds.Clear()
            CM_RotateOffset_AlignCmds.Clear()
            CM_PPCmds.Clear()
            CM_FeatCmds = Nothing
            If PCDCommands IsNot Nothing Then
                For Each Unit In PCDCommands
                    If Unit Is Nothing OrElse Unit.Count = 0 Then Continue For
                    CM_PPCmds.AddRange(Unit)
                    Dim First As Command = Unit(0)
                    Dim CM As ChangeManager_Command
                    If First.IsAlignment Then
                        Dim A As New ChangeManager_AlignCmd(Unit, Me)
                        CM_AlignCmds.Add(A)
                        If A.IsRotateOffset Then
                            CM_RotateOffset_AlignCmds.Add(New ChangeManager_RotateOffset_AlignCmd With {
                                .START_ALIGN = A.START_ALIGN, .END_ALIGN = A.END_ALIGN, .ROT_OFFSET = A.FirstOrDefault(Function(x) x.Type = OBTYPE.OB_ROT_OFFSET)})
                        End If
                        CM = A
                    ElseIf First.IsFeature Then
                        CM_FeatCmds = New ChangeManager_FeatCmds(Unit, Me)
                        CM = CM_FeatCmds
                    ElseIf First.IsComment Then
                        CM = New ChangeManager_CommentCmdClass(First, Me)
                    ElseIf First.IsFlowControl Then
                        CM = New ChangeManager_FlowCmdClass() With {.CM_VWFeatureInPCD = Me}
                        CM.AddRange(Unit)
                    Else
                        CM = New ChangeManager_Command(Unit, Me)
                    End If
                    CM_VWFeatureCommands.Add(CM)
                Next
                If PCDCommands.FidesComment IsNot Nothing Then CM_FidesComment = New ChangeManager_CommentCmdClass(PCDCommands.FidesComment.Cmd, Me)
                If PCDCommands.BMWIppFeatureComment IsNot Nothing Then CM_IXVIVANIppFeatureComment = New ChangeManager_CommentCmdClass(PCDCommands.BMWIppFeatureComment.Cmd, Me)
                If PCDCommands.BMWIppFeatureLabel IsNot Nothing Then
                    CM_IXVIVANIppFeatureLabel = New ChangeManager_FlowCmdClass() With {.CM_VWFeatureInPCD = Me}
                    CM_IXVIVANIppFeatureLabel.Add(PCDCommands.BMWIppFeatureLabel.Cmd)
                    CM_BMWIppFeatureLabel = New ChangeManager_CommentCmdClass(PCDCommands.BMWIppFeatureLabel.Cmd, Me)
                End If
            End If
            If CM_FeatCmds Is Nothing AndAlso VWFeature?.PCDCmd IsNot Nothing Then
                CM_FeatCmds = New ChangeManager_FeatCmds({VWFeature.PCDCmd}, Me)
                CM_PPCmds.Add(VWFeature.PCDCmd)
            End If
            Return True
        End Function

        ''' <summary>Reads the nominal data of the feature from its command.</summary>
        Public Function ReadNominals() As Boolean
            If VWFeature Is Nothing OrElse VWFeature.PCDCmd Is Nothing Then Return False
            ClsVWFeature.Read_VWFeatureFromIsFeatureCmd(VWFeature.CSVFeature, VWFeature, Nothing, Nothing, Nothing, Nothing, VWFeature.PCDCmd, VWFeature.UpdateCase, Nothing)
            Return True
        End Function

        ''' <summary>Takes the tolerances of the feature from its location dimensions again.</summary>
        Public Function RefreshDimensions() As Boolean
            If VWFeature Is Nothing Then Return False
            For Each CM In VWFeature.ChangeManagerLocationDimensionCommands
                CM.ReadTolerancesFromAxes()
                For Each Axis In {"X", "Y", "Z", "D", "T", "L"}
                    If CM.AxisOfLetter(Axis) Is Nothing Then Continue For
                    Dim A As ClsDimensionAxisTolerances = VWFeature.DimAxisOfLetter(Axis)
                    A.UpTol = CM.UpTolOfAxis(Axis)
                    A.LoTol = CM.LoTolOfAxis(Axis)
                Next
            Next
            Return True
        End Function
    End Class

#End Region

#Region "Dimensions"

    ''' <summary>What dimensions have in common: the comments in front of them and the T texts read from these.</summary>
    Public MustInherit Class ChangeManager_DimensionCommandBase

        ''' <summary>The comment commands in front of a dimension, in program order.</summary>
        Public Class CommentCollection
            Inherits List(Of Comment)

            Public Sub New()
            End Sub

            Public Sub New(_Comments As IEnumerable(Of Comment))
                MyBase.New(_Comments)
            End Sub
        End Class

        Public Property Comments As New CommentCollection
        Public Property T1 As String
        Public Property T2 As String
        Public Property T3 As String

        ''' <summary>
        ''' T1 to T3 from the comments: the three lines of a single comment, or else the first
        ''' line of each of the first three comments (without the leading number).
        ''' </summary>
        Public Sub ReadTFromComments()
            If Comments.Count = 1 Then
                T1 = StripLeftNumber(Comments(0).GetLine(1))
                T2 = StripLeftNumber(Comments(0).GetLine(2))
                T3 = StripLeftNumber(Comments(0).GetLine(3))
            Else
                If Comments.Count > 0 Then T1 = StripLeftNumber(Comments(0).GetLine(1))
                If Comments.Count > 1 Then T2 = StripLeftNumber(Comments(1).GetLine(1))
                If Comments.Count > 2 Then T3 = StripLeftNumber(Comments(2).GetLine(1))
            End If
        End Sub

        Friend Shared Function StripLeftNumber(_Line As String) As String
            Return Common.BasisKlassen.SharedMethods.StringRemove.leftNumber(_Line)
        End Function
    End Class

    ''' <summary>
    ''' A location dimension of a feature: its start command and one command per axis, with the
    ''' tolerances of the axes (lower tolerance negative) and the comments in front of it.
    ''' </summary>
    Public Class ChangeManager_LocationDimensionCommand
        Inherits ChangeManager_DimensionCommandBase

        Public Property Uid As ClsUID
        Public Property PositiveReporting As oPositiveReporting
        Public Property Comment As Comment
        Public Property CommentParentCommand As Command

        Public Property DIMENSION_START_LOCATION As DimensionCmd
        Public Property DIMENSION_X_LOCATION As DimensionCmd
        Public Property DIMENSION_Y_LOCATION As DimensionCmd
        Public Property DIMENSION_Z_LOCATION As DimensionCmd
        Public Property DIMENSION_T_LOCATION As DimensionCmd
        Public Property DIMENSION_RT_LOCATION As DimensionCmd
        Public Property DIMENSION_D_LOCATION As DimensionCmd
        Public Property DIMENSION_L_LOCATION As DimensionCmd
        Public Property DIMENSION_ROUNDNESS_LOCATION As DimensionCmd

        Public Property X_UpTol As Double
        Public Property X_LoTol As Double
        Public Property Y_UpTol As Double
        Public Property Y_LoTol As Double
        Public Property Z_UpTol As Double
        Public Property Z_LoTol As Double
        Public Property RT_UpTol As Double
        Public Property RT_LoTol As Double
        Public Property D_UpTol As Double
        Public Property D_LoTol As Double
        Public Property L_UpTol As Double
        Public Property L_LoTol As Double
        Public Property RN_UpTol As Double
        Public Property RN_LoTol As Double

        Public Property IsChangeOn_DIMENSION_X_LOCATION As Boolean
        Public Property IsChangeOn_DIMENSION_Y_LOCATION As Boolean
        Public Property IsChangeOn_DIMENSION_Z_LOCATION As Boolean
        Public Property IsChangeOn_DIMENSION_D_LOCATION As Boolean
        Public Property IsChangeOn_DIMENSION_L_LOCATION As Boolean

        Public Sub New()
        End Sub

        Public Sub New(_Uid As ClsUID, _PositiveReporting As oPositiveReporting)
            Uid = _Uid
            PositiveReporting = _PositiveReporting
        End Sub

        ''' <summary>The feature the dimension is about (its first reference).</summary>
        Public ReadOnly Property Feat1 As String
            Get
                Return If(DIMENSION_START_LOCATION Is Nothing, String.Empty, DIMENSION_START_LOCATION.Feat1)
            End Get
        End Property

        ' With positive reporting the program reports the amount of a coordinate, so a negative
        ' nominal coordinate of the feature is compared after multiplying it by -1.
        Public ReadOnly Property MultiplierPosReporting_X As Integer
            Get
                Return MultiplierOf(Function(p) p.X)
            End Get
        End Property
        Public ReadOnly Property MultiplierPosReporting_Y As Integer
            Get
                Return MultiplierOf(Function(p) p.Y)
            End Get
        End Property
        Public ReadOnly Property MultiplierPosReporting_Z As Integer
            Get
                Return MultiplierOf(Function(p) p.Z)
            End Get
        End Property

        ''' <summary>
        ''' -1 when positive reporting is on for this dimension and the nominal coordinate of its
        ''' feature is negative, else 1.
        ''' </summary>
        Private Function MultiplierOf(_Coordinate As Func(Of Common.Math.WAI.Point, Double)) As Integer
            If PositiveReporting Is Nothing OrElse DIMENSION_START_LOCATION Is Nothing Then Return 1
            Dim Cmds As Commands = DIMENSION_START_LOCATION.Parent?.Parent
            Dim FeatureCmd As Command = If(Cmds Is Nothing, Nothing, Cmds.Item(Feat1))
            If FeatureCmd Is Nothing OrElse Not FeatureCmd.IsFeature Then Return 1
            Dim Center As Common.Math.WAI.Point = New ClsCommandWrapper(FeatureCmd).WFeature.TheoCenter
            Return If(_Coordinate(Center) < 0, -1, 1)
        End Function

        ''' <summary>The command of the axis: X, Y, Z, T (RT), D, L or R (roundness).</summary>
        Public Function AxisOfLetter(_Axis As String) As DimensionCmd
            Select Case _Axis
                Case "X" : Return DIMENSION_X_LOCATION
                Case "Y" : Return DIMENSION_Y_LOCATION
                Case "Z" : Return DIMENSION_Z_LOCATION
                Case "T" : Return If(DIMENSION_RT_LOCATION, DIMENSION_T_LOCATION)
                Case "D" : Return DIMENSION_D_LOCATION
                Case "L" : Return DIMENSION_L_LOCATION
                Case "R" : Return DIMENSION_ROUNDNESS_LOCATION
                Case Else : Return Nothing
            End Select
        End Function

        Public Function UpTolOfAxis(_Axis As String) As Double
            Select Case _Axis
                Case "X" : Return X_UpTol
                Case "Y" : Return Y_UpTol
                Case "Z" : Return Z_UpTol
                Case "T" : Return RT_UpTol
                Case "D" : Return D_UpTol
                Case "L" : Return L_UpTol
                Case "R" : Return RN_UpTol
                Case Else : Return 0
            End Select
        End Function

        Public Function LoTolOfAxis(_Axis As String) As Double
            Select Case _Axis
                Case "X" : Return X_LoTol
                Case "Y" : Return Y_LoTol
                Case "Z" : Return Z_LoTol
                Case "T" : Return RT_LoTol
                Case "D" : Return D_LoTol
                Case "L" : Return L_LoTol
                Case "R" : Return RN_LoTol
                Case Else : Return 0
            End Select
        End Function

        ''' <summary>Sets the axis command of the type and takes its tolerances (lower negated).</summary>
        Friend Sub SetAxis(_Type As OBTYPE, _Dim As DimensionCmd)
            Dim Up As Double = _Dim.Plus, Lo As Double = -_Dim.Minus
            Select Case _Type
                Case OBTYPE.OB_DIM_X_LOCATION : DIMENSION_X_LOCATION = _Dim : X_UpTol = Up : X_LoTol = Lo
                Case OBTYPE.OB_DIM_Y_LOCATION : DIMENSION_Y_LOCATION = _Dim : Y_UpTol = Up : Y_LoTol = Lo
                Case OBTYPE.OB_DIM_Z_LOCATION : DIMENSION_Z_LOCATION = _Dim : Z_UpTol = Up : Z_LoTol = Lo
                Case OBTYPE.OB_DIM_T_LOCATION : DIMENSION_T_LOCATION = _Dim : RT_UpTol = Up : RT_LoTol = Lo
                Case OBTYPE.OB_DIM_RT_LOCATION : DIMENSION_RT_LOCATION = _Dim : RT_UpTol = Up : RT_LoTol = Lo
                Case OBTYPE.OB_DIM_D_LOCATION : DIMENSION_D_LOCATION = _Dim : D_UpTol = Up : D_LoTol = Lo
                Case OBTYPE.OB_DIM_L_LOCATION : DIMENSION_L_LOCATION = _Dim : L_UpTol = Up : L_LoTol = Lo
                Case OBTYPE.OB_DIM_RN_LOCATION : DIMENSION_ROUNDNESS_LOCATION = _Dim : RN_UpTol = Up : RN_LoTol = Lo
            End Select
        End Sub

        ''' <summary>Takes the tolerances of the axis commands again.</summary>
        Friend Sub ReadTolerancesFromAxes()
            For Each D In {DIMENSION_X_LOCATION, DIMENSION_Y_LOCATION, DIMENSION_Z_LOCATION, DIMENSION_T_LOCATION, DIMENSION_RT_LOCATION,
                           DIMENSION_D_LOCATION, DIMENSION_L_LOCATION, DIMENSION_ROUNDNESS_LOCATION}
                If D IsNot Nothing Then SetAxis(D.Parent.Type, D)
            Next
        End Sub

        ''' <summary>
        ''' Adds the missing axis (X, Y, Z, T, D or L) behind the last axis of the dimension, with
        ''' the nominal given and the tolerances of the characteristic, and returns it.
        ''' </summary>
        Public Function AddMissingDimensionAxis(_Axis As String, _QCSingle As QCSingle, _Nominal As Double) As DimensionCmd
            If DIMENSION_START_LOCATION Is Nothing Then Return Nothing
            Dim Type As OBTYPE
            Select Case _Axis
                Case "X" : Type = OBTYPE.OB_DIM_X_LOCATION
                Case "Y" : Type = OBTYPE.OB_DIM_Y_LOCATION
                Case "Z" : Type = OBTYPE.OB_DIM_Z_LOCATION
                Case "T" : Type = OBTYPE.OB_DIM_T_LOCATION
                Case "D" : Type = OBTYPE.OB_DIM_D_LOCATION
                Case "L" : Type = OBTYPE.OB_DIM_L_LOCATION
                Case Else : Return Nothing
            End Select
            Dim Start As Command = DIMENSION_START_LOCATION.Parent
            Dim Cmds As Commands = Start.Parent
            Dim Last As Command = Start
            Dim iStart As Integer = Cmds.IndexOf(Start)
            For n As Integer = iStart + 1 To Cmds.Count
                Dim C As Command = Cmds.Item(n)
                If Not C.IsDimension OrElse C.Type = OBTYPE.OB_DIM_1D_POS_LOCATION Then Exit For
                Last = C
            Next
            Cmds.InsertionPointAfter(Last)
            Dim NewCmd As Command = Cmds.Add(Type, True)
            Dim D As DimensionCmd = NewCmd.DimensionCommand
            D.Feat1 = DIMENSION_START_LOCATION.Feat1
            D.NOMINAL = _Nominal
            If _QCSingle IsNot Nothing Then
                D.Plus = _QCSingle.UpperTolerance
                D.Minus = -_QCSingle.LowerTolerance
            End If
            SetAxis(Type, D)
            Return D
        End Function
    End Class

    Public Class ChangeManager_LocationDimensionCommands
        Inherits List(Of ChangeManager_LocationDimensionCommand)
    End Class

    ''' <summary>
    ''' A distance dimension between two features: its command, nominal and tolerances (lower
    ''' negative), the features it refers to and the comments in front of it.
    ''' </summary>
    Public Class ChangeManager_DistanceDimensionCommand
        Inherits ChangeManager_DimensionCommandBase

        Public Property DimensionCmd As DimensionCmd
        Public Property Commands As Commands
        Public Property Workplane As ENUM_WORKPLANE
        Public Property Uid As ClsUID
        Public Property RefId1 As String
        Public Property RefId2 As String

        Public Sub New(_Cmd As Command, _Commands As Commands, _Workplane As ENUM_WORKPLANE)
            Commands = If(_Commands, _Cmd?.Parent)
            Workplane = _Workplane
            If _Cmd Is Nothing Then Return
            DimensionCmd = _Cmd.DimensionCommand
            Uid = New ClsUID(_Cmd, Commands)
            RefId1 = _Cmd.GetText(ENUM_FIELD_TYPES.REF_ID, 1)
            RefId2 = _Cmd.GetText(ENUM_FIELD_TYPES.REF_ID, 2)
        End Sub

        Public ReadOnly Property ID As String
            Get
                Return If(DimensionCmd Is Nothing, String.Empty, DimensionCmd.ID)
            End Get
        End Property

        Public ReadOnly Property Nominal As Double
            Get
                Return If(DimensionCmd Is Nothing, 0, DimensionCmd.NOMINAL)
            End Get
        End Property

        Public ReadOnly Property UpTol As Double
            Get
                Return If(DimensionCmd Is Nothing, 0, DimensionCmd.Plus)
            End Get
        End Property

        Public ReadOnly Property LoTol As Double
            Get
                Return If(DimensionCmd Is Nothing, 0, -DimensionCmd.Minus)
            End Get
        End Property

        ''' <summary>The first feature the dimension refers to (its Feat1, else its first reference field).</summary>
        Public ReadOnly Property Feat1 As Command
            Get
                Return FeatureCommand(If(String.IsNullOrEmpty(DimensionCmd?.Feat1), RefId1, DimensionCmd.Feat1))
            End Get
        End Property

        Public ReadOnly Property Feat2 As Command
            Get
                Return FeatureCommand(If(String.IsNullOrEmpty(DimensionCmd?.Feat2), RefId2, DimensionCmd.Feat2))
            End Get
        End Property

        Private Function FeatureCommand(_ID As String) As Command
            If Commands Is Nothing OrElse String.IsNullOrEmpty(_ID) Then Return Nothing
            Return Commands.Item(_ID)
        End Function

        ''' <summary>T1 to T3 from the comments in front of the dimension.</summary>
        Public Function Read_TCommentsFromCommentCommands() As Boolean
            If Comments.Count = 0 Then Return False
            ReadTFromComments()
            Return True
        End Function

        ''' <summary>
        ''' The distance of the nominal centres of the two features: along X, Y or Z for a
        ''' dimension of that axis, else in space. 0 when a feature is missing.
        ''' </summary>
        Public Function GetCalculatedNominalsFromFeatures() As Double
            Dim F1 As Command = Feat1, F2 As Command = Feat2
            If DimensionCmd Is Nothing OrElse F1 Is Nothing OrElse F2 Is Nothing OrElse Not F1.IsFeature OrElse Not F2.IsFeature Then Return 0
            Dim P1 As Common.Math.WAI.Point = New ClsCommandWrapper(F1).WFeature.TheoCenter
            Dim P2 As Common.Math.WAI.Point = New ClsCommandWrapper(F2).WFeature.TheoCenter
            Select Case DimensionCmd.AXIS
                Case ENUM_DIM_AXISTYPE.D2_X : Return System.Math.Abs(P2.X - P1.X)
                Case ENUM_DIM_AXISTYPE.D2_Y : Return System.Math.Abs(P2.Y - P1.Y)
                Case ENUM_DIM_AXISTYPE.D2_Z : Return System.Math.Abs(P2.Z - P1.Z)
                Case Else : Return (P2 - P1).Lenght
            End Select
        End Function
    End Class

    ''' <summary>The distance dimensions of a feature: along X, Y, Z, in space, and two more (DA, DB).</summary>
    Public Class ChangeManager_DistanceDimensions
        Public Property ID As String
        Public Property DistanceAlongXAxis As ChangeManager_DistanceDimensionCommand
        Public Property DistanceAlongYAxis As ChangeManager_DistanceDimensionCommand
        Public Property DistanceAlongZAxis As ChangeManager_DistanceDimensionCommand
        Public Property Distance3D As ChangeManager_DistanceDimensionCommand
        Public Property DistanceDA As ChangeManager_DistanceDimensionCommand
        Public Property DistanceDB As ChangeManager_DistanceDimensionCommand
    End Class

    ''' <summary>A profile dimension of a feature.</summary>
    Public Class ChangeManager_ProfileDimensionCommand
        Public Property PCDCmd As Command
        Public Property DimensionCmd As DimensionCmd
        ''' <summary>The tolerances as read from the command (lower negative); the updater sets them after writing.</summary>
        Public Property UpTol As Double
        Public Property LoTol As Double

        Public Sub New(_Cmd As Command)
            PCDCmd = _Cmd
            If _Cmd Is Nothing Then Return
            DimensionCmd = _Cmd.DimensionCommand
            UpTol = DimensionCmd.Plus
            LoTol = -DimensionCmd.Minus
        End Sub

        Public ReadOnly Property ID As String
            Get
                Return If(PCDCmd Is Nothing, String.Empty, PCDCmd.ID)
            End Get
        End Property

        ''' <summary>The feature the dimension refers to.</summary>
        Public ReadOnly Property RefId1 As String
            Get
                If PCDCmd Is Nothing Then Return String.Empty
                Dim s As String = PCDCmd.DimensionCommand.Feat1
                Return If(String.IsNullOrEmpty(s), PCDCmd.GetText(ENUM_FIELD_TYPES.REF_ID, 1), s)
            End Get
        End Property
    End Class

#End Region

End Namespace
