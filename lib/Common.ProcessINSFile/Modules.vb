Imports System.Text.RegularExpressions
Imports Common.CommonEnumerations
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.ProcessThePPCommands.SharedRegex
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' Checks on commands, features and names. A measuring principle is named by two letters,
    ''' which end a feature name ("…_AA"), a strategy name ("TELRILIN_AA") and a principle code
    ''' ("VWAA") alike; its first letter gives the kind: A points, B contour points, C and H holes
    ''' (H on the second row), G slots, L standard parts.
    ''' </summary>
    Public Module VerifyIf

        ''' <summary>The two letters of the measuring principle at the end of the name (upper case), or "".</summary>
        Friend Function PrincipleCode(_Name As String) As String
            If _Name Is Nothing Then Return String.Empty
            Dim s As String = _Name.Trim()
            If s.Length < 2 Then Return String.Empty
            Return s.Substring(s.Length - 2).ToUpperInvariant()
        End Function

        Private Function IsPrincipleOf(_Name As String, ParamArray _Codes As String()) As Boolean
            Return _Codes.Contains(PrincipleCode(_Name))
        End Function

#Region "Measuring principles"
        Public Function IsVWPoint(_Name As String) As Boolean
            Return IsPrincipleOf(_Name, "AA", "AC")
        End Function

        Public Function IsVWContourPoint(_Name As String) As Boolean
            Return IsPrincipleOf(_Name, "BA", "BD", "BF", "BH", "BK", "BM", "BN", "BP")
        End Function

        Public Function IsVWSlot(_Name As String) As Boolean
            Return IsPrincipleOf(_Name, "GA", "GB", "GD")
        End Function

        Public Function IsVWHoleOrSlot(_Name As String) As Boolean
            Return IsPrincipleOf(_Name, "CA", "CB", "CD", "HA", "HB", "HD") OrElse IsVWSlot(_Name)
        End Function

        ''' <summary>A hole measured on the second row (H principles).</summary>
        Public Function IsVWHoleOnSecondRow(_Name As String) As Boolean
            Return IsPrincipleOf(_Name, "HA", "HB", "HD")
        End Function

        Public Function IsVWStandardpart(_Name As String) As Boolean
            Return IsPrincipleOf(_Name, "LA", "LB", "LC", "LD", "LE", "LF", "LG")
        End Function

        ''' <summary>A feature constructed as symmetry (middle) of two features.</summary>
        Public Function IsVC(_Name As String) As Boolean
            Return IsPrincipleOf(_Name, "VC")
        End Function

        ''' <summary>A feature constructed as distance of two features.</summary>
        Public Function IsVA(_Name As String) As Boolean
            Return IsPrincipleOf(_Name, "VA")
        End Function

        ''' <summary>Principles written as plain (spaghetti-coded) tactile commands: points, holes, slots, standard parts and contour points.</summary>
        Public Function IsMessPrinzipSupportedAsTaktileSpaghettiCodedFeature(_Name As String) As Boolean
            Return IsVWPoint(_Name) OrElse IsVWHoleOrSlot(_Name) OrElse IsVWStandardpart(_Name) OrElse IsVWContourPoint(_Name)
        End Function
#End Region

#Region "Supported CSV feature types per company"
        Public Function IsSupportedFeatureForBMW(_CSVFeatureType As String) As Boolean
            Return {"PT", "CIR", "SLT", "PLN", "SPH", "CYL", "DIST", "DIST-C"}.Contains(If(_CSVFeatureType, String.Empty).ToUpperInvariant())
        End Function

        Public Function IsSupportedFeatureForEVLELIX(_CSVFeatureType As String) As Boolean
            Return {"PT", "CIR", "SLT", "PLN"}.Contains(If(_CSVFeatureType, String.Empty).ToUpperInvariant())
        End Function

        Public Function IsSupportedFeatureForGM(_PCDFeatureType As OBTYPE) As Boolean
            Select Case _PCDFeatureType
                Case OBTYPE.PT, OBTYPE.VECPT, OBTYPE.SURFPT, OBTYPE.EDGEPT, OBTYPE.CIRCLE, OBTYPE.RDSLOT, OBTYPE.SQSLOT, OBTYPE.PLANE
                    Return True
                Case Else
                    Return False
            End Select
        End Function
#End Region

#Region "Commands"
        ''' <summary>An ES feature: a toolkit command that carries a measuring principle (toolkit data "VWMP").</summary>
        Public Function IsESFeatureForVW(_Cmd As Command) As Boolean
            If _Cmd Is Nothing OrElse Not _Cmd.IsToolkitCommand Then Return False
            Return Not String.IsNullOrEmpty(ToolkitKeys.GetString(_Cmd, ToolkitKeys.VWMP))
        End Function

        ''' <summary>A feature measured with the laser (laser measure command).</summary>
        Public Function IsLaserFeature(_Cmd As Command) As Boolean
            Return _Cmd IsNot Nothing AndAlso _Cmd.Type = OBTYPE.PCDLRN_OB_LSRMEAS
        End Function

        ''' <summary>The tip active at the command (the last tip command above it) is a laser tip.</summary>
        Public Function IsLaserProbeActive(_Cmd As Command) As Boolean
            If _Cmd Is Nothing OrElse _Cmd.Parent Is Nothing Then Return False
            Dim Cmds As Commands = _Cmd.Parent
            Dim n As Integer
            Try
                n = Cmds.IndexOf(_Cmd)
            Catch ex As ArgumentException
                Return False
            End Try
            For i As Integer = n To 1 Step -1
                Dim C As Command = Cmds.Item(i)
                If C.IsActiveTip Then Return C.ActiveTipCommand.TipID.IndexOf("LASER", StringComparison.OrdinalIgnoreCase) >= 0
            Next
            Return False
        End Function

        ''' <summary>A cap nut measurement: a point measured as pierce point.</summary>
        Public Function IsPCDHutmutterMessung(_Cmd As Command) As Boolean
            Return _Cmd IsNot Nothing AndAlso _Cmd.Type = OBTYPE.OBJ_MEAS_PIERCEPOINT
        End Function

        ''' <summary>A point cloud operator (COP) command of the name exists in the program of the command.</summary>
        Public Function IsCopCommandPresent(_Cmd As ICommand, _CopName As String) As Boolean
            If _Cmd Is Nothing OrElse _Cmd.Parent Is Nothing OrElse String.IsNullOrEmpty(_CopName) Then Return False
            Return _Cmd.Parent.Item(_CopName) IsNot Nothing
        End Function

        ''' <summary>
        ''' A trace field command whose name carries a K field (e.g. "K2005"); the K field is given back.
        ''' </summary>
        Public Function IsLanromexTracefieldCmd(_Cmd As Command, ByRef _KField As String) As Boolean
            If _Cmd Is Nothing Then Return False
            Dim W As New ClsCommandWrapper(_Cmd)
            If Not W.IsTraceField Then Return False
            Dim M As Match = Regex.Match(If(W.TraceFieldCommand.Name, String.Empty), "K[0-9]{4}")
            If Not M.Success Then Return False
            _KField = M.Value
            Return True
        End Function

        ''' <summary>The feature of the ID exists in the program; the command found is given back.</summary>
        Public Function IsFeaturePresentInActivePP(_Firma As ENUM_COMPANIES, _Cmds As Commands, _ID As String, ByRef _Cmd As Command) As Boolean
            _Cmd = Nothing
            If _Cmds Is Nothing OrElse String.IsNullOrEmpty(_ID) Then Return False
            _Cmd = _Cmds.Item(_ID)
            If _Cmd Is Nothing Then _Cmd = _Cmds.Item(GiveMe.PO_PointIDBasedOnCompanyName(_Firma, _ID, False))
            Return _Cmd IsNot Nothing
        End Function

        ''' <summary>
        ''' A distance dimension of the CSV feature exists in the program under its BMW IPP name
        ''' (axis prefix and feature name, or the feature name); the command found is given back.
        ''' </summary>
        Public Function IsDistanceDimensionWithBMWNamePresentInPP(_Cmds As Commands, _CSVFeature As ClsCSVFeature, ByRef _Cmd As Command) As Boolean
            _Cmd = Nothing
            If _Cmds Is Nothing OrElse _CSVFeature Is Nothing Then Return False
            For Each sID In SharedStrings.BMWIppDimensionPrefix.Select(Function(p) p & _CSVFeature.CSVFeatureName).Concat({_CSVFeature.CSVFeatureName})
                Dim C As Command = _Cmds.Item(sID)
                If C IsNot Nothing AndAlso C.IsDimension Then
                    _Cmd = C
                    Return True
                End If
            Next
            Return False
        End Function
#End Region

#Region "Feature names per company"
        ''' <summary>A feature whose ID starts with a VW feature name.</summary>
        Public Function IsFeatureWithVWName(_WCmd As ClsCommandWrapper) As Boolean
            If _WCmd Is Nothing OrElse Not _WCmd.IsFeature Then Return False
            Dim M As Match = SharedCompiledRegex.RegexVW.Match(_WCmd.ID)
            Return M.Success AndAlso M.Index = 0
        End Function

        ' These companies give features free IDs; their vector points are named ID_PO.
        Public Function IsFeatureWithLanromexName(_WCmd As ClsCommandWrapper) As Boolean
            Return IsFeatureWithFreeName(_WCmd, SharedCompiledRegex.RegexLanromexFeature_PO)
        End Function

        Public Function IsFeatureWithTorlaRiaName(_WCmd As ClsCommandWrapper) As Boolean
            Return IsFeatureWithFreeName(_WCmd, SharedCompiledRegex.RegexTorlaRiaFeature_PO)
        End Function

        Public Function IsFeatureWithEvlelixName(_WCmd As ClsCommandWrapper) As Boolean
            Return IsFeatureWithFreeName(_WCmd, SharedCompiledRegex.RegexEvlelixFeature_PO)
        End Function

        Public Function IsFeatureWithBMWName(_WCmd As ClsCommandWrapper) As Boolean
            Return IsFeatureWithFreeName(_WCmd, SharedCompiledRegex.RegexBMWFeature_PO)
        End Function

        ''' <summary>A feature with an ID that is no vector point (ID_PO).</summary>
        Private Function IsFeatureWithFreeName(_WCmd As ClsCommandWrapper, _RegexPO As Regex) As Boolean
            If _WCmd Is Nothing OrElse Not _WCmd.IsFeature OrElse String.IsNullOrEmpty(_WCmd.ID) Then Return False
            Return Not _RegexPO.IsMatch(_WCmd.ID)
        End Function
#End Region

#Region "Alignments"
        ''' <summary>
        ''' The command stands inside the alignment loop of the alignment: between its labels
        ''' "&lt;ID&gt;_START" and "&lt;ID&gt;_DONE".
        ''' </summary>
        Public Function IsFeatureInAlignmentLoop(_Cmd As Command, _AlignmentID As String) As Boolean
            Return IsBetweenLabels(_Cmd, Function(s) String.Equals(s, _AlignmentID & "_START"), Function(s) String.Equals(s, _AlignmentID & "_DONE"))
        End Function

        ''' <summary>The command is written in an alignment section (between labels "…_ALIGNMENT_S" and "…_ALIGNMENT_E").</summary>
        Public Function IsCommandWrittenInRPSAlignment(_WCmd As ClsCommandWrapper) As Boolean
            If _WCmd Is Nothing Then Return False
            Return IsBetweenLabels(_WCmd.Cmd, Function(s) s.EndsWith("_ALIGNMENT_S"), Function(s) s.EndsWith("_ALIGNMENT_E"))
        End Function

        ''' <summary>Walking up from the command, a start label comes before an end label.</summary>
        Private Function IsBetweenLabels(_Cmd As Command, _IsStart As Func(Of String, Boolean), _IsEnd As Func(Of String, Boolean)) As Boolean
            If _Cmd Is Nothing OrElse _Cmd.Parent Is Nothing Then Return False
            Dim Cmds As Commands = _Cmd.Parent
            Dim n As Integer
            Try
                n = Cmds.IndexOf(_Cmd)
            Catch ex As ArgumentException
                Return False
            End Try
            For i As Integer = n - 1 To 1 Step -1
                Dim C As Command = Cmds.Item(i)
                If C.Type <> OBTYPE.LABEL Then Continue For
                If _IsEnd(C.ID) Then Return False
                If _IsStart(C.ID) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Sets and gives back whether the CSV feature is an RPS alignment feature: its vector
        ''' point is one of the features of its iterative (3-2-1) alignment.
        ''' </summary>
        Public Function IsRPSAusrichtelement(_CSVFeature As ClsCSVFeature, _Cmds As Commands) As ClsCSVFeature
            If _CSVFeature Is Nothing Then Return Nothing
            Dim Alignment As Cls321Alignment = _CSVFeature.Iterat321Alignment
            If Alignment Is Nothing Then
                _CSVFeature.IsRPS = False
                Return _CSVFeature
            End If
            Dim sPO As String = GiveMe.PO_PointIDBasedOnCompanyName(If(_CSVFeature.CSVSettings?.Firma, ENUM_COMPANIES.NoCompanySelected), _CSVFeature.CSVFeatureName, False)
            Dim Found As o321AlignmentFeature = Alignment.FindFeatureIn321AlignmentByName(sPO, Alignment.FeaturesIn321Alignment)
            If Found Is Nothing Then Found = Alignment.FindFeatureIn321AlignmentByName(_CSVFeature.CSVFeatureName, Alignment.FeaturesIn321Alignment)
            _CSVFeature.IsRPS = Found IsNot Nothing
            If Found IsNot Nothing Then _CSVFeature.RPSAlignmentFeature = Found
            Return _CSVFeature
        End Function

        ''' <summary>
        ''' Sets and gives back whether the CSV feature is a secondary RPS (Neben-RPS) or setting
        ''' point: its vector point is in the program, but it is no RPS alignment feature.
        ''' </summary>
        Public Function IsFeatureNebenRPSOrEinstellpunkt(_CSVFeature As ClsCSVFeature, _Cmds As Commands) As Boolean
            If _CSVFeature Is Nothing Then Return False
            _CSVFeature.IsNebenRPS = IsPOPunktNebenRPS(_CSVFeature, _Cmds) AndAlso Not _CSVFeature.IsRPS
            Return _CSVFeature.IsNebenRPS
        End Function

        ''' <summary>The vector point (PO point) of the feature or operation exists in the program.</summary>
        Public Function IsPOPunktNebenRPS(_Feature As ICSVFeature, _Cmds As Commands) As Boolean
            If _Feature Is Nothing OrElse _Cmds Is Nothing Then Return False
            Dim F As ClsCSVFeature = _Feature.GetCSVFeature()
            Dim Firma As ENUM_COMPANIES = If(F?.CSVSettings?.Firma, ENUM_COMPANIES.NoCompanySelected)
            Return _Cmds.Item(GiveMe.PO_PointIDBasedOnCompanyName(Firma, _Feature.ID, False)) IsNot Nothing OrElse
                   _Cmds.Item(GiveMe.PO_PointIDBasedOnCompanyName(Firma, _Feature.ID, True)) IsNot Nothing
        End Function
#End Region

        ''' <summary>A 3D vector: all three components given, and not of length 0.</summary>
        Public Function IsValidVector3D(_Vector As IppDMSServiceLibraryNS.IppDmsNS.Vector3D) As Boolean
            If _Vector Is Nothing OrElse Not (_Vector.xSpecified AndAlso _Vector.ySpecified AndAlso _Vector.zSpecified) Then Return False
            Return _Vector.x * _Vector.x + _Vector.y * _Vector.y + _Vector.z * _Vector.z > 0.000000000001
        End Function

    End Module

    ''' <summary>Look-ups of names and commands.</summary>
    Public Module GiveMe

        ''' <summary>The ID of the vector point (PO point) of a feature for the company: the wrapper library's rule.</summary>
        Public Function PO_PointIDBasedOnCompanyName(_Firma As ENUM_COMPANIES, _ID As String, _IsEinstellpunkt As Boolean) As String
            Return Common.PCDWrapper.SharedClasses.ClsGiveMe.PO_PointIDBasedOnCompanyName(_Firma, _ID, _IsEinstellpunkt)
        End Function

        ''' <summary>
        ''' Operations made of deletion candidates: for each constructed feature of the program
        ''' whose input features are all CSV features among the candidates, an operation of that
        ''' name over them (SYM for a mid point or symmetry, else the type of the command).
        ''' </summary>
        Public Function OperationsFromDeletionCandidates(_DeletionCandidates As List(Of ICSVFeature), _WCmds As ClsCommandsWrapper) As List(Of ICSVFeature)
            Dim Result As New List(Of ICSVFeature)
            If _DeletionCandidates Is Nothing OrElse _WCmds Is Nothing Then Return Result
            Dim ByName As New Dictionary(Of String, ClsCSVFeature)
            For Each F In _DeletionCandidates.OfType(Of ClsCSVFeature)
                If F.CSVFeatureName IsNot Nothing AndAlso Not ByName.ContainsKey(F.CSVFeatureName) Then ByName.Add(F.CSVFeatureName, F)
            Next
            For Each W In _WCmds.Where(Function(x) x.IsConstructedFeature AndAlso Not String.IsNullOrEmpty(x.ID))
                Dim Inputs As String() = W.WFeature.WConstructedFeature.ReferencedFeatures
                If Inputs Is Nothing OrElse Inputs.Length < 2 OrElse Not Inputs.All(Function(x) ByName.ContainsKey(x)) Then Continue For
                Dim sType As String = If(W.Type = OBTYPE.OBJ_CONST_MIDPOINT OrElse W.Type = OBTYPE.OBJ_CONST_SYMMETRY, "SYM", W.Type.ToString())
                Dim OPR As New CSV_OPR With {.Name = W.ID, .OperationType = sType, .WrappedCmd = W}
                OPR.FeatureInExecutionOrder.AddRange(Inputs.Select(Function(x) ByName(x)))
                Result.Add(OPR)
            Next
            Return Result
        End Function

        ''' <summary>
        ''' A feature named in a field of a command: the name as written (an expression such as
        ''' "F1.ITEM[2]" or "{F1}" included) and the feature it stands for.
        ''' </summary>
        Public Class ESFInfo
            Public ReadOnly Property Expression As String
            Public ReadOnly Property OuterFeatureID As String
            Public ReadOnly Property InternalFeatureID As String

            ''' <summary>
            ''' "F.ITEM[n]" stands for the n-th feature F is made of (its n-th input); without
            ''' ".ITEM" the name is the feature itself.
            ''' </summary>
            Public Sub New(_Expression As String, _Cmds As Commands)
                Expression = If(_Expression, String.Empty)
                OuterFeatureID = OuterESFFeatureName(Expression)
                InternalFeatureID = OuterFeatureID
                Dim M As Match = Regex.Match(Expression, "\.ITEM\[\s*(\d+)\s*\]")
                If M.Success AndAlso _Cmds IsNot Nothing Then
                    Dim Outer As Command = _Cmds.Item(OuterFeatureID)
                    If Outer IsNot Nothing AndAlso Outer.IsFeature Then
                        Dim sInput As String = Outer.FeatureCommand.GetInputID(CInt(M.Groups(1).Value))
                        If Not String.IsNullOrEmpty(sInput) Then InternalFeatureID = sInput
                    End If
                End If
            End Sub

            ''' <summary>The feature name of an expression: without braces, quotes and what follows a ".".</summary>
            Public Shared Function OuterESFFeatureName(_Expression As String) As String
                If String.IsNullOrEmpty(_Expression) Then Return String.Empty
                Dim s As String = _Expression.Trim().Trim("{"c, "}"c, """"c).Trim()
                Dim iDot As Integer = s.IndexOf("."c)
                Return If(iDot >= 0, s.Substring(0, iDot), s)
            End Function
        End Class

    End Module

    ''' <summary>Where new commands go into a part program.</summary>
    Public NotInheritable Class PositionCursor

        Private Sub New()
        End Sub

        ''' <summary>What is to be written.</summary>
        Public Enum ENUM_FOR
            Feature
            Alignment
            Dimension
            DMIS_COMMAND
            InsertCmds
            ProbePoint_BlockBegin
            CursorPosition_for_Outside_all_Features
        End Enum

        ''' <summary>
        ''' Puts the insertion point of the program where the settings want new commands and gives
        ''' back the command they go behind (Nothing in an empty program). Dimensions and DMIS
        ''' commands follow DimensionWriteAtMode, all else InsertAtMode: at the end, at the cursor
        ''' (the current command), or behind the label named in the settings (at the end when it is
        ''' missing). For CursorPosition_for_Outside_all_Features the position is moved behind the
        ''' end of a measured feature it stands in.
        ''' </summary>
        Public Shared Function BasedOnSettings(_Cmds As Commands, _Settings As oCSVSettings, Optional _For As ENUM_FOR = ENUM_FOR.InsertCmds) As Command
            If _Cmds Is Nothing Then Return Nothing
            Dim Mode As oCSVSettings.ENUM_INSERTATMODE = oCSVSettings.ENUM_INSERTATMODE.AtEnd
            Dim sLabel As String = String.Empty
            If _Settings IsNot Nothing Then
                If _For = ENUM_FOR.Dimension OrElse _For = ENUM_FOR.DMIS_COMMAND Then
                    Mode = _Settings.DimensionWriteAtMode
                    sLabel = _Settings.DimensionsInsertAtLabel
                Else
                    Mode = _Settings.InsertAtMode
                    sLabel = _Settings.InsertAtLabel
                End If
            End If
            Dim Target As Command
            Select Case Mode
                Case oCSVSettings.ENUM_INSERTATMODE.fromCursor, oCSVSettings.ENUM_INSERTATMODE.CurrentPoint
                    Target = _Cmds.CurrentCommand
                Case oCSVSettings.ENUM_INSERTATMODE.AfterPPLabel
                    Target = If(String.IsNullOrEmpty(sLabel), Nothing, _Cmds.Item(sLabel))
                    If Target Is Nothing Then Target = _Cmds.LastCommand
                Case Else
                    Target = _Cmds.LastCommand
            End Select
            If Target IsNot Nothing AndAlso _For = ENUM_FOR.CursorPosition_for_Outside_all_Features Then
                Target = BehindMeasuredFeature(_Cmds, Target)
            End If
            If Target IsNot Nothing Then _Cmds.InsertionPointAfter(Target)
            Return Target
        End Function

        ''' <summary>The end command (ENDMEAS) of the measured feature the command stands in, or the command itself.</summary>
        Private Shared Function BehindMeasuredFeature(_Cmds As Commands, _Cmd As Command) As Command
            If _Cmd.Type = OBTYPE.OB_ENDMEAS Then Return _Cmd
            Dim n As Integer = _Cmds.IndexOf(_Cmd)
            For i As Integer = n To 1 Step -1
                Dim C As Command = _Cmds.Item(i)
                If C.Type = OBTYPE.OB_ENDMEAS AndAlso i < n Then Return _Cmd
                If C.IsFeature AndAlso New ClsCommandWrapper(C).IsMeasuredFeature Then
                    For j As Integer = n + 1 To _Cmds.Count
                        If _Cmds.Item(j).Type = OBTYPE.OB_ENDMEAS Then Return _Cmds.Item(j)
                    Next
                    Return _Cmd
                End If
            Next
            Return _Cmd
        End Function
    End Class

End Namespace
