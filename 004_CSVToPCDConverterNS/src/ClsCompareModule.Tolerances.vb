Option Compare Text


Imports PCDLRN
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.PCDmis.ProbeData
Imports Common.ProcessThePPCommands.ProcessThePPCommands

Partial Public Class ClsCompareModule
    Implements System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' Compares the tolerance items 1 to 5 of one imported feature with the dimension commands
    ''' found for it in the inspection program. It sets the up/low change flags and reasons on
    ''' CSVFeatureViewItem, mirrors them for BMW, and returns True when any flag is set.
    ''' </summary>
    Private Function Compare_IsChangeOnTolerances(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature, ByVal VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature) As Boolean
        ' Sole result holder for the function. It is read once, after End Try, and no line here
        ' links its value to VWFeature.IsToolkitCommand. It is declared outside the Try, so the
        ' Catch path can still return it.
        Dim IsToolkitCommandBulk As Boolean = False
        ' Title passed to the error dialog in the Catch block, built from the class's
        ' ConstClassName and this method's name. NameOf keeps the title in step if the method is
        ' renamed.
        Dim myMethodFullName As String = $"{ConstClassName} - {NameOf(Compare_IsChangeOnTolerances)}"

        ' Phase one, per company, flags missing dimensions or axes. Phase two, after the Select,
        ' compares limits for every company, so a limit mismatch found there replaces a "missing"
        ' reason from phase one.
        Try
            ' Localized label for the reason text with " = " appended, e.g. "<axis label> =
            ' 0.500".
            Dim sAxis As String = $"{CSVFeatureViewItem.VM_CSVFeatures.Localize.ToolTip.ChangeManager_Axis} = "
            ' Localized nominal label, used only by the RT and T nominal checks.
            Dim sNennwert As String = $"{CSVFeatureViewItem.VM_CSVFeatures.Localize.ToolTip.ChangeManager_Nennwert} = "
            If Not String.Equals(CSVFeatureViewItem.ID, VWFeature.ID) Then
                Stop
            End If
            ' Company read from the feature's own CSV settings. It decides whether the BMW change
            ' model is fetched and whether the closing mirror block runs. The branch Select below
            ' reads Firma from the view-model settings instead, so the two choices follow
            ' different settings objects.
            Dim myFirma As ENUM_COMPANIES = CSVFeatureViewItem.CSVFeature.CSVSettings.Firma

            ' Starts as Nothing for every company. Each write in the closing mirror block tests it
            ' for Nothing before use.
            Dim myMemberVariable_IsChangeFeature As ViewModel.ViewModel_IsChangeOnFeature = Nothing
            ' The BMW change model is taken only for BMW features that have BMW properties.
            ' Otherwise it stays Nothing and the mirroring at the end does nothing.
            If myFirma = ENUM_COMPANIES.BMW AndAlso Not CSVFeatureViewItem.VM_BMWIppProperties Is Nothing Then
                ' This property access is the only source of the BMW change model. The BMW profile
                ' checks in phase one and the closing mirror block write their flags and reasons
                ' to it.
                myMemberVariable_IsChangeFeature = CSVFeatureViewItem.VM_BMWIppProperties.VM_IsChangeFeature
            End If
            ' CreateDimensions decides whether a missing dimension command counts as a change at
            ' all.
            Dim IsCreateDimensionCmdAllowed As Boolean = CSVFeatureViewItem.VM_CSVFeatures.VM_CSVSettings.CreateDimensions
            ' Phase one branches on the company taken from the view-model settings. Every branch
            ' only ever sets flags to True and writes reasons. The only numeric limit comparison
            ' in phase one is the BMW profile check.
            Select Case CSVFeatureViewItem.VM_CSVFeatures.VM_CSVSettings.Firma
                ' These three companies share one branch. Its missing-dimension check covers all
                ' five items whatever their E-rule mark or OutputFlag, unlike the default branch,
                ' which checks only marked items.
                Case ENUM_COMPANIES.GM, ENUM_COMPANIES.AUDI, ENUM_COMPANIES.LANROMEX
                    ' A GM, AUDI or LANROMEX feature whose name contains "_01" skips every check and
                    ' returns True straight away.
                    If CSVFeatureViewItem.CSVFeature.CSVFeatureName.Contains("_01") Then
                        ' Contains matches the substring anywhere in the name. For example,
                        ' "AB_01" and "AB_010X" both take this exit, while "AB_1" does not.
                        IsToolkitCommandBulk = True
                        ' Exit Try continues at the assignment after End Try. No flag or reason on
                        ' the item is written by this call, although True is returned.
                        Exit Try
                    End If
                    ' Missing-dimension and missing-axis checks for these companies run only when
                    ' dimension commands may be created.
                    If IsCreateDimensionCmdAllowed Then
                        ' With no dimension command at all, every tolerance item present is
                        ' flagged on both limits with the same missing-dimension reason.
                        If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                            ' Each item is guarded on its own, so only items present on the
                            ' feature are flagged. An item that is Nothing keeps whatever flags it
                            ' already had.
                            If Not CSVFeatureViewItem.TolItem_1 Is Nothing Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason = sDimensionIsMissing
                            End If
                            If Not CSVFeatureViewItem.TolItem_2 Is Nothing Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason = sDimensionIsMissing
                            End If
                            If Not CSVFeatureViewItem.TolItem_3 Is Nothing Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason = sDimensionIsMissing
                            End If
                            ' Items 4 and 5 are flagged here only when there are no commands at
                            ' all. This branch has no per-axis check for them, so when commands
                            ' exist they are looked at only in phase two.
                            If Not CSVFeatureViewItem.TolItem_4 Is Nothing Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = sDimensionIsMissing
                            End If
                            If Not CSVFeatureViewItem.TolItem_5 Is Nothing Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_5_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_5_Reason = sDimensionIsMissing
                            End If
                        End If

                        ' Only GM has an extra axis check, and only when the new RT rule for point
                        ' labels is active.
                        Select Case CSVFeatureViewItem.VM_CSVFeatures.VM_CSVSettings.Firma
                            ' AUDI and LANROMEX match no case in this inner Select. For them,
                            ' phase one flags nothing beyond the empty-collection case above.
                            Case ENUM_COMPANIES.GM
                                ' The rule flag is read from the CSV feature itself. A GM feature
                                ' without it gets no missing-axis check at all, only the
                                ' empty-collection check above.
                                If CSVFeatureViewItem.CSVFeature.IsNewRTRuleForPointLabelActive Then
                                    ' Only items whose OutputFlag is exactly "1" are checked,
                                    ' since String.Equals compares ordinally and ignores Option
                                    ' Compare Text.
                                    If Not CSVFeatureViewItem.TolItem_1 Is Nothing AndAlso String.Equals(CSVFeatureViewItem.TolItem_1.OutputFlag, "1") Then
                                        ' When several commands lack X, each one overwrites the
                                        ' reason. The text therefore names the last such command
                                        ' in collection order, while the flags stay True.
                                        For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                            ' Commands without a start location are ignored, and
                                            ' each command that has one but lacks the X axis flags
                                            ' the item.
                                            If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                                            myChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION Is Nothing Then
                                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1 = True
                                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1 = True
                                                ' Reason reads "<start ID> - X " followed by
                                                ' sAxisIsMissing. For example, a start ID "P1" gives
                                                ' "P1 - X " plus that text. The up and low reasons
                                                ' are always identical in this check.
                                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason = String.Format("{0} - X {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason = String.Format("{0} - X {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                            End If
                                        Next
                                    End If
                                    ' Item 2 is checked against the Y axis. The OutputFlag test is
                                    ' made per item, so item 2 can be checked while item 1 is
                                    ' skipped.
                                    If Not CSVFeatureViewItem.TolItem_2 Is Nothing AndAlso String.Equals(CSVFeatureViewItem.TolItem_2.OutputFlag, "1") Then
                                        For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                            If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                                            myChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION Is Nothing Then
                                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2 = True
                                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2 = True
                                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason = String.Format("{0} - Y {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason = String.Format("{0} - Y {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                            End If
                                        Next
                                    End If
                                    ' Item 3 is checked against the Z axis. Items 4 and 5 get no
                                    ' GM axis check in this branch.
                                    If Not CSVFeatureViewItem.TolItem_3 Is Nothing AndAlso String.Equals(CSVFeatureViewItem.TolItem_3.OutputFlag, "1") Then
                                        For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                            If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                                            myChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION Is Nothing Then
                                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3 = True
                                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3 = True
                                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason = String.Format("{0} - Z {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason = String.Format("{0} - Z {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                            End If
                                        Next
                                    End If
                                End If
                        End Select
                    End If

                ' The whole BMW block sits under CreateDimensions. With that setting off, BMW
                ' features reach phase two with no missing-dimension or missing-axis flags from
                ' this branch.
                Case ENUM_COMPANIES.BMW
                    If IsCreateDimensionCmdAllowed Then
                        ' Profile dimensions are checked only for the BMW case where the profile
                        ' is not yet in the program.
                        If VWFeature.UpdateCase = ENUM_UPDATE_CASE.BMW_PROFILE_NOT_IN_PPT Then
                            ' With no profile dimension, characteristic 1 is flagged on both
                            ' limits as a missing dimension.
                            If VWFeature.ChangeManagerProfileDimensions.Count = 0 Then
                                ' These profile flags are set on the BMW change model only. The
                                ' closing OR test reads just the item's ten flags, so a profile
                                ' change found here does not by itself make the function return
                                ' True.
                                myMemberVariable_IsChangeFeature.IsChangeOn_1_UpTol = True
                                myMemberVariable_IsChangeFeature.IsChangeOn_1_LoTol = True
                                myMemberVariable_IsChangeFeature.IsChangeOn_1_UpTol_Reason = sDimensionIsMissing
                                myMemberVariable_IsChangeFeature.IsChangeOn_1_LoTol_Reason = sDimensionIsMissing
                            Else
                                ' Every profile dimension command is compared. A later command
                                ' that also differs overwrites the reason, so the reason names the
                                ' last differing command.
                                For Each myChangeManagerProfileDimensionCommand As ChangeManager_ProfileDimensionCommand In VWFeature.ChangeManagerProfileDimensions
                                    ' UpTol from the BMW properties goes straight through CDbl,
                                    ' while LoTol below falls back to 0.0 when empty.
                                    If Math.Round(Math.Abs(myChangeManagerProfileDimensionCommand.UpTol - CDbl(CSVFeatureViewItem.VM_BMWIppProperties.Characteristic_1.UpTol)), 4) >= SettingsPresenter.Threshold_TOL Then
                                        ' Example: a command UpTol of 0.3 and a
                                        ' Characteristic_1.UpTol of "0.25" give 0.05. This is
                                        ' flagged when Threshold_TOL is 0.05 or less.
                                        myMemberVariable_IsChangeFeature.IsChangeOn_1_UpTol = True
                                        ' Reason is "M " plus the axis label, then the command's
                                        ' UpTol formatted with three decimals (0.3 becomes
                                        ' "0.300") and passed through FORMAT_COORD, then the
                                        ' command ID in brackets.
                                        myMemberVariable_IsChangeFeature.IsChangeOn_1_UpTol_Reason = $"M {sAxis}{String.Format(FORMAT_COORD, myChangeManagerProfileDimensionCommand.UpTol.ToString("F3"))} ({myChangeManagerProfileDimensionCommand.ID})"
                                    End If

                                    ' An empty or missing LoTol counts as 0.0. A command LoTol of
                                    ' 0.05 then differs by 0.05.
                                    Dim csvLoTol As Double = 0.0
                                    ' CDbl parses with the current culture, so the text must use
                                    ' that culture's decimal separator.
                                    If Not String.IsNullOrEmpty(CSVFeatureViewItem.VM_BMWIppProperties.Characteristic_1.LoTol) Then
                                        csvLoTol = CDbl(CSVFeatureViewItem.VM_BMWIppProperties.Characteristic_1.LoTol)
                                    End If
                                    ' Profile LoTol is compared by plain difference, unlike the
                                    ' location commands, which add Minus to the list's Lower
                                    ' value.
                                    If Math.Round(Math.Abs(myChangeManagerProfileDimensionCommand.LoTol - csvLoTol), 4) >= SettingsPresenter.Threshold_TOL Then
                                        ' No sign flip is applied here. A command LoTol of -0.1
                                        ' against a Characteristic_1.LoTol of "-0.1" gives 0 and
                                        ' is not flagged, while "0.1" would give 0.2.
                                        myMemberVariable_IsChangeFeature.IsChangeOn_1_LoTol = True
                                        ' The reason shows the command's LoTol as stored, with no
                                        ' negation, unlike the location reasons in phase two.
                                        myMemberVariable_IsChangeFeature.IsChangeOn_1_LoTol_Reason = $"M {sAxis}{String.Format(FORMAT_COORD, myChangeManagerProfileDimensionCommand.LoTol.ToString("F3"))} ({myChangeManagerProfileDimensionCommand.ID})"
                                    End If
                                Next
                            End If
                        End If

                        ' ##############################################################
                        If Not CSVFeatureViewItem.TolItem_1 Is Nothing Then
                            ' For BMW, each present item is flagged as missing when there are no
                            ' location commands, and otherwise per command for its own axis.
                            If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                                ' For BMW, a present item is flagged as missing without any
                                ' OutputFlag or E-rule test, as long as CreateDimensions is on.
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason = sDimensionIsMissing
                            Else
                                ' BMW scans every command, including those whose start ID begins
                                ' with "ESP_". In phase one, only the default branch skips those
                                ' IDs.
                                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                            myChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION Is Nothing Then
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_1 = True
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_1 = True
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason = String.Format("{0} - X {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason = String.Format("{0} - X {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                    End If
                                Next

                            End If
                        End If
                        ' Item 2 repeats item 1 on the Y axis, with the same empty-collection and
                        ' per-command rules.
                        If Not CSVFeatureViewItem.TolItem_2 Is Nothing Then
                            If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason = sDimensionIsMissing
                            Else
                                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                            myChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION Is Nothing Then
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_2 = True
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_2 = True
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason = String.Format("{0} - Y {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason = String.Format("{0} - Y {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                    End If
                                Next
                            End If
                        End If
                        ' Item 3 repeats the pattern on the Z axis.
                        If Not CSVFeatureViewItem.TolItem_3 Is Nothing Then
                            If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason = sDimensionIsMissing
                            Else
                                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                            myChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION Is Nothing Then
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_3 = True
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_3 = True
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason = String.Format("{0} - Z {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason = String.Format("{0} - Z {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                    End If
                                Next
                            End If
                        End If

                        ' ################################################
                        If Not CSVFeatureViewItem.TolItem_4 Is Nothing Then
                            ' On an empty collection, item 4 is flagged as missing whether or not
                            ' the feature is a hole. The hole test matters only when commands
                            ' exist.
                            If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = sDimensionIsMissing
                            Else
                                ' For holes item 4 is the diameter axis D; for other features it
                                ' is RT.
                                If CSVFeatureViewItem.CSVFeature.IsHole Then
                                    ' For hole features, each command with a start location but no
                                    ' D location flags item 4. The reason names the last such
                                    ' command.
                                    For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                                        myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION Is Nothing Then
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = String.Format("{0} - D {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = String.Format("{0} - D {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                        End If
                                    Next
                                Else
                                    ' Non-hole features need an RT location. A T location is not
                                    ' accepted in its place here, unlike the type "2" test in the
                                    ' default branch.
                                    For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                                        myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION Is Nothing Then
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = String.Format("{0} - RT {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = String.Format("{0} - RT {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        ' ################################################
                        If Not CSVFeatureViewItem.TolItem_5 Is Nothing Then
                            ' Item 5 is handled the same way for every BMW feature, with no hole
                            ' distinction.
                            If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_5_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_5_Reason = sDimensionIsMissing
                            Else
                                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                    ' Item 5 maps to the L axis.
                                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                                    myChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION Is Nothing Then
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_5 = True
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_5 = True
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_5_Reason = String.Format("{0} - L {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_5_Reason = String.Format("{0} - L {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                    End If
                                Next
                            End If
                        End If
                    End If

                ' Companies other than GM, AUDI, LANROMEX and BMW check only items that are marked as
                ' E-rule dimensions.
                Case Else
                    ' In the default branch, each item needs to be present and to carry its E-rule
                    ' mark. An unmarked item gets no phase-one check and is skipped by phase two
                    ' as well.
                    If Not CSVFeatureViewItem.TolItem_1 Is Nothing AndAlso
                       CSVFeatureViewItem.Is_TolItem_1_ERuleDimension Then
                        ' The axis scan runs whatever the CreateDimensions setting is. Only the
                        ' empty-collection check below depends on that setting.
                        For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                            ' Commands whose start location ID begins with "ESP_" are not checked
                            ' for a missing axis.
                            If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                            Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") AndAlso
                            myChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION Is Nothing Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason = String.Format("{0} -  - X {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason = String.Format("{0} -  - X {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)

                            End If
                        Next
                        ' A toolkit command reports axis presence through IsDimensionX rather than
                        ' through separate commands, so the create-dimension check below runs only
                        ' for non-toolkit features.
                        If VWFeature.IsToolkitCommand = True Then
                            ' When both this test and the scan above fire, this reason replaces
                            ' the command-based one written by the scan.
                            If VWFeature.IsDimensionX = False Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1 = True
                                ' The reason is built from the feature ID, not a command's start
                                ' ID, e.g. "<feature ID> - X " followed by the missing-axis text.
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason = String.Format("{0} - X {1}", VWFeature.ID, sAxisIsMissing)
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason = String.Format("{0} - X {1}", VWFeature.ID, sAxisIsMissing)
                            End If
                        ElseIf IsCreateDimensionCmdAllowed Then
                            ' An empty collection gives the scan above nothing to flag. This test
                            ' is what reports a missing dimension for a non-toolkit feature, and
                            ' with CreateDimensions off nothing is reported.
                            If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason = sDimensionIsMissing
                            End If
                        End If
                    End If
                    ' Item 2 repeats the item 1 pattern on Y, using IsDimensionY for toolkit
                    ' features.
                    If Not CSVFeatureViewItem.TolItem_2 Is Nothing AndAlso
                       CSVFeatureViewItem.Is_TolItem_2_ERuleDimension Then
                        For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                            If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                            Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") AndAlso
                            myChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION Is Nothing Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason = String.Format("{0} - Y {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason = String.Format("{0} - Y {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                            End If
                        Next
                        ' For toolkit features the CreateDimensions setting is not consulted.
                        ' IsDimensionY alone decides whether a missing axis is reported.
                        If VWFeature.IsToolkitCommand = True Then
                            If VWFeature.IsDimensionY = False Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason = String.Format("{0} - Y {1}", VWFeature.ID, sAxisIsMissing)
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason = String.Format("{0} - Y {1}", VWFeature.ID, sAxisIsMissing)
                            End If
                        ElseIf IsCreateDimensionCmdAllowed Then
                            ' Reached only for non-toolkit features with CreateDimensions on.
                            If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason = sDimensionIsMissing
                            End If
                        End If
                    End If
                    ' Item 3 repeats the pattern on Z, using IsDimensionZ for toolkit features.
                    If Not CSVFeatureViewItem.TolItem_3 Is Nothing AndAlso
                       CSVFeatureViewItem.Is_TolItem_3_ERuleDimension Then
                        For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                            If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                            Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") AndAlso
                            myChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION Is Nothing Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason = String.Format("{0} - Z {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason = String.Format("{0} - Z {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                            End If
                        Next
                        If VWFeature.IsToolkitCommand = True Then
                            If VWFeature.IsDimensionZ = False Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason = String.Format("{0} - Z {1}", VWFeature.ID, sAxisIsMissing)
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason = String.Format("{0} - Z {1}", VWFeature.ID, sAxisIsMissing)
                            End If
                        ElseIf IsCreateDimensionCmdAllowed Then
                            If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason = sDimensionIsMissing
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason = sDimensionIsMissing
                            End If
                        End If
                    End If
                    ' The item 4 check depends on its Type. Types other than "4" and "2" get no
                    ' phase-one check in this branch.
                    If Not CSVFeatureViewItem.TolItem_4 Is Nothing AndAlso
                        CSVFeatureViewItem.Is_TolItem_4_ERuleDimension Then

                        ' Select Case on a string also follows Option Compare Text. This makes no
                        ' difference for the digit codes used here.
                        Select Case CSVFeatureViewItem.TolItem_4.Type
                            ' Type "4" only reports a missing dimension, and only for the matching
                            ' strategy with CreateDimensions on. No axis scan is made for this
                            ' type here.
                            Case "4"
                                ' The strategy name test uses VB "=", so under Option Compare Text
                                ' it matches "TELRILIN_VB" without regard to case.
                                If CSVFeatureViewItem.VM_CSV_MST.StrategyName = "TELRILIN_VB" Then
                                    ' For item type "4" this branch only flags a missing
                                    ' dimension. The diameter itself is compared later.
                                    If IsCreateDimensionCmdAllowed Then
                                        ' When commands exist, this branch flags nothing. Any D
                                        ' mismatch for type "4" is left to phase two.
                                        If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = sDimensionIsMissing
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = sDimensionIsMissing
                                        End If
                                    End If
                                End If
                            Case "2"
                                If VWFeature.IsDMISElement Then
                                    For Each myDimCmd As ChangeManager_DimCmd In VWFeature.CM_VWFeatureInPCD.CM_DimCmds
                                        If Object.Equals(myDimCmd.cmdPCD, $"{VWFeature.ID}P") Then
                                            Dim myType = myDimCmd.cmdPCD.Type
                                        End If
                                    Next
                                Else
                                    ' The command with the last missing RT and T, among those with
                                    ' a start location and no "ESP_" prefix, names the reason.
                                    For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                        ' RT is reported missing only when both RT and T are
                                        ' absent, so a command carrying either axis passes.
                                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso
                                            Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") AndAlso
                                            myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION Is Nothing AndAlso
                                            myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION Is Nothing Then
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = String.Format("{0} - RT {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = String.Format("{0} - RT {1}", myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID, sAxisIsMissing)
                                        End If
                                    Next
                                    ' Toolkit features use the IsDimensionRT flag in place of the
                                    ' command scan.
                                    If VWFeature.IsToolkitCommand = True Then
                                        ' When IsDimensionRT is False, the reason is built from
                                        ' the feature ID and replaces any reason the scan above
                                        ' wrote.
                                        If VWFeature.IsDimensionRT = False Then
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = String.Format("{0} - RT {1}", VWFeature.ID, sAxisIsMissing)
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = String.Format("{0} - RT {1}", VWFeature.ID, sAxisIsMissing)
                                        End If
                                    ElseIf IsCreateDimensionCmdAllowed Then
                                        ' As for items 1 to 3, the empty-collection case is
                                        ' flagged only for non-toolkit features with
                                        ' CreateDimensions on.
                                        If VWFeature.ChangeManagerLocationDimensionCommands.Count = 0 Then
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = sDimensionIsMissing
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = sDimensionIsMissing
                                        End If
                                    End If
                                End If
                        End Select
                    End If
            End Select


            ' #################################################################################################################
            ' #################################################################################################################
            If Not CSVFeatureViewItem.TolItem_1 Is Nothing AndAlso
                    Not CSVFeatureViewItem.TolItem_1.Upper Is Nothing AndAlso
                    CSVFeatureViewItem.Is_TolItem_1_ERuleDimension Then

                ' Phase two starts here and runs for every company. An upper limit is compared
                ' only if the item is present, has an Upper value and carries its E-rule mark. A
                ' non-numeric Upper makes CDbl throw, and the Catch then reports it and skips
                ' every later check. Example: DimAxis_X.UpTol 0.5 and Upper "0.4" give 0.1, which
                ' is flagged when Threshold_TOL is 0.1 or less.
                If VWFeature.IsToolkitCommand Then
                    ' Toolkit commands are compared on the feature's own DimAxis values, so their
                    ' reason carries no command ID in brackets.
                    If Math.Round(Math.Abs(VWFeature.DimAxis_X.UpTol - CDbl(CSVFeatureViewItem.TolItem_1.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                        CSVFeatureViewItem.IsChangeOn_UpTolItem_1 = True
                        CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason = $"X {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_X.UpTol.ToString("F3"))}"
                    End If
                End If
                ' Flags are only ever set to True, never cleared, but each match overwrites the
                ' reason. When several commands differ, the reason names the last one in the
                ' collection, and it replaces any reason written by the toolkit check just above.
                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                    ' Commands whose start location ID begins with "ESP_" are excluded from every
                    ' tolerance comparison, and from the missing-axis checks in the default
                    ' branch.
                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                        ' A command without an X location is not compared here. Only phase one can
                        ' flag that command, as a missing axis.
                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION Is Nothing Then
                            ' Rounding to 4 places before the >= test absorbs binary noise. A
                            ' difference like 0.09999999999 becomes 0.1, so it is flagged when
                            ' Threshold_TOL is 0.1 instead of falling just below it.
                            If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION.Plus - CDbl(CSVFeatureViewItem.TolItem_1.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                                ' Upper limits compare by plain difference, because Plus and Upper
                                ' share a sign. Plus 0.5 and Upper "0.5" give 0, while Upper
                                ' "0.45" gives 0.05. With Threshold_TOL at 0, every compared limit
                                ' is flagged, since a rounded absolute difference is never below
                                ' 0.
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1 = True
                                ' The reason is Plus formatted with three decimals and passed
                                ' through FORMAT_COORD, after the axis letter and label, followed
                                ' by the start ID in brackets.
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason = $"X {sAxis}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION.Plus.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                            End If
                        End If
                    End If
                Next
            End If

            ' Item 2 runs the same upper-limit comparison on the Y axis and DimAxis_Y.
            If Not CSVFeatureViewItem.TolItem_2 Is Nothing AndAlso
        Not CSVFeatureViewItem.TolItem_2.Upper Is Nothing AndAlso
        CSVFeatureViewItem.Is_TolItem_2_ERuleDimension Then

                If VWFeature.IsToolkitCommand Then
                    If Math.Round(Math.Abs(VWFeature.DimAxis_Y.UpTol - CDbl(CSVFeatureViewItem.TolItem_2.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                        CSVFeatureViewItem.IsChangeOn_UpTolItem_2 = True
                        CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason = $"Y {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_Y.UpTol.ToString("F3"))}"
                    End If
                End If
                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION Is Nothing Then
                            ' Example: a Y Plus of 0.2 and an Upper of "0.3" give 0.1. With
                            ' Threshold_TOL 0.05, the item is flagged.
                            If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION.Plus - CDbl(CSVFeatureViewItem.TolItem_2.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason = $"Y {sAxis}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION.Plus.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                            End If
                        End If
                    End If
                Next
            End If

            ' Item 3 runs the same comparison on the Z axis and DimAxis_Z.
            If Not CSVFeatureViewItem.TolItem_3 Is Nothing AndAlso
                        Not CSVFeatureViewItem.TolItem_3.Upper Is Nothing AndAlso
                        CSVFeatureViewItem.Is_TolItem_3_ERuleDimension Then

                If VWFeature.IsToolkitCommand Then
                    If Math.Round(Math.Abs(VWFeature.DimAxis_Z.UpTol - CDbl(CSVFeatureViewItem.TolItem_3.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                        CSVFeatureViewItem.IsChangeOn_UpTolItem_3 = True
                        CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason = $"Z {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_Z.UpTol.ToString("F3"))}"
                    End If
                End If
                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION Is Nothing Then
                            If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION.Plus - CDbl(CSVFeatureViewItem.TolItem_3.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason = $"Z {sAxis}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION.Plus.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                            End If
                        End If
                    End If
                Next
            End If

            ' #################################################################################################################
            '   TOLITEM-4
            If Not CSVFeatureViewItem.TolItem_4 Is Nothing AndAlso
               Not CSVFeatureViewItem.TolItem_4.Upper Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_4_ERuleDimension Then

                ' Type "4" compares item 4 against the D axis; types "1", "2" and "3" compare it
                ' against RT, T and, for BMW, D. Any other type skips item 4.
                Select Case CSVFeatureViewItem.TolItem_4.Type
                    ' Type "4" compares item 4's upper limit against the D axis only. RT and T are
                    ' not looked at for this type.
                    Case "4"
                        If VWFeature.IsToolkitCommand Then
                            ' Example: a DimAxis_D.UpTol of 0.1 and an Upper of "0.15" give 0.05.
                            If Math.Round(Math.Abs(VWFeature.DimAxis_D.UpTol - CDbl(CSVFeatureViewItem.TolItem_4.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                ' Slot features keep the D value but label it W in the reason.
                                If VerifyIf.IsVWSlot(VWFeature.MP) Then
                                    CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = $"W {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_D.UpTol.ToString("F3"))}"
                                Else
                                    CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = $"D {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_D.UpTol.ToString("F3"))}"
                                End If
                            End If
                        End If
                        ' The command scan also runs for toolkit features, after the DimAxis_D
                        ' check.
                        For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                            If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                                If Not myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION Is Nothing Then
                                    ' This is the same difference rule as for items 1 to 3,
                                    ' applied to the D location's Plus. For example, Plus 0.25
                                    ' against Upper "0.2" gives 0.05.
                                    If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.Plus - CDbl(CSVFeatureViewItem.TolItem_4.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                        ' The slot test depends only on the feature, so every
                                        ' reason for one feature uses the same W or D label.
                                        If VerifyIf.IsVWSlot(VWFeature.MP) Then
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = $"W {sAxis}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.Plus.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                        Else
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = $"D {sAxis}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.Plus.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    ' Types "1", "2" and "3" share one path, and their order in the Case list has
                    ' no effect.
                    Case "2", "3", "1"
                        If VWFeature.IsToolkitCommand Then
                            ' Toolkit features are compared only on DimAxis_RT here. T, D and the
                            ' nominal tests come only from the command scan.
                            If Math.Round(Math.Abs(VWFeature.DimAxis_RT.UpTol - CDbl(CSVFeatureViewItem.TolItem_4.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = $"RT {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_RT.UpTol.ToString("F3"))}"
                            End If
                        End If
                        For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                            If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                                If Not myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION Is Nothing Then
                                    ' RT Plus is compared like the other axes, so Plus 0.3 against
                                    ' Upper "0.3" gives 0 and is not flagged.
                                    If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION.Plus - CDbl(CSVFeatureViewItem.TolItem_4.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = $"RT {sAxis}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION.Plus.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    End If
                                End If
                                ' The nominal test is separate from the Plus test, so an RT
                                ' location can flag the item through either one, even when Plus
                                ' matches Upper.
                                If Not myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION Is Nothing Then
                                    ' The nominal is tested against zero, not against the list.
                                    ' Any RT nominal whose magnitude rounds to Threshold_TOL or
                                    ' more is flagged, e.g. NOMINAL 0.2 with threshold 0.1, and
                                    ' the reason uses the nominal label.
                                    If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION.NOMINAL), 4) >= SettingsPresenter.Threshold_TOL Then
                                        ' The same nominal test is repeated in the lower-limit
                                        ' pass. A nonzero RT nominal therefore flags both limits
                                        ' of item 4.
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                        ' The reason uses the nominal label and the NOMINAL value,
                                        ' e.g. NOMINAL 0.2 shown as "0.200" before FORMAT_COORD,
                                        ' followed by the start ID.
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = $"RT {sNennwert}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION.NOMINAL.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    End If
                                End If


                                ' Within one command, the T and D checks run after RT, so their
                                ' reason text replaces an RT reason for the same item while the
                                ' flag stays set.
                                If Not myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION Is Nothing Then
                                    ' T Plus is compared against the same item 4 Upper as RT. For
                                    ' example, T Plus 0.1 against Upper "0.3" gives 0.2.
                                    If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION.Plus - CDbl(CSVFeatureViewItem.TolItem_4.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = $"T {sAxis}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION.Plus.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    End If
                                End If
                                If Not myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION Is Nothing Then
                                    ' Like the RT nominal above, a T nominal is expected to be
                                    ' zero, and any larger magnitude marks the item as changed.
                                    If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION.NOMINAL), 4) >= SettingsPresenter.Threshold_TOL Then
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                        CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = $"T {sNennwert}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION.NOMINAL.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    End If
                                End If


                                ' The D axis is compared for these types only when BMW properties
                                ' exist.
                                If Not CSVFeatureViewItem.VM_BMWIppProperties Is Nothing Then
                                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION Is Nothing Then
                                        ' Example: a D Plus of 0.25 against an Upper of "0.2"
                                        ' gives 0.05, flagged when Threshold_TOL is 0.05 or less.
                                        If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.Plus - CDbl(CSVFeatureViewItem.TolItem_4.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4 = True
                                            ' The D axis is compared against the same item 4 limit
                                            ' as RT and T.
                                            Dim myType As String = CSVFeatureViewItem.VM_BMWIppProperties.Type
                                            CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason = $"D {sAxis}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.Plus.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                        End If
                                    End If
                                End If
                            End If
                        Next

                End Select
            End If

            ' #################################################################################################################
            '   TOLITEM-5
            If Not CSVFeatureViewItem.TolItem_5 Is Nothing AndAlso
               Not CSVFeatureViewItem.TolItem_5.Upper Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_5_ERuleDimension Then

                ' Item 5 is compared on the L axis.
                If VWFeature.IsToolkitCommand Then
                    ' Item 5 has no Type switch, so every present, E-rule-marked item 5 with an
                    ' Upper value is compared on L.
                    If Math.Round(Math.Abs(VWFeature.DimAxis_L.UpTol - CDbl(CSVFeatureViewItem.TolItem_5.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                        CSVFeatureViewItem.IsChangeOn_UpTolItem_5 = True
                        CSVFeatureViewItem.IsChangeOn_UpTolItem_5_Reason = $"L {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_L.UpTol.ToString("F3"))}"
                    End If
                End If
                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION Is Nothing Then
                            ' Example: an L Plus of 1.0 against an Upper of "0.8" gives 0.2.
                            If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION.Plus - CDbl(CSVFeatureViewItem.TolItem_5.Upper)), 4) >= SettingsPresenter.Threshold_TOL Then
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_UpTolItem_5_Reason = $"L {sAxis}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION.Plus.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                            End If
                        End If
                    End If
                Next
            End If


            ' ##################################################################################################################
            If Not CSVFeatureViewItem.TolItem_1 Is Nothing AndAlso
        Not CSVFeatureViewItem.TolItem_1.Lower Is Nothing AndAlso
        CSVFeatureViewItem.Is_TolItem_1_ERuleDimension Then

                ' Lower limits are checked after all upper limits and set only the LoTol flags.
                ' Example: a DimAxis_X.LoTol of -0.5 and a Lower of "-0.5" give 0 and are not
                ' flagged.
                If VWFeature.IsToolkitCommand = True Then
                    ' The toolkit path subtracts instead of adding, so DimAxis_X.LoTol already
                    ' carries the same sign as the list's Lower value.
                    If Math.Round(Math.Abs(VWFeature.DimAxis_X.LoTol - CDbl(CSVFeatureViewItem.TolItem_1.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                        CSVFeatureViewItem.IsChangeOn_LoTolItem_1 = True
                        CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason = $"X {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_X.LoTol.ToString("F3"))}"
                    End If
                End If
                ' As in the upper pass, commands without a start location or with an "ESP_" start
                ' ID are skipped.
                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION Is Nothing Then
                            ' Lower limits compare by sum because the command keeps Minus with the
                            ' opposite sign to the list's Lower value. For example, Minus 0.5 and
                            ' Lower "-0.5" give |0.5 + (-0.5)| = 0, so nothing is flagged. Minus
                            ' 0.5 and Lower "-0.3" give 0.2, which is flagged when Threshold_TOL
                            ' is at most 0.2.
                            If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION.Minus + CDbl(CSVFeatureViewItem.TolItem_1.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                                ' Only item 1's lower-limit flag is set here. The upper flag
                                ' depends only on the upper pass and on phase one.
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1 = True
                                ' The reason shows -Minus so the operator sees the program's value
                                ' in the list's sign convention, e.g. Minus 0.5 is shown as
                                ' -0.500.
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason = $"X {sAxis}{String.Format(FORMAT_COORD, (-myChangeManagerLocationDimensionCommand.DIMENSION_X_LOCATION.Minus).ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                            End If
                        End If
                    End If
                Next
            End If

            ' Item 2's lower limit follows the same sum rule on Y, with DimAxis_Y compared by
            ' difference for toolkit features.
            If Not CSVFeatureViewItem.TolItem_2 Is Nothing AndAlso
       Not CSVFeatureViewItem.TolItem_2.Lower Is Nothing AndAlso
       CSVFeatureViewItem.Is_TolItem_2_ERuleDimension Then

                If VWFeature.IsToolkitCommand = True Then
                    If Math.Round(Math.Abs(VWFeature.DimAxis_Y.LoTol - CDbl(CSVFeatureViewItem.TolItem_2.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                        CSVFeatureViewItem.IsChangeOn_LoTolItem_2 = True
                        CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason = $"Y {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_Y.LoTol.ToString("F3"))}"
                    End If
                End If

                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION Is Nothing Then
                            ' Example: a Y Minus of 0.1 and a Lower of "-0.15" give |-0.05| =
                            ' 0.05.
                            If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION.Minus + CDbl(CSVFeatureViewItem.TolItem_2.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2 = True
                                ' The reason negates Minus, so a Minus of 0.1 appears as -0.100.
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason = $"Y {sAxis}{String.Format(FORMAT_COORD, (-myChangeManagerLocationDimensionCommand.DIMENSION_Y_LOCATION.Minus).ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                            End If
                        End If
                    End If
                Next
            End If

            ' Item 3's lower limit follows the same rules on Z.
            If Not CSVFeatureViewItem.TolItem_3 Is Nothing AndAlso
        Not CSVFeatureViewItem.TolItem_3.Lower Is Nothing AndAlso
        CSVFeatureViewItem.Is_TolItem_3_ERuleDimension Then

                If VWFeature.IsToolkitCommand = True Then
                    If Math.Round(Math.Abs(VWFeature.DimAxis_Z.LoTol - CDbl(CSVFeatureViewItem.TolItem_3.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                        CSVFeatureViewItem.IsChangeOn_LoTolItem_3 = True
                        CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason = $"Z {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_Z.LoTol.ToString("F3"))}"
                    End If
                End If

                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION Is Nothing Then
                            ' Example: a Z Minus of 0.2 and a Lower of "0.2" with the same sign
                            ' give 0.4. This is flagged for any Threshold_TOL up to 0.4.
                            If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION.Minus + CDbl(CSVFeatureViewItem.TolItem_3.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason = $"Z {sAxis}{String.Format(FORMAT_COORD, (-myChangeManagerLocationDimensionCommand.DIMENSION_Z_LOCATION.Minus).ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                            End If
                        End If
                    End If
                Next
            End If

            ' ####################################################################################################
            If Not CSVFeatureViewItem.TolItem_4 Is Nothing AndAlso
               Not CSVFeatureViewItem.TolItem_4.Lower Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_4_ERuleDimension Then

                ' The lower-limit switch mirrors the upper-limit one above: type "4" uses D, while
                ' "1", "2" and "3" use RT, T and, for BMW, D.
                Select Case CSVFeatureViewItem.TolItem_4.Type
                    ' The type "4" lower limit uses D, with the same W label rule for slot
                    ' features as in the upper pass.
                    Case "4"
                        If VWFeature.IsToolkitCommand = True Then
                            ' Toolkit D lower limit by difference. For example, a LoTol of -0.1
                            ' and a Lower of "-0.1" give 0.
                            If Math.Round(Math.Abs(VWFeature.DimAxis_D.LoTol - CDbl(CSVFeatureViewItem.TolItem_4.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                If VerifyIf.IsVWSlot(VWFeature.MP) Then
                                    CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = $"W {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_D.LoTol.ToString("F3"))}"
                                Else
                                    CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = $"D {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_D.LoTol.ToString("F3"))}"
                                End If
                            End If
                        End If
                        For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                            If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                                If Not myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION Is Nothing Then
                                    ' Example: a D Minus of 0.1 and a Lower of "-0.1" give 0,
                                    ' while a Lower of "-0.05" gives 0.05.
                                    If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.Minus + CDbl(CSVFeatureViewItem.TolItem_4.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                        If VerifyIf.IsVWSlot(VWFeature.MP) Then
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = $"W {sAxis}{String.Format(FORMAT_COORD, (-myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.Minus).ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                        Else
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = $"D {sAxis}{String.Format(FORMAT_COORD, (-myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.Minus).ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Case "2", "3", "1"
                        If VWFeature.IsToolkitCommand = True Then
                            If Math.Round(Math.Abs(VWFeature.DimAxis_RT.LoTol - CDbl(CSVFeatureViewItem.TolItem_4.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = $"RT {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_RT.LoTol.ToString("F3"))}"
                            End If
                        End If
                        ' Within one command, RT, the RT nominal, T, the T nominal and then D are
                        ' tested in that order, so the last matching test writes the lower reason.
                        For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                            If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                                If Not myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION Is Nothing Then
                                    ' RT lower limit uses the same sum rule. Minus 0.2 and Lower
                                    ' "-0.2" give 0 and are not flagged.
                                    If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION.Minus + CDbl(CSVFeatureViewItem.TolItem_4.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = $"RT {sAxis}{String.Format(FORMAT_COORD, (-myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION.Minus).ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    End If
                                End If
                                If Not myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION Is Nothing Then
                                    ' This is the same nominal test as in the upper pass. It does
                                    ' not use Lower at all.
                                    If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION.NOMINAL), 4) >= SettingsPresenter.Threshold_TOL Then
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = $"RT {sNennwert}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_RT_LOCATION.NOMINAL.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    End If
                                End If


                                If Not myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION Is Nothing Then
                                    ' T Minus uses the sum rule against the same item 4 Lower as
                                    ' RT.
                                    If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION.Minus + CDbl(CSVFeatureViewItem.TolItem_4.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = $"T {sAxis}{String.Format(FORMAT_COORD, (-myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION.Minus).ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    End If
                                End If
                                If Not myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION Is Nothing Then
                                    If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION.NOMINAL), 4) >= SettingsPresenter.Threshold_TOL Then
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                        CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = $"T {sNennwert}{String.Format(FORMAT_COORD, myChangeManagerLocationDimensionCommand.DIMENSION_T_LOCATION.NOMINAL.ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    End If
                                End If


                                ' The D check for types 1 to 3 depends on BMW properties being
                                ' present, not on the company setting.
                                If Not CSVFeatureViewItem.VM_BMWIppProperties Is Nothing Then
                                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION Is Nothing Then
                                        ' Example: a D Minus of 0.3 and a Lower of "-0.2" give
                                        ' 0.1.
                                        If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.Minus + CDbl(CSVFeatureViewItem.TolItem_4.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4 = True
                                            Dim myType As String = CSVFeatureViewItem.VM_BMWIppProperties.Type
                                            CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason = $"D {sAxis}{String.Format(FORMAT_COORD, (-myChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.Minus).ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                        End If
                                    End If
                                End If
                            End If
                        Next
                End Select

            End If

            ' ####################################################################################################
            If Not CSVFeatureViewItem.TolItem_5 Is Nothing AndAlso
        Not CSVFeatureViewItem.TolItem_5.Lower Is Nothing AndAlso
        CSVFeatureViewItem.Is_TolItem_5_ERuleDimension Then

                ' Item 5's lower limit is compared on L: toolkit features by difference, commands
                ' by sum.
                If VWFeature.IsToolkitCommand = True Then
                    If Math.Round(Math.Abs(VWFeature.DimAxis_L.LoTol - CDbl(CSVFeatureViewItem.TolItem_5.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                        CSVFeatureViewItem.IsChangeOn_LoTolItem_5 = True
                        CSVFeatureViewItem.IsChangeOn_LoTolItem_5_Reason = $"L {sAxis}{String.Format(FORMAT_COORD, VWFeature.DimAxis_L.LoTol.ToString("F3"))}"
                    End If
                End If


                For Each myChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                    If Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION Is Nothing AndAlso Not myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then
                        If Not myChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION Is Nothing Then
                            ' Example: an L Minus of 0.5 and a Lower of "-0.5" give 0, while a
                            ' Lower of "-0.4" gives 0.1.
                            If Math.Round(Math.Abs(myChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION.Minus + CDbl(CSVFeatureViewItem.TolItem_5.Lower)), 4) >= SettingsPresenter.Threshold_TOL Then
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_LoTolItem_5_Reason = $"L {sAxis}{String.Format(FORMAT_COORD, (-myChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION.Minus).ToString("F3"))} ({myChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                            End If
                        End If
                    End If
                Next

            End If

            ' ####################################################################################################
            If myFirma = ENUM_COMPANIES.BMW Then
                ' For BMW, each flagged item is copied onto the change-feature model and the
                ' status view. Items 1 to 3 map to X, Y and Z, item 4 to characteristic 1 and item
                ' 5 to characteristic 2.
                If CSVFeatureViewItem.IsChangeOn_LoTolItem_1 AndAlso Not myMemberVariable_IsChangeFeature Is Nothing Then
                    ' The reason text is copied as it stands, so the BMW model shows the same
                    ' last-written reason as the item.
                    myMemberVariable_IsChangeFeature.IsChangeOn_X_LoTol = True
                    myMemberVariable_IsChangeFeature.IsChangeOn_X_LoTol_Reason = CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason

                    ' The status view is updated only together with the BMW model, so it stays
                    ' unchanged when that model is Nothing.
                    CSVFeatureViewItem.StatusView.TolXLowerView.IsChangeOnProperty = True
                    ' The status view receives the same flag and reason as the BMW model for the
                    ' lower X tolerance.
                    CSVFeatureViewItem.StatusView.TolXLowerView.IsChangeOnPropertyReason = CSVFeatureViewItem.IsChangeOn_LoTolItem_1_Reason
                End If
                ' Item 2's lower limit maps to the Y fields on the model and the status view.
                If CSVFeatureViewItem.IsChangeOn_LoTolItem_2 AndAlso Not myMemberVariable_IsChangeFeature Is Nothing Then
                    myMemberVariable_IsChangeFeature.IsChangeOn_Y_LoTol = True
                    myMemberVariable_IsChangeFeature.IsChangeOn_Y_LoTol_Reason = CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason
                    CSVFeatureViewItem.StatusView.TolYLowerView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.TolYLowerView.IsChangeOnPropertyReason = CSVFeatureViewItem.IsChangeOn_LoTolItem_2_Reason
                End If
                ' Item 3's lower limit maps to the Z fields.
                If CSVFeatureViewItem.IsChangeOn_LoTolItem_3 AndAlso Not myMemberVariable_IsChangeFeature Is Nothing Then
                    myMemberVariable_IsChangeFeature.IsChangeOn_Z_LoTol = True
                    myMemberVariable_IsChangeFeature.IsChangeOn_Z_LoTol_Reason = CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason
                    CSVFeatureViewItem.StatusView.TolZLowerView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.TolZLowerView.IsChangeOnPropertyReason = CSVFeatureViewItem.IsChangeOn_LoTolItem_3_Reason
                End If
                ' Item 4 maps to characteristic 1. A flagged item 4 lower limit replaces any
                ' characteristic 1 lower reason written by the BMW profile check in phase one.
                If CSVFeatureViewItem.IsChangeOn_LoTolItem_4 AndAlso Not myMemberVariable_IsChangeFeature Is Nothing Then
                    myMemberVariable_IsChangeFeature.IsChangeOn_1_LoTol = True
                    myMemberVariable_IsChangeFeature.IsChangeOn_1_LoTol_Reason = CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason
                    CSVFeatureViewItem.StatusView.Tol1LowerView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.Tol1LowerView.IsChangeOnPropertyReason = CSVFeatureViewItem.IsChangeOn_LoTolItem_4_Reason
                End If
                ' Item 5 maps to characteristic 2 on both the model and the status view.
                If CSVFeatureViewItem.IsChangeOn_LoTolItem_5 AndAlso Not myMemberVariable_IsChangeFeature Is Nothing Then
                    myMemberVariable_IsChangeFeature.IsChangeOn_2_LoTol = True
                    myMemberVariable_IsChangeFeature.IsChangeOn_2_LoTol_Reason = CSVFeatureViewItem.IsChangeOn_LoTolItem_5_Reason
                    CSVFeatureViewItem.StatusView.Tol2LowerView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.Tol2LowerView.IsChangeOnPropertyReason = CSVFeatureViewItem.IsChangeOn_LoTolItem_5_Reason
                End If
                ' Upper limits are mirrored after the lower ones. The two never share a target
                ' field, so the order does not change the outcome.
                If CSVFeatureViewItem.IsChangeOn_UpTolItem_1 AndAlso Not myMemberVariable_IsChangeFeature Is Nothing Then
                    myMemberVariable_IsChangeFeature.IsChangeOn_X_UpTol = True
                    myMemberVariable_IsChangeFeature.IsChangeOn_X_UpTol_Reason = CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason
                    CSVFeatureViewItem.StatusView.TolXUpperView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.TolXUpperView.IsChangeOnPropertyReason = CSVFeatureViewItem.IsChangeOn_UpTolItem_1_Reason
                End If
                If CSVFeatureViewItem.IsChangeOn_UpTolItem_2 AndAlso Not myMemberVariable_IsChangeFeature Is Nothing Then
                    myMemberVariable_IsChangeFeature.IsChangeOn_Y_UpTol = True
                    myMemberVariable_IsChangeFeature.IsChangeOn_Y_UpTol_Reason = CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason
                    CSVFeatureViewItem.StatusView.TolYUpperView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.TolYUpperView.IsChangeOnPropertyReason = CSVFeatureViewItem.IsChangeOn_UpTolItem_2_Reason
                End If
                If CSVFeatureViewItem.IsChangeOn_UpTolItem_3 AndAlso Not myMemberVariable_IsChangeFeature Is Nothing Then
                    myMemberVariable_IsChangeFeature.IsChangeOn_Z_UpTol = True
                    myMemberVariable_IsChangeFeature.IsChangeOn_Z_UpTol_Reason = CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason
                    CSVFeatureViewItem.StatusView.TolZUpperView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.TolZUpperView.IsChangeOnPropertyReason = CSVFeatureViewItem.IsChangeOn_UpTolItem_3_Reason
                End If
                ' A flagged item 4 upper limit also replaces the profile-check upper reason on
                ' characteristic 1.
                If CSVFeatureViewItem.IsChangeOn_UpTolItem_4 AndAlso Not myMemberVariable_IsChangeFeature Is Nothing Then
                    myMemberVariable_IsChangeFeature.IsChangeOn_1_UpTol = True
                    myMemberVariable_IsChangeFeature.IsChangeOn_1_UpTol_Reason = CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason
                    CSVFeatureViewItem.StatusView.Tol1UpperView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.Tol1UpperView.IsChangeOnPropertyReason = CSVFeatureViewItem.IsChangeOn_UpTolItem_4_Reason
                End If
                ' Item 5's upper limit maps to characteristic 2.
                If CSVFeatureViewItem.IsChangeOn_UpTolItem_5 AndAlso Not myMemberVariable_IsChangeFeature Is Nothing Then
                    myMemberVariable_IsChangeFeature.IsChangeOn_2_UpTol = True
                    myMemberVariable_IsChangeFeature.IsChangeOn_2_UpTol_Reason = CSVFeatureViewItem.IsChangeOn_UpTolItem_5_Reason
                    CSVFeatureViewItem.StatusView.Tol2UpperView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.Tol2UpperView.IsChangeOnPropertyReason = CSVFeatureViewItem.IsChangeOn_UpTolItem_5_Reason
                End If
            End If
            ' The result is True when any of the ten flags is set after all checks, including
            ' flags set before this call.
            If CSVFeatureViewItem.IsChangeOn_UpTolItem_1 OrElse
               CSVFeatureViewItem.IsChangeOn_UpTolItem_2 OrElse
               CSVFeatureViewItem.IsChangeOn_UpTolItem_3 OrElse
               CSVFeatureViewItem.IsChangeOn_UpTolItem_4 OrElse
               CSVFeatureViewItem.IsChangeOn_UpTolItem_5 OrElse
               CSVFeatureViewItem.IsChangeOn_LoTolItem_1 OrElse
               CSVFeatureViewItem.IsChangeOn_LoTolItem_2 OrElse
               CSVFeatureViewItem.IsChangeOn_LoTolItem_3 OrElse
               CSVFeatureViewItem.IsChangeOn_LoTolItem_4 OrElse
               CSVFeatureViewItem.IsChangeOn_LoTolItem_5 Then

                IsToolkitCommandBulk = True
            End If
        Catch ex As Exception
            ' Any exception is shown with the feature ID and not rethrown. The result is then
            ' whatever was set before the failure.
            PresenterServices.DialogService.ShowError($"{ex.Message}{vbCrLf}{vbCrLf}{CSVFeatureViewItem.ID}", myMethodFullName)
        End Try
        ' The result is False unless the "_01" shortcut or the final flag test set it.
        Compare_IsChangeOnTolerances = IsToolkitCommandBulk

    End Function


End Class
