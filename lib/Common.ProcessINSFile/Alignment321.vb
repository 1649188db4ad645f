Imports System.Text.RegularExpressions
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.ProcessThePPCommands.SharedPattern
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>A feature named in an iterative (3-2-1) alignment: its ID and the field it stands in.</summary>
    Public Class o321AlignmentFeature
        Public Property ID As String
        Public Property FieldType As ENUM_FIELD_TYPES
        Public Property Index As Integer
        ''' <summary>The axes (X, Y, Z) the feature is adjusted in.</summary>
        Public Property AdjustAxisList As New List(Of String)
        Public Property IsCommentInRPSAlignment As Boolean
    End Class

    ''' <summary>
    ''' The iterative (3-2-1) alignment of an alignment block: the iterate command between the
    ''' alignment start and its end (or the start command when there is none), and the features
    ''' it names as level (3), rotate (2) and origin (1) features.
    ''' </summary>
    Public Class Cls321Alignment

        ''' <summary>The fields of the level, rotate and origin features, each with index 1, 2, …</summary>
        Private Shared ReadOnly FeatureFields As ENUM_FIELD_TYPES() = {ENUM_FIELD_TYPES.FT_TEXT_4, ENUM_FIELD_TYPES.FT_TEXT_5, ENUM_FIELD_TYPES.FT_TEXT_6}

        Public ReadOnly Property Cmd321Align As Command
        Public ReadOnly Property AlignmentLabel As ClsAlignmentLabel
        Public ReadOnly Property FeaturesIn321Alignment As New List(Of o321AlignmentFeature)

        ''' <summary>
        ''' The iterative alignment of the block that starts at the command, searched up to the end
        ''' of the alignment (or, with a label, up to its done label).
        ''' </summary>
        Public Sub New(_AlignmentStart As Command, alignmentLabel As ClsAlignmentLabel)
            Me.AlignmentLabel = alignmentLabel
            If _AlignmentStart Is Nothing Then Return
            Dim Cmds As Commands = _AlignmentStart.Parent
            Cmd321Align = _AlignmentStart
            If Cmds IsNot Nothing AndAlso _AlignmentStart.Type <> OBTYPE.PCD_OB_ITER_ALIGN Then
                Dim n As Integer = Cmds.IndexOf(_AlignmentStart)
                For i As Integer = n + 1 To Cmds.Count
                    Dim C As Command = Cmds.Item(i)
                    If C.Type = OBTYPE.OB_ALIGNMENT_END Then Exit For
                    If alignmentLabel IsNot Nothing AndAlso String.Equals(C.ID, alignmentLabel.Label_Done) Then Exit For
                    If C.Type = OBTYPE.PCD_OB_ITER_ALIGN Then
                        Cmd321Align = C
                        Exit For
                    End If
                Next
            End If
            ReadFeatures()
        End Sub

        Private Sub ReadFeatures()
            FeaturesIn321Alignment.Clear()
            For Each Field In FeatureFields
                Dim i As Integer = 1
                Do
                    Dim sID As String = Cmd321Align.GetText(Field, i)
                    If String.IsNullOrEmpty(sID) Then Exit Do
                    FeaturesIn321Alignment.Add(New o321AlignmentFeature With {.ID = sID, .FieldType = Field, .Index = i})
                    i += 1
                Loop
            Next
        End Sub

        Public Function FindFeatureIn321AlignmentByName(_Name As String, _Features As List(Of o321AlignmentFeature)) As o321AlignmentFeature
            If _Features Is Nothing Then Return Nothing
            Return _Features.FirstOrDefault(Function(x) String.Equals(x.ID, _Name))
        End Function

        ''' <summary>
        ''' Puts the CSV feature in the place of the feature with the old ID in every field of the
        ''' alignment that names it. False when no field names it.
        ''' </summary>
        Public Function UpdateTheRPSAlignmentCommand(_OldID As String, _CSVFeature As ClsCSVFeature) As Boolean
            If _CSVFeature Is Nothing OrElse Cmd321Align Is Nothing Then Return False
            Dim IsDone As Boolean = False
            For Each F In FeaturesIn321Alignment.Where(Function(x) String.Equals(x.ID, _OldID)).ToList()
                Cmd321Align.PutText(_CSVFeature.CSVFeatureName, F.FieldType, F.Index)
                F.ID = _CSVFeature.CSVFeatureName
                IsDone = True
            Next
            If IsDone Then Cmd321Align.ReDraw()
            Return IsDone
        End Function
    End Class

    ''' <summary>
    ''' A feature of the alignment loop of a measurement routine, with the alignment status read
    ''' from its RPS comment (e.g. "RPS_12_FXZ fY"): upper-case axes after F are the main axes it
    ''' fixes, a lower-case f marks the axis of a secondary RPS (Neben-RPS).
    ''' </summary>
    Public Class ClsAlignmentFeatureFromMeasurementRoutine

        Public Enum ENUM_ALIGN_FEATURETYPE
            UNKNOWN
            RPSFARE
            NEBENRPS
            SYMMETRIEPUNKT
        End Enum

        Public Enum ENUM_NEBENRPS_AXIS
            none
            fx
            fy
            fz
        End Enum

        Private _ID As String

        Public Property uidFeature As ClsUID
        Public Property Tpye As ENUM_ALIGN_FEATURETYPE = ENUM_ALIGN_FEATURETYPE.UNKNOWN
        Public Property CommentOnFeature As String
        Public Property IsNebenRPS As Boolean
        Public Property IsPunktZurBerechnungDerSymmetrie As Boolean
        Public Property IsRPS_Fx As Boolean
        Public Property IsRPS_Fy As Boolean
        Public Property IsRPS_Fz As Boolean
        Public Property NebenRPSAxis As ENUM_NEBENRPS_AXIS = ENUM_NEBENRPS_AXIS.none

        Public Sub New(_Uid As ClsUID)
            uidFeature = _Uid
        End Sub

        ''' <summary>The ID set, else the ID of the feature's command.</summary>
        Public Property ID As String
            Get
                If _ID IsNot Nothing Then Return _ID
                Return If(uidFeature Is Nothing, String.Empty, uidFeature.ID)
            End Get
            Set(value As String)
                _ID = value
            End Set
        End Property

        Public ReadOnly Property IndexInPP As Integer?
            Get
                Return uidFeature?.IndexInPP
            End Get
        End Property

        ''' <summary>Reads the main axes and the secondary axis from CommentOnFeature.</summary>
        Public Function ReadStatusFromComment() As Boolean
            If String.IsNullOrEmpty(CommentOnFeature) Then Return False
            For Each M As Match In Regex.Matches(CommentOnFeature, RegexPattern.RPSMainAlignAxis)
                Dim s As String = M.Value
                If s.StartsWith("f") Then
                    Select Case Char.ToLowerInvariant(s(1))
                        Case "x"c : NebenRPSAxis = ENUM_NEBENRPS_AXIS.fx
                        Case "y"c : NebenRPSAxis = ENUM_NEBENRPS_AXIS.fy
                        Case "z"c : NebenRPSAxis = ENUM_NEBENRPS_AXIS.fz
                    End Select
                ElseIf s.StartsWith("F") Then
                    For Each c In s.Substring(1).ToUpperInvariant()
                        If c = "X"c Then IsRPS_Fx = True
                        If c = "Y"c Then IsRPS_Fy = True
                        If c = "Z"c Then IsRPS_Fz = True
                    Next
                End If
            Next
            Return True
        End Function
    End Class

    ''' <summary>The commands of the alignment loop of a routine; the reader keeps its features in FeatureListWrapped.</summary>
    Public Class ClsAlignmentCommandsList
        Inherits ClsCommandsWrapper
    End Class

    ''' <summary>
    ''' The alignment loop of a measurement routine as it is read: its commands, its features
    ''' sorted by role (holes of the main loop, points in the main loop, symmetry points, secondary
    ''' RPS) and the alignment features found.
    ''' </summary>
    Public Class ClsAlignmentFeaturesFromMeasurementRoutine
        Public Property Items As New List(Of ClsAlignmentFeatureFromMeasurementRoutine)
        Public Property AlignmentCommmandsWrapper As New ClsAlignmentCommandsList
        Public Property uidFeatureInAlignmentLoop As New List(Of ClsUID)
        Public Property uidFeatureOfTypeHoleList As New List(Of ClsUID)
        Public Property uidFeatureOfTypePointInMainAlignmentLoopList As New List(Of ClsUID)
        Public Property uidSymmetriePointFeatureInMainAlignmentLoopList As New List(Of ClsUID)
        Public Property uidNebenRPSList As New List(Of ClsUID)
        Public Property FeaturesReferencedInSymmetryPointsInMainAlignmentLoopList As New List(Of String)
        ''' <summary>The level features of the iterative alignments among the commands of the loop.</summary>
        Public ReadOnly Property LevelFeatureList As List(Of String)
            Get
                Dim Result As New List(Of String)
                For Each W In AlignmentCommmandsWrapper.Where(Function(x) x IsNot Nothing AndAlso x.Type = OBTYPE.PCD_OB_ITER_ALIGN)
                    For Each F In New Cls321Alignment(W.Cmd, Nothing).FeaturesIn321Alignment.Where(Function(x) x.FieldType = ENUM_FIELD_TYPES.FT_TEXT_4)
                        If Not Result.Contains(F.ID) Then Result.Add(F.ID)
                    Next
                Next
                Return Result
            End Get
        End Property
    End Class

End Namespace
