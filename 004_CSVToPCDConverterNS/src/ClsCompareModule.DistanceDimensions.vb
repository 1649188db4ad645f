' Compares dimension and point data read from the measurement program against CSV tolerance items,
' and records on a CSV feature view model which values differ and why.
' Compare_IsChangeOnValviviaDistanceDimensions is the public entry point: it runs the first
' private per-axis comparer once for each of the X, Y, Z and 3D distance commands, writing flags
' and reason text straight into the feature's numbered tolerance properties. A second per-axis
' comparer applies the same tolerance rules but also copies its results into a new
' ViewModel_IsChangeOnFeature attached to the feature's properties model.
' Compare_IsChangeOnAutoFeature checks an auto feature's point data and thickness against the XYZ
' threshold. Every check takes an absolute difference, rounds it to four decimals and flags it
' when it reaches a threshold from SettingsPresenter. Exceptions are caught and shown through the
' dialog service rather than rethrown.
Option Compare Text

Imports Common.PCDWrapper
Imports Common.CADAccessLibrary
Imports Common.CADAccessLibrary.Math
Imports Common.ProcessIPDFile
Imports Common.ProcessINSFile
Imports CSVToPCDConverter_NS.Logger
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.ComponentModel.PropertyDescriptor
Imports System.Linq.Expressions

Partial Public Class ClsCompareModule
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Compare IPD and CSV values and highlight difference
    ''' </summary>
    ''' <param name="CSVFeatureViewItem"></param>
    ''' <returns></returns>
    Private Function Compare_IsChangeOnValviviaDistanceDimensionAxis(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                                       ByVal CM_DistanceDimensionCommand As Common.ProcessINSFile.ProcessINSFile.ChangeManager_DistanceDimensionCommand,
                                                       ByVal TolItem As Common.ProcessINSFile.ProcessINSFile.CSV_TOL,
                                                       ByVal Is_TolItem_ERuleDimension As Boolean,
                                                       ByVal sAxisLetter As String,
                                                       ByRef IsChangeOn_UpTolItem As Boolean,
                                                       ByRef IsChangeOn_LoTolItem As Boolean,
                                                       ByRef IsChangeOn_UpTolItem_Reason As String,
                                                       ByRef IsChangeOn_LoTolItem_Reason As String) As Boolean

        ' The result starts as False, so any exception caught below leaves False. The reason
        ' outputs are assigned only on the two normal exit paths, so after a failure they keep
        ' their earlier text, while any flag already raised stays raised.
        Compare_IsChangeOnValviviaDistanceDimensionAxis = False
        Dim CurrentMethod_Name = "Compare_IsChangeOnValviviaDistanceDimensionAxis"
        Dim CurrentMethod = $"{ConstClassName} - {CurrentMethod_Name}"
        Try

            ' Reasons are collected per side and joined with CRLF at the end. This lets a nominal
            ' difference and a tolerance difference both appear, one per line, in the same reason.
            Dim IsChangeOn_UpTolItem_Reason_list As New List(Of String)
            Dim IsChangeOn_LoTolItem_Reason_list As New List(Of String)

            ' Get the CES properties text
            Dim CESChangeManagerText As String = CSVFeatureViewItem.VM_CSVFeatures.Localize.ToolTip.ChangeManager_Axis
            ' Suppose the axis letter is X and the localized text is "Axis". The result is "X
            ' Axis" padded to 15 characters, followed by " = ". Every tolerance reason therefore
            ' starts with a prefix of the same width.
            Dim sDifference As String = $"{sAxisLetter} {CESChangeManagerText.Trim()}".PadRight(15) & " = "

            ' With no distance command for this axis, the dimension is reported missing on both
            ' sides only when the tolerance item is output (OutputFlag exactly "1") and is an
            ' ERule dimension. Otherwise both reasons become empty strings and the flags are left
            ' as they were. Either way the comparison counts as completed and returns True.
            If CM_DistanceDimensionCommand Is Nothing Then
                Dim sTargetDimension As String = $"{sDimensionIsMissing} ({CSVFeatureViewItem.ID}{sAxisLetter})"
                If String.Equals(TolItem?.OutputFlag, "1") Then
                    If (Is_TolItem_ERuleDimension) Then
                        IsChangeOn_UpTolItem = True
                        IsChangeOn_UpTolItem_Reason_list.Add(sTargetDimension)
                        IsChangeOn_LoTolItem = True
                        IsChangeOn_LoTolItem_Reason_list.Add(sTargetDimension)
                    End If
                End If
                IsChangeOn_UpTolItem_Reason = String.Join(vbCrLf, IsChangeOn_UpTolItem_Reason_list)
                IsChangeOn_LoTolItem_Reason = String.Join(vbCrLf, IsChangeOn_LoTolItem_Reason_list)

                Compare_IsChangeOnValviviaDistanceDimensionAxis = True
                Exit Function
            End If

            ' Compare Nominal    
            If Math.Round(Math.Abs(CM_DistanceDimensionCommand.GetCalculatedNominalsFromFeatures() - CM_DistanceDimensionCommand.Nominal), 4) >= SettingsPresenter.Threshold_XYZ Then
                ' The nominal stored on the command is compared with the value recomputed from its
                ' features. For example, 100.0 against 100.0123 gives 0.0123, which is flagged
                ' when Threshold_XYZ is 0.01. This check runs whatever TolItem or its OutputFlag
                ' hold, and it raises both the upper and lower flags with the same text.
                Dim sTargetDimension As String = $"{sDimension}{String.Format(FORMAT_COORD, CM_DistanceDimensionCommand.Nominal)} ({CM_DistanceDimensionCommand.ID})".PadRight(15)
                IsChangeOn_UpTolItem_Reason_list.Add(sTargetDimension)
                IsChangeOn_LoTolItem_Reason_list.Add(sTargetDimension)
                IsChangeOn_UpTolItem = True
                IsChangeOn_LoTolItem = True
            End If

            ' TolItem may be Nothing; the ?. then yields Nothing, which never equals "1", so both
            ' tolerance checks are skipped. String.Equals compares exactly and ignores Option
            ' Compare Text.
            If String.Equals(TolItem?.OutputFlag, "1") Then
                If (Is_TolItem_ERuleDimension) Then

                    ' IsChangeOnUpTol
                    If (TolItem.Upper IsNot Nothing) AndAlso
                           (CM_DistanceDimensionCommand.DimensionCmd IsNot Nothing) Then
                        ' The upper tolerance matches when Plus equals Upper. Plus 0.5 against
                        ' Upper 0.5 gives 0; against Upper 0.4 it gives 0.1, which is flagged if
                        ' it reaches Threshold_TOL. If CDbl cannot convert Upper, it throws, and
                        ' the method ends in the Catch with False.
                        If Math.Round(Math.Abs(CM_DistanceDimensionCommand.DimensionCmd.Plus - CDbl(TolItem.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                            IsChangeOn_UpTolItem = True
                            ' Plus is first turned into three-decimal text with F3, so
                            ' FORMAT_COORD receives a string. The reason ends with the dimension
                            ' command's own ID rather than the distance command's ID.
                            IsChangeOn_UpTolItem_Reason_list.Add($"{sDifference}{String.Format(FORMAT_COORD, CM_DistanceDimensionCommand.DimensionCmd.Plus.ToString("F3"))} ({CM_DistanceDimensionCommand.DimensionCmd.ID})")
                        End If
                    End If

                    ' IsChangeOnLoTol
                    If (TolItem.Lower IsNot Nothing) AndAlso
                           (CM_DistanceDimensionCommand.DimensionCmd IsNot Nothing) Then
                        ' Lower is added rather than subtracted, so Minus matches when it is the
                        ' negation of Lower. Minus 0.5 with Lower -0.5 sums to 0 and is not
                        ' flagged. Minus 0.5 with Lower -0.3 leaves 0.2.
                        If Math.Round(Math.Abs(CM_DistanceDimensionCommand.DimensionCmd.Minus + CDbl(TolItem.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                            IsChangeOn_LoTolItem = True
                            IsChangeOn_LoTolItem_Reason_list.Add($"{sDifference}{String.Format(FORMAT_COORD, CM_DistanceDimensionCommand.DimensionCmd.Minus.ToString("F3"))} ({CM_DistanceDimensionCommand.DimensionCmd.ID})")
                        End If
                    End If

                End If
            End If

            ' Both reason outputs are overwritten even when their lists are empty, which replaces
            ' text from an earlier run. The flags, by contrast, are only ever set to True here and
            ' never reset.
            IsChangeOn_UpTolItem_Reason = String.Join(vbCrLf, IsChangeOn_UpTolItem_Reason_list)
            IsChangeOn_LoTolItem_Reason = String.Join(vbCrLf, IsChangeOn_LoTolItem_Reason_list)

            Compare_IsChangeOnValviviaDistanceDimensionAxis = True
        Catch ex As Exception
            ' On failure the message is shown together with the feature ID, and the function
            ' returns False.
            PresenterServices.DialogService.ShowError($"{ex.Message}{vbCrLf}{vbCrLf}{CSVFeatureViewItem.ID}", CurrentMethod)
        End Try
    End Function

    ''' <summary>
    ''' Compare IPD and CSV values and highlight difference for ValviviaDistanceDimensions
    ''' </summary>
    ''' <param name="CSVFeatureViewItem"></param>
    ''' <returns></returns>
    Public Function Compare_IsChangeOnValviviaDistanceDimensions(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                                             ByVal VWFeature As ProcessINSFile.ClsVWFeature) As Boolean

        Compare_IsChangeOnValviviaDistanceDimensions = False

        Dim CurrentMethod_Name = "Compare_IsChangeOnValviviaDistanceDimensions"
        Dim CurrentMethod = $"{ConstClassName} - {CurrentMethod_Name}"
        Try

            ' The feature's properties are passed ByRef, so VB copies each one in and writes it
            ' back through its setter when the call returns; that is how the results land on the
            ' view model. Axes run in the order X, Y, Z, then 3D, using tolerance items 1 to 4.
            ' Each per-axis return value is ignored, so all four axes run even if an earlier one
            ' failed.
            Compare_IsChangeOnValviviaDistanceDimensionAxis(CSVFeatureViewItem,
                                                        VWFeature.ChangeManagerDistanceDimensions.DistanceAlongXAxis,
                                                        CSVFeatureViewItem.TolItem_1,
                                                        CSVFeatureViewItem.Is_TolItem_1_ERuleDimension,
                                                        "X",
                                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_1,
                                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_1,
                                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason,
                                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason)

            Compare_IsChangeOnValviviaDistanceDimensionAxis(CSVFeatureViewItem,
                                                        VWFeature.ChangeManagerDistanceDimensions.DistanceAlongYAxis,
                                                        CSVFeatureViewItem.TolItem_2,
                                                        CSVFeatureViewItem.Is_TolItem_2_ERuleDimension,
                                                        "Y",
                                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_2,
                                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_2,
                                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason,
                                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason)

            Compare_IsChangeOnValviviaDistanceDimensionAxis(CSVFeatureViewItem,
                                                        VWFeature.ChangeManagerDistanceDimensions.DistanceAlongZAxis,
                                                        CSVFeatureViewItem.TolItem_3,
                                                        CSVFeatureViewItem.Is_TolItem_3_ERuleDimension,
                                                        "Z",
                                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_3,
                                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_3,
                                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason,
                                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason)

            ' The 3D distance uses the letter D in its reasons and is paired with tolerance item
            ' 4.
            Compare_IsChangeOnValviviaDistanceDimensionAxis(CSVFeatureViewItem,
                                                        VWFeature.ChangeManagerDistanceDimensions.Distance3D,
                                                        CSVFeatureViewItem.TolItem_4,
                                                        CSVFeatureViewItem.Is_TolItem_4_ERuleDimension,
                                                        "D",
                                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4,
                                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4,
                                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason,
                                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason)

            ' This is reached whenever the four calls return, because each axis reports its own
            ' errors inside its own Catch. The result stays False only if evaluating the arguments
            ' here throws.
            Compare_IsChangeOnValviviaDistanceDimensions = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError($"{ex.Message}{vbCrLf}{vbCrLf}{CSVFeatureViewItem.ID}", CurrentMethod)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the distance comparers, this compares each value read with zero rather than with a
    ''' CSV value. Any coordinate or thickness whose rounded absolute value reaches Threshold_XYZ is
    ''' flagged.
    ''' </summary>
    Private Function Compare_IsChangeOnAutoFeature(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature, ByVal VW_Feature As ProcessINSFile.ClsVWFeature) As Boolean

        Compare_IsChangeOnAutoFeature = False
        Dim CurrentMethod_Name = "Compare_IsChangeOnAutoFeature"
        Dim CurrentMethod = $"{ConstClassName} - {CurrentMethod_Name}"
        Try

            Dim sDifference As String = $"{CSVFeatureViewItem.VM_CSVFeatures.Localize.ToolTip.ChangeManager_Alignment} - "
            sDifference = "AutoFeature = "

            ' Both wrappers are filled by GetData and released as COM objects once their values
            ' have been read.
            Dim IppNominal As New ClsPCDPointDataWrapper
            Dim IppTarget As New ClsPCDPointDataWrapper

            Dim AutoFeatCmd As PCDLRN.FeatCmd = VW_Feature.PCDAutoFeatCmd
            ' The two GetData calls differ only in the dataset argument. The first fills
            ' IppNominal and the second IppTarget, both with the same coordinate-system and plane
            ' arguments.
            AutoFeatCmd.GetData(IppNominal, CType(0, PCDLRN.FDATA_TYPES), CType(2, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), "", CType(0, PCDLRN.ENUM_PLANE_TYPE))
            AutoFeatCmd.GetData(IppTarget, CType(0, PCDLRN.FDATA_TYPES), CType(27, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), "", CType(0, PCDLRN.ENUM_PLANE_TYPE))

            ' For example, a nominal X of -0.25 gives 0.25 and is flagged when the threshold is
            ' 0.1. A value of 0.00004 rounds to 0 and is not flagged unless the threshold is zero
            ' or below.
            If (Math.Round(Math.Abs(CDbl(IppNominal.X)), 4) >= SettingsPresenter.Threshold_XYZ) Then
                CSVFeatureViewItem.IsChangeOn_X_Reason = "THEO_" & sDifference & String.Format(FORMAT_COORD, IppNominal.X)
                CSVFeatureViewItem.IsChangeOn_X = True
            End If
            If (Math.Round(Math.Abs(CDbl(IppNominal.Y)), 4) >= SettingsPresenter.Threshold_XYZ) Then
                CSVFeatureViewItem.IsChangeOn_Y_Reason = "THEO_" & sDifference & String.Format(FORMAT_COORD, IppNominal.Y)
                CSVFeatureViewItem.IsChangeOn_Y = True
            End If
            If (Math.Round(Math.Abs(CDbl(IppNominal.Z)), 4) >= SettingsPresenter.Threshold_XYZ) Then
                CSVFeatureViewItem.IsChangeOn_Z_Reason = "THEO_" & sDifference & String.Format(FORMAT_COORD, IppNominal.Z)
                CSVFeatureViewItem.IsChangeOn_Z = True
            End If

            ' The target checks run after the nominal ones and write to the same reason
            ' properties. When both exceed the threshold on one axis, the TARG_ reason replaces
            ' the THEO_ one, and the flag stays True either way. Values within the threshold clear
            ' neither flag nor reason.
            If (Math.Round(Math.Abs(CDbl(IppTarget.X)), 4) >= SettingsPresenter.Threshold_XYZ) Then
                CSVFeatureViewItem.IsChangeOn_X_Reason = "TARG_" & sDifference & String.Format(FORMAT_COORD, IppTarget.X)
                CSVFeatureViewItem.IsChangeOn_X = True
            End If
            If (Math.Round(Math.Abs(CDbl(IppTarget.Y)), 4) >= SettingsPresenter.Threshold_XYZ) Then
                CSVFeatureViewItem.IsChangeOn_Y_Reason = "TARG_" & sDifference & String.Format(FORMAT_COORD, IppTarget.Y)
                CSVFeatureViewItem.IsChangeOn_Y = True
            End If
            If (Math.Round(Math.Abs(CDbl(IppTarget.Z)), 4) >= SettingsPresenter.Threshold_XYZ) Then
                CSVFeatureViewItem.IsChangeOn_Z_Reason = "TARG_" & sDifference & String.Format(FORMAT_COORD, IppTarget.Z)
                CSVFeatureViewItem.IsChangeOn_Z = True
            End If

            ' Thickness is read from the command itself and is also checked against Threshold_XYZ,
            ' not Threshold_TOL.
            If (Math.Round(Math.Abs(CDbl(AutoFeatCmd.Thickness)), 4) >= SettingsPresenter.Threshold_XYZ) Then
                CSVFeatureViewItem.IsChangeOn_Thick_Reason = "THICK_" & sDifference & String.Format(FORMAT_COORD, AutoFeatCmd.Thickness)
                CSVFeatureViewItem.IsChangeOn_Thick = True
            End If

            IppNominal.FinalReleasePointDataComObject()
            IppTarget.FinalReleasePointDataComObject()

        Catch ex As Exception
            ' Only the exception message is shown here, without the feature ID that the distance
            ' comparers append.
            PresenterServices.DialogService.ShowError(ex.Message, CurrentMethod)
        End Try
    End Function

    ''' <summary>
    ''' BMWIppDistanceDimension compare Point in PCDLRN.PointData and specific  (X, Y, Z, Dimension)
    ''' </summary>
    ''' <param name="CSVFeatureViewItem"></param>
    ''' <param name="CM_DistanceDimensionCommand"></param>
    ''' <param name="TolItem"></param>
    ''' <param name="Is_TolItem_ERuleDimension"></param>
    ''' <param name="sAxisLetter"></param>
    ''' <param name="IsChangeOn_UpTolItem"></param>
    ''' <param name="IsChangeOn_LoTolItem"></param>
    ''' <param name="IsChangeOn_UpTolItem_Reason"></param>
    ''' <param name="IsChangeOn_LoTolItem_Reason"></param>
    ''' <returns></returns>
    Private Function Compare_IsChangeOnBMWIppDistanceDimensionAxis(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                                                   ByVal CM_DistanceDimensionCommand As Common.ProcessINSFile.ProcessINSFile.ChangeManager_DistanceDimensionCommand,
                                                                   ByVal TolItem As Common.ProcessINSFile.ProcessINSFile.CSV_TOL,
                                                                   ByVal Is_TolItem_ERuleDimension As Boolean,
                                                                   ByVal sAxisLetter As String,
                                                                   ByRef IsChangeOn_UpTolItem As Boolean,
                                                                   ByRef IsChangeOn_LoTolItem As Boolean,
                                                                   ByRef IsChangeOn_UpTolItem_Reason As String,
                                                                   ByRef IsChangeOn_LoTolItem_Reason As String) As Boolean

        Compare_IsChangeOnBMWIppDistanceDimensionAxis = False

        Dim CurrentMethod_Name = "Compare_IsChangeOnBMWIppDistanceDimensionAxis"
        Dim CurrentMethod = $"{ConstClassName} - {CurrentMethod_Name}"
        Try

            ' A missing tolerance item returns False at once. Unlike the first comparer, this
            ' writes nothing to the outputs, not even empty reason strings.
            If TolItem Is Nothing Then
                Compare_IsChangeOnBMWIppDistanceDimensionAxis = False
                Exit Function
            End If

            Dim IsChangeOn_UpTolItem_Reason_list As New List(Of String)
            Dim IsChangeOn_LoTolItem_Reason_list As New List(Of String)

            ' Get the CES properties text
            Dim CESChangeManagerText As String = CSVFeatureViewItem.VM_CSVFeatures.Localize.ToolTip.ChangeManager_Axis
            Dim sDifference As String = $"{sAxisLetter} {CESChangeManagerText.Trim()}".PadRight(15) & " = "

            ' When the feature has a properties model, every call builds a new
            ' ViewModel_IsChangeOnFeature and assigns it, replacing whatever an earlier call
            ' attached. Without a properties model, BMWProperties stays Nothing and every copy
            ' step below is skipped.
            Dim BMWProperties As ViewModel_IsChangeOnFeature = Nothing
            If CSVFeatureViewItem.VM_BMWIppProperties IsNot Nothing Then
                BMWProperties = New ViewModel_IsChangeOnFeature(CSVFeatureViewItem)
                CSVFeatureViewItem.VM_BMWIppProperties.VM_IsChangeFeature = BMWProperties
            End If

            ' This applies the same missing-command rule as the first comparer. It exits before
            ' the Select Case, though, so the new properties object receives none of this axis's
            ' results.
            If CM_DistanceDimensionCommand Is Nothing Then

                Dim sTargetDimension As String = $"{sDimensionIsMissing} ({CSVFeatureViewItem.ID}{sAxisLetter})"
                If String.Equals(TolItem.OutputFlag, "1") Then
                    If (Is_TolItem_ERuleDimension) Then
                        IsChangeOn_UpTolItem = True
                        IsChangeOn_UpTolItem_Reason_list.Add(sTargetDimension)
                        IsChangeOn_LoTolItem = True
                        IsChangeOn_LoTolItem_Reason_list.Add(sTargetDimension)
                    End If
                End If
                IsChangeOn_UpTolItem_Reason = String.Join(vbCrLf, IsChangeOn_UpTolItem_Reason_list)
                IsChangeOn_LoTolItem_Reason = String.Join(vbCrLf, IsChangeOn_LoTolItem_Reason_list)

                Compare_IsChangeOnBMWIppDistanceDimensionAxis = True
                Exit Function
            End If

            ' Compare Nominal    
            If Math.Round(Math.Abs(CM_DistanceDimensionCommand.GetCalculatedNominalsFromFeatures() - CM_DistanceDimensionCommand.Nominal), 4) >= SettingsPresenter.Threshold_XYZ Then
                ' Here a nominal difference is recorded only for the D axis, and it raises neither
                ' the upper nor the lower flag. For X, Y and Z the text is built and then dropped.
                ' For D it goes to slot 1 of the properties object if there is one, otherwise to
                ' the feature's VAR1 flag and reason.
                Dim sTargetDimension As String = $"{sDimension}{String.Format(FORMAT_COORD, CM_DistanceDimensionCommand.Nominal)} ({CM_DistanceDimensionCommand.ID})".PadRight(15)

                ' Option Compare Text makes this = and the Select Case below case-insensitive, so
                ' "d" matches "D" as well.
                If sAxisLetter = "D" Then
                    If BMWProperties IsNot Nothing Then
                        BMWProperties.IsChangeOn_1 = True
                        BMWProperties.IsChangeOn_1_Reason = sTargetDimension
                    Else
                        CSVFeatureViewItem.IsChangeOn_VAR1 = True
                        CSVFeatureViewItem.IsChangeOn_VAR1_Reason = sTargetDimension
                        If BMWProperties IsNot Nothing Then
                            BMWProperties.IsChangeOn_1 = True
                            BMWProperties.IsChangeOn_1_Reason = sTargetDimension
                        End If
                    End If
                End If

            End If

            If String.Equals(TolItem?.OutputFlag, "1") Then
                If (Is_TolItem_ERuleDimension) Then

                    ' IsChangeOnUpTol
                    If (TolItem.Upper IsNot Nothing) AndAlso
                           (CM_DistanceDimensionCommand.DimensionCmd IsNot Nothing) Then
                        ' The tolerance rules match the first comparer's: Plus must equal Upper,
                        ' and Minus must equal the negation of Lower. Each difference is rounded
                        ' to four decimals and flagged once it reaches Threshold_TOL.
                        If Math.Round(Math.Abs(CM_DistanceDimensionCommand.DimensionCmd.Plus - CDbl(TolItem.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                            IsChangeOn_UpTolItem = True
                            IsChangeOn_UpTolItem_Reason_list.Add($"{sDifference}{String.Format(FORMAT_COORD, CM_DistanceDimensionCommand.DimensionCmd.Plus.ToString("F3"))} ({CM_DistanceDimensionCommand.DimensionCmd.ID})")
                        End If
                    End If

                    ' IsChangeOnLoTol
                    If (TolItem.Lower IsNot Nothing) AndAlso
                           (CM_DistanceDimensionCommand.DimensionCmd IsNot Nothing) Then
                        If Math.Round(Math.Abs(CM_DistanceDimensionCommand.DimensionCmd.Minus + CDbl(TolItem.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                            IsChangeOn_LoTolItem = True
                            IsChangeOn_LoTolItem_Reason_list.Add($"{sDifference}{String.Format(FORMAT_COORD, CM_DistanceDimensionCommand.DimensionCmd.Minus.ToString("F3"))} ({CM_DistanceDimensionCommand.DimensionCmd.ID})")
                        End If
                    End If

                End If
            End If

            ' The reasons are joined before the Select Case, so the properties object receives the
            ' same text as the ByRef outputs.
            IsChangeOn_UpTolItem_Reason = String.Join(vbCrLf, IsChangeOn_UpTolItem_Reason_list)
            IsChangeOn_LoTolItem_Reason = String.Join(vbCrLf, IsChangeOn_LoTolItem_Reason_list)


            ' The slot numbers here differ from the tolerance item numbers: D goes to slot 1, X to
            ' 2, Y to 3 and Z to 4. Any other letter writes nothing.
            Select Case sAxisLetter
                Case "D"
                    If BMWProperties IsNot Nothing Then
                        BMWProperties.IsChangeOn_1_LoTol = IsChangeOn_LoTolItem
                        BMWProperties.IsChangeOn_1_UpTol = IsChangeOn_UpTolItem
                        BMWProperties.IsChangeOn_1_LoTol_Reason = IsChangeOn_LoTolItem_Reason
                        BMWProperties.IsChangeOn_1_UpTol_Reason = IsChangeOn_UpTolItem_Reason
                    End If
                Case "X"
                    If BMWProperties IsNot Nothing Then
                        BMWProperties.IsChangeOn_2_LoTol = IsChangeOn_LoTolItem
                        BMWProperties.IsChangeOn_2_UpTol = IsChangeOn_UpTolItem
                        BMWProperties.IsChangeOn_2_LoTol_Reason = IsChangeOn_LoTolItem_Reason
                        BMWProperties.IsChangeOn_2_UpTol_Reason = IsChangeOn_UpTolItem_Reason
                    End If
                Case "Y"
                    If BMWProperties IsNot Nothing Then
                        BMWProperties.IsChangeOn_3_LoTol = IsChangeOn_LoTolItem
                        BMWProperties.IsChangeOn_3_UpTol = IsChangeOn_UpTolItem
                        BMWProperties.IsChangeOn_3_LoTol_Reason = IsChangeOn_LoTolItem_Reason
                        BMWProperties.IsChangeOn_3_UpTol_Reason = IsChangeOn_UpTolItem_Reason
                    End If
                Case "Z"
                    If BMWProperties IsNot Nothing Then
                        BMWProperties.IsChangeOn_4_LoTol = IsChangeOn_LoTolItem
                        BMWProperties.IsChangeOn_4_UpTol = IsChangeOn_UpTolItem
                        BMWProperties.IsChangeOn_4_LoTol_Reason = IsChangeOn_LoTolItem_Reason
                        BMWProperties.IsChangeOn_4_UpTol_Reason = IsChangeOn_UpTolItem_Reason
                    End If
            End Select

            ' True means the checks and copying finished. Whether anything changed is reported
            ' only through the flags.
            Compare_IsChangeOnBMWIppDistanceDimensionAxis = True
        Catch ex As Exception
            ' On failure the message is shown with the feature ID and the function returns False.
            ' Flags raised before the exception stay set, and reasons not yet written keep their
            ' earlier text.
            PresenterServices.DialogService.ShowError($"{ex.Message}{vbCrLf}{vbCrLf}{CSVFeatureViewItem.ID}", CurrentMethod)
        End Try
    End Function

End Class
