' Compares one feature's CSV coordinates with values from the measurement program and records any
' per-axis difference as change flags and reason texts on the view item.
' Compare_IsChangeOnXYZFeature chooses the reference point by feature kind: THEO read through the
' PCD feature command for DMIS elements, the Fides point for Fides features, or THEO and TARG
' otherwise. It logs a timing for each step it completes. The two dimension methods compare
' against the nominals of the feature's location dimension commands, after rounding to 4 decimals
' and checking against Threshold_XYZ. These methods only ever set the flags to True and never
' clear them. Option Compare Text makes the strategy and role name checks case-insensitive.
Option Compare Text

Imports System.ComponentModel

Partial Public Class ClsCompareModule
    Implements INotifyPropertyChanged

#Region " Constants "

#End Region

#Region " Properties "

#End Region

#Region " Compare - Änderung auf Koordinate "
    ''' <summary>
    ''' Compares the CSV point of one feature with the program's nominal or Fides point and sets
    ''' per-axis change flags with reasons. TELRILIN_VB features return False.
    ''' </summary>
    Private Function Compare_IsChangeOnXYZFeature(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                                  VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature,
                                                  IsToolkitCommand As Boolean) As Boolean
        ' True is returned only by the two early exits for distance dimensions and laser edge
        ' dimensions, which skip comparison entirely. Every other path returns False, so the
        ' outcome of a comparison is read from the flags on CSVFeatureViewItem.
        Dim Success As Boolean = False

        Dim METHODNAME = $"{ConstClassName} - Compare_IsChangeOnXYZFeature"


        Dim ChangeManager_PointObject As Common.Math.WAI.Point
        Dim PointDataWrapper As New Common.PCDWrapper.ClsPCDPointDataWrapper


        ' TotalSw spans the whole call, while StartupSw is restarted for each step and logged
        ' under "METHODNAME.step". Early returns record no timing for the steps after them, and
        ' they record no GESAMT total.
        Dim TotalSw As Stopwatch = Stopwatch.StartNew()
        Dim StartupSw As Stopwatch = Stopwatch.StartNew()

        Try
            StartupSw.Restart()

            ' Distance dimensions have no single point to compare, so they leave the view item
            ' untouched and report True.
            If VWFeature.IsDistanceDimension Then
                Success = True
                Return Success
            End If

            ' Laser edge dimension updates are skipped in the same way as distance dimensions.
            Select Case VWFeature.UpdateCase
                Case Common.ProcessINSFile.ProcessINSFile.ENUM_UPDATE_CASE.eUpdate_LASER_EDGE_DIM
                    Success = True
                    Return Success
                Case Else
            End Select

            StartupSw.Stop()
            CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{METHODNAME}.InitialChecks", StartupSw.ElapsedMilliseconds)


            StartupSw.Restart()
            ' TELRILIN_VB features return False before any point is compared.
            If Not CSVFeatureViewItem.OPR Is Nothing AndAlso
                   Not CSVFeatureViewItem.OPR.CSVFeature Is Nothing AndAlso
                   Not CSVFeatureViewItem.OPR.CSVFeature.MST Is Nothing AndAlso
                   CSVFeatureViewItem.OPR.CSVFeature.MST.StrategyName = "TELRILIN_VB" Then
                Success = False
                Return Success
            End If
            StartupSw.Stop()
            CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{METHODNAME}.StrategyCheck", StartupSw.ElapsedMilliseconds)


            StartupSw.Restart()
            ' Starts from the CSV coordinates. The flip-vector shift or the BK edge point below
            ' may replace this point before it is compared.
            ChangeManager_PointObject = New Common.Math.WAI.Point(CSVFeatureViewItem.X, CSVFeatureViewItem.Y, CSVFeatureViewItem.Z)
            StartupSw.Stop()
            CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{METHODNAME}.Initialization", StartupSw.ElapsedMilliseconds)


            StartupSw.Restart()
            ' For DMIS elements the nominal is read fresh from the PCD command in part coordinates
            ' with no alignment ID, and it overwrites VWFeature.THEO before the compare. A DMIS
            ' element without a DMISFeature returns False with no flags set.
            If VWFeature.IsDMISElement Then
                If VWFeature.DMISFeature Is Nothing Then
                    Success = False
                    Return Success
                End If

                If Not VWFeature.DMISFeature.CSVFeature Is Nothing Then
                    VWFeature.DMISFeature.CSVFeature.FeatureCommand.GetData(PointDataWrapper, PCDLRN.FDATA_TYPES.FT_THEO, PCDLRN.FDATA_DATASET.FD_ORIG, PCDLRN.FDATA_COORDSYS.FCS_PART, String.Empty, PCDLRN.ENUM_PLANE_TYPE.E_None)

                    VWFeature.THEO.X = PointDataWrapper.X
                    VWFeature.THEO.Y = PointDataWrapper.Y
                    VWFeature.THEO.Z = PointDataWrapper.Z

                    ' Moves the CSV point back by the thickness along the unflipped surface
                    ' vector. For example, thickness 2 and vector (0,0,1) turn (10,20,30) into
                    ' (10,20,28). The variable itself is reassigned, so the offset-point compare
                    ' below also uses the shifted point.
                    If CSVFeatureViewItem.IsMarkedForFlipVector Then ChangeManager_PointObject -= CSVFeatureViewItem.CSVFeature.ThicknessOffset * CSVFeatureViewItem.CSVFeature.UnflippedSurfaceVector

                    Compare_TwoPoints(CSVFeatureViewItem, ChangeManager_PointObject, VWFeature.THEO, sFeature)
                End If

                ' The constructed offset point reuses the same wrapper and overwrites
                ' VWFeature.THEO again, so after this block THEO holds the offset point. Its
                ' reasons carry the "OFFSET " prefix.
                If Not VWFeature.DMISFeature.CSVFeatureConstOffPoint Is Nothing Then
                    VWFeature.DMISFeature.CSVFeatureConstOffPoint.FeatureCommand.GetData(PointDataWrapper, PCDLRN.FDATA_TYPES.FT_THEO, PCDLRN.FDATA_DATASET.FD_ORIG, PCDLRN.FDATA_COORDSYS.FCS_PART, String.Empty, PCDLRN.ENUM_PLANE_TYPE.E_None)

                    VWFeature.THEO.X = PointDataWrapper.X
                    VWFeature.THEO.Y = PointDataWrapper.Y
                    VWFeature.THEO.Z = PointDataWrapper.Z

                    Compare_TwoPoints(CSVFeatureViewItem, ChangeManager_PointObject, VWFeature.THEO, $"OFFSET {sFeature}")
                End If
                StartupSw.Stop()
                CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{METHODNAME}.DMISElement", StartupSw.ElapsedMilliseconds)

            Else

                StartupSw.Restart()
                Dim BKEdgePoint_THEO As Common.Math.WAI.Point = Nothing
                Dim BKEdgePoint_Targ As Common.Math.WAI.Point = Nothing
                Dim CSVFeaturesOPRL = CSVFeatureViewItem.CSVFeature.OPR
                ' Only laser-measured TELRILIN_BK cut points take the computed edge point. A Nothing
                ' result leaves the CSV coordinates or the target point unchanged.
                If CSVFeaturesOPRL IsNot Nothing AndAlso
                   CSVFeaturesOPRL.IsMeasuredAsLaserFeature AndAlso
                   CSVFeaturesOPRL.CSVFeature.MST.StrategyName = "TELRILIN_BK" AndAlso
                   CSVFeatureViewItem.CSVFeature.RoleName = "TELRILIN_CUT_PT" Then

                    BKEdgePoint_THEO = CSVFeatureViewItem.CSVFeature.Compute_EdgePointForBK_THEO()
                    BKEdgePoint_Targ = CSVFeatureViewItem.CSVFeature.Compute_EdgePointForBK_TARG()

                    If BKEdgePoint_THEO IsNot Nothing Then ChangeManager_PointObject = BKEdgePoint_THEO
                    If BKEdgePoint_Targ IsNot Nothing Then CSVFeatureViewItem.CSVFeature.TargetPoint = BKEdgePoint_Targ

                End If
                StartupSw.Stop()
                CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{METHODNAME}.LaserEdgePoint", StartupSw.ElapsedMilliseconds)


                StartupSw.Restart()
                ' Fides features are compared only against the Fides point, which also carries I,
                ' J and K. No target comparison is made in this branch.
                If VWFeature.IsFidesFeature Then

                    ' Fides first
                    Dim FidesPointObject As New Common.ProcessINSFile.ProcessINSFile.oPoint(VWFeature.CSVFidesFeature.X, VWFeature.CSVFidesFeature.Y,
                                                                             VWFeature.CSVFidesFeature.Z, VWFeature.CSVFidesFeature.I,
                                                                             VWFeature.CSVFidesFeature.J, VWFeature.CSVFidesFeature.K)

                    If Not FidesPointObject Is Nothing Then

                        Compare_TwoPoints(CSVFeatureViewItem, ChangeManager_PointObject, FidesPointObject, sFeature)

                    End If

                Else

                    Compare_TwoPoints(CSVFeatureViewItem, ChangeManager_PointObject, VWFeature.THEO, sFeature)
                    ' The target comparison is skipped for toolkit commands and constructed
                    ' features. It uses CSVFeature.TargetPoint, which the BK edge step above may
                    ' already have replaced.
                    If Not IsToolkitCommand AndAlso Not VWFeature.PCDCmd.IsConstructedFeature Then Compare_TwoPoints(CSVFeatureViewItem, CSVFeatureViewItem.CSVFeature.TargetPoint, VWFeature.TARG, sTargCoord)
                End If
                StartupSw.Stop()
                CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{METHODNAME}.PointComparison", StartupSw.ElapsedMilliseconds)


                StartupSw.Restart()
                ' Rolls the three axis flags up into the feature flag. This runs only on the
                ' non-DMIS path, so DMIS elements get axis flags but no roll-up here.
                If CSVFeatureViewItem.IsChangeOn_X OrElse
                   CSVFeatureViewItem.IsChangeOn_Y OrElse
                   CSVFeatureViewItem.IsChangeOn_Z Then
                    CSVFeatureViewItem.IsChangeOn_XYZFeature = True
                End If
                StartupSw.Stop()
                CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{METHODNAME}.ChangeStatusUpdate", StartupSw.ElapsedMilliseconds)

            End If
            StartupSw.Restart()
            ' Releases the COM object behind the point data wrapper after the last GetData read of
            ' this call.
            PointDataWrapper.FinalReleasePointDataComObject()
            StartupSw.Stop()
            CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{METHODNAME}.Cleanup", StartupSw.ElapsedMilliseconds)

            TotalSw.Stop()
            CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance.AddTiming($"{METHODNAME}.GESAMT", TotalSw.ElapsedMilliseconds)
            Return Success

        Catch ex As Exception
            ' The error is shown with the feature ID so the failing row can be found. The method
            ' then returns Success as it stood, which is False.
            ViewModel.Services.PresenterServices.DialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{CSVFeatureViewItem.ID}", METHODNAME)
            Return Success

        End Try

    End Function
#End Region

#Region " X Y Z vs. THEO Dimension "
    ''' <summary>
    ''' Checks the CSV point, or the BK edge point for boundary commands, against every location
    ''' dimension attached to the feature. Each axis that differs by at least Threshold_XYZ is
    ''' flagged, and StatusView is updated along with it. TELRILIN_VB features return False, and
    ''' features that carry an IppDmsFeature return True without comparing.
    ''' </summary>
    Public Function Compare_IsChangeOnXYZDimension(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature) As Boolean
        Dim Success As Boolean = False
        Dim NominalPosition As Double

        Dim METHODNAME = $"{ConstClassName} - Compare_IsChangeOnXYZDimension"


        Try

            ' Vor der Prüfung muss sichergestellt werden, dass bei der VDA-Pkte. Messung die normalen VDA-Tastermesspunkte ohne Bearbeitung, also
            ' ohne Löschung der Koordinatenwerte im PCD-Merkmal INFO-Achse gelesen werden.

            If Not CSVFeatureViewItem.OPR Is Nothing AndAlso
                   Not CSVFeatureViewItem.OPR.CSVFeature Is Nothing AndAlso
                   Not CSVFeatureViewItem.OPR.CSVFeature.MST Is Nothing AndAlso
                   CSVFeatureViewItem.OPR.CSVFeature.MST.StrategyName = "TELRILIN_VB" Then
                Success = False
                Return Success
            End If

            ' Features with an IppDmsFeature count as handled and are not compared here.
            If Not CSVFeatureViewItem.CSVFeature Is Nothing AndAlso
               Not CSVFeatureViewItem.CSVFeature.IppDmsFeature Is Nothing Then
                Success = True
                Return Success
            End If

            Dim ChangeManager_PointObject As New Common.Math.WAI.Point(CSVFeatureViewItem.X, CSVFeatureViewItem.Y, CSVFeatureViewItem.Z)


            If CSVFeatureViewItem.VWFeature IsNot Nothing AndAlso CSVFeatureViewItem.VWFeature.PCDCmd IsNot Nothing Then
                Select Case CSVFeatureViewItem.VWFeature.PCDCmd.Type
                    Case PCDLRN.OBTYPE.OBTYPE_BOUNDARY

                        ' For boundary commands the compared point is the computed BK edge point
                        ' instead of the CSV coordinates, when it can be computed.
                        Dim BKEdgePoint_THEO As Common.Math.WAI.Point = CSVFeatureViewItem.CSVFeature.Compute_EdgePointForBK_THEO()
                        If BKEdgePoint_THEO IsNot Nothing Then ChangeManager_PointObject = BKEdgePoint_THEO

                    Case Else


                End Select
            End If


            Dim FirmaVM As Common.CommonEnumerations.ENUM_COMPANIES = CSVFeatureViewItem.CSVFeature.CSVSettings.Firma
            Select Case FirmaVM
                Case Common.CommonEnumerations.ENUM_COMPANIES.BMW
                    If CSVFeatureViewItem.VM_BMWIppProperties IsNot Nothing Then
                        Dim IsChangeFeature = CSVFeatureViewItem.VM_BMWIppProperties.VM_IsChangeFeature
                    End If
            End Select


            Dim strReasonX As String = String.Empty
            Dim strReasonY As String = String.Empty
            Dim strReasonZ As String = String.Empty



            If Not CSVFeatureViewItem.VWFeature Is Nothing Then

                ' Each location dimension command can raise flags independently. When several
                ' exceed the threshold on one axis, the reason written last wins.
                For Each cmm In CSVFeatureViewItem.VWFeature.ChangeManagerLocationDimensionCommands

                    Dim actual_value_x As Double
                    If Not cmm.DIMENSION_X_LOCATION Is Nothing Then

                        ' The reporting multiplier maps the CSV value into the dimension's
                        ' reporting sense. For example, X = 100.5 with multiplier -1 gives -100.5,
                        ' and against a nominal of -100.4 the difference is 0.1.
                        actual_value_x = ChangeManager_PointObject.X * cmm.MultiplierPosReporting_X

                        NominalPosition = cmm.DIMENSION_X_LOCATION.NOMINAL


                        ' Rounding to 4 decimals absorbs floating-point noise, so a difference of
                        ' 0.09999999 counts as 0.1 and meets a threshold of 0.1. Because the test
                        ' uses ">=", a difference exactly equal to the threshold is flagged.
                        If Math.Round(Math.Abs(actual_value_x - NominalPosition), 4) >= SettingsPresenter.Threshold_XYZ Then

                            ' The reason combines the sDimension prefix, the nominal formatted
                            ' with FORMAT_COORD, and the ID of the dimension's start command, so
                            ' the user can find the dimension that triggered it.
                            strReasonX = $"{sDimension}{String.Format(FORMAT_COORD, NominalPosition)} ({cmm.DIMENSION_START_LOCATION.ID})"

                            CSVFeatureViewItem.IsChangeOn_X_Reason = strReasonX
                            CSVFeatureViewItem.IsChangeOn_X = True

                            ' The per-axis StatusView entry mirrors the flag and reason for
                            ' display. The Lanromex variant below does not update it.
                            CSVFeatureViewItem.StatusView.XView.IsChangeOnProperty = True
                            CSVFeatureViewItem.StatusView.XView.IsChangeOnPropertyReason = strReasonX

                        End If

                    End If

                    Dim actual_value_y As Double
                    If Not cmm.DIMENSION_Y_LOCATION Is Nothing Then

                        actual_value_y = ChangeManager_PointObject.Y * cmm.MultiplierPosReporting_Y


                        NominalPosition = cmm.DIMENSION_Y_LOCATION.NOMINAL

                        If Math.Round(Math.Abs(actual_value_y - NominalPosition), 4) >= SettingsPresenter.Threshold_XYZ Then

                            strReasonY = $"{sDimension}{String.Format(FORMAT_COORD, NominalPosition)} ({cmm.DIMENSION_START_LOCATION.ID})"

                            CSVFeatureViewItem.IsChangeOn_Y_Reason = strReasonY
                            CSVFeatureViewItem.IsChangeOn_Y = True

                            CSVFeatureViewItem.StatusView.YView.IsChangeOnProperty = True
                            CSVFeatureViewItem.StatusView.YView.IsChangeOnPropertyReason = strReasonY

                        End If
                    End If

                    Dim actual_value_z As Double
                    If Not cmm.DIMENSION_Z_LOCATION Is Nothing Then

                        actual_value_z = ChangeManager_PointObject.Z * cmm.MultiplierPosReporting_Z


                        NominalPosition = cmm.DIMENSION_Z_LOCATION.NOMINAL


                        If Math.Round(Math.Abs(actual_value_z - NominalPosition), 4) >= SettingsPresenter.Threshold_XYZ Then

                            strReasonZ = $"{sDimension}{String.Format(FORMAT_COORD, NominalPosition)} ({cmm.DIMENSION_START_LOCATION.ID})"

                            CSVFeatureViewItem.IsChangeOn_Z_Reason = strReasonZ
                            CSVFeatureViewItem.IsChangeOn_Z = True

                            CSVFeatureViewItem.StatusView.ZView.IsChangeOnProperty = True
                            CSVFeatureViewItem.StatusView.ZView.IsChangeOnPropertyReason = strReasonZ

                        End If
                    End If

                Next

            End If


            ' This is reached even when VWFeature is Nothing or has no location dimensions, so
            ' True does not mean a comparison took place.
            Success = True


        Catch ex As Exception
            ViewModel.Services.PresenterServices.DialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{CSVFeatureViewItem.ID}", METHODNAME)
        End Try

        Return Success

    End Function

    ''' <summary>
    ''' Unlike the method above, this compares the feature command's THEO value rather than the CSV
    ''' coordinates, with no reporting multiplier and no StatusView update. The THEO is read per
    ''' dimension in the alignment active at that dimension's position in the program. It returns
    ''' False when VWFeature or its WPCDFeatCmd is missing.
    ''' </summary>
    Private Function Compare_IsChangeOnXYZDimensionLanromex(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                                        VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature) As Boolean


        Dim Success As Boolean = False
        Dim DimensionNominal_X As Double
        Dim DimensionNominal_Y As Double
        Dim DimensionNominal_Z As Double


        Dim METHODNAME = $"{ConstClassName} - Compare_IsChangeOnXYZDimensionLanromex"


        Try

            Dim PointDataWrapper As New Common.PCDWrapper.ClsPCDPointDataWrapper

            If CSVFeatureViewItem.VWFeature Is Nothing Then
                Success = False
                Return Success
            End If

            Dim WPCDFeatCmd As Common.PCDWrapper.ClsFeatureCommandWrapper = CSVFeatureViewItem.VWFeature.WPCDFeatCmd
            If WPCDFeatCmd Is Nothing Then
                Success = False
                Return Success
            End If

            Dim ChangeManager_LocationDimensionCommand As New Common.ProcessINSFile.ProcessINSFile.ChangeManager_LocationDimensionCommand

            Dim strReasonX As String = ""
            Dim strReasonY As String = ""
            Dim strReasonZ As String = ""


            For Each ChangeManager_LocationDimensionCommand In CSVFeatureViewItem.VWFeature.ChangeManagerLocationDimensionCommands

                ' Moves the program's insertion point to just after the dimension's start command
                ' before reading CurrentAlignment, so the alignment is taken at that position. The
                ' insertion point stays there after the loop ends.
                Dim cmd As PCDLRN.Command = ChangeManager_LocationDimensionCommand.DIMENSION_START_LOCATION.Parent
                Dim cmds As PCDLRN.Commands = cmd.Parent
                cmds.InsertionPointAfter(cmd)
                Dim align As PCDLRN.Command = cmds.CurrentAlignment

                ' The THEO is read in part coordinates of that alignment, once per dimension,
                ' because dimensions later in the program may sit under a different alignment.
                WPCDFeatCmd.GetData(PointDataWrapper, PCDLRN.FDATA_TYPES.FT_THEO, PCDLRN.FDATA_DATASET.FD_ORIG, PCDLRN.FDATA_COORDSYS.FCS_PART, align.ID, PCDLRN.ENUM_PLANE_TYPE.E_None)


                If Not ChangeManager_LocationDimensionCommand.DIMENSION_X_LOCATION Is Nothing Then

                    DimensionNominal_X = ChangeManager_LocationDimensionCommand.DIMENSION_X_LOCATION.NOMINAL

                    ' Uses the same 4-decimal rounding and ">=" threshold rule as the method
                    ' above, applied to the THEO value from the program.
                    If Math.Round(Math.Abs(PointDataWrapper.X - DimensionNominal_X), 4) >= SettingsPresenter.Threshold_XYZ Then
                        CSVFeatureViewItem.IsChangeOn_X_Reason = $"{sDimension}{String.Format(FORMAT_COORD, DimensionNominal_X)} ({ChangeManager_LocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                        CSVFeatureViewItem.IsChangeOn_X = True
                    End If

                End If


                If Not ChangeManager_LocationDimensionCommand.DIMENSION_Y_LOCATION Is Nothing Then
                    DimensionNominal_Y = ChangeManager_LocationDimensionCommand.DIMENSION_Y_LOCATION.NOMINAL
                    If Math.Round(Math.Abs(PointDataWrapper.Y - DimensionNominal_Y), 4) >= SettingsPresenter.Threshold_XYZ Then
                        CSVFeatureViewItem.IsChangeOn_Y_Reason = $"{sDimension}{String.Format(FORMAT_COORD, DimensionNominal_Y)} ({ChangeManager_LocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                        CSVFeatureViewItem.IsChangeOn_Y = True
                    End If
                End If


                If Not ChangeManager_LocationDimensionCommand.DIMENSION_Z_LOCATION Is Nothing Then
                    DimensionNominal_Z = ChangeManager_LocationDimensionCommand.DIMENSION_Z_LOCATION.NOMINAL
                    If Math.Round(Math.Abs(PointDataWrapper.Z - DimensionNominal_Z), 4) >= SettingsPresenter.Threshold_XYZ Then
                        CSVFeatureViewItem.IsChangeOn_Z_Reason = $"{sDimension}{String.Format(FORMAT_COORD, DimensionNominal_Z)} ({ChangeManager_LocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                        CSVFeatureViewItem.IsChangeOn_Z = True
                    End If
                End If

            Next

            ' The wrapper's COM object is released once, after all dimensions have been read
            ' through it.
            PointDataWrapper.FinalReleasePointDataComObject()

            ' True when the loop finishes, including when there are no location dimension commands
            ' at all. After an exception the method shows the error and returns False.
            Success = True

        Catch ex As Exception

            ViewModel.Services.PresenterServices.DialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{CSVFeatureViewItem.ID}", METHODNAME)

        End Try

        Return Success


    End Function
#End Region

End Class
