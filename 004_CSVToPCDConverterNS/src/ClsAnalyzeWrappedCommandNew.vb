' Walks a measuring program one command at a time and sorts each command into the structures held
' in the shared context `ctx`. The caller runs these per-command methods on the current command,
' `ctx.WCmd` or `ctx.Cmd`. Between them they group features, hits, moves and alignments, collect
' marker and report comments, bundle dimensions with their trace fields, and build location and
' distance dimension records. Those records are then linked to the VW feature records the
' presenter holds in `UpdateCandidates`. Several steps are multi-command state machines driven by
' flags and partial objects in `ctx` (hit collection, location dimensions, alignment groups, label
' sections), so one instance has to see every command in program order. Failures are reported
' through `ShowError` and swallowed. `Option Compare Text` makes `=` and `Select Case` string
' tests case-insensitive, while `String.Equals` and `StartsWith` stay case-sensitive.
Option Compare Text
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices
Imports Common
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.PCDmis.ProbeData
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.ProcessThePPCommands.SharedRegex
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports System.ComponentModel


Public Class ClsAnalyzeWrappedCommandNew
    Private Const ConstClassName As String = NameOf(ClsAnalyzeWrappedCommandNew)
    Private ReadOnly CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures
    Private ReadOnly CSVSettings As oCSVSettings
    ''' <summary>
    ''' Elapsed milliseconds summed per timing key across all calls. `AddTiming` does every
    ''' read-modify-write under `TimingsLock`, so anyone reading these totals from another thread
    ''' should take the same lock.
    ''' </summary>
    Public ReadOnly Timings As New Dictionary(Of String, Long)
    Public ReadOnly TimingsLock As New Object
    ''' <summary>
    ''' Shared analysis state. Every method reads the current command from here and leaves its
    ''' groups, flags and half-built records here for the next calls.
    ''' </summary>
    Public ctx As ClsAnalyzeContext


    ''' <summary>
    ''' Reused per-branch timer for `ProcessTheAlignmentCommands`; `swTotal` times each whole call
    ''' of that method.
    ''' </summary>
    Dim sw As Stopwatch
    Dim swTotal As Stopwatch
    ''' <summary>
    ''' Takes the settings from the presenter and builds a fresh context bound to the same
    ''' presenter, so all later lookups of VW features go through that presenter.
    ''' </summary>
    Sub New(_CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            CSVSettings = CSVFeaturesPresenter.VM_CSVSettings.CSVSettings
            ctx = New ClsAnalyzeContext(CSVFeaturesPresenter)
            ' Both stopwatches are created and stopped at once, so they exist at zero elapsed and
            ' the later `Restart`/`Stop` pairs need no null checks.
            sw = Stopwatch.StartNew
            sw.Stop()
            swTotal = Stopwatch.StartNew
            swTotal.Stop()
        Catch ex As Exception
            ' A failure here is only shown, not thrown. The object is still returned with every
            ' field after the failing step left Nothing, and later calls then fail inside their
            ' own handlers.
            ShowError(ex.Message, $"{ConstClassName} - Sub New()")
        End Try
    End Sub

    ''' <summary>
    ''' Appends the current wrapped command unfiltered to `ctx.PCDCommand`, so that list mirrors
    ''' every command this method is called for.
    ''' </summary>
    Public Sub AnalysiereWCommand()
        Try
            ctx.PCDCommand.Add(ctx.WCmd)
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(AnalysiereWCommand)}")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when cancellation is pending, after setting `_e.Cancel` so the worker
    ''' ends as cancelled. Otherwise it forwards `_i` of `_iMax` to the status bar, which throttles
    ''' reports to its update interval. An exception is shown and still yields True.
    ''' </summary>
    Public Function UpdateProgress(_AsyncWorker As BackgroundWorker,
                                   _StatusBarInfo As ClsStatusBarInfo,
                                   _e As DoWorkEventArgs,
                                   _i As Integer,
                                   _iMax As Integer) As Boolean

        Dim rValue As Boolean = True
        Try
            If _AsyncWorker.CancellationPending Then
                _e.Cancel = True
                Return False
            End If
            _StatusBarInfo.ReportProgressAbsoluteInUpdateInterval(_AsyncWorker, _i, _iMax)
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(UpdateProgress)}")
        End Try
        Return rValue
    End Function

    ''' <summary>
    ''' Sorts the current command into groups in `ctx.ListOfVWFeatureCommands` and records where
    ''' features start. It returns False only for an unsupported feature type (added to
    ''' `UnsupportedFeatureCommands`) or after an exception; every other command, feature or not,
    ''' yields True.
    ''' </summary>
    Public Function CollectFeatures(UnsupportedFeatureCommands As List(Of Tuple(Of String, PCDWrapper.ClsCommandWrapper))) As Boolean
        Dim bValue As Boolean = False
        Dim ConstMethodName As String = $"{ConstClassName} - {NameOf(CollectFeatures)}"
        Try
            If ctx.WCmd.IsFeature Then
                ' One-command group, used only when the feature stands alone (DCC, constructed,
                ' laser or profile).
                Dim CMFeatureCommandCollection As New PCDCommandClass
                CMFeatureCommandCollection.Add(ctx.WCmd)

                If ctx.WCmd.IsDCCFeature OrElse
                   ctx.WCmd.IsConstructedFeature OrElse
                   VerifyIf.IsLaserFeature(ctx.WCmd) Then
                    ctx.ListOfVWFeatureCommands.Add(CMFeatureCommandCollection)
                ElseIf ctx.WCmd.IsMeasuredFeature Then
                    ' A measured feature opens a new hit group and sets the flag `CollectMoves`
                    ' checks, so later hits and moves join this group until `OB_ENDMEAS`.
                    ctx.IsHitsCollectionInProgress = True
                    ctx.MeasuredFeatureCmds = New PCDCommandClass
                    ctx.MeasuredFeatureCmds.Add(ctx.WCmd)
                ElseIf ctx.WCmd.IsHit Then
                    ' A hit arriving with no open group gets a fresh one, so the add never meets
                    ' Nothing.
                    If ctx.MeasuredFeatureCmds Is Nothing Then
                        ctx.MeasuredFeatureCmds = New PCDCommandClass
                    End If
                    ctx.MeasuredFeatureCmds.Add(ctx.WCmd)
                Else
                    Select Case ctx.WCmd.Type
                        Case PCDLRN.OBTYPE.OB_PROFILE '0xC0 'SPDiv32(OB_PROFILE) 'KDTYP_PROFILE
                            ctx.ListOfVWFeatureCommands.Add(CMFeatureCommandCollection)
                        Case PCDLRN.OBTYPE.OB_MULTIPOINT '0xD6
                            ' Turns the numeric type back into its enum name only for the trace
                            ' text; the feature is not grouped and processing goes on.
                            Dim SFeatureRecordType = CType([Enum].Parse(GetType(PCDLRN.OBTYPE), CStr(ctx.WCmd.Type)), PCDLRN.OBTYPE).ToString
                            Trace.WriteLine($"{ConstMethodName} Not yet supported: {SFeatureRecordType} ")
                        Case Else
                            ' Unknown feature types are reported by enum name and the method
                            ' returns at once, so such a command is never grouped and its ID is
                            ' never registered below.
                            Dim SFeatureRecordType = CType([Enum].Parse(GetType(PCDLRN.OBTYPE), CStr(ctx.WCmd.Type)), PCDLRN.OBTYPE).ToString
                            Dim FeatureRecordType2Add = SFeatureRecordType
                            UnsupportedFeatureCommands.Add(New Tuple(Of String, PCDWrapper.ClsCommandWrapper)(FeatureRecordType2Add, ctx.WCmd))
                            Return False
                    End Select
                End If
                'Speichern des Index des PPKommandos in dem das Feature beginnt.
                If Not String.IsNullOrEmpty(ctx.WCmd.ID) Then
                    Select Case ctx.WCmd.Type
                        Case PCDLRN.OBTYPE.OB_MULTIPOINT
                            'Der Flags dürfen nicht gespeichert werden, da sie sich auf die OB_Punkte (EBene) innerhalb des Features CI.obDCC 0xCF beziehen.
                        Case Else
                            Try
                                ctx.FeaturesInPP.DictionaryFeatures.Add(ctx.WCmd.ID, ctx.IndexInPP)
                            Catch ex As Exception
                                ShowError($"{ex.Message}{vbCrLf}{vbCrLf}{ctx.WCmd.ID}", ConstMethodName)
                            End Try

                    End Select

                End If
            End If
            ' Checked for every command, not only features. `OB_ENDMEAS` clears the hit flag,
            ' appends itself to the open group and publishes the whole group as one entry; for
            ' example, measured feature, three hits, two moves and the end command become one
            ' six-command group.
            If ctx.WCmd.Type = PCDLRN.OBTYPE.OB_ENDMEAS Then ' 0xD5
                ctx.IsHitsCollectionInProgress = False
                If ctx.MeasuredFeatureCmds Is Nothing Then
                    ctx.MeasuredFeatureCmds = New PCDCommandClass
                End If
                ctx.MeasuredFeatureCmds.Add(ctx.WCmd)
                ctx.ListOfVWFeatureCommands.Add(ctx.MeasuredFeatureCmds)
            End If

            ' ES features get their start index here too. The `ContainsKey` test keeps an ID that
            ' is already registered from throwing.
            If VerifyIf.IsESFeatureForVW(ctx.WCmd) AndAlso
                Not ctx.FeaturesInPP.DictionaryFeatures.ContainsKey(ctx.WCmd.ID) Then

                ctx.FeaturesInPP.DictionaryFeatures.Add(ctx.WCmd.ID, ctx.IndexInPP)
            End If

            bValue = True
        Catch ex As Exception
            ConstMethodName = $"{ConstClassName} - {NameOf(CollectFeatures)}"
            ShowError(ex.Message, ConstMethodName)
        End Try
        Return bValue
    End Function

    ''' <summary>
    ''' While a hit group is open (set by a measured feature, cleared by `OB_ENDMEAS`), moves join
    ''' that group. Outside it, each move becomes its own one-command group. Non-moves are ignored,
    ''' and the result is False only after an exception.
    ''' </summary>
    Public Function CollectMoves() As Boolean
        Dim rValue As Boolean = False

        Try
            If ctx.WCmd.IsMove Then
                If ctx.IsHitsCollectionInProgress Then
                    ctx.MeasuredFeatureCmds.Add(ctx.WCmd)
                Else
                    Dim PCDCommandCollection As New PCDCommandClass
                    PCDCommandCollection.Add(ctx.WCmd)

                    ctx.ListOfVWFeatureCommands.Add(PCDCommandCollection)

                End If
            End If
            rValue = True
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(CollectMoves)}")
        End Try
        Return rValue
    End Function

    ''' <summary>
    ''' Active only for one company setting. A comment whose lines carry the marker plus a space is
    ''' harvested, and the command is stored as the marker comment. Non-comments and other settings
    ''' return True.
    ''' </summary>
    Public Function CollectFidesComments() As Boolean
        Dim rValue As Boolean = False
        Try
            If CSVSettings.Firma = ENUM_COMPANIES.FIDES Then
                If ctx.WCmd.IsComment Then
                    Dim CMFeatureCommandCollection As New PCDCommandClass
                    CMFeatureCommandCollection.Add(ctx.WCmd)
                    Dim oComment = ctx.WCmd.CommentCommand
                    For index = 1 To 10
                        Dim CommentLine = oComment.GetLine(index)
                        If CommentLine.StartsWith(SharedStrings.CSVFidesLineIndicator & " ") Then
                            ' Keeps everything after the first seven characters, trimmed, as the
                            ' collected line.
                            CommentLine = CommentLine.Substring(7, CommentLine.Length - 7).Trim
                            ctx.ListOfVWFeatureCommands.ListOfFidesLines.Add(CommentLine)
                            ctx.ListOfVWFeatureCommands.FidesComment = ctx.WCmd
                            Continue For
                        End If
                        Return rValue
                    Next
                End If

            End If

            rValue = True
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(CollectFidesComments)}")
        End Try
        Return rValue
    End Function

    ''' <summary>
    ''' Active only for one company setting; every other setting returns True at once. Labels
    ''' starting with the label indicator are recorded once each, and comment lines starting with
    ''' the comment indicator are harvested. `rValue` starts True and an exception leaves it so;
    ''' only a repeated label returns False.
    ''' </summary>
    Public Function CollectBMWIppFeatureLabelAndComments() As Boolean
        Dim rValue As Boolean = True
        Try
            If CSVSettings.Firma <> ENUM_COMPANIES.BMW_GROUP Then
                Return True
            End If
            If ctx.WCmd.IsFlowControl AndAlso ctx.WCmd.Type = PCDLRN.OBTYPE.OB_LABEL Then
                Dim FeatureLableIndicator1 = SharedStrings.BMWIppFeatureLabelIndicator
                Dim CmdId = ctx.WCmd.ID
                If CmdId.StartsWith(FeatureLableIndicator1) Then
                    ' A label ID seen before stops the method with False, so each label is stored
                    ' at most once per analysis.
                    If ctx.BMWIppFeatureLabelList.IndexOf(CmdId) <> -1 Then
                        Return False
                    Else
                        ctx.BMWIppFeatureLabelList.Add(CmdId)
                        ' The part after the first underscore decides whether the label is a
                        ' feature label. For example, an ID splitting into {"A","HEADER","1"} is
                        ' listed but not stored as the current label, and so is an ID without any
                        ' underscore.
                        Dim tret = CmdId.Split("_"c)
                        If tret.Length >= 2 AndAlso Not tret(1).StartsWith("IMPORT") AndAlso Not tret(1).StartsWith("HEADER") Then
                            ctx.ListOfVWFeatureCommands.BMWIppFeatureLabel = ctx.WCmd
                        End If

                    End If

                End If

            End If
            If ctx.WCmd.IsComment Then
                Dim CMFeatureCommandCollection As New PCDCommandClass
                CMFeatureCommandCollection.Add(ctx.WCmd)
                Dim oComment = ctx.WCmd.CommentCommand
                For index = 1 To 10
                    Dim CommentLine = oComment.GetLine(index)
                    ' Same harvesting as the marker-comment method: the rest after the first seven
                    ' characters is trimmed and stored. Here, though, the first line without the
                    ' indicator returns True.
                    If CommentLine.StartsWith(SharedStrings.BMWIppFeatureCommentIndicator) Then
                        CommentLine = CommentLine.Substring(7, CommentLine.Length - 7).Trim
                        ctx.ListOfVWFeatureCommands.ListOfBMWIppFeatureComments.Add(CommentLine)
                        ctx.ListOfVWFeatureCommands.BMWIppFeatureComment = ctx.WCmd
                        Continue For
                    Else
                        Return True
                    End If
                Next
            End If

            rValue = True
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(CollectBMWIppFeatureLabelAndComments)}")
        End Try
        Return rValue
    End Function

    ''' <summary>
    ''' Bundles dimension commands with the `QDAS_FLAG` trace fields that follow them and attaches
    ''' the bundle to the VW feature they measure. A group opens on a qualifying dimension, distance
    ''' dimensions join it, and the first command that is neither dimension nor trace field closes
    ''' it. `SLocMessage` records the branch reached, so an error message shows where it failed.
    ''' </summary>
    Public Function CollectDimensionsWithTraceFields() As Boolean
        Dim rValue As Boolean
        Dim SLocMessage As String = "Unkown"
        Try


            Dim VWFeatureInPCD As ChangeManager_VWFeatureInPCD = Nothing
            Dim CmdTraceFields As ChangeManager_TraceFieldCmds = Nothing
            If ctx.WCmd.IsDimension Then
                SLocMessage = "ctx.WCmd.IsDimension"
                Select Case ctx.WCmd.Type
                    ' These location types have no own body; they leave the `Select` and open a
                    ' new group below, like `OB_DIM_1D_LOCATION` and the profile contour types.
                    Case PCDLRN.OBTYPE.OB_DIM_1D_POS_LOCATION,
                         PCDLRN.OBTYPE.OB_DIM_1D_BOHR_ROUND_LOCATION,
                         PCDLRN.OBTYPE.OB_DIM_1D_ARC_LOCATION,
                         PCDLRN.OBTYPE.OB_DIM_1D_GROOVE_LOCATION,
                         PCDLRN.OBTYPE.OB_DIM_1D_CYLINDRICITY_LOCATION,
                         PCDLRN.OBTYPE.OB_DIM_1D_VECTOR_LOCATION,
                         PCDLRN.OBTYPE.OB_DIM_1D_ILEDG_LOCATION,
                         PCDLRN.OBTYPE.OB_DIM_1D_SLOT_LOCATION
                    Case PCDLRN.OBTYPE.OB_DIM_1D_LOCATION
                    Case PCDLRN.OBTYPE.OB_DIM_DISTANCE_LINE_LINE, PCDLRN.OBTYPE.OB_DIM_DISTANCE_LINE_PT,
                         PCDLRN.OBTYPE.OB_DIM_DISTANCE_LINE_PLANE, PCDLRN.OBTYPE.OB_DIM_DISTANCE_PLANE_LINE,
                         PCDLRN.OBTYPE.OB_DIM_DISTANCE_PLANE_PLANE, PCDLRN.OBTYPE.OB_DIM_DISTANCE_POINTCLINE,
                         PCDLRN.OBTYPE.OB_DIM_DISTANCE_POINTALINE, PCDLRN.OBTYPE.OB_DIM_DISTANCE_PT_LINE, PCDLRN.OBTYPE.OB_DIM_DISTANCE_PT_PT,
                         PCDLRN.OBTYPE.OB_DIM_DISTANCE_PT_PLANE, PCDLRN.OBTYPE.OB_DIM_DISTANCE_PT_CYLINDER_SPHERE, PCDLRN.OBTYPE.OB_DIM_DISTANCE_PT_MULTIPOINT
                        ' Distance dimensions join the currently open group instead of starting
                        ' one.
                        PCDDimension.Add(ctx.WCmd.Cmd)
                        Return True
                    Case PCDLRN.OBTYPE.OB_DIM_PROFILE_CONTOURLINE,
                         PCDLRN.OBTYPE.OB_DIMENSION_CONTOURLINERST,
                         PCDLRN.OBTYPE.OB_PROFILE_DIMENSION_CONTOURLINE

                    Case Else
                        ' All other dimension types are ignored and leave any open group
                        ' untouched.
                        Return True
                End Select

                ' Replaces any group still open without closing it, so its trace fields are not
                ' attached.
                PCDDimension = New PCDCommandClass
                PCDDimension.Add(ctx.WCmd.Cmd)
                IsDimensionCollectionInProgress = True
            ElseIf ctx.WCmd.IsTraceField Then
                SLocMessage = "ctx.WCmd.IsTraceField"
                ' Only trace fields whose name contains `QDAS_FLAG` are kept. They accumulate
                ' across the group until it closes.
                If ctx.WCmd.TraceFieldCommand.Name.Contains("QDAS_FLAG") Then
                    If ctx.PCDTraceFields Is Nothing Then
                        ctx.PCDTraceFields = New PCDCommandClass
                    End If
                    ctx.PCDTraceFields.Add(ctx.WCmd.Cmd)
                End If
            Else
                SLocMessage = "Else"
                ' The first non-dimension, non-trace-field command closes the group. The flag is
                ' cleared first, so a failure below still does not leave the group open.
                If IsDimensionCollectionInProgress Then

                    SLocMessage &= vbCrLf & "IsDimensionCollectionInProgress"
                    IsDimensionCollectionInProgress = False
                    Dim oDim As PCDLRN.DimensionCmd = Nothing
                    Dim SLocFeatureID = String.Empty
                    Dim oVWFeatureInPP As ClsVWFeature = Nothing

                    If PCDDimension IsNot Nothing Then
                        oDim = PCDDimension(0).DimensionCommand
                        ' The feature is resolved from the first dimension's `Feat1` reference and
                        ' then matched by exact, case-sensitive ID. A lookup failure is only
                        ' traced, so the group is then dropped.
                        SLocFeatureID = ClsGiveMe.FeatureIDFromDimensionRefID(oDim.Feat1, oDim.Parent)
                        Try
                            oVWFeatureInPP = ctx.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP.Find(Function(VWFeatureOfInterest) String.Equals(VWFeatureOfInterest.ID, SLocFeatureID))
                        Catch ex As Exception
                            Trace.WriteLine($"{ex.Message} {SLocFeatureID}")
                        End Try
                    Else
                        SLocMessage &= vbCrLf & "PCDDimension Is Nothing"
                    End If

                    ' Without a matching feature, or one with no `CM_VWFeatureInPCD`, nothing is
                    ' stored and `ctx.PCDTraceFields` keeps its commands into the next group.
                    If oVWFeatureInPP IsNot Nothing Then
                        SLocMessage &= vbCrLf & "VWFeatureInPP IsNot Nothing"

                        VWFeatureInPCD = CType(oVWFeatureInPP.CM_VWFeatureInPCD, ChangeManager_VWFeatureInPCD)
                        If VWFeatureInPCD IsNot Nothing Then
                            CmdTraceFields = VWFeatureInPCD.CM_TraceFieldCmds
                            Dim CM_DimCmds = CType(VWFeatureInPCD.CM_DimCmds, ChangeManager_DimCmds)
                            Dim CM_DimCmd = New ChangeManager_DimCmd(PCDDimension, VWFeatureInPCD, CM_DimCmds)
                            If ctx.PCDTraceFields IsNot Nothing Then
                                For Each Cmd In ctx.PCDTraceFields
                                    Dim kfeld As String = String.Empty
                                    ' Fields that pass this check are also wrapped per feature in
                                    ' the feature's trace-field list. All fields, passing or not,
                                    ' go onto the dimension record.
                                    If VerifyIf.IsLanromexTracefieldCmd(Cmd, kfeld) Then
                                        Dim oKfieldPerFeature As New ClsKFieldsPerFeature(Cmd)
                                        CmdTraceFields.Add(oKfieldPerFeature)
                                    End If

                                    If CM_DimCmd.TraceFields Is Nothing Then
                                        CM_DimCmd.TraceFields = New PCDCommandClass
                                    End If
                                    CM_DimCmd.TraceFields.Add(Cmd)
                                Next
                                ' The list is emptied and then dropped, so the next group starts
                                ' with no trace fields.
                                ctx.PCDTraceFields.Clear()
                            End If
                            CM_DimCmds.Add(CM_DimCmd)

                            ctx.PCDTraceFields = Nothing
                        End If
                    End If
                End If
            End If
            rValue = True
        Catch ex As Exception
            ShowError($"{ex.Message}{vbCrLf}{vbCrLf}{SLocMessage}", $"{ConstClassName} - {NameOf(CollectDimensionsWithTraceFields)}")
        End Try
        Return rValue
    End Function

    ''' <summary>
    ''' Keeps in `ctx.ListOfReportCommentCommands` only the unbroken run of report comments directly
    ''' before the current command. Any other command clears the list. For example, "report, report,
    ''' dimension" leaves two comments when the dimension is processed, but "report, move,
    ''' dimension" leaves none.
    ''' </summary>
    Public Function CollectReportComments() As Boolean
        Dim rValue As Boolean = False
        Try

            If ctx.WCmd.IsComment Then
                ' The toggle value is one higher than the matching enum value, hence the
                ' subtraction before the comparison.
                Dim oCommentType As PCDLRN.ENUM_PCD_COMMENT_TYPES = ctx.WCmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.FIELD_RCD_COMMENT_COMMENTTYPE, 1) - 1
                If oCommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.REPORT_COMMENT Then
                    ctx.ListOfReportCommentCommands.Add(ctx.WCmd.CommentCommand)
                    Return True
                End If
            End If

            ctx.ListOfReportCommentCommands.Clear()
            rValue = True
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(CollectReportComments)}")
        End Try
        Return rValue
    End Function

    ''' <summary>
    ''' Updates context values that later steps read. Options commands renew `PositiveReporting`,
    ''' which the next location dimension record takes. A feature or profile just after a start
    ''' label becomes `ReadPoint`. Workplane commands set `CurrentWorkplane`, which distance
    ''' dimension records take.
    ''' </summary>
    Public Function ProcessReadPointAndOthers() As Boolean
        Dim rValue As Boolean = False
        Try
            Select Case ctx.WCmd.Type
                Case PCDLRN.OBTYPE.OB_OPTIONS
                    'PP_INSTR
                    ctx.PositiveReporting = New oPositiveReporting(ctx.Cmd)
                Case PCDLRN.OBTYPE.OB_FEATURE, PCDLRN.OBTYPE.OB_PROFILE 'SPDiv1(OB_ALIGNMENT) '0xC0 'SPDiv32(OB_PROFILE) 'KDTYP_PROFILE
                    'Vereinigung Stammdatenänderung mit csv-Datei
                    'Wenn sich das Bezugsystem nicht geändert hat.
                    If ctx.IsCommandBehindStartLabelAndBeforeFeature Then
                        ctx.ReadPoint = ctx.Cmd
                    End If
                Case PCDLRN.OBTYPE.OB_WORKPLANE '0x15 'C_OPTGetToggleValue(cmnd, FIELD_CON_REF_ANGLE_NEW_WP, 0)
                    ctx.CurrentWorkplane = CType(ctx.WCmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.FIELD_CON_REF_ANGLE_NEW_WP, 0), ENUM_WORKPLANE)
                Case PCDLRN.OBTYPE.OB_GEOSYS 'SPDiv21(OB_WORKPLANE) '0x72 'SPDiv32(OB_PROGRAM_STOP)
                    Dim StrGeoSys As String = ctx.WCmd.Text(PCDLRN.ENUM_FIELD_TYPES.FIELD_WP_NAME)
                    ' `Option Compare Text` makes these cases case-insensitive. Neither branch
                    ' changes any state.
                    Select Case StrGeoSys
                        Case "Z", "5D"
                            'TRAFO UNSUPPORTED IN Trial
                        Case Else
                    End Select
                Case PCDLRN.OBTYPE.OB_TRAFO 'SPDiv32(OB_TRAFO) 'CI.obTrafo
                Case PCDLRN.OBTYPE.OB_GEOSYS2 'SPDiv32(OB_GEOSYS2)
                Case Else
            End Select
            rValue = True
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(CollectReportComments)}")
        End Try
        Return rValue
    End Function

    ''' <summary>
    ''' Builds dimension records from `ctx.Cmd`. A position location command opens a location
    ''' record, and the axis rows that follow fill in its tolerances. Profile dimensions are handed
    ''' to `ClsProcessCmd`. Distance dimensions go through the company handlers first, then the
    ''' built-in ID-based matching.
    ''' </summary>
    Public Sub ProcessIsDimensionCommands()
        Try

            If Not ctx.Cmd.IsDimension Then Exit Sub

            Select Case ctx.Cmd.Type
                Case PCDLRN.OBTYPE.OB_DIM_1D_POS_LOCATION
                    ' Opens the location record; `ProcessEndOfIsLocationDimensionInProgress`
                    ' closes it on the first non-dimension command. The record takes the current
                    ' `PositiveReporting`, so an options command must come earlier for it to
                    ' apply.
                    ctx.iIndexStartLocation = ctx.IndexInPP
                    ctx.IsLocationDimensionInProcess = True
                    Dim DIMENSION_START_LOCATION As PCDLRN.DimensionCmd = ctx.Cmd.DimensionCommand

                    ctx.LocCM_DimCmd = New ChangeManager_LocationDimensionCommand(ctx.WCmd.Uid, ctx.PositiveReporting) With {.DIMENSION_START_LOCATION = DIMENSION_START_LOCATION}
                Case PCDLRN.OBTYPE.OB_DIM_X_LOCATION
                    Dim DIMENSION_X_LOCATION As PCDLRN.DimensionCmd = ctx.Cmd.DimensionCommand
                    ' The axis rows need the record opened by a preceding position location
                    ' command. Lower tolerances are stored negated; for example, Plus 0.3 and
                    ' Minus 0.2 give UpTol 0.3 and LoTol -0.2. The other axis rows follow the same
                    ' pattern.
                    ctx.LocCM_DimCmd.X_UpTol = DIMENSION_X_LOCATION.Plus
                    ctx.LocCM_DimCmd.X_LoTol = -DIMENSION_X_LOCATION.Minus
                    ctx.LocCM_DimCmd.DIMENSION_X_LOCATION = DIMENSION_X_LOCATION
                Case PCDLRN.OBTYPE.OB_DIM_Y_LOCATION
                    Dim DIMENSION_Y_LOCATION As PCDLRN.DimensionCmd = ctx.Cmd.DimensionCommand
                    ctx.LocCM_DimCmd.Y_UpTol = DIMENSION_Y_LOCATION.Plus
                    ctx.LocCM_DimCmd.Y_LoTol = -DIMENSION_Y_LOCATION.Minus
                    ctx.LocCM_DimCmd.DIMENSION_Y_LOCATION = DIMENSION_Y_LOCATION
                Case PCDLRN.OBTYPE.OB_DIM_Z_LOCATION
                    Dim DIMENSION_Z_LOCATION As PCDLRN.DimensionCmd = ctx.Cmd.DimensionCommand
                    ctx.LocCM_DimCmd.Z_UpTol = DIMENSION_Z_LOCATION.Plus
                    ctx.LocCM_DimCmd.Z_LoTol = -DIMENSION_Z_LOCATION.Minus
                    ctx.LocCM_DimCmd.DIMENSION_Z_LOCATION = DIMENSION_Z_LOCATION
                Case PCDLRN.OBTYPE.OB_DIM_T_LOCATION
                    Dim DIMENSION_T_LOCATION As PCDLRN.DimensionCmd = ctx.Cmd.DimensionCommand
                    ctx.LocCM_DimCmd.RT_UpTol = DIMENSION_T_LOCATION.Plus
                    ctx.LocCM_DimCmd.RT_LoTol = -DIMENSION_T_LOCATION.Minus
                    ctx.LocCM_DimCmd.DIMENSION_T_LOCATION = DIMENSION_T_LOCATION
                Case PCDLRN.OBTYPE.OB_DIM_RT_LOCATION
                    Dim DIMENSION_RT_LOCATION As PCDLRN.DimensionCmd = ctx.Cmd.DimensionCommand
                    ctx.LocCM_DimCmd.RT_UpTol = DIMENSION_RT_LOCATION.Plus
                    ctx.LocCM_DimCmd.RT_LoTol = -DIMENSION_RT_LOCATION.Minus
                    ctx.LocCM_DimCmd.DIMENSION_RT_LOCATION = DIMENSION_RT_LOCATION
                Case PCDLRN.OBTYPE.OB_DIM_D_LOCATION
                    Dim DIMENSION_D_LOCATION As PCDLRN.DimensionCmd = ctx.Cmd.DimensionCommand
                    ctx.LocCM_DimCmd.D_UpTol = DIMENSION_D_LOCATION.Plus
                    ctx.LocCM_DimCmd.D_LoTol = -DIMENSION_D_LOCATION.Minus
                    ctx.LocCM_DimCmd.DIMENSION_D_LOCATION = DIMENSION_D_LOCATION
                Case PCDLRN.OBTYPE.OB_DIM_L_LOCATION
                    Dim DIMENSION_L_LOCATION As PCDLRN.DimensionCmd = ctx.Cmd.DimensionCommand
                    ctx.LocCM_DimCmd.L_UpTol = DIMENSION_L_LOCATION.Plus
                    ctx.LocCM_DimCmd.L_LoTol = -DIMENSION_L_LOCATION.Minus
                    ctx.LocCM_DimCmd.DIMENSION_L_LOCATION = DIMENSION_L_LOCATION
                Case PCDLRN.OBTYPE.OB_DIM_RN_LOCATION
                    Dim DIMENSION_ROUNDNESS_LOCATION As PCDLRN.DimensionCmd = ctx.Cmd.DimensionCommand
                    ctx.LocCM_DimCmd.RN_UpTol = DIMENSION_ROUNDNESS_LOCATION.Plus
                    ctx.LocCM_DimCmd.RN_LoTol = -DIMENSION_ROUNDNESS_LOCATION.Minus
                    ctx.LocCM_DimCmd.DIMENSION_ROUNDNESS_LOCATION = DIMENSION_ROUNDNESS_LOCATION

                Case PCDLRN.OBTYPE.OB_DIM_1D_PROFILE_STARTLOCATION,
                     PCDLRN.OBTYPE.OB_DIM_1D_PROFILE_FORMLOCATION,
                     PCDLRN.OBTYPE.OB_DIM_1D_PROFILE_LINELOCATION
                    Dim ProfileDimensionCommand = New ChangeManager_ProfileDimensionCommand(ctx.Cmd)

                    Call ClsProcessCmd.ProfileDimensionCommand(CSVFeaturesPresenter, ProfileDimensionCommand)
                Case PCDLRN.OBTYPE.OB_DIM_DISTANCE_LINE_LINE,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_LINE_PT,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_LINE_PLANE,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_PLANE_LINE,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_PLANE_PLANE,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_POINTCLINE,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_POINTALINE,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_PT_LINE,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_PT_PT,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_PT_PLANE,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_PT_CYLINDER_SPHERE,
                     PCDLRN.OBTYPE.OB_DIM_DISTANCE_PT_MULTIPOINT

                    Dim HasBeenProcessed As Boolean = False
                    Dim VWFeatureInPCD As ClsVWFeature = Nothing
                    ' The generic handler always runs first. The company-specific handlers that
                    ' follow may take the command over, and a True result skips the ID-based
                    ' matching below.
                    ctx.ProcessCmd.DimensionCommand(ctx.Cmd, ctx.i_CounterFeatureAndOPRInPP)

                    Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                        Case ENUM_COMPANIES.EVLELIX
                            HasBeenProcessed = ctx.ProcessCmd.DimensionCommandEvlelix(ctx.Cmd, ctx.Cmds, ctx.i_CounterFeatureAndOPRInPP, ctx.LocCM_DistanceDimCmd, ctx.ListOfReportCommentCommands, ctx.CurrentWorkplane, VWFeatureInPCD, ctx.ListOfVWFeatureCommands, ctx.PCDCommand)

                        Case ENUM_COMPANIES.BMW_GROUP
                            HasBeenProcessed = ctx.ProcessCmd.DistanceDimensionCommandBMW(ctx.Cmd, ctx.Cmds, ctx.i_CounterFeatureAndOPRInPP, ctx.LocCM_DistanceDimCmd, ctx.ListOfReportCommentCommands, ctx.CurrentWorkplane, VWFeatureInPCD, ctx.ListOfVWFeatureCommands, ctx.PCDCommand)

                    End Select
                    If HasBeenProcessed Then
                        Return
                    End If
                    Dim oMatch = SharedCompiledRegex.RegexVWFeatureDistance.Match(ctx.Cmd.ID)

                    ' Only a match at position 0 of the command ID counts.
                    If oMatch.Success AndAlso oMatch.Index = 0 Then

                        ' The first 14 characters of the match are the feature ID. The character
                        ' at index 14 picks the axis further down: X, Y, Z or D (3D). For example,
                        ' a match whose fifteenth character is "Y" fills `DistanceAlongYAxis` and
                        ' `DimAxis_Y`.
                        Dim SFeatureID As String = oMatch.Value.Substring(0, 14)

                        ' Takes the report comments still collected by `CollectReportComments`, so
                        ' that method must have seen the preceding commands first.
                        ctx.LocCM_DistanceDimCmd = New ChangeManager_DistanceDimensionCommand(ctx.Cmd, ctx.Cmds, ctx.CurrentWorkplane)
                        For Each cm In ctx.ListOfReportCommentCommands
                            ctx.LocCM_DistanceDimCmd.Comments.Add(cm)
                        Next
                        ctx.LocCM_DistanceDimCmd.Read_TCommentsFromCommentCommands()

                        Dim oVWFeature As PCDLRN.Command = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.FindByFeatureID(ctx.Cmd.ID)

                        ' An ID already found once in the program is listed as a duplicate.
                        ' `VWFeatureInPCD` then stays Nothing from this branch, so the axis
                        ' assignment below is skipped.
                        If oVWFeature IsNot Nothing Then
                            CSVFeaturesPresenter.FeaturesFoundMoreThanOnce.Add(oVWFeature)
                        Else
                            ' Otherwise the existing update candidate with that 14-character ID is
                            ' reused. If there is none, a new distance-dimension candidate is
                            ' created and registered in the candidate list, the candidate
                            ' dictionary and the export list.
                            VWFeatureInPCD = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(SFeatureID)

                            If VWFeatureInPCD Is Nothing Then
                                VWFeatureInPCD = New ClsVWFeature(ctx.Cmd)
                                CSVFeaturesPresenter.UpdateCandidates.Add(VWFeatureInPCD)
                                CSVFeaturesPresenter.UpdateCandidatesDictionary.TryAdd(VWFeatureInPCD.ID, VWFeatureInPCD)
                                CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA.Add(VWFeatureInPCD)
                                VWFeatureInPCD.ID = SFeatureID
                                VWFeatureInPCD.IsDistanceDimension = True
                                VWFeatureInPCD.CSVExportCase = ClsVWFeature.ENUM_CSVEXPORTCASE.DIMENSION
                            End If
                        End If
                        CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.Add(ctx.Cmd)
                        HasBeenProcessed = True
                        If HasBeenProcessed AndAlso VWFeatureInPCD IsNot Nothing Then

                            ' One distance container per feature. It is created on the first axis,
                            ' and later axes fill their own slots in it.
                            If VWFeatureInPCD.ChangeManagerDistanceDimensions Is Nothing Then
                                VWFeatureInPCD.ChangeManagerDistanceDimensions = New ChangeManager_DistanceDimensions With {.ID = SFeatureID}
                            End If

                            Select Case oMatch.Value.Substring(14, 1)
                                Case "X"
                                    VWFeatureInPCD.ChangeManagerDistanceDimensions.DistanceAlongXAxis = ctx.LocCM_DistanceDimCmd
                                    VWFeatureInPCD.IsDimensionX = True
                                    VWFeatureInPCD.DimAxis_X.UpTol = ctx.LocCM_DistanceDimCmd.UpTol
                                    VWFeatureInPCD.DimAxis_X.LoTol = ctx.LocCM_DistanceDimCmd.LoTol
                                Case "Y"
                                    VWFeatureInPCD.ChangeManagerDistanceDimensions.DistanceAlongYAxis = ctx.LocCM_DistanceDimCmd
                                    VWFeatureInPCD.IsDimensionY = True
                                    VWFeatureInPCD.DimAxis_Y.UpTol = ctx.LocCM_DistanceDimCmd.UpTol
                                    VWFeatureInPCD.DimAxis_Y.LoTol = ctx.LocCM_DistanceDimCmd.LoTol
                                Case "Z"
                                    VWFeatureInPCD.ChangeManagerDistanceDimensions.DistanceAlongZAxis = ctx.LocCM_DistanceDimCmd
                                    VWFeatureInPCD.IsDimensionZ = True
                                    VWFeatureInPCD.DimAxis_Z.UpTol = ctx.LocCM_DistanceDimCmd.UpTol
                                    VWFeatureInPCD.DimAxis_Z.LoTol = ctx.LocCM_DistanceDimCmd.LoTol
                                Case "D"
                                    VWFeatureInPCD.ChangeManagerDistanceDimensions.Distance3D = ctx.LocCM_DistanceDimCmd
                                    VWFeatureInPCD.IsDimensionD = True
                                    VWFeatureInPCD.DimAxis_D.UpTol = ctx.LocCM_DistanceDimCmd.UpTol
                                    VWFeatureInPCD.DimAxis_D.LoTol = ctx.LocCM_DistanceDimCmd.LoTol
                            End Select
                        End If
                    End If

            End Select
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(ProcessIsDimensionCommands)}")
        End Try
    End Sub

    ''' <summary>
    ''' Closes the location record on the first non-dimension command after it. It gathers the
    ''' comments in front of the position location command, derives T1 to T3 from them, stores the
    ''' record, and copies T values and tolerances onto the matching VW feature.
    ''' </summary>
    Public Sub ProcessEndOfIsLocationDimensionInProgress()
        Try
            '0x3FA ==> NC_TARGET_DIM_LOCATION / NC_DEVIATION_DIM_LOCATION / NC_TOLERANCE_DIM_LOCATION to NC_TOLSTAT_DIM_LOCATION

            If ctx.Cmd.IsDimension Then Exit Sub

            'Fehler in der PP Datei. Die IF_END Anweisung fehlt in der PP Datei. Da dies in der externen Datei korrigiert werden soll, wurde folgendes hinzugefügt.
            If Not ctx.IsLocationDimensionInProcess Then Exit Sub

            Dim oCmtLocating As PCDLRN.Comment = Nothing
            'commandToSearchInAddition
            Dim cmd2Search As PCDLRN.Command = ctx.Cmds.FindByUniqueID(ctx.LocCM_DimCmd.Uid.Hi, ctx.LocCM_DimCmd.Uid.Lo)
            Dim lCommentCommands As New List(Of PCDLRN.Comment)
            Dim FirstCommentType As PCDLRN.ENUM_PCD_COMMENT_TYPES = Nothing
            ' True here means the first comment's type is still to be read. Later comments of a
            ' different type end the walk.
            Dim FirstCommentTypeWasSet = True
            ' Steps back at most 20 commands. The walk stops at the first non-comment or at a
            ' change of comment type; for one company it stops after the first comment.
            For i = 1 To 20 'Es liegen maximal hoffentlich nur 20 Kommentare vor
                cmd2Search.Prev()

                If Not cmd2Search.IsComment Then Exit For
                If FirstCommentTypeWasSet Then
                    FirstCommentType = cmd2Search.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.FIELD_RCD_COMMENT_COMMENTTYPE, 1)
                    FirstCommentTypeWasSet = False
                Else
                    Dim CurrentCommentType As PCDLRN.ENUM_PCD_COMMENT_TYPES = cmd2Search.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.FIELD_RCD_COMMENT_COMMENTTYPE, 1)
                    If FirstCommentType <> CurrentCommentType Then
                        Exit For
                    End If
                End If
                If ctx.LocCM_DimCmd IsNot Nothing Then
                    lCommentCommands.Add(cmd2Search.CommentCommand)
                    Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                        Case ENUM_COMPANIES.BMW_GROUP
                            Exit For
                        Case Else

                    End Select

                End If
            Next
            'Ok auch für BMW
            'Fehler:
            ' 245 GOTO/SETTING ("5000",64)
            ' 246 <NC_POS_DIM_LOCATION>
            ' 247 SET_NAME/#000,"DIMENSION MYX_B75_|"
            ' 248 "ET|DEC#Z5_VB"
            ' 249 </NC_POS_DIM_LOCATION>
            ' 250 GOTO/SETTING ("5000",64)
            ' 251 <NC_LINE_DIM_LOCATION>
            ' 252 SET_NAME/#000,"MYX_B75_DIMENSION"
            ' 253 "NTC|LINE DIMENSION#Y_VB"
            ' 254 </NC_LINE_DIM_LOCATION>
            ' 255 GOTO/SETTING ("5000",64)
            ' 256 <NC_POS_DIM_LOCATION>
            '
            '
            'So richtig
            For i As Integer = lCommentCommands.Count - 1 To 0 Step -1
                ' The walk found the comments last-first, so adding them in reverse restores
                ' program order; for example, C3, C2, C1 are added as C1, C2, C3.
                ctx.LocCM_DimCmd.Comments.Add(lCommentCommands(i))

            Next

            If ctx.LocCM_DimCmd IsNot Nothing AndAlso ctx.LocCM_DimCmd.Comments.Count = 1 Then
                oCmtLocating = ctx.LocCM_DimCmd.Comments(0)
                ctx.LocCM_DimCmd.T1 = SharedMethods.StringRemove.leftNumber(oCmtLocating.GetLine(1))

                ctx.LocCM_DimCmd.T2 = SharedMethods.StringRemove.leftNumber(oCmtLocating.GetLine(2))

                ctx.LocCM_DimCmd.T3 = SharedMethods.StringRemove.leftNumber(oCmtLocating.GetLine(3))
                If ctx.LocCM_DimCmd IsNot Nothing Then
                    If CSVFeaturesPresenter.VM_CSVSettings.Firma <> ENUM_COMPANIES.BMW_GROUP Then
                        ' For the other companies the walk ended one command before the comment,
                        ' so `Next` moves back onto it. For the one company it stopped on the
                        ' comment itself. Either way, `CommentParentCommand` is the comment
                        ' command.
                        cmd2Search.Next()
                    End If
                    ctx.LocCM_DimCmd.CommentParentCommand = cmd2Search
                    ctx.LocCM_DimCmd.Comment = oCmtLocating
                End If
            ElseIf ctx.LocCM_DimCmd IsNot Nothing Then
                ' For DMIS features the last three comments give T1 to T3 from their first lines.
                ' With five comments, indices 2, 3 and 4 supply T1, T2 and T3.
                If ctx.IsDmisFeature Then
                    For i As Integer = ctx.LocCM_DimCmd.Comments.Count - 1 To 0 Step -1
                        Select Case i
                            Case ctx.LocCM_DimCmd.Comments.Count - 3
                                ctx.LocCM_DimCmd.T1 = SharedMethods.StringRemove.leftNumber(ctx.LocCM_DimCmd.Comments.Item(i).GetLine(1))
                            Case ctx.LocCM_DimCmd.Comments.Count - 2
                                ctx.LocCM_DimCmd.T2 = SharedMethods.StringRemove.leftNumber(ctx.LocCM_DimCmd.Comments.Item(i).GetLine(1))

                            Case ctx.LocCM_DimCmd.Comments.Count - 1
                                ctx.LocCM_DimCmd.T3 = SharedMethods.StringRemove.leftNumber(ctx.LocCM_DimCmd.Comments.Item(i).GetLine(1))

                        End Select

                    Next
                Else
                    ' Otherwise the first three comments give T1 to T3 in order. Zero comments
                    ' leave all three untouched.
                    For Each cmt In ctx.LocCM_DimCmd.Comments
                        Select Case ctx.LocCM_DimCmd.Comments.IndexOf(cmt)
                            Case 0
                                ctx.LocCM_DimCmd.T1 = SharedMethods.StringRemove.leftNumber(cmt.GetLine(1))
                            Case 1
                                ctx.LocCM_DimCmd.T2 = SharedMethods.StringRemove.leftNumber(cmt.GetLine(1))
                            Case 2
                                ctx.LocCM_DimCmd.T3 = SharedMethods.StringRemove.leftNumber(cmt.GetLine(1))
                        End Select
                    Next

                End If
            End If


            ' The record is stored, and the open state ends, even if no matching feature is found
            ' below.
            ctx.i_DimensionCommands.Add(ctx.LocCM_DimCmd)

            ctx.IsLocationDimensionInProcess = False

            Dim SLocFeatureID As String = ClsGiveMe.FeatureIDFromDimensionRefID(ctx.LocCM_DimCmd.Feat1, ctx.LocCM_DimCmd.DIMENSION_START_LOCATION.Parent)

            ' The candidate can be a `ClsVWFeature` or a `VW_Point`. For a point, its owning
            ' feature gets the data.
            Dim oDimCmdObject As Object = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(SLocFeatureID)

            Dim VWFeatureInPP As ClsVWFeature = TryCast(oDimCmdObject, ClsVWFeature)
            If VWFeatureInPP Is Nothing Then
                Dim oVWPoint As VW_Point = TryCast(oDimCmdObject, VW_Point)
                If oVWPoint IsNot Nothing Then
                    VWFeatureInPP = oVWPoint.Feature
                End If
            End If

            If VWFeatureInPP IsNot Nothing Then
                ' Records the location command as a reference to the feature, so the feature knows
                ' which commands name it.
                Dim oRefID As oRefID = New oRefID(ctx.LocCM_DimCmd.DIMENSION_START_LOCATION.Parent, VWFeatureInPP.ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 1)
                VWFeatureInPP.PCDCommandsWithReferences.Add(oRefID)
                VWFeatureInPP.ChangeManagerLocationDimensionCommands.Add(ctx.LocCM_DimCmd)

                VWFeatureInPP.T1 = ctx.LocCM_DimCmd.T1
                VWFeatureInPP.T2 = ctx.LocCM_DimCmd.T2
                VWFeatureInPP.T3 = ctx.LocCM_DimCmd.T3

                'LoTol bestimmen
                VWFeatureInPP.DimAxis_X.LoTol = ctx.LocCM_DimCmd.X_LoTol
                VWFeatureInPP.DimAxis_Y.LoTol = ctx.LocCM_DimCmd.Y_LoTol
                VWFeatureInPP.DimAxis_Z.LoTol = ctx.LocCM_DimCmd.Z_LoTol
                VWFeatureInPP.DimAxis_RT.LoTol = ctx.LocCM_DimCmd.RT_LoTol
                VWFeatureInPP.DimAxis_D.LoTol = ctx.LocCM_DimCmd.D_LoTol
                VWFeatureInPP.DimAxis_L.LoTol = ctx.LocCM_DimCmd.L_LoTol


                VWFeatureInPP.DimAxis_X.UpTol = ctx.LocCM_DimCmd.X_UpTol
                VWFeatureInPP.DimAxis_Y.UpTol = ctx.LocCM_DimCmd.Y_UpTol
                VWFeatureInPP.DimAxis_Z.UpTol = ctx.LocCM_DimCmd.Z_UpTol
                VWFeatureInPP.DimAxis_RT.UpTol = ctx.LocCM_DimCmd.RT_UpTol
                VWFeatureInPP.DimAxis_D.UpTol = ctx.LocCM_DimCmd.D_UpTol
                VWFeatureInPP.DimAxis_L.UpTol = ctx.LocCM_DimCmd.L_UpTol

                ' The record and the alignment record are released only after a successful match.
                ' Without one they remain in the context until replaced.
                ctx.LocCM_DimCmd = Nothing
                ctx.LocCM_AlgnCmd = Nothing
            End If
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(ProcessEndOfIsLocationDimensionInProgress)}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles start and end labels that bound a feature section. A start label resets the
    ''' per-section state. An end label hands the moves collected in `ctx.LocCM_Moves` to the last
    ''' processed feature if its strategy is a contour point, then clears them.
    ''' </summary>
    Public Sub ProcessLabelCommands()
        Try
            If ctx.Cmd.Type <> PCDLRN.OBTYPE.OB_LABEL Then Exit Sub
            Dim oMCSLabelWithContourPoints = SharedCompiledRegex.RegexVWFeatureLabel_S.Match(ctx.Cmd.ID)
            If oMCSLabelWithContourPoints.Success Then
                ' From here until the next feature or profile, `ProcessReadPointAndOthers` records
                ' that command as `ReadPoint`.
                ctx.IsCommandBehindStartLabelAndBeforeFeature = True

                ctx.ReadPoint = Nothing
                ctx.cmdAutoConeCylinderSphere = Nothing
                ctx.cmdAutoAlignPlane = Nothing

                ctx.IsDmisFeature = False
                ctx.LocCM_Moves.Clear()
            ElseIf SharedCompiledRegex.RegexVWFeatureLabel_E.Match(ctx.Cmd.ID).Success Then
                ' With no processed feature yet, the method leaves before clearing, so the moves
                ' carry over to the next end label.
                If ctx.LastProcessedVWFeature Is Nothing Then
                    Exit Sub
                End If
                If ctx.LastProcessedVWFeature.CSVFeature IsNot Nothing AndAlso ctx.LastProcessedVWFeature.CSVFeature.MST IsNot Nothing Then
                    If VerifyIf.IsVWContourPoint(ctx.LastProcessedVWFeature.CSVFeature.MST.StrategyName) Then
                        ' A new list receives copies of the references, so clearing `LocCM_Moves`
                        ' afterwards leaves the feature's list intact.
                        ctx.LastProcessedVWFeature.ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel = New List(Of PCDLRN.Command)
                        For Each C In ctx.LocCM_Moves
                            ctx.LastProcessedVWFeature.ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel.Add(C)
                        Next
                    End If
                End If
                ctx.LocCM_Moves.Clear()
            End If
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(ProcessLabelCommands)}")
        End Try
    End Sub

    ''' <summary>
    ''' Groups each alignment into the commands from its start to its end, and tracks WKS and DMIS
    ''' alignment records plus translation offsets. A finished group goes into the alignment chain
    ''' and is matched to the last update candidate. Any non-alignment command not listed clears the
    ''' partial lists, so a group must be unbroken to survive to its end command.
    ''' </summary>
    Public Sub ProcessTheAlignmentCommands()
        Try
            swTotal.Restart()
            Select Case ctx.Cmd.Type

                Case PCDLRN.OBTYPE.OB_ALIGNMENT
                    sw.Restart()

                    ctx.cntTRANS_ALGN = 0
                    ctx.ListOfRotateOffsetAlignmentCmd.Clear()
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment = New PCDCommandClass
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)

                    ' For a "WKS" start, peeks at the next command. The cursor is moved back
                    ' before anything else reads `ctx.Cmd`, so the later steps still see the start
                    ' command.
                    If String.Equals(ctx.Cmd.ID, "WKS") Then
                        ctx.Cmd.Next() 'loc4UP Vorwärts
                        If ctx.Cmd.Type = PCDLRN.OBTYPE.OB_PTVALUE Then
                            ctx.Cmd.Prev() 'loc4UP Vorwärts
                            Dim Cls321Alignment As New Cls321Alignment(ctx.Cmd,
                                                                          alignmentLabel:=Nothing)
                            ' Each feature used by the 3-2-1 alignment that is also an update
                            ' candidate gets a reference to this alignment command.
                            For Each oFeature In Cls321Alignment.FeaturesIn321Alignment
                                Dim VWFeatureInPP As ClsVWFeature = TryCast(CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(oFeature.ID), ClsVWFeature)
                                If VWFeatureInPP IsNot Nothing Then
                                    VWFeatureInPP.PCDCommandsWithReferences.Add(New oRefID(ctx.Cmd, oFeature.ID, oFeature.FieldType, oFeature.Index))
                                End If
                            Next
                        Else
                            ctx.Cmd.Prev() 'loc4O
                        End If
                    End If

                    ctx.LocAlignment = ctx.Cmd.AlignmentCommand

                    Dim sValueOfCommandBehindCode = ctx.Cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_EVN_STARTLABEL, 1)
                    Dim sValueOfCommandBehindID = ctx.Cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_EVN_STARTLABEL, 2)
                    ' The string returned by this setting expression is compared with the
                    ' start-label code below.
                    Dim oVariable = CType(ctx.Cmd.SolveExpression("GETSETTING(""LangStr(57002)"")"), PCDLRN.Variable)
                    Dim sbAlignment = oVariable.StringValue
                    ' A start ID of WKS or WKS_, or a start label carrying that code and naming
                    ' WKS, opens a WKS alignment with fresh records, chain and feature-command
                    ' groups. Anything else counts as a thickness alignment.
                    If String.Equals(ctx.LocAlignment.InitID, "WKS") OrElse
                       String.Equals(ctx.LocAlignment.InitID, "WKS_") OrElse
                       (String.Equals(sValueOfCommandBehindCode, sbAlignment) AndAlso
                        sValueOfCommandBehindID.Contains("WKS")) OrElse
                       (String.Equals(sValueOfCommandBehindCode, sbAlignment) AndAlso
                        sValueOfCommandBehindID.Contains("WKS_")) Then 'Thicknessalignment

                        ctx.IsWKSAlignmentInProcess = True

                        ctx.LocCM_AlgnCmd = New ChangeManager_AlignmentCommand(ctx.Cmds) With {.START_ALIGN = ctx.LocAlignment}
                        ctx.LocCM_ThicknessTransOffset = New List(Of ChangeManager_ThicknessAlignmentCommand)
                        ctx.ListOfAlignmentChain = New List(Of PCDCommandClass)
                        ctx.ListOfVWFeatureCommands = New PCDCommandsClass
                    Else
                        ctx.IsThicknessAlignmentInProcess = True
                        ctx.IsWKSAlignmentInProcess = False
                        If ctx.IsDmisFeature Then
                            ctx.LocCM_AlgnCmd_DMISFeature = New ChangeManager_AlignmentCommand(ctx.Cmds) With {.START_ALIGN = ctx.LocAlignment}
                        End If
                    End If
                    sw.Stop()
                    ' `NameOf` resolves at compile time to "START_ALIGN", so this key is built
                    ' even when `LocCM_AlgnCmd` is Nothing.
                    AddTiming($"{NameOf(ProcessTheAlignmentCommands)}.{NameOf(ctx.LocCM_AlgnCmd.START_ALIGN)} ", sw.ElapsedMilliseconds)
                Case PCDLRN.OBTYPE.OB_ALIGNMENT_END
                    sw.Restart()
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)
                    Dim LocModulePCDAlignment As New PCDCommandClass
                    ' Copies the group, so the later `Clear` does not empty the entry stored in
                    ' the chain.
                    For index = 0 To ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Count - 1
                        Dim oCommand = ctx.ListOfCommandsThatBelongsToOnePCDAlignment(index)
                        LocModulePCDAlignment.Add(oCommand)
                    Next
                    Dim cmdAlignment = ctx.ListOfCommandsThatBelongsToOnePCDAlignment(0).AlignmentCommand

                    ' Alignments whose start ID is WKS, WKS_ or STARTUP (exact case) are kept out
                    ' of the chain and the feature-command groups.
                    If Not (String.Equals(cmdAlignment.ID, "WKS") OrElse
                            String.Equals(cmdAlignment.ID, "WKS_") OrElse
                            String.Equals(cmdAlignment.ID, "STARTUP")) Then
                        ctx.ListOfAlignmentChain.Add(LocModulePCDAlignment)
                        ctx.ListOfVWFeatureCommands.Add(LocModulePCDAlignment)
                    End If

                    If ctx.IsWKSAlignmentInProcess Then
                        ctx.LocCM_AlgnCmd.END_ALIGN = ctx.Cmd.AlignmentCommand
                        ctx.IsWKSAlignmentInProcess = False
                    ElseIf ctx.IsDmisFeature AndAlso ctx.LocCM_AlgnCmd_DMISFeature IsNot Nothing Then
                        ctx.LocCM_AlgnCmd_DMISFeature.END_ALIGN = ctx.Cmd.AlignmentCommand
                    End If

                    ' A single translation offset with no translation alignment is saved as a
                    ' thickness offset. Three offsets on a DMIS feature adopt the DMIS alignment
                    ' record, but only for the first alignment after the start label.
                    If ctx.ListOfTransOffsetAlignmentCmd.Count = 1 AndAlso ctx.cntTRANS_ALGN = 0 Then
                        ctx.LocCM_ThicknessTransOffset.Add(New ChangeManager_ThicknessAlignmentCommand(ctx.ListOfTransOffsetAlignmentCmd(0)))
                    ElseIf ctx.ListOfTransOffsetAlignmentCmd.Count = 3 AndAlso ctx.IsDmisFeature Then 'Für DMIS Features
                        If ctx.IsFirstAlignmentAfterStartLabelForDMISFeature Then
                            ctx.LocCM_AlgnCmd = ctx.LocCM_AlgnCmd_DMISFeature
                            ctx.IsFirstAlignmentAfterStartLabelForDMISFeature = False
                        End If


                    ElseIf ctx.ListOfRotateOffsetAlignmentCmd.Count > 0 Then
                        'Nicht ausführen
                    End If
                    ' The alignment is matched to whichever update candidate was added last. If
                    ' that candidate is not a `ClsVWFeature`, nothing is assigned.
                    Dim LasstVWFeatureInPPUpdate As ClsVWFeature = Nothing
                    If CSVFeaturesPresenter.UpdateCandidates.Count > 0 Then
                        LasstVWFeatureInPPUpdate = TryCast(CSVFeaturesPresenter.UpdateCandidates.Last, ClsVWFeature)
                        If LasstVWFeatureInPPUpdate IsNot Nothing Then
                            AssignAlignmentToVWFeature(ctx.ListOfCommandsThatBelongsToOnePCDAlignment, LasstVWFeatureInPPUpdate)
                        End If
                    End If

                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Clear()
                    sw.Stop()
                    AddTiming($"{NameOf(ProcessTheAlignmentCommands)}.{NameOf(ctx.LocCM_AlgnCmd.END_ALIGN)} ", sw.ElapsedMilliseconds)
                ' Each offset is also kept in `ListOfTransOffsetAlignmentCmd`, which only
                ' non-alignment commands clear. The offset's axis chooses the slot; trafo, geosys
                ' and geosys2 axes share the X, Y and Z slots.
                Case PCDLRN.OBTYPE.OB_TRANS_OFFSET
                    sw.Restart()

                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)

                    ctx.LocAlignment = ctx.Cmd.AlignmentCommand

                    ctx.ListOfTransOffsetAlignmentCmd.Add(ctx.Cmd.AlignmentCommand)

                    If ctx.IsWKSAlignmentInProcess Then
                        Select Case ctx.LocAlignment.AXIS
                            Case PCDLRN.ENUM_AXIS_TYPE.AXIS_X, PCDLRN.ENUM_AXIS_TYPE.AXIS_TRAFO
                                ctx.LocCM_AlgnCmd.TRANSOFF_ALIGN_X = ctx.LocAlignment
                            Case PCDLRN.ENUM_AXIS_TYPE.AXIS_Y, PCDLRN.ENUM_AXIS_TYPE.AXIS_GEOSYS
                                ctx.LocCM_AlgnCmd.TRANSOFF_ALIGN_Y = ctx.LocAlignment
                            Case PCDLRN.ENUM_AXIS_TYPE.AXIS_Z, PCDLRN.ENUM_AXIS_TYPE.AXIS_GEOSYS2
                                ctx.LocCM_AlgnCmd.TRANSOFF_ALIGN_Z = ctx.LocAlignment
                        End Select
                    End If

                    If ctx.IsDmisFeature Then
                        Select Case ctx.LocAlignment.AXIS
                            Case PCDLRN.ENUM_AXIS_TYPE.AXIS_X, PCDLRN.ENUM_AXIS_TYPE.AXIS_TRAFO
                                ctx.LocCM_AlgnCmd_DMISFeature.TRANSOFF_ALIGN_X = ctx.LocAlignment
                            Case PCDLRN.ENUM_AXIS_TYPE.AXIS_Y, PCDLRN.ENUM_AXIS_TYPE.AXIS_GEOSYS
                                ctx.LocCM_AlgnCmd_DMISFeature.TRANSOFF_ALIGN_Y = ctx.LocAlignment
                            Case PCDLRN.ENUM_AXIS_TYPE.AXIS_Z, PCDLRN.ENUM_AXIS_TYPE.AXIS_GEOSYS2
                                ctx.LocCM_AlgnCmd_DMISFeature.TRANSOFF_ALIGN_Z = ctx.LocAlignment
                        End Select
                    End If
                    sw.Stop()
                    AddTiming($"{NameOf(ProcessTheAlignmentCommands)}.TRANSOFF_ALIGN ", sw.ElapsedMilliseconds)
                Case PCDLRN.OBTYPE.OB_TRANS_ALGN
                    sw.Restart()

                    ctx.cntTRANS_ALGN += 1
                    ' The null-conditional operator skips recording when no WKS alignment record
                    ' exists, but the counter still counts the command.
                    ctx.LocCM_AlgnCmd?.ListTransAlignments.Add(ctx.Cmd)

                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)
                    sw.Stop()
                    AddTiming($"{NameOf(ProcessTheAlignmentCommands)}.TRANS_ALIGN ", sw.ElapsedMilliseconds)
                Case PCDLRN.OBTYPE.OB_ROT_OFFSET
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)
                    ctx.ListOfRotateOffsetAlignmentCmd.Add(ctx.Cmd.AlignmentCommand)

                Case PCDLRN.OBTYPE.OB_ROT_ALGN, PCDLRN.OBTYPE.OB_ROT_ALGN_SWING
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)
                Case PCDLRN.OBTYPE.OB_TARGET
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)
                Case PCDLRN.OBTYPE.OB_TRAFO
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)
                Case PCDLRN.OBTYPE.OB_SCALING
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)
                Case PCDLRN.OBTYPE.OB_MIRROR
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)
                Case PCDLRN.OBTYPE.OB_LOCAL_TRAFO
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Add(ctx.Cmd)
                ' `GEOSYS`, `GEOSYS2` and scalar values do nothing and, unlike the `Else` branch,
                ' leave the partial lists intact.
                Case PCDLRN.OBTYPE.OB_GEOSYS
                Case PCDLRN.OBTYPE.OB_GEOSYS2
                Case PCDLRN.OBTYPE.OB_SCALAR_VAL 'SPDiv32(OB_SCALAR_VAL)
                    Exit Select
                Case Else
                    sw.Restart()

                    ' An unlisted alignment type is also announced to the user by name. In every
                    ' case the partial lists are cleared.
                    If ctx.Cmd.IsAlignment Then
                        Dim SUnknownAlignment As String = CType([Enum].Parse(GetType(PCDLRN.OBTYPE), CStr(ctx.Cmd.Type)), PCDLRN.OBTYPE).ToString
                        Confirm($"Unsupported Alignment: {SUnknownAlignment}", $"Module_ChangeManagerCompare - Einlesen Messprogramm()")
                    End If
                    ctx.ListOfTransOffsetAlignmentCmd.Clear()
                    ctx.ListOfRotateOffsetAlignmentCmd.Clear()
                    ctx.ListOfCommandsThatBelongsToOnePCDAlignment.Clear()
                    sw.Stop()
                    AddTiming($"{NameOf(ProcessTheAlignmentCommands)}.Else", sw.ElapsedMilliseconds)
            End Select
            swTotal.Stop()
            AddTiming($"{NameOf(ProcessTheAlignmentCommands)}.Total", swTotal.ElapsedMilliseconds)
        Catch ex As Exception
            ShowError(ex.Message, $"{ConstClassName} - {NameOf(ProcessTheAlignmentCommands)}")
        End Try
    End Sub
    ''' <summary>
    ''' Adds `ms` to the key's running total, creating the key on first use. The lock makes this
    ''' safe when several threads share one instance.
    ''' </summary>
    Private Sub AddTiming(key As String, ms As Long)
        SyncLock TimingsLock
            If Timings.ContainsKey(key) Then
                Timings(key) += ms
            Else
                Timings.Add(key, ms)
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Finds the translation offsets in the alignment group that belong to the last processed
    ''' feature and stores them on its `CM_VWFeatureInPCD`. It returns False only for a Nothing
    ''' feature or after an exception; a duplicate axis makes `Dictionary.Add` throw and lands
    ''' there.
    ''' </summary>
    Private Function AssignAlignmentToVWFeature(_PCDAlignment As PCDCommandClass, _LastProcessedVWFeature As ClsVWFeature) As Boolean
        Dim rValue As Boolean = False
        Try

            If _LastProcessedVWFeature Is Nothing Then
                Return False
            End If
            Dim oDictionaryTransoffsets As New Dictionary(Of PCDLRN.ENUM_AXIS_TYPE, String)
            Dim oDictionaryChangeManagerTransOffsetCmds As New Dictionary(Of PCDLRN.ENUM_AXIS_TYPE, ChangeManager_TransOffset_AlignCmd)
            Dim LocChangeManager_TransOffset_AlignCmd As ChangeManager_TransOffset_AlignCmd = Nothing
            Dim FeatureStringID As String = String.Empty
            For Each CMD In _PCDAlignment
                Dim alignmentCommand = CMD.AlignmentCommand
                Select Case CMD.Type
                    Case PCDLRN.OBTYPE.OB_TRANS_ALGN
                        ' A translation alignment marks its axis when it names the feature
                        ' directly, or names a feature whose inputs lead back to it. Its offsets
                        ' are then taken on that axis.
                        FeatureStringID = alignmentCommand.FeatID
                        If String.Equals(FeatureStringID, _LastProcessedVWFeature.ID) Then
                            oDictionaryTransoffsets.Add(alignmentCommand.AXIS, FeatureStringID)
                        Else
                            Dim ListOfReferencedFeatures As New List(Of String) From {FeatureStringID}
                            ' The loop variable is pointed at the named feature's command, used
                            ' only to reach the commands collection in the search.
                            CMD = CType(CMD.Parent, PCDLRN.Commands).Item(FeatureStringID)

                            If Find_IsPreviousVWFeatureInPPReferenced(CMD, ListOfReferencedFeatures, _LastProcessedVWFeature.ID) Then
                                oDictionaryTransoffsets.Add(alignmentCommand.AXIS, FeatureStringID)
                            End If
                        End If
                    Case PCDLRN.OBTYPE.OB_TRANS_OFFSET
                        ' Only offsets on an axis marked earlier in the group are wrapped. An
                        ' offset placed before its translation alignment is skipped.
                        If oDictionaryTransoffsets.ContainsKey(alignmentCommand.AXIS) Then
                            LocChangeManager_TransOffset_AlignCmd = New ChangeManager_TransOffset_AlignCmd With {.TRANSOFF_ALIGN = CMD}

                            oDictionaryChangeManagerTransOffsetCmds.Add(alignmentCommand.AXIS, LocChangeManager_TransOffset_AlignCmd)
                        End If
                    Case Else
                End Select
            Next

            ' The first offset creates the feature's offset collection from the whole dictionary.
            ' Each further entry adds a record built from the group.
            For Each kvPair In oDictionaryChangeManagerTransOffsetCmds
                If _LastProcessedVWFeature.CM_VWFeatureInPCD IsNot Nothing Then
                    If _LastProcessedVWFeature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint Is Nothing Then
                        _LastProcessedVWFeature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint = New ChangeManager_TransOffset_AlignCmds(_PCDAlignment, _LastProcessedVWFeature.CM_VWFeatureInPCD, oDictionaryChangeManagerTransOffsetCmds)
                    Else
                        LocChangeManager_TransOffset_AlignCmd = New ChangeManager_TransOffset_AlignCmd(_PCDAlignment, _LastProcessedVWFeature.CM_VWFeatureInPCD)
                        _LastProcessedVWFeature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint.Add(LocChangeManager_TransOffset_AlignCmd)
                    End If
                    LocChangeManager_TransOffset_AlignCmd = Nothing
                End If
            Next
            ' Runs after the loop with an offset object the loop has not stored, if any.
            If LocChangeManager_TransOffset_AlignCmd IsNot Nothing AndAlso _LastProcessedVWFeature.CM_VWFeatureInPCD IsNot Nothing Then
                If _LastProcessedVWFeature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint Is Nothing Then
                    _LastProcessedVWFeature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint = New ChangeManager_TransOffset_AlignCmds(_PCDAlignment, _LastProcessedVWFeature.CM_VWFeatureInPCD, oDictionaryChangeManagerTransOffsetCmds)
                Else
                    _LastProcessedVWFeature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint.Add(LocChangeManager_TransOffset_AlignCmd)
                End If
            End If

            rValue = True

        Catch ex As Exception
            ShowError(ex.Message, $"ClsAnalysiereMessprogramm - {NameOf(AssignAlignmentToVWFeature)}")
        End Try
        Return rValue
    End Function

    ''' <summary>
    ''' Searches the feature input graph for `_LastProcessedVWFeatureID`. Each listed feature's
    ''' inputs 1 to 5 are checked, stopping at the first empty one, and the inputs found become the
    ''' next level, searched recursively. For example, with last feature "P1" and the list {"L1"},
    ''' where L1 has inputs "P0" and "P1", the first level already returns True. `Cmd` only supplies
    ''' the commands collection through `Parent`.
    ''' </summary>
    Private Function Find_IsPreviousVWFeatureInPPReferenced(Cmd As PCDLRN.Command, ByRef _RefFeatureList As List(Of String), _LastProcessedVWFeatureID As String) As Boolean
        Dim rValue As Boolean = False
        Try
            Dim CommandsInPP As PCDLRN.Commands = Cmd.Parent
            Dim ReferenzFeaturesIDList2SearchFor As New List(Of String)

            Dim ProcessedFeatureIDList As New List(Of String)
            Dim ListOfReferencedFeatureIDOfCurrentlyProcessedFeature As New List(Of String)

            ' An empty list ends the search with False.
            If _RefFeatureList.Count = 0 Then
                Return False
            End If

            For Each sFeat In _RefFeatureList
                ReferenzFeaturesIDList2SearchFor.Add(sFeat)
            Next



            For Each FeatureIDToBeProcessed In ReferenzFeaturesIDList2SearchFor
                ProcessedFeatureIDList.Add(FeatureIDToBeProcessed)
                Dim CmdFeature As PCDLRN.Command = CommandsInPP.Item(FeatureIDToBeProcessed)

                ' IDs that are not feature commands are skipped, so their inputs are not followed.
                If CmdFeature IsNot Nothing AndAlso CmdFeature.IsFeature Then
                    Dim FeatureCommand = CmdFeature.FeatureCommand

                    If FeatureCommand IsNot Nothing Then
                        For FeatureInputIndex = 1 To 5

                            Dim sInputFeatureID As String = FeatureCommand.GetInputID(FeatureInputIndex)
                            If String.IsNullOrEmpty(sInputFeatureID) Then
                                Exit For
                            End If
                            If String.Equals(sInputFeatureID, _LastProcessedVWFeatureID) Then
                                Return True
                            End If

                            ListOfReferencedFeatureIDOfCurrentlyProcessedFeature.Add(sInputFeatureID)
                        Next
                    End If
                End If
            Next

            ' Leaves only the newly found inputs as the next level to search.
            For Each SFeatureID In ProcessedFeatureIDList

                ReferenzFeaturesIDList2SearchFor.Remove(SFeatureID)
            Next

            For Each SFeatureID In ListOfReferencedFeatureIDOfCurrentlyProcessedFeature

                ReferenzFeaturesIDList2SearchFor.Add(SFeatureID)
            Next

            ' Each next-level ID starts a recursive call with the same shared list, and the first
            ' True ends the whole search.
            For Each SFeatureID In ReferenzFeaturesIDList2SearchFor

                Cmd = CommandsInPP.Item(SFeatureID)
                If Find_IsPreviousVWFeatureInPPReferenced(Cmd, ReferenzFeaturesIDList2SearchFor, _LastProcessedVWFeatureID) Then
                    Return True
                End If
            Next


        Catch ex As Exception
            ShowError(ex.Message, $"ClsAnalysiereMessprogramm - {NameOf(Find_IsPreviousVWFeatureInPPReferenced)}")
        End Try
        Return rValue

    End Function
End Class
