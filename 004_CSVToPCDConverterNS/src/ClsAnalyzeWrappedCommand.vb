' Analyses the commands of a PCDLRN measurement program one at a time as a caller walks the
' program. It sorts them into feature groups, dimension and trace-field bundles, comment lists and
' the presenter's feature collections. Most methods take the current command plus accumulators and
' flags passed ByRef, so the caller owns the state between calls: CollectFeatures opens a hit
' group that CollectMoves and a later SCAN command extend and close, ProcessIsDimensionCommands
' opens a location dimension that ProcessEndOfIsLocationDimensionInProgress finishes at the first
' non-dimension command, and CollectDimensionsWithTraceFields buffers a dimension until a later
' ordinary command flushes it. Failures are caught inside each method and shown through the dialog
' service rather than thrown. Option Compare Text makes the = operator and Select Case string
' tests in this file case-insensitive.
Option Compare Text

Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices
Imports CSVToPCDConverter_NS.ViewModel

Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.PCDWrapper.ClsCommandWrapper
Imports Common.PCDWrapper.SharedClasses

Imports PCDLRN

''' <summary>
''' Holds the command wrapper and presenter given at construction; several instance methods read the
''' company setting through them to choose company-specific handling, while the Shared methods work
''' only on their arguments.
''' </summary>
Public Class ClsAnalyzeWrappedCommand
    ''' <summary>
    ''' Prefix for most error-dialog captions, giving captions of the form "ClsAnalyzeWrappedCommand
    ''' - &lt;method name&gt;".
    ''' </summary>
    Private Const ConstClassName As String = NameOf(ClsAnalyzeWrappedCommand)
    ''' <summary>
    ''' Wrapper passed to the constructor; CollectMoves, ProcessReadPointAndOthers and
    ''' ProcessIsDimensionCommands read this field rather than only their own arguments, so their
    ''' result also depends on which wrapper this instance was built with.
    ''' </summary>
    Private ReadOnly WCmd As Common.PCDWrapper.ClsCommandWrapper
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    ''' <summary>
    ''' Read once in the constructor, so a later reassignment of VM_CSVSettings.CSVSettings is not
    ''' seen here, whereas ProcessIsDimensionCommands and ProcessEndOfIsLocationDimensionInProgress
    ''' read VM_CSVSettings.Firma at call time.
    ''' </summary>
    Private ReadOnly CSVSettings As Common.ProcessINSFile.ProcessINSFile.oCSVSettings

    ''' <summary>
    ''' If reading the presenter's settings throws, for example when _CSVFeaturesPresenter is
    ''' Nothing, the error is only shown and the object is still created with CSVSettings left at
    ''' its default; methods that read it then fail inside their own Try blocks.
    ''' </summary>
    Public Sub New(_WCmd As Common.PCDWrapper.ClsCommandWrapper, _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Try
            WCmd = _WCmd
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            CSVSettings = CSVFeaturesPresenter.VM_CSVSettings.CSVSettings
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & "Sub New()"
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Appends _wCmd to the caller's _PCDCommand group; the group itself is not replaced, and if
    ''' _PCDCommand is Nothing the resulting exception is shown in a dialog instead of reaching the
    ''' caller.
    ''' </summary>
    Public Sub AnalysiereWCommand(_wCmd As Common.PCDWrapper.ClsCommandWrapper, ByRef _PCDCommand As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass)
        Try
            Dim CloneCommand As Common.PCDWrapper.ClsCommandWrapper = _wCmd
            _PCDCommand.Add(CloneCommand)
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(AnalysiereWCommand)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Meant to be called from a BackgroundWorker DoWork loop on each iteration: when cancellation
    ''' was requested it sets e.Cancel and returns False so the loop can stop and the completed
    ''' event reports a cancelled run; otherwise it forwards position _i of _iMax to the status bar
    ''' helper and returns True, even if that reporting throws.
    ''' </summary>
    Public Shared Function UpdateProgress(_AsyncWorker As System.ComponentModel.BackgroundWorker, _StatusBarInfo As Common.BasisKlassen.ClsStatusBarInfo, _e As System.ComponentModel.DoWorkEventArgs, _i As Integer, _iMax As Integer) As Boolean
        Dim bOK As Boolean = True
        Try
            If _AsyncWorker.CancellationPending = True Then
                _e.Cancel = True
                bOK = False
                GoTo Weiter
            Else
                _StatusBarInfo.ReportProgressAbsoluteInUpdateInterval(_AsyncWorker, _i, _iMax)
            End If
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(UpdateProgress)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
Weiter:
        Return bOK
    End Function

    ''' <summary>
    ''' Classifies one command while walking the program. DCC, constructed and laser features each
    ''' become a one-command group in ListOfVWFeatureCommands at once; a measured feature opens a
    ''' new MeasuredFeatureCmds group and raises IsHitsCollectionInProgress, later hits (and moves,
    ''' via CollectMoves) append to it, and a SCAN command closes it by appending itself and adding
    ''' the whole group to the list. Feature IDs are mapped to IndexInPP. Returns False only on an
    ''' error or when the user declines to go on past an unsupported feature type.
    ''' </summary>
    Public Shared Function CollectFeatures(wCmd As Common.PCDWrapper.ClsCommandWrapper, ListOfVWFeatureCommands As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandsClass, DictionaryOfFeaturesWithID As Generic.Dictionary(Of String, Integer), IndexInPP As Integer, ByRef IsHitsCollectionInProgress As Boolean, ByRef MeasuredFeatureCmds As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass) As Boolean
        Dim bOK As Boolean = False
        Dim strFunkName As String = ConstClassName & " - " & NameOf(CollectFeatures)
        Try
            ' Only feature commands are grouped here; the SCAN and ES-feature checks further down
            ' run for every command.
            If wCmd.IsFeature Then
                ' Built for every feature but only added to the list in the DCC/constructed/laser
                ' branch and the FEAT_FEATURE case; in the other branches it is discarded.
                Dim PCDFeatureCmd_Temp As New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                PCDFeatureCmd_Temp.Add(wCmd)
                With PCDFeatureCmd_Temp
                    If wCmd.IsDCCFeature OrElse wCmd.IsConstructedFeature OrElse VerifyIf.IsLaserFeature(wCmd) Then
                        ListOfVWFeatureCommands.Add(PCDFeatureCmd_Temp)
                    ElseIf wCmd.IsMeasuredFeature Then
                        IsHitsCollectionInProgress = True
                        MeasuredFeatureCmds = New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                        MeasuredFeatureCmds.Add(wCmd)
                    ElseIf wCmd.IsHit Then
                        MeasuredFeatureCmds.Add(wCmd)
                    Else
                        Select Case wCmd.Type
                            Case PCDLRN.OBTYPE.FEAT_FEATURE
                                ListOfVWFeatureCommands.Add(PCDFeatureCmd_Temp)
                            ' Polar circles are only traced as unsupported, without a prompt, and
                            ' are also kept out of the ID dictionary below.
                            Case PCDLRN.OBTYPE.FEAT_CIRCLE_POLAR
                                ' The numeric Type is implicitly converted to the string
                                ' Enum.Parse takes, and Enum.Parse accepts a numeric string, so
                                ' pcdCmd is the OBTYPE member for that value and its name goes
                                ' into the message.
                                Dim pcdCmd As PCDLRN.OBTYPE = [Enum].Parse(GetType(PCDLRN.OBTYPE), wCmd.Type)
                                Dim strCmd As String = pcdCmd.ToString
                                Trace.WriteLine($"{strFunkName} Not yet supported: {strCmd} ")
                            Case Else
                                Dim pcdCmd As PCDLRN.OBTYPE = [Enum].Parse(GetType(PCDLRN.OBTYPE), wCmd.Type)
                                Dim strCmd As String = pcdCmd.ToString
                                ' Any other feature type asks the user: declining returns False
                                ' without recording the ID, while accepting falls through and
                                ' records the ID like a supported feature.
                                If DialogService.Confirm($"Not yet supported: {strCmd}", strFunkName) = False Then
                                    bOK = False
                                    GoTo Weiter
                                End If
                        End Select
                    End If
                End With
                Dim feattyp As PCDLRN.OBTYPE = wCmd.Type
                ' Maps the feature ID to its position in the program; a duplicate ID makes
                ' Dictionary.Add throw, which the inner Try reports together with the ID before
                ' carrying on, so the first position recorded for an ID is kept.
                If Not String.IsNullOrEmpty(wCmd.ID) AndAlso feattyp <> PCDLRN.OBTYPE.FEAT_CIRCLE_POLAR Then
                    Try
                        DictionaryOfFeaturesWithID.Add(wCmd.ID, IndexInPP)
                    Catch ex As Exception
                        DialogService.ShowError(ex.Message & vbCrLf & vbCrLf & wCmd.ID, strFunkName)
                    End Try
                End If
            End If

            ' SCAN closes the open hit group: the flag is cleared, the scan is appended and the
            ' group is added as one entry. It needs a group opened by an earlier measured feature;
            ' with MeasuredFeatureCmds Nothing the Add throws and the method returns False.
            If wCmd.Type = PCDLRN.OBTYPE.SCAN Then
                IsHitsCollectionInProgress = False
                MeasuredFeatureCmds.Add(wCmd)
                ListOfVWFeatureCommands.Add(MeasuredFeatureCmds)
            End If

            ' Unlike the guarded Add above, a duplicate ID here is not caught locally; it throws
            ' to the outer Catch and the method returns False.
            If VerifyIf.IsESFeatureForVW(wCmd) Then
                DictionaryOfFeaturesWithID.Add(wCmd.ID, IndexInPP)
            End If

            bOK = True
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(CollectFeatures)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
Weiter:
        Return bOK
    End Function

    ''' <summary>
    ''' Routes a move command: while a measured-feature hit group is open
    ''' (IsHitsCollectionInProgress set by CollectFeatures and cleared by SCAN) the move joins that
    ''' group so it stays with its hits, otherwise it becomes its own single-command entry in
    ''' ListOfVWFeatureCommands. Commands that are not moves are ignored and still return True.
    ''' </summary>
    Public Function CollectMoves(_wCmd As Common.PCDWrapper.ClsCommandWrapper, ListOfVWFeatureCommands As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandsClass, ByRef IsHitsCollectionInProgress As Boolean, ByRef MeasuredFeatureCmds As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass) As Boolean
        Dim bOK As Boolean = False
        Try
            If _wCmd.IsMove Then
                If IsHitsCollectionInProgress Then
                    MeasuredFeatureCmds.Add(WCmd)
                Else
                    Dim PCDFeatureCmd_Temp As New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                    PCDFeatureCmd_Temp.Add(_wCmd)
                    Dim PCDFeatureCmd As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass = PCDFeatureCmd_Temp
                    ListOfVWFeatureCommands.Add(PCDFeatureCmd)
                End If

            End If

            bOK = True
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(CollectMoves)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
        Return bOK
    End Function

    Public Function CollectTellerixComments(_wCmd As Common.PCDWrapper.ClsCommandWrapper, ListOfVWFeatureCommands As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandsClass) As Boolean
        Dim bOK As Boolean = False
        Try 'Collect TellerixLines and TellerixComment 
            If CSVSettings.Firma = Common.CommonEnumerations.ENUM_COMPANIES.Tellerix Then
                If _wCmd.IsComment Then
                    Dim PCDComment_Temp As New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                    PCDComment_Temp.Add(_wCmd)
                    With _wCmd.CommentCommand
                        For LineNr As Integer = 1 To 10
                            Dim strLine As String = .GetLine(LineNr)
                            If strLine.StartsWith(SharedStrings.CSVTellerixLineIndicator & " ") Then
                                ' Drops the first seven characters; a matching line shorter than
                                ' that throws ArgumentOutOfRangeException, which the Catch below
                                ' shows, and the method returns False.
                                strLine = strLine.Substring(7).Trim
                                ListOfVWFeatureCommands.ListOfTellerixLines.Add(strLine)
                                ' Lines accumulate across comments, but TellerixComment keeps
                                ' only the last comment that contributed a line.
                                ListOfVWFeatureCommands.TellerixComment = _wCmd
                            Else
                                bOK = True
                                GoTo Weiter
                            End If
                        Next
                    End With
                End If
            End If

            bOK = True
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(CollectTellerixComments)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
Weiter:
        Return bOK
    End Function


    ''' <summary>
    ''' For the single company setting checked first, records feature labels and feature comments. A
    ''' LABEL flow-control command whose ID starts with the feature-label indicator is added once to
    ''' BMWIppFeatureLabelList, and meeting the same label again returns False. A new label also
    ''' becomes the current BMWIppFeatureLabel unless its second underscore-separated part starts
    ''' with IMPORT or HEADER. Comments are read like in CollectTellerixComments, except that lines
    ''' must start with the comment indicator alone, with no trailing space required.
    ''' </summary>
    Public Function CollectBMWIppFeatureLabelAndComments(_wCmd As Common.PCDWrapper.ClsCommandWrapper, ByRef ListOfVWFeatureCommands As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandsClass, ByRef BMWIppFeatureLabelList As Generic.List(Of String)) As Boolean
        Dim bOK As Boolean = True
        Try
            ' Every other company setting returns True at once, so callers can pass every command
            ' through this method.
            If Not CSVSettings.Firma = Common.CommonEnumerations.ENUM_COMPANIES.BMWVagIpp Then
                bOK = True
                GoTo Weiter
            End If

            If _wCmd.IsFlowControl AndAlso _wCmd.Type = PCDLRN.OBTYPE.LABEL Then
                Dim indicator As String = SharedStrings.BMWIppFeatureLabelIndicator
                Dim strLabel As String = _wCmd.ID
                If strLabel.StartsWith(indicator) Then
                    ' List.IndexOf uses the default string equality, which is ordinal and
                    ' case-sensitive and not affected by Option Compare Text, so labels differing
                    ' only in case count as different labels.
                    Dim ln As Integer = BMWIppFeatureLabelList.IndexOf(strLabel)
                    If ln <> -1 Then
                        bOK = False
                        GoTo Weiter
                    Else
                        BMWIppFeatureLabelList.Add(strLabel)
                        ' Example: a label that splits as X_IMPORT_Y gives parts(1) = "IMPORT", so
                        ' it is stored in the list but not made the current label; a label without
                        ' any underscore gives a single part and is not made current either.
                        Dim parts() As String = strLabel.Split("_"c, StringSplitOptions.None)
                        If parts.Length >= 2 AndAlso
           Not parts(1).StartsWith("IMPORT") AndAlso
           Not parts(1).StartsWith("HEADER") Then
                            ListOfVWFeatureCommands.BMWIppFeatureLabel = _wCmd
                        End If
                    End If
                End If
            End If

            ' Comments are checked whether or not a label was seen; as in the other comment
            ' collector, reading stops at the first line without the indicator, at most ten lines
            ' are read, and a matching line under seven characters throws and returns False.
            If _wCmd.IsComment Then
                Dim PCDComment_Temp As New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                PCDComment_Temp.Add(_wCmd)
                With _wCmd.CommentCommand
                    For LineNr As Integer = 1 To 10
                        Dim strLine As String = .GetLine(LineNr)
                        If strLine.StartsWith(SharedStrings.BMWIppFeatureCommentIndicator) Then
                            strLine = strLine.Substring(7).Trim
                            ListOfVWFeatureCommands.ListOfBMWIppFeatureComments.Add(strLine)
                            ListOfVWFeatureCommands.BMWIppFeatureComment = _wCmd
                        Else
                            bOK = True
                            GoTo Weiter
                        End If
                    Next
                End With
            End If

            bOK = True
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(CollectBMWIppFeatureLabelAndComments)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
Weiter:
        Return bOK
    End Function

    ''' <summary>
    ''' Buffers one dimension and its QDAS_FLAG trace fields, then attaches them to the matching
    ''' feature when the next other command arrives. A start-type dimension (start location,
    ''' relative profile, distance, 2D distance) replaces PCDDimension and sets
    ''' IsDimensionCollectionInProgress; the X/Y/Z/D/T/L/RT axis commands that follow are appended
    ''' to it; trace fields whose name contains QDAS_FLAG accumulate in PCDTraceFields. On the first
    ''' command that is neither, the buffered dimension's feature ID is resolved and a
    ''' ChangeManager_DimCmd carrying the buffered trace fields is added to that feature's change
    ''' manager.
    ''' </summary>
    Public Shared Function CollectDimensionsWithTraceFields(_wCmd As Common.PCDWrapper.ClsCommandWrapper, ByRef VWFeaturesFoundInPP As List(Of Common.ProcessINSFile.ProcessINSFile.IVWFeature), ByRef IsDimensionCollectionInProgress As Boolean, ByRef PCDDimension As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass, ByRef PCDTraceFields As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass) As Boolean
        Dim bOK As Boolean = False
        ' Records which branch was running so that the error dialog shows where a failure
        ' happened.
        Dim msg As String = "Unkown"
        Try
            Dim ChangeManagerVWFeature As ChangeManager_VWFeatureInPCD = Nothing
            Dim ChangeManagerDimension As ChangeManager_TraceFieldCmds = Nothing
            If _wCmd.IsDimension Then
                msg = "_wCmd.IsDimension"
                Select Case _wCmd.Type
                    ' Start-type dimensions hit this empty Case and fall to the code after End
                    ' Select, which opens a new buffer; axis components join the current buffer
                    ' and leave at once, and any other dimension type is ignored.
                    Case PCDLRN.OBTYPE.DIMENSION_START_LOCATION, PCDLRN.OBTYPE.DIM_PROFILE_REL, PCDLRN.OBTYPE.DIM_DISTANCE, PCDLRN.OBTYPE.DIM_2D_DISTANCE
                    Case PCDLRN.OBTYPE.DIMENSION_X_LOCATION, PCDLRN.OBTYPE.DIMENSION_Y_LOCATION, PCDLRN.OBTYPE.DIMENSION_Z_LOCATION, PCDLRN.OBTYPE.DIMENSION_D_LOCATION, PCDLRN.OBTYPE.DIMENSION_T_LOCATION, PCDLRN.OBTYPE.DIMENSION_L_LOCATION, PCDLRN.OBTYPE.DIMENSION_RT_LOCATION
                        ' An axis component arriving while PCDDimension is Nothing makes this Add
                        ' throw, and the error is shown together with msg.
                        PCDDimension.Add(_wCmd.Cmd)
                        ' Weiter sits before bOK = True inside the Try, so these early exits still
                        ' return True.
                        GoTo Weiter
                    Case Else
                        GoTo Weiter
                End Select
                ' Starting a new dimension replaces the buffer even while one is still in
                ' progress; a buffered dimension is only handed to a feature in the Else branch,
                ' which runs on a command that is neither a dimension nor a trace field.
                PCDDimension = New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                With PCDDimension
                    .Add(_wCmd.Cmd)
                End With
                IsDimensionCollectionInProgress = True

            ElseIf _wCmd.IsTraceField Then
                msg = "_wCmd.IsTraceField"
                ' String.Contains is ordinal and case-sensitive; trace fields with other names are
                ' dropped, and the buffer is created on the first QDAS_FLAG field after it was
                ' last set to Nothing.
                If _wCmd.TraceFieldCommand.Name.Contains("QDAS_FLAG") Then
                    If PCDTraceFields Is Nothing Then
                        PCDTraceFields = New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                    End If
                    PCDTraceFields.Add(_wCmd.Cmd)
                End If
            Else
                msg = "Else"
                ' Only the first ordinary command after a dimension flushes it; the flag is
                ' cleared before the lookup, so if no feature is found the buffered dimension is
                ' not tried again.
                If IsDimensionCollectionInProgress Then
                    msg &= vbCrLf & "IsDimensionCollectionInProgress"
                    IsDimensionCollectionInProgress = False

                    Dim PCDDimensionCmd As PCDLRN.DimensionCmd = Nothing
                    Dim strFeatureID As String = String.Empty
                    Dim VWFeatureInPP As ClsVWFeature = Nothing
                    If PCDDimension IsNot Nothing Then
                        ' Item(0) is the start-type command that opened the buffer; its Feat1 and
                        ' parent command list give the ID of the feature the dimension refers to.
                        PCDDimensionCmd = PCDDimension.Item(0).DimensionCommand
                        strFeatureID = ClsGiveMe.FeatureIDFromDimensionRefID(PCDDimensionCmd.Feat1, PCDDimensionCmd.Parent)
                        Try
                            ' List.Find returns the first feature whose ID matches ordinally, or
                            ' Nothing; the result is narrowed to ClsVWFeature, and if that
                            ' conversion throws, the inner Catch only traces the message and
                            ' VWFeatureInPP stays Nothing.
                            VWFeatureInPP = VWFeaturesFoundInPP.Find(Function(VWFeatureOfInterest As IVWFeature) String.Equals(VWFeatureOfInterest.ID, strFeatureID))
                        Catch ex As Exception
                            Trace.WriteLine(ex.Message & " " & strFeatureID)
                        End Try
                    Else
                        msg &= vbCrLf & "PCDDimension Is Nothing"
                    End If

                    ' Without a matching feature or change manager the trace-field buffer is left
                    ' as it is, so later QDAS_FLAG fields keep adding to it until a flush
                    ' succeeds.
                    If Not VWFeatureInPP Is Nothing Then
                        msg &= vbCrLf & "VWFeatureInPP IsNot Nothing"
                        ChangeManagerVWFeature = VWFeatureInPP.CM_VWFeatureInPCD
                        If ChangeManagerVWFeature IsNot Nothing Then
                            'Add the dimension
                            ChangeManagerDimension = ChangeManagerVWFeature.CM_TraceFieldCmds
                            Dim ChangeManager_DimCmds = ChangeManagerVWFeature.CM_DimCmds
                            Dim ChangeManager_DimCmd = New ChangeManager_DimCmd(PCDDimension, ChangeManagerVWFeature, ChangeManager_DimCmds)
                            'Add the Trace fields
                            If PCDTraceFields IsNot Nothing Then
                                ' Every buffered trace field is attached to this dimension, and
                                ' those that VerifyIf.IsLanromexTracefieldCmd accepts are also
                                ' added to the feature's trace-field change manager as
                                ' ClsKFieldsPerFeature entries.
                                For Each TraceFieldCmd As PCDLRN.Command In PCDTraceFields
                                    Dim strCmd As String = String.Empty
                                    If VerifyIf.IsLanromexTracefieldCmd(TraceFieldCmd, strCmd) Then
                                        Dim KFieldsPerFeature = New ClsKFieldsPerFeature(TraceFieldCmd)
                                        ChangeManagerDimension.Add(KFieldsPerFeature)
                                    End If
                                    If ChangeManager_DimCmd.TraceFields Is Nothing Then
                                        ChangeManager_DimCmd.TraceFields = New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                                    End If
                                    ChangeManager_DimCmd.TraceFields.Add(TraceFieldCmd)
                                Next

                                ' The buffer is cleared and then set to Nothing, so the next
                                ' QDAS_FLAG trace field starts a fresh collection.
                                PCDTraceFields.Clear()
                            End If
                            ChangeManager_DimCmds.Add(ChangeManager_DimCmd)
                            PCDTraceFields = Nothing
                        End If
                    End If

                End If
            End If
Weiter:
            bOK = True
        Catch ex As Exception
            Dim strTitle As String = $"{ConstClassName} - {NameOf(CollectDimensionsWithTraceFields)}"
            PresenterServices.DialogService.ShowError(ex.Message & vbCrLf & vbCrLf & msg, strTitle)
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Keeps a running list of consecutive report comments: a comment of type R_C is appended, and
    ''' any other command, including other comment types, empties the list. The list therefore holds
    ''' the report comments directly before the current command, so a caller that needs them for a
    ''' command, as ProcessIsDimensionCommands does for distance dimensions, must read them before
    ''' passing that command here.
    ''' </summary>
    Public Shared Function CollectReportComments(_wCmd As Common.PCDWrapper.ClsCommandWrapper, ListOfReportCommentCommands As List(Of PCDLRN.Comment)) As Boolean
        Dim bOK As Boolean = False
        Try
            If _wCmd.IsComment Then
                ' The Match toggle value is shifted down by one before comparing with
                ' ENUM_PCD_COMMENT_TYPES; for example, a toggle value of 3 is compared as member
                ' value 2.
                Dim CommentType As PCDLRN.ENUM_PCD_COMMENT_TYPES = _wCmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.Match, 1) - 1
                If CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.R_C Then
                    ListOfReportCommentCommands.Add(_wCmd.CommentCommand)
                    bOK = True
                    GoTo Weiter
                End If
            End If

            ListOfReportCommentCommands.Clear()
            bOK = True
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(CollectReportComments)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
Weiter:
        Return bOK
    End Function

    ''' <summary>
    ''' Updates per-command state for the label-driven analysis: POSITION_NEUTRAL creates a new
    ''' positive-reporting object from Cmd, FEAT_FEATURE becomes ReadPoint only while
    ''' IsCommandBehindStartLabelAndBeforeFeature is set (ProcessLabelCommands sets it on a start
    ''' label), and WPL_ROT sets CurrentWorkplane from an Enum toggle. The type comes from _wCmd but
    ''' the stored objects come from Cmd, so both arguments must describe the same command.
    ''' </summary>
    Public Function ProcessReadPointAndOthers(_wCmd As Common.PCDWrapper.ClsCommandWrapper, ByRef PositiveReporting As Common.ProcessThePPCommands.oPositiveReporting, ByRef Cmd As PCDLRN.Command, ByRef ReadPoint As PCDLRN.Command, ByRef CurrentWorkplane As ENUM_WORKPLANE, ByRef IsCommandBehindStartLabelAndBeforeFeature As Boolean) As Boolean
        Dim bOK As Boolean = False
        Try

            Select Case _wCmd.Type
                Case PCDLRN.OBTYPE.POSITION_NEUTRAL
                    PositiveReporting = New Common.ProcessThePPCommands.oPositiveReporting(Cmd)
                Case PCDLRN.OBTYPE.FEAT_FEATURE
                    If IsCommandBehindStartLabelAndBeforeFeature Then
                        ReadPoint = Cmd
                    End If
                Case PCDLRN.OBTYPE.WPL_ROT
                    CurrentWorkplane = WCmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.[Enum], 0)
                Case PCDLRN.OBTYPE.WPL_NEW
                Case PCDLRN.OBTYPE.WPL_SHIFTZ
            End Select

            bOK = True

        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(CollectReportComments)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Handles one dimension command. DIMENSION_START_LOCATION starts a new location-dimension
    ''' change manager and sets IsLocationDimensionInProcess; the axis and roundness commands that
    ''' follow fill its tolerances and command slots until ProcessEndOfIsLocationDimensionInProgress
    ''' closes it. Relative profiles go to ProcessCmd.ProfileDimensionCommand. Distance dimensions
    ''' go through ProcessCmd and a company-specific handler, and, if those did not find the start
    ''' and end features, through an ID pattern that makes the dimension a distance-dimension update
    ''' candidate.
    ''' </summary>
    Public Sub ProcessIsDimensionCommands(cmd As PCDLRN.Command, Cmds As Commands, ByRef iIndexStartLocation As Integer, iCmdCount As Integer, ByRef IsLocationDimensionInProcess As Boolean, PositiveReporting As Common.ProcessThePPCommands.oPositiveReporting, ByRef LocCM_DimCmd As Common.ProcessINSFile.ProcessINSFile.ChangeManager_LocationDimensionCommand, i_CounterFeatureAndOPRInPP As Integer, ProcessCmd As ClsProcessCmd, ByRef LocCM_DistanceDimCmd As Common.ProcessINSFile.ProcessINSFile.ChangeManager_DistanceDimensionCommand, ByRef ListOfReportCommentCommands As List(Of Comment), CurrentWorkplane As Common.ProcessINSFile.ProcessINSFile.ENUM_WORKPLANE, ByRef ListOfVWFeatureCommands As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandsClass, ByRef PCDCommand As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass, regexVWMPDistance As Regex)
        Try
            If cmd.IsDimension = False Then
                GoTo Weiter
            End If

            Select Case cmd.Type
                Case PCDLRN.OBTYPE.DIMENSION_START_LOCATION 'LocationDimension Start
                    ' iCmdCount is the caller's current position, stored to mark where the
                    ' location dimension began.
                    iIndexStartLocation = iCmdCount
                    IsLocationDimensionInProcess = True
                    Dim LocationDimensionCmd = cmd.DimensionCommand
                    ' The change manager is keyed by WCmd.Uid, which
                    ' ProcessEndOfIsLocationDimensionInProgress later passes to FindByUniqueID to
                    ' walk back to the comments before the dimension.
                    LocCM_DimCmd = New ChangeManager_LocationDimensionCommand(WCmd.Uid, PositiveReporting) With {.DIMENSION_START_LOCATION = LocationDimensionCmd}

                Case PCDLRN.OBTYPE.DIMENSION_X_LOCATION 'LocationDimension X Location
                    Dim xDim = cmd.DimensionCommand
                    ' The lower tolerance is stored negated, so Plus 0.5 and Minus 0.3 give UpTol
                    ' 0.5 and LoTol -0.3; an axis command with LocCM_DimCmd still Nothing throws,
                    ' and the error is shown.
                    LocCM_DimCmd.X_UpTol = xDim.Plus
                    LocCM_DimCmd.X_LoTol = -xDim.Minus
                    LocCM_DimCmd.DIMENSION_X_LOCATION = xDim

                Case PCDLRN.OBTYPE.DIMENSION_Y_LOCATION 'LocationDimension Y Location
                    Dim yDim = cmd.DimensionCommand
                    LocCM_DimCmd.Y_UpTol = yDim.Plus
                    LocCM_DimCmd.Y_LoTol = -yDim.Minus
                    LocCM_DimCmd.DIMENSION_Y_LOCATION = yDim

                Case PCDLRN.OBTYPE.DIMENSION_Z_LOCATION 'LocationDimension Z Location
                    Dim zDim = cmd.DimensionCommand
                    LocCM_DimCmd.Z_UpTol = zDim.Plus
                    LocCM_DimCmd.Z_LoTol = -zDim.Minus
                    LocCM_DimCmd.DIMENSION_Z_LOCATION = zDim


                Case PCDLRN.OBTYPE.DIMENSION_T_LOCATION 'LocationDimension RT Location
                    Dim rtDim = cmd.DimensionCommand
                    LocCM_DimCmd.RT_UpTol = rtDim.Plus
                    LocCM_DimCmd.RT_LoTol = -rtDim.Minus
                    LocCM_DimCmd.DIMENSION_T_LOCATION = rtDim

                Case PCDLRN.OBTYPE.DIMENSION_RT_LOCATION 'LocationDimension RT Location
                    Dim rtDim = cmd.DimensionCommand
                    LocCM_DimCmd.RT_UpTol = rtDim.Plus
                    LocCM_DimCmd.RT_LoTol = -rtDim.Minus
                    LocCM_DimCmd.DIMENSION_RT_LOCATION = rtDim

                Case PCDLRN.OBTYPE.DIMENSION_D_LOCATION 'LocationDimension D Location
                    Dim dDim = cmd.DimensionCommand
                    LocCM_DimCmd.D_UpTol = dDim.Plus
                    LocCM_DimCmd.D_LoTol = -dDim.Minus
                    LocCM_DimCmd.DIMENSION_D_LOCATION = dDim

                Case PCDLRN.OBTYPE.DIMENSION_L_LOCATION 'LocationDimension L Location
                    Dim lDim = cmd.DimensionCommand
                    LocCM_DimCmd.L_UpTol = lDim.Plus
                    LocCM_DimCmd.L_LoTol = -lDim.Minus
                    LocCM_DimCmd.DIMENSION_L_LOCATION = lDim

                ' Roundness writes into the same location change manager as the axis commands,
                ' with the same negated lower tolerance.
                Case PCDLRN.OBTYPE.VC_ROUNDNESS
                    Dim RoundnessDimension = cmd.DimensionCommand
                    LocCM_DimCmd.RN_UpTol = RoundnessDimension.Plus
                    LocCM_DimCmd.RN_LoTol = -RoundnessDimension.Minus
                    LocCM_DimCmd.DIMENSION_ROUNDNESS_LOCATION = RoundnessDimension

                Case PCDLRN.OBTYPE.DIM_PROFILE_REL

                    Dim cmd_obj As New ChangeManager_ProfileDimensionCommand(cmd)

                    ' Profile dimensions are wrapped and passed on together with the presenter; no
                    ' location-dimension state changes here.
                    ProcessCmd.ProfileDimensionCommand(CSVFeaturesPresenter, cmd_obj)
                Case PCDLRN.OBTYPE.DIM_DISTANCE, PCDLRN.OBTYPE.DIM_2D_DISTANCE

                    Dim DistanceDimensionStartAndEndFeaturesFound = False
                    Dim VWFeature As ClsVWFeature = Nothing
                    ' ProcessCmd.DimensionCommand runs for every distance dimension before the
                    ' company switch; the Lanromex case and company settings not listed do no
                    ' extra work, leaving the ID pattern below to decide.
                    ProcessCmd.DimensionCommand(cmd, i_CounterFeatureAndOPRInPP)
                    Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                        Case Common.CommonEnumerations.ENUM_COMPANIES.Lanromex
                        Case Common.CommonEnumerations.ENUM_COMPANIES.Evlelix
                            DistanceDimensionStartAndEndFeaturesFound = ProcessCmd.DimensionCommandEvlelix(cmd,
                                                                                                           Cmds,
                                                                                                           i_CounterFeatureAndOPRInPP, LocCM_DistanceDimCmd, ListOfReportCommentCommands, CurrentWorkplane, VWFeature, ListOfVWFeatureCommands, PCDCommand)

                        Case Common.CommonEnumerations.ENUM_COMPANIES.BMWVagIpp
                            DistanceDimensionStartAndEndFeaturesFound = ProcessCmd.DistanceDimensionCommandBMW(cmd, Cmds, i_CounterFeatureAndOPRInPP, LocCM_DistanceDimCmd, ListOfReportCommentCommands, CurrentWorkplane, VWFeature, ListOfVWFeatureCommands, PCDCommand)
                        Case Else
                    End Select
                    ' When a company handler found the start and end features it has done all the
                    ' work, so the pattern path is skipped.
                    If DistanceDimensionStartAndEndFeaturesFound = True Then
                        GoTo Weiter
                    End If

                    ' Only an ID with exactly one match, starting at position 0, counts as a
                    ' distance dimension; the first 14 characters of the match form the feature ID
                    ' and the 15th selects the axis, and any other ID leaves the command
                    ' unhandled.
                    Dim mtchColletionDistance As MatchCollection = regexVWMPDistance.Matches(cmd.ID)
                    If mtchColletionDistance.Count = 1 Then
                        Dim mtch As Match = mtchColletionDistance.Item(0)
                        If mtch.Index = 0 Then
                            Dim DimensionID As String = mtch.Value.Substring(0, 14)
                            ' Report comments gathered just before this command by
                            ' CollectReportComments are copied in so that the T-comment texts can
                            ' be read from them.
                            LocCM_DistanceDimCmd = New ChangeManager_DistanceDimensionCommand(cmd, Cmds, CurrentWorkplane)
                            For Each Comment As PCDLRN.Comment In ListOfReportCommentCommands
                                LocCM_DistanceDimCmd.Comments.Add(Comment)
                            Next
                            LocCM_DistanceDimCmd.Read_TCommentsFromCommentCommands()
                            ' If the presenter already lists a feature with this full command ID,
                            ' it is flagged as found more than once and no update candidate is
                            ' looked up or created here, but the command is still added to
                            ' VWFeaturesInPP below.
                            Dim FirstFeatureCmd As PCDLRN.Command = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.FindByFeatureID(cmd.ID)
                            If FirstFeatureCmd IsNot Nothing Then
                                CSVFeaturesPresenter.FeaturesFoundMoreThanOnce.Add(FirstFeatureCmd)
                            Else
                                ' Candidates are shared per DimensionID, so the X, Y, Z and D
                                ' distance commands of one ID land on the same ClsVWFeature, which
                                ' is created only for the first axis seen.
                                VWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(DimensionID)
                                If VWFeature Is Nothing Then
                                    VWFeature = New ClsVWFeature(cmd)
                                    CSVFeaturesPresenter.UpdateCandidates.Add(VWFeature)
                                    CSVFeaturesPresenter.UpdateCandidatesDictionary.TryAdd(VWFeature.ID, VWFeature)
                                    CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA.Add(VWFeature)
                                    VWFeature.ID = DimensionID
                                    VWFeature.IsDistanceDimension = True
                                    VWFeature.CSVExportCase = ClsVWFeature.ENUM_CSVEXPORTCASE.DMISFeatureWithStartAndEndLabel
                                End If
                            End If
                            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.Add(cmd)
                            DistanceDimensionStartAndEndFeaturesFound = True
                            If DistanceDimensionStartAndEndFeaturesFound AndAlso VWFeature IsNot Nothing Then
                                If VWFeature.ChangeManagerDistanceDimensions Is Nothing Then
                                    VWFeature.ChangeManagerDistanceDimensions = New ChangeManager_DistanceDimensions With {
                                       .ID = DimensionID
                                   }
                                End If
                                ' Select Case on a string follows Option Compare Text, so a
                                ' lowercase letter matches too; for example a match whose 15th
                                ' character is "y" fills DistanceAlongYAxis and DimAxis_Y, and any
                                ' other letter leaves the feature without an axis entry.
                                Select Case mtch.Value.Substring(14, 1)
                                    Case "X"
                                        VWFeature.ChangeManagerDistanceDimensions.DistanceAlongXAxis = LocCM_DistanceDimCmd
                                        VWFeature.IsDimensionX = True
                                        VWFeature.DimAxis_X.UpTol = LocCM_DistanceDimCmd.UpTol
                                        VWFeature.DimAxis_X.LoTol = LocCM_DistanceDimCmd.LoTol
                                    Case "Y"
                                        VWFeature.ChangeManagerDistanceDimensions.DistanceAlongYAxis = LocCM_DistanceDimCmd
                                        VWFeature.IsDimensionY = True
                                        VWFeature.DimAxis_Y.UpTol = LocCM_DistanceDimCmd.UpTol
                                        VWFeature.DimAxis_Y.LoTol = LocCM_DistanceDimCmd.LoTol
                                    Case "Z"
                                        VWFeature.ChangeManagerDistanceDimensions.DistanceAlongZAxis = LocCM_DistanceDimCmd
                                        VWFeature.IsDimensionZ = True
                                        VWFeature.DimAxis_Z.UpTol = LocCM_DistanceDimCmd.UpTol
                                        VWFeature.DimAxis_Z.LoTol = LocCM_DistanceDimCmd.LoTol
                                    Case "D"
                                        VWFeature.ChangeManagerDistanceDimensions.Distance3D = LocCM_DistanceDimCmd
                                        VWFeature.IsDimensionD = True
                                        VWFeature.DimAxis_D.UpTol = LocCM_DistanceDimCmd.UpTol
                                        VWFeature.DimAxis_D.LoTol = LocCM_DistanceDimCmd.LoTol
                                End Select
                            End If
                        End If
                    End If
            End Select ' IsDimension

Weiter:
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(ProcessIsDimensionCommands)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Closes an open location dimension at the first non-dimension command. It walks back up to 20
    ''' commands from the start command, gathering the adjacent run of comments of one type, and
    ''' takes T1 to T3 from them. It then adds the change manager to i_DimensionCommands and copies
    ''' its texts and tolerances onto the matching update-candidate feature.
    ''' IsLocationDimensionInProcess is cleared in either case, but LocCM_DimCmd and LocCM_AlgnCmd
    ''' are set to Nothing only when that feature is found.
    ''' </summary>
    Public Sub ProcessEndOfIsLocationDimensionInProgress(Cmd As PCDLRN.Command, Cmds As Commands, ByRef IsLocationDimensionInProcess As Boolean, ByRef LocCM_DimCmd As Common.ProcessINSFile.ProcessINSFile.ChangeManager_LocationDimensionCommand, ByRef LocCM_AlgnCmd As Common.ProcessINSFile.ProcessINSFile.ChangeManager_AlignmentCommand, ByRef i_DimensionCommands As Common.ProcessINSFile.ProcessINSFile.ChangeManager_LocationDimensionCommands, IsDmisFeature As Boolean)
        Try
            If Cmd.IsDimension = True Then
                GoTo Weiter
            End If

            If IsLocationDimensionInProcess = False Then
                GoTo Weiter
            End If

            Dim CMD_Comment As PCDLRN.Comment = Nothing
            ' Prev is called without using a return value, so refcmd itself moves backwards
            ' through the program and ends on the last command the loop examined.
            Dim refcmd = Cmds.FindByUniqueID(LocCM_DimCmd.Uid.Hi, LocCM_DimCmd.Uid.Lo)
            Dim CommentList As New Generic.List(Of PCDLRN.Comment)
            Dim CommentType As PCDLRN.ENUM_PCD_COMMENT_TYPES = PCDLRN.ENUM_PCD_COMMENT_TYPES.Unknown
            Dim FirstComment As Boolean = True
            ' The walk stops at the first non-comment, at a comment whose Match toggle differs
            ' from the first comment's, or after 20 steps; with the company setting tested below
            ' it stops right after the first comment.
            For icmdC As Integer = 1 To 20
                refcmd.Prev()
                If refcmd.IsComment = True Then
                    If FirstComment Then
                        CommentType = refcmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.Match, 1)
                        FirstComment = False
                    Else
                        Dim NewCommentType As PCDLRN.ENUM_PCD_COMMENT_TYPES = refcmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.Match, 1)
                        If CommentType <> NewCommentType Then
                            Exit For
                        End If
                    End If

                    If LocCM_DimCmd IsNot Nothing Then
                        CommentList.Add(refcmd.CommentCommand)
                        Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                            Case Common.CommonEnumerations.ENUM_COMPANIES.BMWVagIpp
                                Exit For
                            Case Else

                        End Select
                    End If
                Else
                    Exit For
                End If
            Next
            ' Comments were collected nearest first, so reversing restores program order: comments
            ' A then B before the start are collected as B, A and stored as A, B.
            For cmtC As Integer = CommentList.Count - 1 To 0 Step -1
                LocCM_DimCmd.Comments.Add(CommentList.Item(cmtC))
            Next

            If LocCM_DimCmd IsNot Nothing Then
                ' A single comment supplies T1 to T3 from its first three lines; with several
                ' comments, each supplies only its first line.
                If LocCM_DimCmd.Comments.Count = 1 Then
                    CMD_Comment = LocCM_DimCmd.Comments.Item(0)
                    LocCM_DimCmd.T1 = CMD_Comment.GetLine(1)
                    LocCM_DimCmd.T2 = CMD_Comment.GetLine(2)
                    LocCM_DimCmd.T3 = CMD_Comment.GetLine(3)
                    If LocCM_DimCmd IsNot Nothing Then
                        If CSVFeaturesPresenter.VM_CSVSettings.Firma <> Common.CommonEnumerations.ENUM_COMPANIES.BMWVagIpp Then
                            ' With a single comment, refcmd normally ends on that comment: the
                            ' general walk steps one past it to the preceding non-comment, which
                            ' Next undoes, while the other company's walk already stopped on the
                            ' comment.
                            refcmd.Next()
                        End If
                        LocCM_DimCmd.CommentParentCommand = refcmd
                        LocCM_DimCmd.Comment = CMD_Comment
                    End If
                Else


                    If LocCM_DimCmd IsNot Nothing Then
                        ' For DMIS features the last three comments in program order feed T1, T2
                        ' and T3, so with five comments indices 2, 3 and 4 are used; otherwise the
                        ' first three are used, and with only two comments T3 is not set here.
                        If IsDmisFeature Then
                            For i As Integer = LocCM_DimCmd.Comments.Count - 1 To 0 Step -1
                                Select Case i
                                    Case LocCM_DimCmd.Comments.Count - 3
                                        LocCM_DimCmd.T1 = LocCM_DimCmd.Comments.Item(i).GetLine(1)
                                    Case LocCM_DimCmd.Comments.Count - 2
                                        LocCM_DimCmd.T2 = LocCM_DimCmd.Comments.Item(i).GetLine(1)
                                    Case LocCM_DimCmd.Comments.Count - 1
                                        LocCM_DimCmd.T3 = LocCM_DimCmd.Comments.Item(i).GetLine(1)
                                End Select
                            Next
                        Else
                            For Each comment As PCDLRN.Comment In LocCM_DimCmd.Comments
                                Select Case LocCM_DimCmd.Comments.IndexOf(comment)
                                    Case 0
                                        LocCM_DimCmd.T1 = comment.GetLine(1)
                                    Case 1
                                        LocCM_DimCmd.T2 = comment.GetLine(1)
                                    Case 2
                                        LocCM_DimCmd.T3 = comment.GetLine(1)
                                End Select
                            Next
                        End If
                    End If
                End If
            End If
            ' The change manager is added to the collection whether or not a matching feature is
            ' found below.
            i_DimensionCommands.Add(LocCM_DimCmd)
            IsLocationDimensionInProcess = False
            ' The feature ID is resolved from Feat1 and the start command's parent list, the same
            ' way CollectDimensionsWithTraceFields resolves it.
            Dim LocationDimensionID As String = ClsGiveMe.FeatureIDFromDimensionRefID(LocCM_DimCmd.Feat1, LocCM_DimCmd.DIMENSION_START_LOCATION.Parent)

            Dim VWFeature As ClsVWFeature = TryCast(CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(LocationDimensionID), ClsVWFeature)
            If VWFeature IsNot Nothing Then
                Dim CL As New oRefID(LocCM_DimCmd.DIMENSION_START_LOCATION.Parent, VWFeature.ID, PCDLRN.ENUM_FIELD_TYPES.Name, 1)
                VWFeature.PCDCommandsWithReferences.Add(CL)
                ' Every axis tolerance is copied, including axes this dimension never set, which
                ' carry whatever the change manager held for them.
                VWFeature.ChangeManagerLocationDimensionCommands.Add(LocCM_DimCmd)
                VWFeature.T1 = LocCM_DimCmd.T1
                VWFeature.T2 = LocCM_DimCmd.T2
                VWFeature.T3 = LocCM_DimCmd.T3
                VWFeature.DimAxis_X.LoTol = LocCM_DimCmd.X_LoTol
                VWFeature.DimAxis_Y.LoTol = LocCM_DimCmd.Y_LoTol
                VWFeature.DimAxis_Z.LoTol = LocCM_DimCmd.Z_LoTol
                VWFeature.DimAxis_RT.LoTol = LocCM_DimCmd.RT_LoTol
                VWFeature.DimAxis_D.LoTol = LocCM_DimCmd.D_LoTol
                VWFeature.DimAxis_L.LoTol = LocCM_DimCmd.L_LoTol
                VWFeature.DimAxis_X.UpTol = LocCM_DimCmd.X_UpTol
                VWFeature.DimAxis_Y.UpTol = LocCM_DimCmd.Y_UpTol
                VWFeature.DimAxis_Z.UpTol = LocCM_DimCmd.Z_UpTol
                VWFeature.DimAxis_RT.UpTol = LocCM_DimCmd.RT_UpTol
                VWFeature.DimAxis_D.UpTol = LocCM_DimCmd.D_UpTol
                VWFeature.DimAxis_L.UpTol = LocCM_DimCmd.L_UpTol
                LocCM_DimCmd = Nothing
                LocCM_AlgnCmd = Nothing
            End If

Weiter:
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(ProcessEndOfIsLocationDimensionInProgress)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to LABEL commands using four ID patterns. A start label resets per-feature state
    ''' (read point, cone/cylinder/sphere and align-plane commands, DMIS flag, collected moves) and
    ''' marks that the following commands lie after it; a DMIS begin label starts a new command list
    ''' and sets the DMIS flags; a DMIS end label closes that list, looks up the feature by an ID
    ''' cut from the label and runs the flip check. An end label hands the moves collected since the
    ''' last reset to the last processed feature when its strategy is a contour point, then clears
    ''' them.
    ''' </summary>
    Public Sub ProcessLabelCommands(cmd As PCDLRN.Command, regexVWMP_Label_S As Regex, regexVWMP_Label_E As Regex, regexVWMP_DMISFeature_Label_B As Regex, regexVWMP_DMISFeature_Label_E As Regex, ByRef IsCommandBehindStartLabelAndBeforeFeature As Boolean, ByRef ReadPoint As PCDLRN.Command, ByRef cmdAutoConeCylinderSphere As PCDLRN.Command, ByRef cmdAutoAlignPlane As PCDLRN.Command, ByRef IsDmisFeature As Boolean, ByRef LocCM_Moves As Generic.List(Of PCDLRN.Command), ByRef ListOfCommandsForDMISFeature As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass, ByRef IsDMISFeatureELabelNotYetFound As Boolean, ByRef IsFirstAlignmentAfterStartLabelForDMISFeature As Boolean, ByRef LastProcessedVWFeature As ClsVWFeature, VerifyIfIsFipped As ClsVerifyIfIsFlipped)
        Try
            If cmd.Type <> PCDLRN.OBTYPE.LABEL Then
                GoTo Weiter
            End If

            ' Matches(...).Count = 1 needs exactly one match anywhere in the ID, so two matches
            ' count as no match; a start label skips the DMIS checks, but the end-label check
            ' further down runs for every label.
            If regexVWMP_Label_S.Matches(cmd.ID).Count = 1 Then
                IsCommandBehindStartLabelAndBeforeFeature = True
                ReadPoint = Nothing
                cmdAutoConeCylinderSphere = Nothing
                cmdAutoAlignPlane = Nothing
                IsDmisFeature = False

                LocCM_Moves.Clear()
            Else
                If regexVWMP_DMISFeature_Label_B.Matches(cmd.ID).Count = 1 Then
                    ListOfCommandsForDMISFeature = New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                    IsDmisFeature = True
                    IsDMISFeatureELabelNotYetFound = True
                    IsFirstAlignmentAfterStartLabelForDMISFeature = True
                End If

                If regexVWMP_DMISFeature_Label_E.Matches(cmd.ID).Count = 1 Then
                    IsDMISFeatureELabelNotYetFound = False
                    ListOfCommandsForDMISFeature?.Add(cmd)
                    ' Drops two leading and three trailing characters, so a 12-character ID yields
                    ' the 7 characters from index 2; an ID shorter than five characters throws and
                    ' is reported, and the ?.Add above skips when no begin label created the list.
                    Dim FeatureInPP As String = cmd.ID.Substring(2, cmd.ID.Length - 5)
                    Dim VMFeaturesAndOperationsFeatureAndOperation As ViewModel_FeatureAndOperation = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(FeatureInPP)
                    If VMFeaturesAndOperationsFeatureAndOperation IsNot Nothing Then
                        VMFeaturesAndOperationsFeatureAndOperation.VWFeature = CSVFeaturesPresenter.UpdateCandidates.FindByFeatureID(FeatureInPP)
                        VerifyIfIsFipped.IsFeatureFlipped(VMFeaturesAndOperationsFeatureAndOperation)
                    End If
                End If

            End If

            'Get last processed vw feature and get "Kinematische Op(erationen)" to it
            If regexVWMP_Label_E.Matches(cmd.ID).Count = 1 AndAlso LastProcessedVWFeature IsNot Nothing Then
                If LastProcessedVWFeature.CSVFeature IsNot Nothing AndAlso LastProcessedVWFeature.CSVFeature.MST IsNot Nothing Then
                    If VerifyIf.IsVWContourPoint(LastProcessedVWFeature.CSVFeature.MST.StrategyName) Then
                        ' A new list replaces any earlier one on each qualifying end label, so
                        ' only the moves collected since the latest start or end label are kept.
                        LastProcessedVWFeature.ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel = New Generic.List(Of PCDLRN.Command)
                        For Each MovCmd As PCDLRN.Command In LocCM_Moves
                            LastProcessedVWFeature.ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel.Add(MovCmd)
                        Next
                    End If
                End If

                LocCM_Moves.Clear()
            End If

Weiter:
        Catch ex As Exception
            Dim strCaption As String = ConstClassName & " - " & NameOf(ProcessLabelCommands)
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Scans an alignment block for the axes aligned on the last processed feature, either directly
    ''' by ID or through a feature whose inputs lead back to it. Each such axis is paired with a
    ''' later TRANSOFF command on the same axis. The pairs are stored on the feature's change
    ''' manager, and the collection is created on first use. Returns False when there is no feature
    ''' or on an error.
    ''' </summary>
    Private Function AssignAlignmentToVWFeature(_PCDAlignment As Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass, _LastProcessedVWFeature As ClsVWFeature) As Boolean
        Const ConstFunkName As String = NameOf(AssignAlignmentToVWFeature)

        Dim bOK As Boolean = False

        Try
            If _LastProcessedVWFeature Is Nothing Then
                bOK = False
                GoTo Weiter
            End If

            Dim dictAxis As New Generic.Dictionary(Of PCDLRN.ENUM_AXIS_TYPE, String)
            Dim dictAxisAndTransOffAlign As New Generic.Dictionary(Of PCDLRN.ENUM_AXIS_TYPE, ChangeManager_TransOffset_AlignCmd)

            For Each item As PCDLRN.Command In _PCDAlignment
                Dim PCDAlign As PCDLRN.AlignCmnd = item.AlignmentCommand
                Select Case item.Type
                    Case PCDLRN.OBTYPE.ALIGN_FEAT
                        Dim FeatID As String = PCDAlign.FeatID
                        If String.Equals(FeatID, _LastProcessedVWFeature.ID) Then
                            ' dictAxis.Add throws on a second ALIGN_FEAT for the same axis, and
                            ' that exception ends the whole method with False.
                            dictAxis.Add(PCDAlign.AXIS, FeatID)
                        Else
                            Dim RefFeatureList As New List(Of String) From {FeatID}
                            ' item is pointed at the referenced feature command so the recursive
                            ' search below starts from that command's own command list.
                            item = item.Parent.Item(FeatID)
                            If Find_IsPreviousVWFeatureInPPReferenced(item, RefFeatureList, _LastProcessedVWFeature.ID) Then
                                dictAxis.Add(PCDAlign.AXIS, FeatID)
                            End If
                        End If

                    Case PCDLRN.OBTYPE.ALIGN_TRANSOFF
                        ' An axis is paired only if an ALIGN_FEAT for it came earlier in the
                        ' block; a second TRANSOFF on the same axis makes the Add throw and the
                        ' method return False.
                        If dictAxis.ContainsKey(PCDAlign.AXIS) Then
                            Dim cm_tao_Kontoutpoint_Temp As New ChangeManager_TransOffset_AlignCmd With {
            .TRANSOFF_ALIGN = item
            }
                            dictAxisAndTransOffAlign.Add(PCDAlign.AXIS, cm_tao_Kontoutpoint_Temp)
                        End If
                End Select
            Next

            'Stores the last processed VWFeature in the Dictionary
            For Each kvp As Generic.KeyValuePair(Of PCDLRN.ENUM_AXIS_TYPE, ChangeManager_TransOffset_AlignCmd) In dictAxisAndTransOffAlign
                ' On the first pass with no existing collection, it is created from the whole
                ' dictionary, and every later pass adds one more entry built from the whole
                ' alignment block; with two axes found and no prior collection, it is created once
                ' and gets one extra entry.
                If _LastProcessedVWFeature.CM_VWFeatureInPCD Is Nothing Then
                    Continue For
                End If
                If _LastProcessedVWFeature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint Is Nothing Then
                    _LastProcessedVWFeature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint = New ChangeManager_TransOffset_AlignCmds(_PCDAlignment, _LastProcessedVWFeature.CM_VWFeatureInPCD, dictAxisAndTransOffAlign)
                Else
                    Dim ChangeManagerAlignmentKontourpunkte As New ChangeManager_TransOffset_AlignCmd(_PCDAlignment, _LastProcessedVWFeature.CM_VWFeatureInPCD)
                    _LastProcessedVWFeature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint.Add(ChangeManagerAlignmentKontourpunkte)
                End If
            Next

            bOK = True
        Catch ex As Exception
            Dim strFuncName As String = $"{NameOf(ClsAnalysiereMessprogramm)} - {ConstFunkName}"
            PresenterServices.DialogService.ShowError(ex.Message, strFuncName)
        End Try

Weiter:
        Return bOK
    End Function

    ''' <summary>
    ''' Searches the input-feature graph for _LastProcessedVWFeatureID: each ID in _RefFeatureList
    ''' is looked up in the parent command list, and that feature's input IDs are compared with the
    ''' target. If none match, it recurses with the newly found inputs and returns True on the first
    ''' hit. Example: list {A}, A has inputs B and C, B has the target as input; the first level
    ''' finds no match and collects B, C, and a recursive call then finds the target among B's
    ''' inputs.
    ''' </summary>
    Private Function Find_IsPreviousVWFeatureInPPReferenced(Cmd As PCDLRN.Command, ByRef _RefFeatureList As List(Of String), _LastProcessedVWFeatureID As String) As Boolean
        Dim bOk As Boolean = False

        Try
            Dim cmds As PCDLRN.Commands = Cmd.Parent
            Dim FoundInputFeatureList As New List(Of String)
            Dim alreadyReferencedFeatureList As New List(Of String)
            Dim newReferencedFeatureList As New List(Of String)

            ' An empty list ends the recursion with False.
            If _RefFeatureList.Count = 0 Then
                bOk = False
                GoTo Weiter
            End If

            For Each RefID As String In _RefFeatureList
                FoundInputFeatureList.Add(RefID)
            Next

            For Each RefID As String In FoundInputFeatureList
                alreadyReferencedFeatureList.Add(RefID)
                Dim CheckCommand As PCDLRN.Command = cmds.Item(RefID)
                If CheckCommand IsNot Nothing AndAlso CheckCommand.IsFeature Then
                    Dim FeatureCommand As PCDLRN.FeatCmd = CheckCommand.FeatureCommand
                    If FeatureCommand IsNot Nothing Then
                        For Index As Integer = 1 To 5
                            Dim NewReferenceID As String = FeatureCommand.GetInputID(Index)
                            ' Input IDs are read from index 1, and the first empty one ends that
                            ' feature's list, so at most five inputs per feature are followed.
                            If String.IsNullOrEmpty(NewReferenceID) Then Exit For
                            If String.Equals(NewReferenceID, _LastProcessedVWFeatureID) Then
                                bOk = True
                                GoTo Weiter
                            End If
                            newReferencedFeatureList.Add(NewReferenceID)
                        Next
                    End If
                End If
            Next

            ' Removing the visited IDs leaves only the inputs found on this level, which become
            ' the next level's search list.
            For Each achCmd In alreadyReferencedFeatureList
                FoundInputFeatureList.Remove(achCmd)
            Next

            For Each ncmd In newReferencedFeatureList
                FoundInputFeatureList.Add(ncmd)
            Next

            ' The recursive call builds its own lists from the one passed in and does not change
            ' it, so this For Each keeps iterating over the same new IDs.
            For Each ICH As String In FoundInputFeatureList
                Cmd = cmds.Item(ICH)
                If Find_IsPreviousVWFeatureInPPReferenced(Cmd, FoundInputFeatureList, _LastProcessedVWFeatureID) Then
                    bOk = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            Dim strCaption As String = $"{NameOf(ClsAnalysiereMessprogramm)} - {NameOf(Find_IsPreviousVWFeatureInPPReferenced)}"
            PresenterServices.DialogService.ShowError(ex.Message, strCaption)
        End Try

Weiter:
        Return bOk
    End Function

End Class
