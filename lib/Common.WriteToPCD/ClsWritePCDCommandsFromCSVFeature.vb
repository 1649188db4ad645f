Imports System.ComponentModel
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports PCDLRN

Namespace Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature

    ''' <summary>
    ''' Writes the commands of one CSV feature into the part program: the probe, the moves, the auto
    ''' feature, its FIDES comment, the dimension with its comment and trace field, the profile
    ''' dimension. Each writer puts its commands behind the command it is given and moves that
    ''' (ByRef) argument onto the last command written, so consecutive calls follow each other; the
    ''' functions also return it. What was written is kept in the properties (DimensionCommand,
    ''' CM_DimensionCommand, CommentList, …) for the change manager.
    ''' </summary>
    Public Class ClsWritePCDCommandsFromCSVFeature

        ''' <param name="_Feature">A feature or operation of the CSV file (an operation writes its own feature row).</param>
        ''' <param name="_Worker">Gets a progress report per command written when it reports progress; may be Nothing.</param>
        Public Sub New(_Feature As ICSVFeature, _Worker As BackgroundWorker)
            CSVFeature = _Feature?.GetCSVFeature()
            If CSVFeature Is Nothing Then Throw New ArgumentException("A CSV feature or operation is needed.", NameOf(_Feature))
            Worker = _Worker
            CommandLabel = New ClsCommandLabel(CSVFeature)
            SchreibeMerkmal = New ClsSchreibeMerkmal(Me)
        End Sub

        Public ReadOnly Property CSVFeature As ClsCSVFeature
        Public ReadOnly Property Worker As BackgroundWorker
        ''' <summary>The labels ID_S and ID_E around the feature.</summary>
        Public ReadOnly Property CommandLabel As ClsCommandLabel
        ''' <summary>The special characteristics (e.g. of a deep hole).</summary>
        Public ReadOnly Property SchreibeMerkmal As ClsSchreibeMerkmal

        ''' <summary>The commands of the last location dimension written (start, axes, end).</summary>
        Public Property DimensionCommand As PCDCommandClass
        Public Property CM_DimensionCommand As ChangeManager_LocationDimensionCommand
        Public Property CM_ProfileDimensionCommand As ChangeManager_ProfileDimensionCommand
        ''' <summary>The comments written in front of the dimension.</summary>
        Public Property CommentList As New List(Of Comment)
        ''' <summary>The trace field commands of the last Schreibe_Tracefield.</summary>
        Public Property TracfieldCommand As PCDCommandClass

        Private Function Add(ByRef _Cmd As Command, _Type As OBTYPE) As Command
            _Cmd = WriteHelper.AddBehind(_Cmd, _Type)
            If Worker IsNot Nothing AndAlso Worker.WorkerReportsProgress Then Worker.ReportProgress(0, CSVFeature.ID)
            Return _Cmd
        End Function

        Friend ReadOnly Property Point As Point
            Get
                Return New Point(Dbl(CSVFeature.X), Dbl(CSVFeature.Y), Dbl(CSVFeature.Z))
            End Get
        End Property

        Friend ReadOnly Property Vector As Vektor3
            Get
                Return New Vektor3(Dbl(CSVFeature.I), Dbl(CSVFeature.J), Dbl(CSVFeature.K))
            End Get
        End Property

#Region "Feature, probe, moves"

        ''' <summary>The auto feature command of a CSV feature type or BMW IPP element type (KRE a hole, LLO/RLO an oblong/rectangular hole; the points are vector points).</summary>
        Public Shared Function AutoFeatureType(_CSVFeature As ClsCSVFeature) As OBTYPE
            Select Case If(_CSVFeature.CSVFeatureType, String.Empty).ToUpperInvariant()
                Case "CIR", "KRE" : Return OBTYPE.eFeatAutoCircle
                Case "SLT" : Return If(String.Equals(_CSVFeature.Attr1, "FLAT", StringComparison.OrdinalIgnoreCase), OBTYPE.SQSLOT, OBTYPE.RDSLOT)
                Case "LLO" : Return OBTYPE.RDSLOT
                Case "RLO" : Return OBTYPE.SQSLOT
                Case "PLN" : Return OBTYPE.PLANE
                Case "SPH" : Return OBTYPE.SPHERE
                Case "CYL" : Return OBTYPE.CYLINDER
                Case "CON" : Return OBTYPE.CONE
                Case "HEX", "SEC" : Return OBTYPE.POLYGON
                Case Else : Return OBTYPE.eFeatAutoVector
            End Select
        End Function

        ''' <summary>
        ''' The auto feature: ID, nominal point and vector (flipped when the feature is marked for it),
        ''' diameter (Var1) and length (Var2) where given, thickness, arm.
        ''' </summary>
        Public Function Schreibe_AutoFeature(ByRef _Cmd As Command) As Command
            Dim cmd = Add(_Cmd, AutoFeatureType(CSVFeature))
            cmd.ID = CSVFeature.ID
            Dim v = If(CSVFeature.IsMarkedForFlipVector, -Vector, Vector)
            With cmd.FeatureCommand
                .PutData(Point.ToPCDPointData(), FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
                .PutData(v.ToPCDPointData(), FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
                If Not String.IsNullOrEmpty(CSVFeature.Var1) Then .PutData(New PointData With {.X = Dbl(CSVFeature.Var1)}, FDATA_TYPES.FD_DIA, FDATA_DATASET.FDATA_THEO)
                If Not String.IsNullOrEmpty(CSVFeature.Var2) Then .PutData(New PointData With {.X = Dbl(CSVFeature.Var2)}, FDATA_TYPES.FDATA_LENGTH, FDATA_DATASET.FDATA_THEO)
                .Thickness = Dbl(CSVFeature.Thick)
            End With
            Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
            Return cmd
        End Function

        ''' <summary>
        ''' The tip to measure the feature with: T&lt;n&gt;A&lt;a&gt;B&lt;b&gt;, A the angle of the feature vector to +Z,
        ''' B its direction in the XY plane, both rounded to the increment (none when 0). The shank
        ''' points along the feature vector.
        ''' </summary>
        Public Function Schreibe_Taster(ByRef _Cmd As Command, _TipNumber As Integer, Optional _InkrementB As Double = 0) As Command
            Dim v = Vector.ToNormalizedVector()
            Dim a As Double = System.Math.Acos(System.Math.Max(-1, System.Math.Min(1, v.K))) * 180 / System.Math.PI
            Dim b As Double = If(System.Math.Abs(v.I) < 0.000001 AndAlso System.Math.Abs(v.J) < 0.000001, 0, System.Math.Atan2(v.I, v.J) * 180 / System.Math.PI)
            If _InkrementB > 0 Then
                a = System.Math.Round(a / _InkrementB) * _InkrementB
                b = System.Math.Round(b / _InkrementB) * _InkrementB
            End If
            Dim cmd = Add(_Cmd, OBTYPE.SET_ACTIVE_TIP)
            cmd.ActiveTipCommand.TipID = $"T{_TipNumber}A{WriteHelper.Txt(a)}B{WriteHelper.Txt(b)}"
            cmd.ActiveTipCommand.SetShankVector(v.I, v.J, v.K)
            Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
            Return cmd
        End Function

        ''' <summary>MOVE/CLEARPLANE: the move to the clearance plane in front of the feature.</summary>
        Public Function Schreibe_MOVE_CLEARP(ByRef _Cmd As Command) As Command
            Dim cmd = Add(_Cmd, OBTYPE.OBTYPE_MoveCmnd)
            cmd.PutText("CLEARPLANE", ENUM_FIELD_TYPES.FT_NAME, 1)
            Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
            Return cmd
        End Function

        ''' <summary>A move to the point <paramref name="_Abstand"/> in front of the feature, along its vector (the seat of the element).</summary>
        Public Function Schreibe_MoveCenterElementsitz(ByRef _Cmd As Command, _TipNumber As Integer, _Abstand As Decimal) As Command
            Dim cmd = Add(_Cmd, OBTYPE.OBTYPE_MoveCmnd)
            Dim p = Point + Vector.ToNormalizedVector() * CDbl(_Abstand)
            cmd.MoveCommand.XYZ = New PointData With {.X = p.X, .Y = p.Y, .Z = p.Z}
            Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
            Return cmd
        End Function

        ''' <summary>The FIDES comment of the feature: "FIDES &lt;ID&gt;", then its CSV lines, each behind the CSV line marker.</summary>
        Public Function Schreibe_FeatureComment(ByRef _Cmd As Command) As Command
            Dim cmd = Add(_Cmd, OBTYPE.OBTYPE_COMMENT)
            cmd.CommentCommand.CommentType = ENUM_PCD_COMMENT_TYPES.PCD_CMNT_TYPE_Text
            Dim lines As New List(Of String) From {"FIDES " & CSVFeature.ID}
            Dim csvLines = If(CSVFeature.CSVInputLines?.Count > 0, CSVFeature.CSVInputLines, New List(Of String) From {CSVFeature.CSVInputLine})
            lines.AddRange(csvLines.Where(Function(x) Not String.IsNullOrEmpty(x)).Select(Function(x) SharedStrings.CSVFidesLineIndicator & " " & x))
            cmd.CommentCommand.Comment = String.Join(Environment.NewLine, lines)
            Return cmd
        End Function

#End Region

#Region "Dimensions"

        ''' <summary>
        ''' The report comment in front of the dimension: the feature's TXT lines, numbered from 1
        ''' ("1 text"), or its ID when it has none. It is added to CommentList.
        ''' </summary>
        Public Function Schreibe_DimensionComment(ByRef _Cmd As Command) As Command
            Dim cmd = Add(_Cmd, OBTYPE.OBTYPE_COMMENT)
            cmd.CommentCommand.CommentType = ENUM_PCD_COMMENT_TYPES.REPORT_COMMENT
            Dim items = If(CSVFeature.TXT?.Items?.Count > 0, CSVFeature.TXT.Items, New List(Of String) From {CSVFeature.ID})
            For n As Integer = 1 To items.Count
                cmd.CommentCommand.SetLine(n, $"{n} {items(n - 1)}")
            Next
            CommentList.Add(cmd.CommentCommand)
            Return cmd
        End Function

        ''' <summary>
        ''' The location dimension of the feature: start (ID "DIM_&lt;ID&gt;", referring to the feature), one
        ''' axis per tolerance of the feature's group (X, Y, Z, diameter, length; nominal from the
        ''' row, plus and minus from the tolerance), and the end. Without tolerances X, Y and Z are
        ''' written with tolerance 0. DimensionCommand and CM_DimensionCommand hold what was written.
        ''' </summary>
        Public Function Schreibe_Dimension(ByRef _Cmd As Command) As Command
            Dim written As New PCDCommandClass
            Dim cm As New ChangeManager_LocationDimensionCommand()
            Dim start = Add(_Cmd, OBTYPE.DIMENSION_START_LOCATION)
            start.ID = "DIM_" & CSVFeature.ID
            start.DimensionCommand.Feat1 = CSVFeature.ID
            written.Add(start)
            cm.DIMENSION_START_LOCATION = start.DimensionCommand
            cm.Uid = New ClsUID(start)

            Dim axes = DimensionAxes()
            For Each ax In axes
                Dim cmd = Add(_Cmd, ax.Type)
                With cmd.DimensionCommand
                    .Feat1 = CSVFeature.ID
                    .NOMINAL = ax.Nominal
                    .Plus = ax.Plus
                    .Minus = ax.Minus
                End With
                written.Add(cmd)
                Select Case ax.Type
                    Case OBTYPE.DIMENSION_X_LOCATION : cm.DIMENSION_X_LOCATION = cmd.DimensionCommand : cm.X_UpTol = ax.Plus : cm.X_LoTol = ax.Minus
                    Case OBTYPE.DIMENSION_Y_LOCATION : cm.DIMENSION_Y_LOCATION = cmd.DimensionCommand : cm.Y_UpTol = ax.Plus : cm.Y_LoTol = ax.Minus
                    Case OBTYPE.DIMENSION_Z_LOCATION : cm.DIMENSION_Z_LOCATION = cmd.DimensionCommand : cm.Z_UpTol = ax.Plus : cm.Z_LoTol = ax.Minus
                    Case OBTYPE.DIMENSION_D_LOCATION : cm.DIMENSION_D_LOCATION = cmd.DimensionCommand : cm.D_UpTol = ax.Plus : cm.D_LoTol = ax.Minus
                    Case OBTYPE.DIMENSION_L_LOCATION : cm.DIMENSION_L_LOCATION = cmd.DimensionCommand : cm.L_UpTol = ax.Plus : cm.L_LoTol = ax.Minus
                End Select
            Next
            written.Add(Add(_Cmd, CType(1001, OBTYPE)))
            cm.Comments.AddRange(CommentList)
            DimensionCommand = written
            CM_DimensionCommand = cm
            Return _Cmd
        End Function

        ''' <summary>The dimension of a feature of an I++ DMS plan: the same location dimension.</summary>
        Public Function Schreibe_DimensionIppDMS(ByRef _Cmd As Command) As Command
            Return Schreibe_Dimension(_Cmd)
        End Function

        ''' <summary>Whether the feature's tolerance group has a tolerance a location dimension shows.</summary>
        Public ReadOnly Property HasDimensionTolerance As Boolean
            Get
                Return If(CSVFeature.TG?.TolItems, New CSV_TOLS).Any(Function(t) {"10", "11", "12", "4", "13"}.Contains(t.Type))
            End Get
        End Property

        ''' <summary>The axis letter of a location dimension command (X, Y, Z, D, L); Nothing for other commands.</summary>
        Public Shared Function AxisName(_Type As OBTYPE) As String
            Select Case _Type
                Case OBTYPE.DIMENSION_X_LOCATION : Return "X"
                Case OBTYPE.DIMENSION_Y_LOCATION : Return "Y"
                Case OBTYPE.DIMENSION_Z_LOCATION : Return "Z"
                Case OBTYPE.DIMENSION_D_LOCATION : Return "D"
                Case OBTYPE.DIMENSION_L_LOCATION : Return "L"
                Case Else : Return Nothing
            End Select
        End Function

        Friend Structure DimAxis
            Public Type As OBTYPE
            Public Nominal As Double
            Public Plus As Double
            Public Minus As Double
        End Structure

        ''' <summary>The axes of the location dimension from the tolerance group (type codes 10, 11, 12, 4, 13).</summary>
        Friend Function DimensionAxes() As List(Of DimAxis)
            Dim result As New List(Of DimAxis)
            Dim p = Point
            For Each tol In If(CSVFeature.TG?.TolItems, New CSV_TOLS)
                Dim t As OBTYPE, nominal As Double
                Select Case tol.Type
                    Case "10" : t = OBTYPE.DIMENSION_X_LOCATION : nominal = p.X
                    Case "11" : t = OBTYPE.DIMENSION_Y_LOCATION : nominal = p.Y
                    Case "12" : t = OBTYPE.DIMENSION_Z_LOCATION : nominal = p.Z
                    Case "4" : t = OBTYPE.DIMENSION_D_LOCATION : nominal = Dbl(CSVFeature.Var1)
                    Case "13" : t = OBTYPE.DIMENSION_L_LOCATION : nominal = Dbl(CSVFeature.Var2)
                    Case Else : Continue For
                End Select
                result.Add(New DimAxis With {.Type = t, .Nominal = nominal, .Plus = Dbl(tol.Upper), .Minus = Dbl(tol.Lower)})
            Next
            If result.Count = 0 Then
                result.Add(New DimAxis With {.Type = OBTYPE.DIMENSION_X_LOCATION, .Nominal = p.X})
                result.Add(New DimAxis With {.Type = OBTYPE.DIMENSION_Y_LOCATION, .Nominal = p.Y})
                result.Add(New DimAxis With {.Type = OBTYPE.DIMENSION_Z_LOCATION, .Nominal = p.Z})
            End If
            Return result
        End Function

        ''' <summary>The profile dimension of the feature's form ("FRM_&lt;ID&gt;"), kept in CM_ProfileDimensionCommand.</summary>
        Public Function Schreibe_ProfileDimensionsFürFRM(ByRef _Cmd As Command) As Command
            Dim cmd = Add(_Cmd, OBTYPE.OB_PROFILE_DIMENSION_CONTOURLINE)
            cmd.ID = "FRM_" & CSVFeature.ID
            cmd.DimensionCommand.Feat1 = CSVFeature.ID
            Dim tol = CSVFeature.TG?.TolItems?.FindByType("4")
            If tol IsNot Nothing Then
                cmd.DimensionCommand.Plus = Dbl(tol.Upper)
                cmd.DimensionCommand.Minus = Dbl(tol.Lower)
            End If
            CM_ProfileDimensionCommand = New ChangeManager_ProfileDimensionCommand(cmd)
            Return cmd
        End Function

        ''' <summary>
        ''' The trace field naming the feature for the statistics output (name "FEATURE", value the
        ''' feature's ID, or <paramref name="_Value"/> when given); kept in TracfieldCommand.
        ''' </summary>
        Public Function Schreibe_Tracefield(ByRef _Cmd As Command, Optional _Value As Object = Nothing) As Command
            Dim cmd = Add(_Cmd, CType(OBTYPE_TRACEFIELD, OBTYPE))
            cmd.PutText("FEATURE", ENUM_FIELD_TYPES.FT_NAME, 0)
            cmd.PutText(If(_Value?.ToString(), CSVFeature.ID), ENUM_FIELD_TYPES.efValue, 0)
            TracfieldCommand = New PCDCommandClass From {cmd}
            Return cmd
        End Function

        ''' <summary>The host's trace field command type.</summary>
        Public Const OBTYPE_TRACEFIELD As Integer = 2135

#End Region

    End Class

    ''' <summary>The labels ID_S and ID_E (ClsFeatureLabel) between which the commands of a feature are written.</summary>
    Public Class ClsCommandLabel

        Public Sub New(_CSVFeature As ClsCSVFeature)
            FeatureLabel = New ClsFeatureLabel(String.Empty, _CSVFeature.ID, _CSVFeature.ParentCSV_SET?.Name)
        End Sub

        Public ReadOnly Property FeatureLabel As ClsFeatureLabel
        Private _Cmds As Commands

        ''' <summary>
        ''' Writes the labels behind the command unless they are in the program already, and leaves the
        ''' insertion point behind ID_S (between the labels). Returns the label ID_S.
        ''' </summary>
        Public Function SchreibeLabels(_Cmd As Command) As Command
            _Cmds = _Cmd.Parent
            Dim labelS = _Cmds.Item(FeatureLabel.Label_S)
            If labelS Is Nothing Then
                labelS = Schreibe_LABEL_CMD(_Cmd, FeatureLabel.Label_S)
                If _Cmds.Item(FeatureLabel.Label_E) Is Nothing Then Schreibe_LABEL_CMD(labelS, FeatureLabel.Label_E)
            End If
            _Cmds.InsertionPointAfter(labelS)
            Return labelS
        End Function

        ''' <summary>Whether both labels are in the program the last SchreibeLabels wrote into.</summary>
        Public ReadOnly Property IsFeatureLabelsPresentInPartProgram As Boolean
            Get
                Return _Cmds IsNot Nothing AndAlso _Cmds.Item(FeatureLabel.Label_S) IsNot Nothing AndAlso _Cmds.Item(FeatureLabel.Label_E) IsNot Nothing
            End Get
        End Property

    End Class

    ''' <summary>Characteristics written for special features.</summary>
    Public Class ClsSchreibeMerkmal

        Private ReadOnly _Writer As ClsWritePCDCommandsFromCSVFeature

        Public Sub New(_Writer As ClsWritePCDCommandsFromCSVFeature)
            Me._Writer = _Writer
        End Sub

        ''' <summary>
        ''' The measurable deep hole of NORRALOR: a location dimension of its diameter (Var1) and depth
        ''' (Var2), with the tolerances of type 4 and 13 where the feature has them (0 otherwise).
        ''' </summary>
        Public Function MessbareTieflochbohrungNorralor(ByRef _Cmd As Command) As Command
            Dim f = _Writer.CSVFeature
            Dim start = WriteHelper.AddBehind(_Cmd, OBTYPE.DIMENSION_START_LOCATION)
            start.ID = "TLB_" & f.ID
            start.DimensionCommand.Feat1 = f.ID
            _Cmd = start
            For Each pair In {(OBTYPE.DIMENSION_D_LOCATION, "4", f.Var1), (OBTYPE.DIMENSION_L_LOCATION, "13", f.Var2)}
                Dim tol = f.TG?.TolItems?.FindByType(pair.Item2)
                _Cmd = WriteHelper.AddBehind(_Cmd, pair.Item1)
                With _Cmd.DimensionCommand
                    .Feat1 = f.ID
                    .NOMINAL = Dbl(pair.Item3)
                    .Plus = If(tol Is Nothing, 0, Dbl(tol.Upper))
                    .Minus = If(tol Is Nothing, 0, Dbl(tol.Lower))
                End With
            Next
            _Cmd = WriteHelper.AddBehind(_Cmd, CType(1001, OBTYPE))
            Return _Cmd
        End Function

    End Class

End Namespace
