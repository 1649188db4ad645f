Imports Common.BasisKlassen
Imports Common.BMWExportIpp
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses.IPP_DMS
Imports PCDLRN

Namespace Common.WriteToPCD.WriteFeaturesToPP

    ''' <summary>
    ''' Writers of single commands in the style of DMIS statements (vector points, distances, cast
    ''' planes, workplanes, comment lines, variables, alignments) and the look-ups the writers need
    ''' (arm, retract, active tip). Every writer puts its command directly behind the given one.
    ''' </summary>
    Public Module Schreibe_DMISLikeToPP

        Public Const CurrentAlignmentMarker As String = "<Current Alignment>"

#Region "Arm, retract, tip"

        ''' <summary>
        ''' Assigns the command to the arm (master, slave or both). An undefined arm leaves the command
        ''' as it is, unless <paramref name="bDeleteexistingValue"/>: then it goes back to the master arm,
        ''' where every new command starts.
        ''' </summary>
        Public Sub Sub_AssignArm(_Cmd As Command, _ArmAssignment As ENUM_ARMASSIGNMENT, Optional bDeleteexistingValue As Boolean = False)
            If _Cmd Is Nothing Then Return
            Select Case _ArmAssignment
                Case ENUM_ARMASSIGNMENT.MASTER : _Cmd.SetMasterArm()
                Case ENUM_ARMASSIGNMENT.SLAVE : _Cmd.SetSlaveArm()
                Case ENUM_ARMASSIGNMENT.BOTH : _Cmd.SetBothArms()
                Case Else : If bDeleteexistingValue Then _Cmd.SetMasterArm()
            End Select
        End Sub

        ''' <summary>
        ''' The retract distance in force at the command: the value of the nearest parameter command
        ''' (options command) named RETRACT at or above it; 0 when none is set.
        ''' </summary>
        Public Function GetCurrentRetract(_Cmd As Command) As Double
            Return GetCurrentParameter(_Cmd, "RETRACT")
        End Function

        ''' <summary>The prehit distance in force at the command (parameter PREHIT, see GetCurrentRetract).</summary>
        Public Function GetCurrentPrehit(_Cmd As Command) As Double
            Return GetCurrentParameter(_Cmd, "PREHIT")
        End Function

        ''' <summary>The radius of the theoretical probe of the tip in force at the command (half of its THEO diameter); 0 without tip.</summary>
        Public Function GetCurrentTheoProbeRad(_Cmd As Command) As Double
            Dim tip = GetCurrentTipCommand(_Cmd)
            Return If(tip Is Nothing, 0, Dbl(tip.GetText(ENUM_FIELD_TYPES.efValue, 0)) / 2)
        End Function

        Private Function GetCurrentParameter(_Cmd As Command, _Name As String) As Double
            Dim found = FindAbove(_Cmd, Function(c) c.Type = OBTYPE.OB_OPTIONS AndAlso String.Equals(c.GetText(ENUM_FIELD_TYPES.FT_NAME, 0), _Name, StringComparison.OrdinalIgnoreCase))
            Return If(found Is Nothing, 0, Dbl(found.GetText(ENUM_FIELD_TYPES.efValue, 0)))
        End Function

        ''' <summary>The tip command in force at the command (the nearest one at or above it), wrapped; Nothing when none.</summary>
        Public Function GetCurrentTipCommand(_Cmd As Command) As ClsCommandWrapper
            Dim tip = FindAbove(_Cmd, Function(c) c.IsActiveTip)
            Return If(tip Is Nothing, Nothing, New ClsCommandWrapper(tip, tip.Parent))
        End Function

        Private Function FindAbove(_Cmd As Command, _Match As Func(Of Command, Boolean)) As Command
            If _Cmd Is Nothing OrElse _Cmd.Parent Is Nothing Then Return Nothing
            Dim walker = _Cmd.Parent.FindByUniqueID(Hi(_Cmd), Lo(_Cmd))
            Do
                If _Match(walker) Then Return walker
            Loop While walker.Prev()
            Return Nothing
        End Function

        Private Function Hi(_Cmd As Command) As Integer
            Dim h, l As Integer
            _Cmd.GetUniqueID(h, l)
            Return h
        End Function

        Private Function Lo(_Cmd As Command) As Integer
            Dim h, l As Integer
            _Cmd.GetUniqueID(h, l)
            Return l
        End Function

#End Region

#Region "Features"

        ''' <summary>
        ''' A vector point at X..K with the feature's thickness (ACTL thickness) and arm. Its ID is
        ''' <paramref name="_FeatureID"/> or the feature's. A named RMEAS feature is set as the relative
        ''' measurement reference of all three axes; the marker "&lt;Current Alignment&gt;" leaves them empty.
        ''' </summary>
        Public Function Schreibe_AutoVectorFeature_WithACTLThickness(_CSVFeature As ClsCSVFeature, _Cmd As Command,
                                                                     _X As Object, _Y As Object, _Z As Object, _I As Object, _J As Object, _K As Object,
                                                                     Optional _RMeasFeature As String = CurrentAlignmentMarker,
                                                                     Optional _FeatureID As String = Nothing) As Command
            Dim cmd = WriteHelper.AddBehind(_Cmd, OBTYPE.eFeatAutoVector)
            cmd.ID = If(_FeatureID, _CSVFeature.ID)
            With cmd.FeatureCommand
                .PutData(New PointData With {.X = Dbl(_X), .Y = Dbl(_Y), .Z = Dbl(_Z)}, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
                .PutData(New PointData With {.I = Dbl(_I), .J = Dbl(_J), .K = Dbl(_K)}, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
                .Thickness = Dbl(_CSVFeature.Thick)
            End With
            If Not String.IsNullOrEmpty(_RMeasFeature) AndAlso Not String.Equals(_RMeasFeature, CurrentAlignmentMarker) Then
                For Each f In {ENUM_FIELD_TYPES.pcdRMeasX, ENUM_FIELD_TYPES.pcdRMeasY, ENUM_FIELD_TYPES.pcdRMeasZ}
                    cmd.SetExpression(_RMeasFeature, f, 0)
                Next
            End If
            Sub_AssignArm(cmd, _CSVFeature.ArmAssignment, False)
            Return cmd
        End Function

        ''' <summary>
        ''' A plane cast from the feature (constructed plane, method CAST, referring to the feature), at
        ''' the feature's nominal point and vector, on the given arm.
        ''' </summary>
        Public Function Schreibe_CONST_CAST_PLANE(_Cmd As Command, _CSVFeature As ClsCSVFeature, _ArmAssignment As ENUM_ARMASSIGNMENT) As Command
            Dim cmd = WriteHelper.AddBehind(_Cmd, OBTYPE.OBJ_CONST_PLANE)
            cmd.ID = "CP_" & _CSVFeature.ID
            cmd.PutText("CAST", ENUM_FIELD_TYPES.FI_CONSTRUCT_METHOD, 0)
            cmd.PutText(_CSVFeature.ID, ENUM_FIELD_TYPES.REF_ID, 1)
            PutNominal(cmd, _CSVFeature)
            Sub_AssignArm(cmd, _ArmAssignment, False)
            Return cmd
        End Function

        Friend Sub PutNominal(_Cmd As Command, _CSVFeature As ClsCSVFeature)
            _Cmd.FeatureCommand.PutData(New PointData With {.X = Dbl(_CSVFeature.X), .Y = Dbl(_CSVFeature.Y), .Z = Dbl(_CSVFeature.Z)}, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
            _Cmd.FeatureCommand.PutData(New PointData With {.I = Dbl(_CSVFeature.I), .J = Dbl(_CSVFeature.J), .K = Dbl(_CSVFeature.K)}, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
        End Sub

#End Region

#Region "Distances"

        ''' <summary>
        ''' A distance dimension <paramref name="_ID"/> between two features: "3D" gives a 3D distance,
        ''' otherwise a 2D distance along <paramref name="_Axis"/> (XAXIS, YAXIS, ZAXIS; NONE = in space).
        ''' The nominal is the distance of the features' nominal points in the program (along the axis),
        ''' the tolerance that of type 13 of the feature's group (0 without).
        ''' </summary>
        Public Function Schreibe_Abstand(_Cmd As Command, _ID As String, _FeatID1 As String, _FeatID2 As String,
                                         _CSVFeature As ClsCSVFeature, _DimType As String, _Axis As String) As Command
            Dim is3D As Boolean = String.Equals(_DimType, "3D", StringComparison.OrdinalIgnoreCase)
            Dim cmd = WriteHelper.AddBehind(_Cmd, If(is3D, OBTYPE.DIM_DISTANCE, OBTYPE.DIM_2D_DISTANCE))
            cmd.ID = _ID
            Dim axis As ENUM_DIM_AXISTYPE
            Select Case If(_Axis, String.Empty).ToUpperInvariant()
                Case "XAXIS" : axis = ENUM_DIM_AXISTYPE.D2_X
                Case "YAXIS" : axis = ENUM_DIM_AXISTYPE.D2_Y
                Case "ZAXIS" : axis = ENUM_DIM_AXISTYPE.D2_Z
                Case Else : axis = ENUM_DIM_AXISTYPE.D2_D3
            End Select
            Dim tol = _CSVFeature?.TG?.TolItems?.FindByType("13")
            With cmd.DimensionCommand
                .Feat1 = _FeatID1
                .Feat2 = _FeatID2
                .AXIS = axis
                .NOMINAL = NominalDistance(_Cmd.Parent, _FeatID1, _FeatID2, axis)
                .Plus = If(tol Is Nothing, 0, Dbl(tol.Upper))
                .Minus = If(tol Is Nothing, 0, Dbl(tol.Lower))
            End With
            If _CSVFeature IsNot Nothing Then Sub_AssignArm(cmd, _CSVFeature.ArmAssignment, False)
            Return cmd
        End Function

        ''' <summary>The distance of the nominal points of two features of the program (along the axis); 0 when one is missing.</summary>
        Public Function NominalDistance(_Cmds As Commands, _FeatID1 As String, _FeatID2 As String, _Axis As ENUM_DIM_AXISTYPE) As Double
            Dim c1 = _Cmds?.Item(_FeatID1)
            Dim c2 = _Cmds?.Item(_FeatID2)
            If c1 Is Nothing OrElse c2 Is Nothing Then Return 0
            Dim p1 As New PointData, p2 As New PointData
            c1.FeatureCommand.GetData(p1, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
            c2.FeatureCommand.GetData(p2, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
            Select Case _Axis
                Case ENUM_DIM_AXISTYPE.D2_X : Return System.Math.Abs(p2.X - p1.X)
                Case ENUM_DIM_AXISTYPE.D2_Y : Return System.Math.Abs(p2.Y - p1.Y)
                Case ENUM_DIM_AXISTYPE.D2_Z : Return System.Math.Abs(p2.Z - p1.Z)
                Case Else : Return (New Point(p2.X, p2.Y, p2.Z) - New Point(p1.X, p1.Y, p1.Z)).Lenght
            End Select
        End Function

        ''' <summary>
        ''' The four distance characteristics of a distance operation over its first two features: along
        ''' X, Y and Z ("&lt;ID&gt;X", "&lt;ID&gt;Y", "&lt;ID&gt;Z") and in space ("&lt;ID&gt;3D"). With
        ''' <paramref name="_IsXDirectionPositive"/> False the distances are measured from the second
        ''' feature to the first. Returns the last command written.
        ''' </summary>
        Public Function Schreibe_AlleVierAbstandMerkmale(_Cmd As Command, _OPR As CSV_OPR, _CSVFeature As ClsCSVFeature, Optional _IsXDirectionPositive As Boolean = True) As Command
            Dim feats = _OPR.FeatureInExecutionOrder
            If feats.Count < 2 Then Throw New ArgumentException($"The operation {_OPR.ID} needs two features for its distances.")
            Dim id1 As String = feats(0).ID, id2 As String = feats(1).ID
            If Not _IsXDirectionPositive Then
                Dim t = id1 : id1 = id2 : id2 = t
            End If
            Dim cmd = _Cmd
            For Each ax In {("X", "2D", "XAXIS"), ("Y", "2D", "YAXIS"), ("Z", "2D", "ZAXIS"), ("3D", "3D", "NONE")}
                cmd = Schreibe_Abstand(cmd, _OPR.ID & ax.Item1, id1, id2, _CSVFeature, ax.Item2, ax.Item3)
            Next
            Return cmd
        End Function

#End Region

#Region "Workplane, comments, variables"

        ''' <summary>The workplane command (the axis is its toggle), on the given arm.</summary>
        Public Function Schreibe_ActiveWorkplane(_Cmd As Command, _Axis As ENUM_AXIS_TYPE, _ArmAssignment As ENUM_ARMASSIGNMENT) As Command
            Dim cmd = WriteHelper.AddBehind(_Cmd, OBTYPE.OB_WORKPLANE)
            cmd.SetToggleString(CInt(_Axis), ENUM_FIELD_TYPES.FIELD_WP_NAME, 1)
            Sub_AssignArm(cmd, _ArmAssignment, False)
            Return cmd
        End Function

        ''' <summary>
        ''' A report comment with the comment lines of the feature (its TXT lines, or the given lines),
        ''' numbered from 1 ("1 text").
        ''' </summary>
        Public Function Schreibe_KommentarzeilenFürCSVFeature(_Cmd As Command, _CSVFeature As ClsCSVFeature, Optional _Lines As IEnumerable(Of String) = Nothing) As Command
            Dim cmd = WriteHelper.AddBehind(_Cmd, OBTYPE.OBTYPE_COMMENT)
            cmd.CommentCommand.CommentType = ENUM_PCD_COMMENT_TYPES.REPORT_COMMENT
            Dim items = If(_Lines?.ToList(), If(_CSVFeature.TXT?.Items, New List(Of String)))
            If items.Count = 0 Then items = New List(Of String) From {_CSVFeature.ID}
            For n As Integer = 1 To items.Count
                cmd.CommentCommand.SetLine(n, $"{n} {items(n - 1)}")
            Next
            Return cmd
        End Function

        ''' <summary>ASSIGN/TELRILIN_STANDARDPART = "&lt;standard part of the feature&gt;".</summary>
        Public Function Schreibe_Variable_TELRILINStandardPart(_Cmd As Command, _CSVFeature As ClsCSVFeature) As Command
            Return Write_FlowControlCommands.Schreibe_ASSIGNMENT(_Cmd, "TELRILIN_STANDARDPART", """" & If(_CSVFeature.GetTELRILIN_STANDARDPART(), String.Empty) & """")
        End Function

#End Region

#Region "Alignments"

        ''' <summary>The alignment WKS recalled from its external file (WKS).</summary>
        Public Function Schreibe_WKS_RecallAlignmentExternal(_Cmd As Command) As Command
            Dim cmd = WriteHelper.AddBehind(_Cmd, OBTYPE.OB_ALIGNMENT)
            cmd.AlignmentCommand.ExternalID = "WKS"
            cmd.AlignmentCommand.ExternalFileID = "WKS"
            Return cmd
        End Function

        ''' <summary>
        ''' The location dimension that belongs to the feature (its quality criterion), as
        ''' ClsWritePCDCommandsFromCSVFeature writes it, with the output type as the dimension's output
        ''' toggle. <paramref name="_VWFeatureOrID"/> may name the feature in the program (a string or
        ''' an IVWFeature) when its ID there differs. Returns the dimension's ID and axes (X, Y, Z, D,
        ''' L), or Nothing, writing nothing, when the feature has no dimension tolerance.
        ''' </summary>
        Public Function Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(_Cmd As Command, _CSVFeature As ClsCSVFeature, _VWFeatureOrID As Object,
                                                                            _OutputType As ENUM_DIM_OUTPUTTYPE, Optional _Worker As ComponentModel.BackgroundWorker = Nothing) As DimensionAxisInfo
            Dim writer As New NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature(_CSVFeature, _Worker)
            If Not writer.HasDimensionTolerance Then Return Nothing
            Dim cmd = _Cmd
            writer.Schreibe_Dimension(cmd)
            Dim sID As String = If(TryCast(_VWFeatureOrID, String), TryCast(_VWFeatureOrID, IVWFeature)?.ID)
            Dim axes As New List(Of String)
            For Each c In writer.DimensionCommand
                c.SetToggleString(CInt(_OutputType), ENUM_FIELD_TYPES.ENUM_FIELD_DIM_OUTPUT, 0)
                If Not String.IsNullOrEmpty(sID) Then c.DimensionCommand.Feat1 = sID
                Dim sAxis = NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature.AxisName(c.Type)
                If sAxis IsNot Nothing Then axes.Add(sAxis)
            Next
            Return New DimensionAxisInfo With {.ID = writer.DimensionCommand.cmdPCD.ID, .AxisList = axes, .CSVFeature = _CSVFeature}
        End Function

#End Region

    End Module

    ''' <summary>Constructed features shared by several writers.</summary>
    Public NotInheritable Class ClsSharedSchreibeFeature

        ''' <summary>
        ''' The midpoint <paramref name="_MidPointID"/> constructed from a line and a surface feature, at the
        ''' given nominal point and vector, on the given arm.
        ''' </summary>
        Public Shared Function CONST_MID_POINT(_Cmd As Command, _Point As Point, _Vector As Vektor3, _RefLineID As String, _RefSurfaceID As String,
                                               _MidPointID As String, _ArmAssignment As ENUM_ARMASSIGNMENT) As Command
            Dim cmd = WriteHelper.AddBehind(_Cmd, OBTYPE.OBJ_CONST_MIDPOINT)
            cmd.ID = _MidPointID
            cmd.PutText(_RefLineID, ENUM_FIELD_TYPES.REF_ID, 1)
            cmd.PutText(_RefSurfaceID, ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.FeatureCommand.PutData(_Point.ToPCDPointData(), FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
            cmd.FeatureCommand.PutData(_Vector.ToPCDPointData(), FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
            Sub_AssignArm(cmd, _ArmAssignment, False)
            Return cmd
        End Function

    End Class

    ''' <summary>
    ''' Writes CSV features into a part program (the bulk writer of the rows is added by the program
    ''' that owns them) and the alignment commands the features refer to.
    ''' </summary>
    Public Class ClsWriteFeaturesToPP

        Public Sub New(_Cmd As Command, _CSVFeatures As ClsCSVFeatures, _WrappedPPs As ClsPPsWrapper, _Progress As IProgress(Of ClsStatusBarInfo))
            Cmd = _Cmd
            CSVFeatures = _CSVFeatures
            WrappedPPs = _WrappedPPs
            Progress = _Progress
        End Sub

        Public Property Cmd As Command
        Public ReadOnly Property CSVFeatures As ClsCSVFeatures
        Public ReadOnly Property WrappedPPs As ClsPPsWrapper
        Public ReadOnly Property Progress As IProgress(Of ClsStatusBarInfo)

        ''' <summary>The direction of the probe shank for the feature: its unit vector, reversed when the feature is flipped.</summary>
        Public Shared Function Get_TheTipShankVectorForTheCSVFeature(_CSVFeature As ClsCSVFeature) As Vektor3
            Dim v = New Vektor3(Dbl(_CSVFeature.I), Dbl(_CSVFeature.J), Dbl(_CSVFeature.K)).ToNormalizedVector()
            Return If(_CSVFeature.IsMarkedForFlipVector, -v, v)
        End Function

        ''' <summary>A distance of IXVIVAN: the distance "&lt;prefix&gt;&lt;feature ID&gt;" (see Schreibe_Abstand).</summary>
        Public Shared Function Schreibe_AbstandIXVIVAN(_Cmd As Command, _Prefix As String, _FeatID1 As String, _FeatID2 As String,
                                                       _CSVFeature As ClsCSVFeature, _DimType As String, _Axis As String) As Command
            Return Schreibe_Abstand(_Cmd, _Prefix & _CSVFeature.ID, _FeatID1, _FeatID2, _CSVFeature, _DimType, _Axis)
        End Function

        ''' <summary>
        ''' The alignment <paramref name="_Name"/> (start and end, starting from STARTUP) unless the program
        ''' has a command of that name; <paramref name="_Cmd"/> then stands on its end.
        ''' </summary>
        Public Shared Sub Schreibe_WKS_IfNotYetPresent(ByRef _Cmd As Command, _Name As String)
            If _Cmd.Parent.Item(_Name) IsNot Nothing Then Return
            Dim start = WriteHelper.AddBehind(_Cmd, OBTYPE.OB_ALIGNMENT)
            start.ID = _Name
            start.AlignmentCommand.InitID = "STARTUP"
            _Cmd = WriteHelper.AddBehind(start, OBTYPE.OB_ALIGNMENT_END)
        End Sub

        ''' <summary>SAVE/ALIGNMENT of the alignment <paramref name="_Name"/> into the file &lt;name&gt;.aln.</summary>
        Public Shared Function Schreibe_WKS_SaveAlignment(_Cmd As Command, _Name As String) As Command
            Dim cmd = WriteHelper.AddBehind(_Cmd, OBTYPE.PCD_OB_SAVE_ALIGN)
            cmd.AlignmentCommand.FeatID = _Name
            cmd.AlignmentCommand.ExternalFileID = _Name & ".aln"
            Return cmd
        End Function

    End Class

    ''' <summary>IDs of new points.</summary>
    Public NotInheritable Class GetNextID

        ''' <summary>The first "&lt;feature ID&gt;_&lt;n&gt;" (n = 1, 2, …) that no command of the program carries.</summary>
        Public Shared Function GetNextPointID(_CSVFeature As ClsCSVFeature, _Cmd As Command) As String
            Dim n As Integer = 1
            While _Cmd.Parent.Item($"{_CSVFeature.ID}_{n}") IsNot Nothing
                n += 1
            End While
            Return $"{_CSVFeature.ID}_{n}"
        End Function

    End Class

    ''' <summary>How a new command takes its place: inserted behind the given command, or replacing it.</summary>
    Public Enum ENUM_MODE
        INSERT
        REPLACE
    End Enum

    ''' <summary>Writes a VW measuring principle: the feature as a toolkit command with its strategy.</summary>
    Public Class ClsSchreibeVWMP

        ''' <summary>
        ''' Writes the feature (a ClsCSVFeature or a CSV_OPR, whose features become its references) behind
        ''' the command (a Command or a ClsCommandWrapper) as a toolkit command with the strategy name,
        ''' nominal point and vector, on the given arm. With ENUM_MODE.REPLACE as
        ''' <paramref name="_OldVWFeatureOrMode"/> the given command is removed; when
        ''' <paramref name="_IsInsert"/> is False and it is a feature of the program, that feature's
        ''' command is removed: the new one replaces it.
        ''' </summary>
        Public Function Schreibe_VWMP(_Cmd As Object, _Feature As Object, _StrategyName As String, _ArmAssignment As ENUM_ARMASSIGNMENT,
                                      _CSVSettings As oCSVSettings, _OldVWFeatureOrMode As Object, _IsInsert As Boolean) As Command
            Dim anchor As Command = If(TryCast(_Cmd, Command), TryCast(_Cmd, ClsCommandWrapper)?.Cmd)
            Dim opr = TryCast(_Feature, CSV_OPR)
            Dim feature As ClsCSVFeature = If(opr IsNot Nothing, opr.CSVFeature, TryCast(_Feature, ClsCSVFeature))
            Dim cmd = WriteHelper.AddBehind(anchor, CType(WriteHelper.OBTYPE_TOOLKIT, OBTYPE))
            cmd.ID = If(opr IsNot Nothing, opr.ID, feature.ID)
            cmd.PutToolkitData(_StrategyName, "STRATEGY")
            PutNominal(cmd, feature)
            If opr IsNot Nothing Then
                For n As Integer = 1 To opr.FeatureInExecutionOrder.Count
                    cmd.PutText(opr.FeatureInExecutionOrder(n - 1).ID, ENUM_FIELD_TYPES.REF_ID, n)
                Next
            End If
            Sub_AssignArm(cmd, _ArmAssignment, False)
            Dim old = TryCast(_OldVWFeatureOrMode, IVWFeature)
            If TypeOf _OldVWFeatureOrMode Is ENUM_MODE AndAlso CType(_OldVWFeatureOrMode, ENUM_MODE) = ENUM_MODE.REPLACE Then
                anchor.Remove()
            ElseIf Not _IsInsert AndAlso old IsNot Nothing Then
                For Each c As Command In cmd.Parent
                    If String.Equals(c.ID, old.ID) AndAlso Not New ClsUID(c).Equals(New ClsUID(cmd)) Then
                        c.Remove()
                        Exit For
                    End If
                Next
            End If
            Return cmd
        End Function

    End Class

    ''' <summary>
    ''' The BMW IPP header and the IPP CSV file kept in the part program, in the form BMWIppExport reads
    ''' them (labels BMWIPP_HEADER and BMWIPP_CSVFILE).
    ''' </summary>
    Public NotInheritable Class Schreibe_BMWIpp

        ''' <summary>
        ''' BMWIPP_HEADER=LABEL/, ASSIGN/BMWIPP_PARTNUMBER='&lt;name of the CSV file without extension&gt;' and
        ''' ASSIGN/BMWIPP_INSPECTIONCATEGORY='&lt;type of the inspection files&gt;' behind the command, unless
        ''' the program has the header label already. Returns the last command written (or the given one).
        ''' </summary>
        Public Shared Function Schreibe_BMWIppHeaderAssignments(_Cmd As Command, _FirstFeature As ICSVFeature, _InspectionFiles As ClsInspectionFiles) As Command
            If _Cmd.Parent.Item(BMWIppExport.BMWIppHeaderLabel) IsNot Nothing Then Return _Cmd
            Dim sFile As String = _InspectionFiles?.InspectionFileList.FirstOrDefault()?.InspectionFileInfo?.FullFileName
            If String.IsNullOrEmpty(sFile) Then sFile = TryCast(_FirstFeature, ClsCSVFeature)?.CSVFullFileName
            ' The type's first declared name, as the comment stores it; ToString may give any other name of the value.
            Dim sCategory As String = If(_InspectionFiles Is Nothing, String.Empty, GetType(ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE).GetFields().First(Function(f) f.IsLiteral AndAlso f.GetValue(Nothing).Equals(_InspectionFiles.InspectionFilesType)).Name)
            Dim cmd = Write_FlowControlCommands.Schreibe_LABEL_CMD(_Cmd, BMWIppExport.BMWIppHeaderLabel)
            cmd = Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, BMWIppExport.BMWIppPartNumberVariable, $"'{IO.Path.GetFileNameWithoutExtension(If(sFile, String.Empty))}'")
            Return Write_FlowControlCommands.Schreibe_ASSIGNMENT(cmd, BMWIppExport.BMWIppInspectionCategoryVariable, $"'{sCategory}'")
        End Function

        ''' <summary>
        ''' The label BMWIPP_CSVFILE and behind it a comment with the full name and the lines of the first
        ''' inspection file, at the end of the program (or behind <paramref name="_Cmd"/>). When the label
        ''' is there already, only the comment's text is replaced. The label goes to the given arm.
        ''' </summary>
        Public Shared Function Schreibe_BMWIppImportComments(_Cmds As Commands, _CSVFeatures As ClsCSVFeatures, _ArmAssignment As ENUM_ARMASSIGNMENT,
                                                             _Cmd As Command, _InspectionFiles As ClsInspectionFiles) As Command
            Dim file = _InspectionFiles?.InspectionFileList.FirstOrDefault()
            If file Is Nothing Then Return Nothing
            Dim sText = String.Join(Environment.NewLine, {file.InspectionFileInfo?.FullFileName}.Concat(file.Content))
            Dim label = _Cmds.Item(BMWIppExport.BMWImbeddedIppCSVFileLabel)
            If label IsNot Nothing Then
                If label.Next() AndAlso label.IsComment Then
                    label.CommentCommand.Comment = sText
                    Return label
                End If
                label.Prev()
            Else
                label = Write_FlowControlCommands.Schreibe_LABEL_CMD(If(_Cmd, _Cmds.LastCommand), BMWIppExport.BMWImbeddedIppCSVFileLabel)
                Sub_AssignArm(label, _ArmAssignment, False)
            End If
            Dim cmd = WriteHelper.AddBehind(label, OBTYPE.OBTYPE_COMMENT)
            cmd.CommentCommand.CommentType = ENUM_PCD_COMMENT_TYPES.PCD_CMNT_TYPE_Text
            cmd.CommentCommand.Comment = sText
            Return cmd
        End Function

    End Class

End Namespace
