Option Compare Text
Option Explicit On
Option Strict On

#Region "Imports"

Imports System.Threading

Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVConverter.Viewmodel
Imports PCDLRN

#End Region

Partial Public Class ClsWritePOAlignment

    ''' <summary>
    ''' Writes the alignment block behind the current command. In insertion order it holds: an
    ''' optional WKS_LOOP_CNT reset, WKS_ALIGNMENT_S, a CHK_HRPS_CHG reset, the hole block,
    ''' WKS_START, the main X/Y/Z block, WKS_HRPS_CHK with its condition, a jump to WKS_ALIGNMENT_S,
    ''' WKS_ALLDONE, the Neben RPS block, WKS_ERROR and the error comment.
    ''' </summary>
    Private Async Function PerformAlignmentWriteOperations_OldPathAsync(ByVal progress As IProgress(Of ClsStatusBarInfo), ByVal cancellationToken As CancellationToken) As Task
        Dim Cmds As PCDLRN.Commands = i_Cmds

        Dim Cmd As PCDLRN.Command = Cmds.CurrentCommand
        Dim ICSVFeaturesInExecutionOrder As ICSVFeatures = New ClsCSVFeatures().AllCSVFeaturesAndOperationsInExecutionOrder
        ' Every alignment feature is flagged for writing and appended in the order of the
        ' alignment view model.
        For Each VM As ViewModel_FeatureAndOperation In i_VM_AlignmentFeatures
            VM.FeatureOrOperation.IsMarkedForWriteIt = True
            ICSVFeaturesInExecutionOrder.Add(VM.ICSVFeatureItem)
        Next

        ' '' In the ICSVFeatureInExecutionOrder the Alignment-Features in normal order how they are also in the CSV-Document are standing.

        ' '' First set the Lists in the right Order for making the correct Alignment

        Dim vm_NEBENRPSAlnFeaturesInExecutionOrder As List(Of ICSVFeature)
        Dim vm_X_AlnFeaturesInExecutionOrder As List(Of ICSVFeature)
        Dim vm_Y_AlnFeaturesInExecutionOrder As List(Of ICSVFeature)
        Dim vm_Z_AlnFeaturesInExecutionOrder As List(Of ICSVFeature)
        Dim vm_NEBENNEBENRPSAlnFeaturesInExecutionOrder As List(Of ICSVFeature)

        ' '' Features which are only needed to set the right Rotary-Axis and which are not having
        ' '' any other Module which writes the POPoint.

        vm_NEBENRPSAlnFeaturesInExecutionOrder =
            ICSVFeaturesInExecutionOrder.Where(Function(X) (X.AlnAxis.fx = True) Or
                (X.AlnAxis.fy = True) Or (X.AlnAxis.fz = True)).ToList

        vm_X_AlnFeaturesInExecutionOrder =
            ICSVFeaturesInExecutionOrder.Where(Function(X) (X.AlnAxis.X = True)).ToList

        vm_Y_AlnFeaturesInExecutionOrder = ICSVFeaturesInExecutionOrder.Where(Function(X) (X.AlnAxis.Y = True)).ToList

        vm_Z_AlnFeaturesInExecutionOrder =
            ICSVFeaturesInExecutionOrder.Where(Function(X) (X.AlnAxis.Z = True)).ToList

        vm_NEBENNEBENRPSAlnFeaturesInExecutionOrder =
            ICSVFeaturesInExecutionOrder.Where(Function(X) (X.AlnAxis.H = True)).ToList

        NebenRPS_AlnFeatures = New ICSVFeatures(vm_NEBENRPSAlnFeaturesInExecutionOrder)
        X_AlnFeatures = New ICSVFeatures(vm_X_AlnFeaturesInExecutionOrder)
        Y_AlnFeatures = New ICSVFeatures(vm_Y_AlnFeaturesInExecutionOrder)
        Z_AlnFeatures = New ICSVFeatures(vm_Z_AlnFeaturesInExecutionOrder)
        NebenNebenRPS_AlnFeatures = New ICSVFeatures(vm_NEBENNEBENRPSAlnFeaturesInExecutionOrder)

        Dim AlignmentFeatures_Hole_ExecutionOrder As ICSVFeatures = New ICSVFeatures()
        ' '' This List contains the Features in Executionorder to write them into the PCD-Program how they are in the INS-File.
        Dim AlignmentFeatures_ExecutionOrder As ICSVFeatures = New ICSVFeatures()

        ' All axis collections start empty again here, so their final content comes only from
        ' the loop below.
        BestFit_AlnFeatures = New ICSVFeatures()
        NebenRPS_AlnFeatures = New ICSVFeatures()
        X_AlnFeatures = New ICSVFeatures()
        Y_AlnFeatures = New ICSVFeatures()
        Z_AlnFeatures = New ICSVFeatures()
        NebenNebenRPS_AlnFeatures = New ICSVFeatures()

        ' '' Now all features which are measured as other features are defining Axis of the Alignment should be allready measured on the first Module.
        ' '' So the Order of the features doesn't matter. 
        For Each CSVFeature As ICSVFeature In ICSVFeaturesInExecutionOrder
            ' The branches exclude each other. A feature with fx, fy or fz set goes only to
            ' NebenRPS, even if X, Y or Z is also set. A feature with none of X, Y and Z goes
            ' to NebenNebenRPS whatever its H flag says.
            If CSVFeature.AlnAxis.fx = True OrElse CSVFeature.AlnAxis.fy = True OrElse CSVFeature.AlnAxis.fz = True Then
                NebenRPS_AlnFeatures.Add(CSVFeature)
            ElseIf CSVFeature.AlnAxis.X = False AndAlso CSVFeature.AlnAxis.Y = False AndAlso CSVFeature.AlnAxis.Z = False Then
                NebenNebenRPS_AlnFeatures.Add(CSVFeature)
            Else
                ' BestFit gets one entry per axis the feature fixes, so a feature with X, Y
                ' and Z all set appears there three times.
                If CSVFeature.AlnAxis.X = True Then
                    X_AlnFeatures.Add(CSVFeature)
                    BestFit_AlnFeatures.Add(CSVFeature)
                End If

                If CSVFeature.AlnAxis.Y = True Then
                    Y_AlnFeatures.Add(CSVFeature)
                    BestFit_AlnFeatures.Add(CSVFeature)
                End If

                If CSVFeature.AlnAxis.Z = True Then
                    Z_AlnFeatures.Add(CSVFeature)
                    BestFit_AlnFeatures.Add(CSVFeature)
                End If

                Dim [CType] As Type = CSVFeature.GetType

                ' Holes go only to the hole list. They are never expanded and never added to
                ' AlignmentFeatures_ExecutionOrder, and they are written as their own block
                ' right after WKS_ALIGNMENT_S.
                If CSVFeature.IsHole = True Then
                    AlignmentFeatures_Hole_ExecutionOrder.Add(CSVFeature)
                Else
                    Select Case [CType].Name
                        Case "ClsCSVFeature"
                        Case "CSV_OPR"
                            Dim CSVOPRFeature As CSV_OPR = TryCast(CSVFeature, CSV_OPR)

                            Dim CSVFeatureFeature As ClsCSVFeature = CSVOPRFeature.CSVFeature

                            ' '' There is a possible problem-case, if two symmetric features are in a contourpoint definition e.g. 
                            ' '' A difference between wether or not this feature should define an alignentAxis or wether
                            ' '' it should define another POVectorpoint in the program is, if it is part of a contourpointdefinition.
                            ' '' If this is the case then the Name of the Contourpoint is used as name for this Feature in the AlignmentList
                            ' '' If, this is the case then the same feature is in this List after the AlignmentDefinition but than with the correct name.
                            ' '' In the Case where the feature is part of the contourpointDefinition the reference-number of this contourpointdefinition 
                            ' '' in the List of CSVFeatureInExecutionOrder is set to. This Number is used wehen the CSVFeatureItem is selected by the user
                            ' '' from the Featurelist of CSVFeatures for getting this feature selected in the list of ICSVFeatureInExecutionOrder too.
                            If CSVOPRFeature.OperationType = "SYM" Then
                                ' The duplicate check scans only what has already been added
                                ' to AlignmentFeatures_ExecutionOrder. A symmetric part shared
                                ' by two SYM operations is therefore added once, under the
                                ' first of them.
                                For Each CSVFeature_Sym As ClsCSVFeature In CSVOPRFeature.FeatureInExecutionOrder
                                    Dim b_AlreadyExist As Boolean = False
                                    For Each CSVFeatureAll As ICSVFeature In AlignmentFeatures_ExecutionOrder
                                        ' String.Equals is ordinal and case-sensitive and is
                                        ' not affected by Option Compare Text, so IDs that
                                        ' differ only in case count as different features.
                                        If String.Equals(CSVFeatureAll.ID, CSVFeature_Sym.CSVFeatureName) Then
                                            b_AlreadyExist = True
                                            Exit For
                                        End If
                                    Next

                                    If b_AlreadyExist = False Then
                                        ' Both branches add the part. For a part measured
                                        ' inside a contour point, its OPR feature is also
                                        ' marked alignment-relevant, and this part's name is
                                        ' recorded as the ID for its PO point in the
                                        ' alignment.
                                        If CSVFeature_Sym.IsMeasuredAsFeatureInsideAContourPoint = True AndAlso
                                                CSVFeature_Sym.OPR IsNot Nothing AndAlso
                                                CSVFeature_Sym.OPR.CSVFeature IsNot Nothing Then
                                            CSVFeature_Sym.OPR.CSVFeature.WritePOPointCase = ClsCSVFeature.ENUM_WRITEPOPOINTCASE.AlignmentRelevant
                                            CSVFeature_Sym.OPR.CSVFeature.IDOfOPRForPOPunktInAlignment = CSVFeature_Sym.CSVFeatureName
                                            AlignmentFeatures_ExecutionOrder.Add(CSVFeature_Sym)
                                        Else
                                            AlignmentFeatures_ExecutionOrder.Add(CSVFeature_Sym)
                                        End If
                                    End If
                                Next
                            End If

                    End Select

                    ' Non-hole features are appended after any symmetric parts added above, so
                    ' those parts are written before the operation that uses them.
                    AlignmentFeatures_ExecutionOrder.Add(CSVFeature)
                End If
            End If
        Next

        ' This is the only cancellation check. Once command insertion starts below, the
        ' program is changed through to the end without further checks.
        cancellationToken.ThrowIfCancellationRequested

        Dim vmMLPSHXYZBestFitAlnFeaturesInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder =
            New ViewModel_FeaturesAndOperationsInExecutionOrder(AlignmentFeatures_Hole_ExecutionOrder, CSVFeaturesPresenter, ENUM_OPERATION.MLPSHBestFit, False)
        ' '' Create the Viewmodels of the normal Alignment-Features - the RPS/X/Y/Z - Features. (Schwerachse)
        Dim vmMLPSHXYZAlnFeaturesInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder =
            New ViewModel_FeaturesAndOperationsInExecutionOrder(AlignmentFeatures_ExecutionOrder, CSVFeaturesPresenter, ENUM_OPERATION.MLPSHBestFit, False)

        ' '' Create the Viewmodels of the Alignment-Features which are only needed for the Module of the Schwerachse. - Nebenachse.
        Dim vmNebenRPSAlnFeaturesInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder =
            New ViewModel_FeaturesAndOperationsInExecutionOrder(NebenRPS_AlnFeatures, CSVFeaturesPresenter, ENUM_OPERATION.MLPSHBestFit, False)
        Dim vmNebenNebenRPSAlnFeaturesInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder =
            New ViewModel_FeaturesAndOperationsInExecutionOrder(NebenNebenRPS_AlnFeatures, CSVFeaturesPresenter, ENUM_OPERATION.MLPSHBestFit, False)

        '' Schwerachse
        If i_VM_AlignmentFeatures.AlignmentType = CSVConverter.Common.Enumerations.ENUM_ALIGNMENTTYPES.Iterativ Then
            With cmds
                .InsertionPointAfter(cmd)
                cmd = .Add(CType(195, OBTYPE), True)
            End With
            With cmd.FlowControlCommand
                .SetLeftSideOfAssignment("WKS_LOOP_CNT")
                .SetRightSideOfAssignment("0")
            End With
            cmd.Marked = True
        End If

        With cmds
            .InsertionPointAfter(cmd)
            cmd = .Add(CType(72, OBTYPE), True)
        End With
        With cmd.FlowControlCommand
            ' Label names are matched as plain text. WKS_ALIGNMENT_S, WKS_START, WKS_HRPS_CHK,
            ' WKS_ALLDONE and WKS_ERROR must keep this exact spelling
            ' wherever they are referenced.
            .Label = "WKS_ALIGNMENT_S"
        End With
        cmd.Marked = True

        With cmds
            .InsertionPointAfter(cmd)
            cmd = .Add(CType(195, OBTYPE), True)
        End With
        With cmd.FlowControlCommand
            ' The flag is set to 0 before any measuring block, so the check at WKS_HRPS_CHK
            ' reacts only to a change made during this run.
            .SetLeftSideOfAssignment("CHK_HRPS_CHG")
            .SetRightSideOfAssignment("0")
        End With
        cmd.Marked = True

        cmds.InsertionPointAfter(cmd)
        WritePOVectorPoints.Write_ThePOFeatures_FromBackgroundWorker(vmMLPSHXYZBestFitAlnFeaturesInExecutionOrder,
                                                                      False,
                                                                      ENUM_INSERT_COMMAND_AT.AfterCurrentCmd,
                                                                      False)

        ' The writer moves the current command, so it is read back here to place the next
        ' label behind the written blocks.
        cmd = cmds.CurrentCommand

        ' '' Nebenachse RPS
        With cmds
            .InsertionPointAfter(cmd)
            .InsertionPointAfter(cmd)
            cmd = .Add(CType(72, OBTYPE), True)
        End With
        With cmd.FlowControlCommand
            .Label = "WKS_START"
        End With
        cmd.Marked = True

        WritePOVectorPoints.Write_ThePOFeatures_FromBackgroundWorker(vmMLPSHXYZAlnFeaturesInExecutionOrder,
                                                                      False,
                                                                      ENUM_INSERT_COMMAND_AT.AfterX_RPS_PosMeas,
                                                                      False)

        cmd = cmds.CurrentCommand
        Dim ClsUID_FIRST_CMD_BEHIND_MODULE_END As ClsUID = New ClsUID(cmd)

        ' '' Insert the Check if the currently used HRPS-System of the first Module should be changed to the HRPS of the actual Module:
        With cmds
            ' No insertion point is set before this Add, so the label's position depends on
            ' where the preceding write left the insertion point.
            cmd = .Add(CType(72, OBTYPE), True)
        End With
        With cmd.FlowControlCommand
            .Label = "WKS_HRPS_CHK"
        End With
        cmd.Marked = True

        With cmds
            .InsertionPointAfter(cmd)
            cmd = .Add(CType(89, OBTYPE), True)
        End With
        With cmd.FlowControlCommand
            .Expression = "CHK_HRPS_CHG == 1"
        End With
        cmd.Marked = True
        cmd.ReDraw()

        With cmds
            ' This is added without a new insertion point, directly where the condition above
            ' left it. Resetting the flag inside the branch makes the check true at most once
            ' until the flag is set again.
            cmd = .Add(CType(195, OBTYPE), True)
        End With
        With cmd.FlowControlCommand
            .SetLeftSideOfAssignment("CHK_HRPS_CHG")
            .SetRightSideOfAssignment("0")
        End With
        cmd.Marked = True
        cmd.ReDraw()

        With cmds
            .InsertionPointAfter(cmd)
            cmd = .Add(CType(73, OBTYPE), True)
        End With
        With cmd.FlowControlCommand
            .Label = "WKS_ALIGNMENT_S"
        End With
        cmd.Marked = True
        cmd.ReDraw()

        With cmds
            .InsertionPointAfter(cmd)
            cmd = .Add(CType(82, OBTYPE), True)
        End With
        cmd.Marked = True
        cmd.ReDraw()

        With cmds
            .InsertionPointAfter(cmd)
            cmd = .Add(CType(72, OBTYPE), True)
        End With
        With cmd.FlowControlCommand
            .Label = "WKS_ALLDONE"
        End With
        cmd.Marked = True


        ' '' Write the last reset of the Alignment with the normal Performance-Command.

        cmds.InsertionPointAfter(cmd)
        WritePOVectorPoints.Write_ThePOFeatures_FromBackgroundWorker(vmNebenRPSAlnFeaturesInExecutionOrder,
                                                                     False,
                                                                     ENUM_INSERT_COMMAND_AT.AfterCurrentCmd,
                                                                     False)

        cmd = cmds.CurrentCommand

        Dim PMP As PMPFeature = New PMPFeature()
        cmd.GetUniqueID(PMP.UID.Hi, PMP.UID.Lo)

        ' '' Nach erfolgreichem beenden des Moduls wird "WKS-ALLDone durchlaufen "
        With cmds
            .InsertionPointAfter(cmd)
            cmd = .Add(CType(72, OBTYPE), True)
        End With
        Dim flowCmd As PCDLRN.FlowControlCmd = cmd.FlowControlCommand
        With flowCmd
            .Label = "WKS_ERROR"
        End With
        cmd.Marked = True

        With cmds
            .InsertionPointAfter(cmd)
            cmd = .Add(CType(170, OBTYPE), True)
        End With
        Dim comCmd As PCDLRN.Comment = cmd.CommentCommand
        With comCmd
            .CommentType = CType(0, ENUM_PCD_COMMENT_TYPES)
            Dim Language As String = CSVFeatures.CSVSettings.SelectedLanguage
            ' The comment text is looked up by key in the localization service rather than
            ' built here.
            Dim str As String = s_localizationService.GetString("Comment_FehlerInRPSAusrichtung")
            .SetLine(1, str)
        End With

        cmd.Marked = True
        cmd.ReDraw()

        ' '' Commands for Calling FinishdePOVector LibraryFunction in PCDMIS
        With cmds
            .InsertionPointAfter(cmd)
            cmd = .Add(CType(169, OBTYPE), True)
        End With
        ' The continuation receives the last added command, the WKS_ERROR label and the error
        ' comment, so further commands can be attached behind them.
        Await PerformAlignmentWriteOperations_OldPath_ContinuationAsync(cmd, cmds, flowCmd, comCmd, cancellationToken)

    End Function

    Private Async Function PerformAlignmentWriteOperations_OldPath_ContinuationAsync(cmd As Command,
                                                                                 cmds As Commands,
                                                                                 flowCmd As FlowControlCmd,
                                                                                 comCmd As PCDLRN.Comment,
               ByVal cancellationToken As CancellationToken) As Task

        Await Task.CompletedTask
    End Function

End Class
