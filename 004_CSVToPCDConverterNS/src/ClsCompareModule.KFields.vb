' Checks one CSV feature view item against the dimension commands of one VW feature. It flags
' differences in the feature ID, the dimension ID and the K2005, K2006 and K2434 values of the
' five tolerance items, storing IsChangeOn flags and reason strings on the view item.
' Compare_IsChangeOnKFieldOrDimensionID does the work: it filters by company, hands a feature with
' no dimension commands to Compare_IfKFieldIsMissing, and otherwise walks each command, comparing
' the view item's LANROMEX axis fields with those the command yields for matching axis letters.
' When the trace field carries a different feature ID, that loop calls Set_IsChangeOnAllKFields to
' mark all fifteen K-field flags at once. The view item is the shared state: flags are only
' raised, but a later step in the same call may overwrite a reason text already written.
' Exceptions are caught and shown through PresenterServices.DialogService rather than rethrown.
Imports System.ComponentModel

Imports System.Text.RegularExpressions

Imports Common.BasisKlassen
Imports Common.ProcessINSFile.ChangeManagerINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.BasisKlassen.ClsComparePCDINS

Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Partial Public Class ClsCompareModule
    Implements INotifyPropertyChanged

#Region "Methods"
#Region "Compare methods"

    ''' <summary>
    ''' For the LANROMEX format only, this flags changes per dimension command of the feature: the
    ''' feature ID, the dimension ID, and K2005, K2006 and K2434 for each of the five tolerance
    ''' items. Flags are only ever set to True here and never cleared, so a flag set by an earlier
    ''' command or an earlier call stays set.
    ''' </summary>
    Private Function Compare_IsChangeOnKFieldOrDimensionID(ByRef CSVFeatureViewItem As ViewModel_CSVFeature, VWFeature As ClsVWFeature) As Boolean
        ' Apart from the no-attributes exit, bReturn is returned unchanged only when an exception
        ' is caught. Every path that finishes normally ends with True, whether or not anything was
        ' flagged.
        Dim bReturn As Boolean = False
        ' sName labels the dialog shown by the Catch, joining the class constant and this method's
        ' name with " - ".
        Dim sName As String = $"{ConstClassName} - {NameOf(Compare_IsChangeOnKFieldOrDimensionID)}"
        Try

            ' The company is read through the feature's parent CSV settings. If any link in that
            ' chain is Nothing, the exception lands in the Catch below.
            Dim eCompanies As Common.CommonEnumerations.ENUM_COMPANIES = CSVFeatureViewItem.CSVFeature.Parent.CSVSettings.Firma

            ' CM_DimCmds of this object decides which of the two branches below runs and supplies
            ' the commands the loop walks.
            Dim CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD = VWFeature.CM_VWFeatureInPCD

            ' Every company other than LANROMEX counts as passed: the method returns True without
            ' touching any flag on the view item.
            If eCompanies <> Common.CommonEnumerations.ENUM_COMPANIES.LANROMEX Then
                bReturn = True
                Exit Try
            End If
            ' With no dimension commands, the loop below has nothing to walk, so this branch does
            ' the checking alone through Compare_IfKFieldIsMissing. Afterwards control falls
            ' through that empty loop to the final True, so the result of those calls is not what
            ' the method returns.
            If CM_VWFeatureInPCD.CM_DimCmds.Count = 0 Then
                ' Without LANROMEX attributes there is nothing to check. This is the only normal exit
                ' that returns False.
                If CSVFeatureViewItem.VM_LanromexAttributes Is Nothing Then Exit Try
                ' This is a case-sensitive substring test anywhere in the name. "HOLE_01" and
                ' "HOLE_012" both match, "HOLE_10" does not, and a match returns True before any
                ' tolerance item is checked.
                If CSVFeatureViewItem.CSVFeature.CSVFeatureName.Contains("_01") Then
                    bReturn = True
                    Exit Try
                End If

                ' Each of the five items is checked on its own, when its LANROMEX attribute exists
                ' and its Is_TolItem_n_ERuleDimension is True. bReturn holds only the value of the
                ' last call that ran.
                If Not CSVFeatureViewItem.VM_LanromexAttributes.TolItem_1 Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_1_ERuleDimension Then
                    bReturn = Compare_IfKFieldIsMissing(CSVFeatureViewItem,
                                                       CSVFeatureViewItem.VM_LanromexAttributes.TolItem_1,
                                                       CSVFeatureViewItem.IsChangeOn_K2005_TolItem_1,
                                                       CSVFeatureViewItem.IsChangeOn_K2006_TolItem_1,
                                                       CSVFeatureViewItem.IsChangeOn_K2434_TolItem_1,
                                                       CSVFeatureViewItem.IsChangeOn_K2005_TolItem_1_Reason,
                                                       CSVFeatureViewItem.IsChangeOn_K2006_TolItem_1_Reason,
                                                       CSVFeatureViewItem.IsChangeOn_K2434_TolItem_1_Reason)
                End If

                ' Items 2 to 5 repeat the item 1 check with their own attribute, flags and
                ' reasons. No item is skipped because an earlier one already returned True.
                If Not CSVFeatureViewItem.VM_LanromexAttributes.TolItem_2 Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_2_ERuleDimension Then
                    bReturn = Compare_IfKFieldIsMissing(CSVFeatureViewItem,
                                                       CSVFeatureViewItem.VM_LanromexAttributes.TolItem_2,
                                                       CSVFeatureViewItem.IsChangeOn_K2005_TolItem_2,
                                                       CSVFeatureViewItem.IsChangeOn_K2006_TolItem_2,
                                                       CSVFeatureViewItem.IsChangeOn_K2434_TolItem_2,
                                                       CSVFeatureViewItem.IsChangeOn_K2005_TolItem_2_Reason,
                                                       CSVFeatureViewItem.IsChangeOn_K2006_TolItem_2_Reason,
                                                       CSVFeatureViewItem.IsChangeOn_K2434_TolItem_2_Reason)
                End If

                If Not CSVFeatureViewItem.VM_LanromexAttributes.TolItem_3 Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_3_ERuleDimension Then
                    bReturn = Compare_IfKFieldIsMissing(CSVFeatureViewItem,
                                                       CSVFeatureViewItem.VM_LanromexAttributes.TolItem_3,
                                                       CSVFeatureViewItem.IsChangeOn_K2005_TolItem_3,
                                                       CSVFeatureViewItem.IsChangeOn_K2006_TolItem_3,
                                                       CSVFeatureViewItem.IsChangeOn_K2434_TolItem_3,
                                                       CSVFeatureViewItem.IsChangeOn_K2005_TolItem_3_Reason,
                                                       CSVFeatureViewItem.IsChangeOn_K2006_TolItem_3_Reason,
                                                       CSVFeatureViewItem.IsChangeOn_K2434_TolItem_3_Reason)
                End If

                If Not CSVFeatureViewItem.VM_LanromexAttributes.TolItem_4 Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_4_ERuleDimension Then
                    bReturn = Compare_IfKFieldIsMissing(CSVFeatureViewItem,
                                                       CSVFeatureViewItem.VM_LanromexAttributes.TolItem_4,
                                                       CSVFeatureViewItem.IsChangeOn_K2005_TolItem_4,
                                                       CSVFeatureViewItem.IsChangeOn_K2006_TolItem_4,
                                                       CSVFeatureViewItem.IsChangeOn_K2434_TolItem_4,
                                                       CSVFeatureViewItem.IsChangeOn_K2005_TolItem_4_Reason,
                                                       CSVFeatureViewItem.IsChangeOn_K2006_TolItem_4_Reason,
                                                       CSVFeatureViewItem.IsChangeOn_K2434_TolItem_4_Reason)
                End If

                If Not CSVFeatureViewItem.VM_LanromexAttributes.TolItem_5 Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_5_ERuleDimension Then
                    bReturn = Compare_IfKFieldIsMissing(CSVFeatureViewItem,
                                                       CSVFeatureViewItem.VM_LanromexAttributes.TolItem_5,
                                                       CSVFeatureViewItem.IsChangeOn_K2005_TolItem_5,
                                                       CSVFeatureViewItem.IsChangeOn_K2006_TolItem_5,
                                                       CSVFeatureViewItem.IsChangeOn_K2434_TolItem_5,
                                                       CSVFeatureViewItem.IsChangeOn_K2005_TolItem_5_Reason,
                                                       CSVFeatureViewItem.IsChangeOn_K2006_TolItem_5_Reason,
                                                       CSVFeatureViewItem.IsChangeOn_K2434_TolItem_5_Reason)
                End If
            End If

            ' Declared outside the loop, so it is False once per call, not once per command. When
            ' block 6 is reached, the first command to get there replaces any KField reason left
            ' from an earlier call, and no later command in this call changes it.
            Dim bKFieldReasonSet As Boolean = False
            ' Commands are walked in collection order. The order decides which command's trace
            ' value and ID end up in the KField reason, and which mismatch writes
            ' IsChangeOn_ID_Reason last.
            For Each DimCmd In CM_VWFeatureInPCD.CM_DimCmds
                ' This object is built from the command only to read FeatureIDInTraceField. The
                ' axis values compared below come from the view item's attributes and from the
                ' command's KFieldsFromCSV.
                Dim CurrentKFieldsPerFeature As New ClsKFieldsPerFeature(DimCmd)

                ' FindByAxisLetter searches these fields per tolerance item, and the view item's
                ' own axis fields are added to the same collection as each item is processed.
                Dim NewKFieldsPerFeature As ClsKFieldsPerFeature = DimCmd.KFieldsFromCSV

                Dim NewKFieldsPerAxis As ClsKFieldsPerAxis = Nothing
                Dim CurrentKFieldsPerAxis As ClsKFieldsPerAxis = Nothing

                ' A trace field with no feature ID skips this check. String.Equals compares
                ' ordinally and case-sensitively, so "f1" against "F1" counts as a mismatch.
                If Not CurrentKFieldsPerFeature.FeatureIDInTraceField Is Nothing Then
                    If Not String.Equals(CurrentKFieldsPerFeature.FeatureIDInTraceField, CSVFeatureViewItem.ID) Then
                        CSVFeatureViewItem.IsChangeOn_ID = True
                        CSVFeatureViewItem.IsChangeOn_ID_Reason = i_Localize.ToolTip.ChangeManager_WrongFeatureIDInTracefieldCommand
                        ' This runs before the per-item comparisons of the same command. Any field
                        ' that also differs below gets its reason replaced by the value-plus-ID
                        ' text, and the others keep this tooltip. The Boolean result of the call
                        ' is not used.
                        Set_IsChangeOnAllKFields(CSVFeatureViewItem, i_Localize.ToolTip.ChangeManager_WrongFeatureIDInTracefieldCommand)
                    End If
                End If
                Dim CSV_TOL As CSV_TOL = Nothing

                ' Suffix appended to every reason built for this command, with a leading space:
                ' for ID "DIM1" it is " (DIM1)", so a reason reads "<localized value> (DIM1)".
                Dim sDimID As String = $" ({DimCmd.PCDCmd.ID})"

                ' Only the part of the command ID matched by regexLanromexID is compared with the
                ' feature name. An ID the pattern does not match leaves both ID flags alone. A
                ' Nothing ID makes Regex.Match throw, which ends in the Catch.
                Dim match As Match = regexLanromexID.Match(DimCmd.PCDCmd.ID)

                If match.Success Then
                    ' This reason overwrites one written by the trace-field check above, and a
                    ' later command may overwrite it again, so the last mismatch wins.
                    If Not String.Equals(match.Value, CSVFeatureViewItem.CSVFeatureName) Then
                        CSVFeatureViewItem.IsChangeOn_ID = True
                        CSVFeatureViewItem.IsChangeOn_DimensionID = True
                        CSVFeatureViewItem.IsChangeOn_ID_Reason = i_Localize.ToolTip.ChangeManager_DimensionIDDoesNotMatch
                    End If
                End If

                '1
                CSV_TOL = CSVFeatureViewItem.TolItem_1
                ' The guard tests VM_LanromexAttributes.TolItem_1, while the axis letters come from
                ' the view item's TolItem_1 read just above.
                If Not CSVFeatureViewItem.VM_LanromexAttributes Is Nothing AndAlso
               Not CSVFeatureViewItem.VM_LanromexAttributes.TolItem_1 Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_1_ERuleDimension Then
                    ' The current side comes from the view item's LANROMEX attribute for item 1.
                    ' The new side is whatever FindByAxisLetter returns from the command's fields
                    ' for CSV_TOL.PossibleAxisLetters. A Nothing CSV_TOL makes this lookup throw
                    ' and ends the method in the Catch.
                    CurrentKFieldsPerAxis = CSVFeatureViewItem.VM_LanromexAttributes.TolItem_1.KFieldsPerAxis
                    ' The lookup runs before the Add below, so it only sees what the command's
                    ' collection held before this item's own axis fields were added to it.
                    NewKFieldsPerAxis = NewKFieldsPerFeature.FindByAxisLetter(CSV_TOL.PossibleAxisLetters)
                    ' An item whose attribute has no axis fields is skipped, and no flag is raised
                    ' for it whatever the command holds.
                    If Not CurrentKFieldsPerAxis Is Nothing Then
                        ' The view item's axis fields are added to the collection taken from the
                        ' command. The comparisons below do not read that collection again.
                        NewKFieldsPerFeature.Add(CurrentKFieldsPerAxis)
                        If Not NewKFieldsPerAxis Is Nothing AndAlso
                       Not CurrentKFieldsPerAxis Is Nothing Then
                            ' Values are compared as strings, ordinally and case-sensitively, and
                            ' Nothing equals only Nothing. Current "0.1" against new "0.10" raises
                            ' the K2005 flag, with a reason built from the localized "0.10" plus
                            ' the ID suffix.
                            If Not String.Equals(CurrentKFieldsPerAxis.K2005.sValue, NewKFieldsPerAxis.K2005.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_1 = True
                                ' GetLocalizedValue receives the command's value, not the view
                                ' item's, so the reason shows what the command holds.
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_1_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2005.sValue)}{sDimID}"
                            End If
                            If Not String.Equals(CurrentKFieldsPerAxis.K2006.sValue, NewKFieldsPerAxis.K2006.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_1_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2006.sValue)}{sDimID}"
                            End If
                            If Not String.Equals(CurrentKFieldsPerAxis.K2434.sValue, NewKFieldsPerAxis.K2434.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_1_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2434.sValue)}{sDimID}"
                            End If
                        Else
                            ' The command has no entry for these axis letters. Each current value
                            ' that is not empty counts as a difference, with a reason built from
                            ' the localized empty value plus the ID suffix. Empty or Nothing
                            ' current values raise nothing.
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2005.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_1_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2006.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_1_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2434.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_1 = True
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_1_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                        End If
                    End If
                End If

                '2
                CSV_TOL = CSVFeatureViewItem.TolItem_2
                ' Same steps as item 1, using item 2's view-item axis letters, LANROMEX attribute,
                ' flags and reasons. Items 3 to 5 below follow the same pattern.
                If Not CSVFeatureViewItem.VM_LanromexAttributes Is Nothing AndAlso
               Not CSVFeatureViewItem.VM_LanromexAttributes.TolItem_2 Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_2_ERuleDimension Then
                    CurrentKFieldsPerAxis = CSVFeatureViewItem.VM_LanromexAttributes.TolItem_2.KFieldsPerAxis
                    NewKFieldsPerAxis = NewKFieldsPerFeature.FindByAxisLetter(CSV_TOL.PossibleAxisLetters)
                    If Not CurrentKFieldsPerAxis Is Nothing Then
                        NewKFieldsPerFeature.Add(CurrentKFieldsPerAxis)
                        If Not NewKFieldsPerAxis Is Nothing Then
                            If Not String.Equals(CurrentKFieldsPerAxis.K2005.sValue, NewKFieldsPerAxis.K2005.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_2_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2005.sValue)}{sDimID}"
                            End If
                            If Not String.Equals(CurrentKFieldsPerAxis.K2006.sValue, NewKFieldsPerAxis.K2006.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_2_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2006.sValue)}{sDimID}"
                            End If
                            If Not String.Equals(CurrentKFieldsPerAxis.K2434.sValue, NewKFieldsPerAxis.K2434.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_2_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2434.sValue)}{sDimID}"
                            End If
                        Else
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2005.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_2_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2006.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_2_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2434.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_2 = True
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_2_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                        End If
                    End If
                End If

                '3
                CSV_TOL = CSVFeatureViewItem.TolItem_3
                If Not CSVFeatureViewItem.VM_LanromexAttributes Is Nothing AndAlso
               Not CSVFeatureViewItem.VM_LanromexAttributes.TolItem_3 Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_3_ERuleDimension Then
                    CurrentKFieldsPerAxis = CSVFeatureViewItem.VM_LanromexAttributes.TolItem_3.KFieldsPerAxis
                    NewKFieldsPerAxis = NewKFieldsPerFeature.FindByAxisLetter(CSV_TOL.PossibleAxisLetters)
                    If Not CurrentKFieldsPerAxis Is Nothing Then
                        NewKFieldsPerFeature.Add(CurrentKFieldsPerAxis)
                        If Not NewKFieldsPerAxis Is Nothing Then
                            If Not String.Equals(CurrentKFieldsPerAxis.K2005.sValue, NewKFieldsPerAxis.K2005.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_3_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2005.sValue)}{sDimID}"
                            End If
                            If Not String.Equals(CurrentKFieldsPerAxis.K2006.sValue, NewKFieldsPerAxis.K2006.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_3_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2006.sValue)}{sDimID}"
                            End If
                            If Not String.Equals(CurrentKFieldsPerAxis.K2434.sValue, NewKFieldsPerAxis.K2434.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_3_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2434.sValue)}{sDimID}"
                            End If
                        Else
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2005.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_3_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2006.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_3_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2434.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_3 = True
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_3_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                        End If
                    End If
                End If

                '4
                CSV_TOL = CSVFeatureViewItem.TolItem_4
                If Not CSVFeatureViewItem.VM_LanromexAttributes Is Nothing AndAlso
               Not CSVFeatureViewItem.VM_LanromexAttributes.TolItem_4 Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_4_ERuleDimension Then
                    CurrentKFieldsPerAxis = CSVFeatureViewItem.VM_LanromexAttributes.TolItem_4.KFieldsPerAxis
                    NewKFieldsPerAxis = NewKFieldsPerFeature.FindByAxisLetter(CSV_TOL.PossibleAxisLetters)
                    If Not CurrentKFieldsPerAxis Is Nothing Then
                        NewKFieldsPerFeature.Add(CurrentKFieldsPerAxis)
                        If Not NewKFieldsPerAxis Is Nothing Then
                            If Not String.Equals(CurrentKFieldsPerAxis.K2005.sValue, NewKFieldsPerAxis.K2005.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_4_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2005.sValue)}{sDimID}"
                            End If
                            If Not String.Equals(CurrentKFieldsPerAxis.K2006.sValue, NewKFieldsPerAxis.K2006.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_4_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2006.sValue)}{sDimID}"
                            End If
                            If Not String.Equals(CurrentKFieldsPerAxis.K2434.sValue, NewKFieldsPerAxis.K2434.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_4_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2434.sValue)}{sDimID}"
                            End If
                        Else
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2005.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_4_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2006.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_4_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2434.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_4 = True
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_4_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                        End If
                    End If
                End If

                '5
                CSV_TOL = CSVFeatureViewItem.TolItem_5
                If Not CSVFeatureViewItem.VM_LanromexAttributes Is Nothing AndAlso
               Not CSVFeatureViewItem.VM_LanromexAttributes.TolItem_5 Is Nothing AndAlso
               CSVFeatureViewItem.Is_TolItem_5_ERuleDimension Then
                    CurrentKFieldsPerAxis = CSVFeatureViewItem.VM_LanromexAttributes.TolItem_5.KFieldsPerAxis
                    NewKFieldsPerAxis = NewKFieldsPerFeature.FindByAxisLetter(CSV_TOL.PossibleAxisLetters)
                    If Not CurrentKFieldsPerAxis Is Nothing Then
                        NewKFieldsPerFeature.Add(CurrentKFieldsPerAxis)
                        If Not NewKFieldsPerAxis Is Nothing Then
                            If Not String.Equals(CurrentKFieldsPerAxis.K2005.sValue, NewKFieldsPerAxis.K2005.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_5_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2005.sValue)}{sDimID}"
                            End If
                            If Not String.Equals(CurrentKFieldsPerAxis.K2006.sValue, NewKFieldsPerAxis.K2006.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_5_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2006.sValue)}{sDimID}"
                            End If
                            If Not String.Equals(CurrentKFieldsPerAxis.K2434.sValue, NewKFieldsPerAxis.K2434.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_5_Reason = $"{GetLocalizedValue(NewKFieldsPerAxis.K2434.sValue)}{sDimID}"
                            End If
                        Else
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2005.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_K2005_TolItem_5_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2006.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_K2006_TolItem_5_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                            If Not String.IsNullOrEmpty(CurrentKFieldsPerAxis.K2434.sValue) Then
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_5 = True
                                CSVFeatureViewItem.IsChangeOn_K2434_TolItem_5_Reason = $"{GetLocalizedValue("")}{sDimID}"
                            End If
                        End If
                    End If
                End If

                '6
                If CSVFeatureViewItem.IsChangeOn_K2005_TolItem_1 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2006_TolItem_1 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2434_TolItem_1 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2005_TolItem_2 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2006_TolItem_2 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2434_TolItem_2 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2005_TolItem_3 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2006_TolItem_3 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2434_TolItem_3 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2005_TolItem_4 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2006_TolItem_4 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2434_TolItem_4 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2005_TolItem_5 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2006_TolItem_5 OrElse
                   CSVFeatureViewItem.IsChangeOn_K2434_TolItem_5 Then
                    ' The test also sees flags set by earlier commands and by
                    ' Set_IsChangeOnAllKFields. Once any flag is set, every later command in the
                    ' loop comes here too, but only the first one sets the reason.
                    CSVFeatureViewItem.IsChangeOn_KField = True
                    If Not bKFieldReasonSet Then
                        CSVFeatureViewItem.IsChangeOn_KField_Reason = ""

                        ' This replaces the reason cleared just above, so the first command to reach
                        ' this point wins. With trace value "ABC" and ID "DIM1" the reason is "ABC
                        ' (DIM1)", with two spaces because sDimID starts with one.
                        CSVFeatureViewItem.IsChangeOn_KField_Reason = $"{DimCmd.TraceFieldValue} {sDimID}"
                        bKFieldReasonSet = True
                    End If
                End If
            Next

            ' Reached for every LANROMEX feature that did not leave early, so True means the
            ' comparison ran to the end, not that nothing changed. The changes themselves are
            ' recorded only in the view item's flags and reasons.
            bReturn = True
        Catch ex As Exception
            ' The dialog shows the exception message, a blank line, then the feature's ID. The
            ' method then returns whatever bReturn held when the exception was thrown.
            PresenterServices.DialogService.ShowError($"{ex.Message}{ControlChars.NewLine}{ControlChars.NewLine}{CSVFeatureViewItem.ID}", sName)
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Raises all fifteen K2005, K2006 and K2434 flags of items 1 to 5 and gives every one the same
    ''' reason, overwriting what each held. Items are marked whether or not they have LANROMEX
    ''' attributes or pass their Is_TolItem_n_ERuleDimension test.
    ''' </summary>
    Private Function Set_IsChangeOnAllKFields(ByRef CSVFeatureViewItem As ViewModel_CSVFeature, sTooltip As String) As Boolean
        Dim bReturn As Boolean = False
        Dim sName As String = $"{ConstClassName} - {NameOf(Set_IsChangeOnAllKFields)}"
        Try
            '1
            CSVFeatureViewItem.IsChangeOn_K2005_TolItem_1 = True
            CSVFeatureViewItem.IsChangeOn_K2006_TolItem_1 = True
            CSVFeatureViewItem.IsChangeOn_K2434_TolItem_1 = True

            '2
            CSVFeatureViewItem.IsChangeOn_K2005_TolItem_2 = True
            CSVFeatureViewItem.IsChangeOn_K2006_TolItem_2 = True
            CSVFeatureViewItem.IsChangeOn_K2434_TolItem_2 = True

            '3
            CSVFeatureViewItem.IsChangeOn_K2005_TolItem_3 = True
            CSVFeatureViewItem.IsChangeOn_K2006_TolItem_3 = True
            CSVFeatureViewItem.IsChangeOn_K2434_TolItem_3 = True

            '4
            CSVFeatureViewItem.IsChangeOn_K2005_TolItem_4 = True
            CSVFeatureViewItem.IsChangeOn_K2006_TolItem_4 = True
            CSVFeatureViewItem.IsChangeOn_K2434_TolItem_4 = True

            '5
            CSVFeatureViewItem.IsChangeOn_K2005_TolItem_5 = True
            CSVFeatureViewItem.IsChangeOn_K2006_TolItem_5 = True
            CSVFeatureViewItem.IsChangeOn_K2434_TolItem_5 = True

            '1
            CSVFeatureViewItem.IsChangeOn_K2005_TolItem_1_Reason = sTooltip
            CSVFeatureViewItem.IsChangeOn_K2006_TolItem_1_Reason = sTooltip
            CSVFeatureViewItem.IsChangeOn_K2434_TolItem_1_Reason = sTooltip

            '2
            CSVFeatureViewItem.IsChangeOn_K2005_TolItem_2_Reason = sTooltip
            CSVFeatureViewItem.IsChangeOn_K2006_TolItem_2_Reason = sTooltip
            CSVFeatureViewItem.IsChangeOn_K2434_TolItem_2_Reason = sTooltip

            '3
            CSVFeatureViewItem.IsChangeOn_K2005_TolItem_3_Reason = sTooltip
            CSVFeatureViewItem.IsChangeOn_K2006_TolItem_3_Reason = sTooltip
            CSVFeatureViewItem.IsChangeOn_K2434_TolItem_3_Reason = sTooltip

            '4
            CSVFeatureViewItem.IsChangeOn_K2005_TolItem_4_Reason = sTooltip
            CSVFeatureViewItem.IsChangeOn_K2006_TolItem_4_Reason = sTooltip
            CSVFeatureViewItem.IsChangeOn_K2434_TolItem_4_Reason = sTooltip

            '5
            CSVFeatureViewItem.IsChangeOn_K2005_TolItem_5_Reason = sTooltip
            CSVFeatureViewItem.IsChangeOn_K2006_TolItem_5_Reason = sTooltip
            CSVFeatureViewItem.IsChangeOn_K2434_TolItem_5_Reason = sTooltip

            ' True is returned only after all thirty assignments have run.
            bReturn = True
        Catch ex As Exception
            ' A failure here shows an information dialog rather than an error, and the method
            ' returns False. The only caller shown does not read that result.
            PresenterServices.DialogService.ShowInformation(ex.Message, sName)
        End Try
        Return bReturn
    End Function

#End Region
#End Region

#Region "Member variables"

#End Region
End Class
