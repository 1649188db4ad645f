' Keeps the comparison thresholds in the per-company settings view models in step with the static
' thresholds in Common.ProcessThePPCommands.SharedProperties, and offers lookups over this view
' model's feature collections. ResetCompareThresholdsIfNeeded reads the active company's settings
' object and pushes non-zero values into the shared thresholds. It then writes the effective
' shared values back to that object as text. The lookup functions scan VM_CSVFeatures or
' DictionaryListOfFeatures and return the first match. Remove_DeletionCandidatesFromVM prunes
' VM_FeaturesAndOperationsInExecutionOrder and UpdateCandidates. Every method catches its own
' exceptions and shows them through s_dialogService, so callers only see a default result:
' Nothing, False or the INDEX_Int32MaxValue sentinel.
Imports Common
Imports Common.PCDmis

Namespace ViewModel
Partial Public Class ViewModel_CSVFeatures
    Inherits Common.Presentation.ViewModel.ViewModelBaseCommon

#Region "Private Fields"
#End Region

    ''' <summary>
    ''' For the active company, each threshold on the matching settings object is handled in the
    ''' same way. A non-zero magnitude replaces the shared value, and then the field is overwritten
    ''' with the shared value formatted as text. A zero field therefore keeps the shared value and
    ''' is reset to show it, so after a successful call the form and the shared thresholds agree.
    ''' </summary>
    Public Function ResetCompareThresholdsIfNeeded() As Boolean
        ' The result stays False unless the whole Select finishes. The only path that leaves early
        ' is the unsupported-company exception.
        Dim bRetVal As Boolean = False

        Try
            ' Only the enum values listed below are handled. Any other company value goes to Case
            ' Else, which throws.
            Select Case VM_CSVSettings.Firma
                ' These three companies take coordinate, vector and tolerance thresholds from the
                ' TELRILIN settings. The variable threshold is not read from input; it is always reset
                ' to the current shared value.
                Case Common.CommonEnumerations.ENUM_COMPANIES.CHRYS, Common.CommonEnumerations.ENUM_COMPANIES.FCA, Common.CommonEnumerations.ENUM_COMPANIES.FIAT
                    '---------------------------------------------------------------
                    VM_CSVSettings.Threshold_VAR = Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS.ToString("0.##########")
                    ' If the TELRILIN settings object is Nothing, this branch changes no shared
                    ' value, yet the function still returns True.
                    If VM_CSVSettingsTELRILIN IsNot Nothing Then
                        Try
                            ' Math.Abs turns a negative entry into a positive threshold, and zero
                            ' means "keep the shared value". For example, -0.05 sets TRESH_COORD
                            ' to 0.05, while 0 leaves TRESH_COORD at whatever it already holds.
                            If Math.Abs(VM_CSVSettingsTELRILIN.Threshold_XYZ) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_COORD = Math.Abs(VM_CSVSettingsTELRILIN.Threshold_XYZ)
                            End If
                            ' The field is written after the shared value is updated, so it shows
                            ' the effective threshold. The format "0.##########" keeps at most ten
                            ' decimals and drops trailing zeros, so 0.05 is shown as "0.05". It
                            ' uses the current culture's decimal separator.
                            VM_CSVSettingsTELRILIN.Threshold_XYZ = Common.ProcessThePPCommands.SharedProperties.TRESH_COORD.ToString("0.##########")
                        Catch ex As Exception
                            ' If reading the field numerically throws, the shared value stays
                            ' unchanged and the field is overwritten with it. A bad entry is
                            ' therefore replaced rather than reported.
                            VM_CSVSettingsTELRILIN.Threshold_XYZ = Common.ProcessThePPCommands.SharedProperties.TRESH_COORD.ToString("0.##########")
                        End Try
                        Try
                            ' This uses the same non-zero rule as the coordinate threshold,
                            ' applied to the vector threshold TRESH_VECTOR.
                            If Math.Abs(VM_CSVSettingsTELRILIN.Threshold_IJK) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR = Math.Abs(VM_CSVSettingsTELRILIN.Threshold_IJK)
                            End If
                            VM_CSVSettingsTELRILIN.Threshold_IJK = Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR.ToString("0.##########")
                        Catch ex As Exception
                            VM_CSVSettingsTELRILIN.Threshold_IJK = Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR.ToString("0.##########")
                        End Try
                        Try
                            ' This uses the same non-zero rule for the tolerance threshold
                            ' TRESH_TOLERANZEN.
                            If Math.Abs(VM_CSVSettingsTELRILIN.Threshold_TOL) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN = Math.Abs(VM_CSVSettingsTELRILIN.Threshold_TOL)
                            End If
                            VM_CSVSettingsTELRILIN.Threshold_TOL = Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN.ToString("0.##########")
                        Catch ex As Exception
                            VM_CSVSettingsTELRILIN.Threshold_TOL = Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN.ToString("0.##########")
                        End Try
                    End If
                Case Common.CommonEnumerations.ENUM_COMPANIES.DAIM
                    ' Evlelix, GM, Lanromex and BMW also take the variable threshold from their own
                    ' settings, unlike the TELRILIN-based companies above.
                    Dim vmSettingsDamler = VM_CSVSettingsEvlelix
                    ' This branch reads from VM_CSVSettingsEvlelix. If that object is Nothing,
                    ' nothing is synchronised.
                    If vmSettingsDamler IsNot Nothing Then
                        Try
                            If Math.Abs(vmSettingsDamler.Threshold_XYZ) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_COORD = Math.Abs(vmSettingsDamler.Threshold_XYZ)
                            End If
                            vmSettingsDamler.Threshold_XYZ = Common.ProcessThePPCommands.SharedProperties.TRESH_COORD.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsDamler.Threshold_XYZ = Common.ProcessThePPCommands.SharedProperties.TRESH_COORD.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsDamler.Threshold_IJK) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR = Math.Abs(vmSettingsDamler.Threshold_IJK)
                            End If
                            vmSettingsDamler.Threshold_IJK = Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsDamler.Threshold_IJK = Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsDamler.Threshold_TOL) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN = Math.Abs(vmSettingsDamler.Threshold_TOL)
                            End If
                            vmSettingsDamler.Threshold_TOL = Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsDamler.Threshold_TOL = Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN.ToString("0.##########")
                        End Try
                        Try
                            ' This is the only group of branches where TRESH_OTHERS can be changed
                            ' from input. The TELRILIN branch above only copies TRESH_OTHERS out
                            ' to its Threshold_VAR.
                            If Math.Abs(vmSettingsDamler.Threshold_VAR) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS = Math.Abs(vmSettingsDamler.Threshold_VAR)
                            End If
                            vmSettingsDamler.Threshold_VAR = Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsDamler.Threshold_VAR = Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS.ToString("0.##########")
                        End Try
                    End If
                Case Common.CommonEnumerations.ENUM_COMPANIES.GM
                    Dim vmSettingsGM = VM_CSVSettingsGM
                    ' This has the same four-threshold pattern as the branch above, with
                    ' VM_CSVSettingsGM as the source and target.
                    If vmSettingsGM IsNot Nothing Then
                        Try
                            If Math.Abs(vmSettingsGM.Threshold_XYZ) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_COORD = Math.Abs(vmSettingsGM.Threshold_XYZ)
                            End If
                            vmSettingsGM.Threshold_XYZ = Common.ProcessThePPCommands.SharedProperties.TRESH_COORD.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsGM.Threshold_XYZ = Common.ProcessThePPCommands.SharedProperties.TRESH_COORD.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsGM.Threshold_IJK) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR = Math.Abs(vmSettingsGM.Threshold_IJK)
                            End If
                            vmSettingsGM.Threshold_IJK = Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsGM.Threshold_IJK = Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsGM.Threshold_TOL) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN = Math.Abs(vmSettingsGM.Threshold_TOL)
                            End If
                            vmSettingsGM.Threshold_TOL = Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsGM.Threshold_TOL = Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsGM.Threshold_VAR) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS = Math.Abs(vmSettingsGM.Threshold_VAR)
                            End If
                            vmSettingsGM.Threshold_VAR = Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsGM.Threshold_VAR = Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS.ToString("0.##########")
                        End Try
                    End If
                Case Common.CommonEnumerations.ENUM_COMPANIES.LANROMEX
                    Dim vmSettingsLanromex = VM_CSVSettingsLanromex
                    ' This has the same four-threshold pattern, with VM_CSVSettingsLanromex as the
                    ' source and target.
                    If vmSettingsLanromex IsNot Nothing Then
                        Try
                            If Math.Abs(vmSettingsLanromex.Threshold_XYZ) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_COORD = Math.Abs(vmSettingsLanromex.Threshold_XYZ)
                            End If
                            vmSettingsLanromex.Threshold_XYZ = Common.ProcessThePPCommands.SharedProperties.TRESH_COORD.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsLanromex.Threshold_XYZ = Common.ProcessThePPCommands.SharedProperties.TRESH_COORD.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsLanromex.Threshold_IJK) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR = Math.Abs(vmSettingsLanromex.Threshold_IJK)
                            End If
                            vmSettingsLanromex.Threshold_IJK = Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsLanromex.Threshold_IJK = Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsLanromex.Threshold_TOL) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN = Math.Abs(vmSettingsLanromex.Threshold_TOL)
                            End If
                            vmSettingsLanromex.Threshold_TOL = Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsLanromex.Threshold_TOL = Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsLanromex.Threshold_VAR) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS = Math.Abs(vmSettingsLanromex.Threshold_VAR)
                            End If
                            vmSettingsLanromex.Threshold_VAR = Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsLanromex.Threshold_VAR = Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS.ToString("0.##########")
                        End Try
                    End If
                Case Common.CommonEnumerations.ENUM_COMPANIES.BMW
                    Dim vmSettingsBMW = VM_CSVSettingsBMW
                    ' This has the same four-threshold pattern, with VM_CSVSettingsBMW as the
                    ' source and target.
                    If vmSettingsBMW IsNot Nothing Then
                        Try
                            If Math.Abs(vmSettingsBMW.Threshold_XYZ) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_COORD = Math.Abs(vmSettingsBMW.Threshold_XYZ)
                            End If
                            vmSettingsBMW.Threshold_XYZ = Common.ProcessThePPCommands.SharedProperties.TRESH_COORD.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsBMW.Threshold_XYZ = Common.ProcessThePPCommands.SharedProperties.TRESH_COORD.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsBMW.Threshold_IJK) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR = Math.Abs(vmSettingsBMW.Threshold_IJK)
                            End If
                            vmSettingsBMW.Threshold_IJK = Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsBMW.Threshold_IJK = Common.ProcessThePPCommands.SharedProperties.TRESH_VECTOR.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsBMW.Threshold_TOL) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN = Math.Abs(vmSettingsBMW.Threshold_TOL)
                            End If
                            vmSettingsBMW.Threshold_TOL = Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsBMW.Threshold_TOL = Common.ProcessThePPCommands.SharedProperties.TRESH_TOLERANZEN.ToString("0.##########")
                        End Try
                        Try
                            If Math.Abs(vmSettingsBMW.Threshold_VAR) <> 0 Then
                                Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS = Math.Abs(vmSettingsBMW.Threshold_VAR)
                            End If
                            vmSettingsBMW.Threshold_VAR = Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS.ToString("0.##########")
                        Catch ex As Exception
                            vmSettingsBMW.Threshold_VAR = Common.ProcessThePPCommands.SharedProperties.TRESH_OTHERS.ToString("0.##########")
                        End Try
                    End If
                Case Else
                    ' The exception is caught by the outer handler below. The user sees the
                    ' message with the company value, and the function returns False.
                    Throw New Exception("Not yet supported : " & VM_CSVSettings.Firma.ToString)
            End Select
            ' This is reached only when the Select finished without throwing. A missing settings
            ' object in a supported branch still counts as success.
            bRetVal = True
        Catch ex As Exception
            ' Errors are shown as information rather than rethrown. Callers must check the Boolean
            ' result to detect failure.
            s_dialogService.ShowInformation(ex.Message, String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOf(ResetCompareThresholdsIfNeeded)))
        End Try
        Return bRetVal
    End Function


    ''' <summary>
    ''' Sucht ein Feature, dass eine entsprechende ITEM-Nummer im CSV-File hat. 
    ''' </summary>
    ''' <param name="sID">ITEM-Nummer - Beispiel: ITEM1</param>
    Public Function FindParentVWFeatureByID(ByVal sID As String) As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature
        ' This stays Nothing when no feature carries a VWFeature with a matching ID.
        Dim vwFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature = Nothing
        Try
            ' This is a linear scan in collection order, and the first match wins, so for
            ' duplicate IDs the earliest feature's VWFeature is returned.
            For Each csvFeature As ViewModel_CSVFeature In VM_CSVFeatures
                Dim tmp = csvFeature.VWFeature

                ' Features without a VWFeature are skipped. String.Equals is an ordinal,
                ' case-sensitive comparison, so "ITEM1" does not match "item1".
                If tmp IsNot Nothing AndAlso String.Equals(tmp.ID, sID) Then
                    vwFeature = tmp
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' On an exception the error is shown, and the function returns whatever was found
            ' before the failure, normally Nothing.
            s_dialogService.ShowError(ex.Message, "ViewModel_CSVFeature - FindParentVWFeatureByID()")
        End Try
        Return vwFeature
    End Function

    ''' <summary>
    ''' Sucht ein Feature der Collection anhand seiner ID.
    ''' </summary>
    Public Function FindByID_VMCSVFeature(ByVal sID As String) As ViewModel_CSVFeature
        ' This stays Nothing when no feature ID matches exactly.
        Dim vmCsvFeatureRetVal As ViewModel_CSVFeature = Nothing

        Try
            For Each feature As ViewModel_CSVFeature In VM_CSVFeatures
                ' Nothing entries are skipped. The ID must match exactly and case-sensitively, and
                ' the first match in collection order is returned.
                If feature IsNot Nothing AndAlso String.Equals(feature.ID, sID) Then
                    vmCsvFeatureRetVal = feature
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' The error is shown instead of propagated, so callers cannot tell a failure from "not
            ' found".
            s_dialogService.ShowError(ex.Message, "ViewModel_CSVFeature - FindByID_VMCSVFeature()")
        End Try

        Return vmCsvFeatureRetVal
    End Function

    ''' <summary>
    ''' Sucht ein Feature der Collection, dessen ID mit sID beginnt.
    ''' </summary>
    Public Function FindByID_VMCSVFeature(ByVal sID As String, ByVal startIndex As Integer, ByVal length As Integer) As ViewModel_CSVFeature
        Dim vmCsvFeatureRetVal As ViewModel_CSVFeature = Nothing

        Try
            ' The first feature in collection order whose ID begins with sID is returned.
            For Each feature As ViewModel_CSVFeature In VM_CSVFeatures
                Dim tmpFeatureID = feature.ID.Substring(startIndex, length)
                ' This is a prefix match, so sID "ITEM1" matches both "ITEM1.2" and "ITEM12".
                ' Whichever of those comes first in VM_CSVFeatures is returned.
                If feature.ID.StartsWith(sID) Then
                    vmCsvFeatureRetVal = feature
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Any exception during the scan is shown, and the function returns Nothing unless a
            ' match had already been stored.
            s_dialogService.ShowError(ex.Message, "ViewModel_CSVFeature - FindByID_VMCSVFeature()")
        End Try

        Return vmCsvFeatureRetVal
    End Function
    ''' <summary>
    '''  greift auf das Dictionary zu, das der EXT-ID des Features den Index im PCDLRN als Int zuordnet
    ''' </summary>
    Public Function Find_FeatureIndexInPartProgram_ByID(ID As String, ByVal PP As PCDLRN.PartProgram) As Integer
        ' The result starts at the sentinel INDEX_Int32MaxValue. Remove_DeletionCandidatesFromVM
        ' treats any index at or above this value as a deletion candidate, so an ID that is not
        ' found yields an entry that will be removed.
        Dim iRetVal As Integer = ViewModel_FeatureAndOperation.INDEX_Int32MaxValue
        ' The class and method name are built once here and used as the caption of the error
        ' dialog.
        Dim SubName = String.Format("{0} - {1}", ConstClassName, NameOf(Find_FeatureIndexInPartProgram_ByID))

        Try
            Dim theID As String = ID
            ' IDs containing "ITEM" are cut at the first dot, so "ITEM3.1" is looked up as
            ' "ITEM3". IDs without "ITEM" are used unchanged. If ID is Nothing, this line throws,
            ' and the sentinel is returned.
            If theID.Contains("ITEM") Then theID = theID.Split("."c)(0)
            ' Each entry pairs a part-program name with a dictionary from feature ID to index.
            For Each featureList As ClsFeaturesInPP In DictionaryListOfFeatures
                ' Only lists whose NameOfPP equals the part program's name exactly are searched.
                ' If a list with that name lacks the key, the loop moves on to any later list with
                ' the same name.
                If String.Equals(featureList.NameOfPP, PP.Name) Then
                    Dim obj As Object = Nothing
                    ' TryGetValue leaves the stored index in an Object. The loop stops at the
                    ' first list that holds the key.
                    If featureList.DictionaryFeatures.TryGetValue(theID, obj) Then
                        ' The boxed value is converted to Integer on assignment. A stored value
                        ' that cannot be converted throws, and the sentinel is returned.
                        iRetVal = obj
                        Exit For
                    End If
                End If
            Next

        Catch ex As Exception
            ' The failing ID is appended to the message so the user can see which lookup went
            ' wrong.
            s_dialogService.ShowError(ex.Message & vbCrLf & vbCrLf & ID, SubName)
        End Try

        Return iRetVal
    End Function

    ''' <summary>
    ''' Nachdem die Daten var und true in das D2MT übertragen worden sind,
    ''' werden die "Löschkandidaten" aus VM_CSVFeatures entfernt, 
    ''' sodass diese nicht noch ein weiteres Mal unbeabsichtigterweise
    ''' in das D2MT-File übertragen werden.
    ''' 
    ''' Anmerkung:
    ''' Lösch-Kandidaten haben einen besonderen Indexwert, nämlich Int32.MaxValue.
    ''' </summary>
    Public Function Remove_DeletionCandidatesFromVM() As Boolean
        Dim bRetVal As Boolean = False
        ' The class and method name are built once here and used as the caption of the error
        ' dialog.
        Dim SubName = String.Format("{0} - {1}", ConstClassName, NameOf(Remove_DeletionCandidatesFromVM))
        Try
            ' ToList takes a separate snapshot of the flagged items. Removal happens in a second
            ' loop over this list, because removing from the collection while a For Each runs over
            ' it would throw.
            Dim delCandidates = (From x In VM_FeaturesAndOperationsInExecutionOrder Where x.IsDeletionCandidate).ToList
            For Each feature In VM_FeaturesAndOperationsInExecutionOrder
                ' Entries whose index reached the sentinel are also treated as candidates, for
                ' example features whose ID was not found in the part program. An item that is
                ' both flagged and at the sentinel is added to the list twice.
                If feature.IndexInList >= ViewModel_FeatureAndOperation.INDEX_Int32MaxValue Then
                    delCandidates.Add(feature)
                End If
            Next

            ' Each candidate is removed from the execution-order collection and from
            ' UpdateCandidates. This keeps it from being transferred again.
            For Each Feature In delCandidates
                VM_FeaturesAndOperationsInExecutionOrder.Remove(Feature)
                ' The matching entry in UpdateCandidates is found by the feature's ID, not by
                ' object identity.
                Dim newFeature = UpdateCandidates.FindByFeatureID(Feature.ID)
                UpdateCandidates.Remove(newFeature)
            Next

        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, SubName)
        End Try
        Return bRetVal
    End Function

End Class
End Namespace
