' Detects differences between the CSV feature data shown in the converter and the values read back
' from an existing measurement program, and records each difference on the view models as a change
' flag plus a reason text. The comment check compares the CSV texts T1 to T3 with the comment
' lines of a toolkit command and of each location dimension command. The strategy checks compare
' numeric probing parameters against the program values within the XYZ threshold, and the K-field
' check flags any K value that is filled in. Flags are only ever set to True here, so results from
' several checks accumulate on the same view item; each method catches its own exceptions and
' shows them in an error dialog instead of letting them propagate. Option Compare Text makes the =
' operator compare strings case-insensitively, while String.Equals and StartsWith calls stay
' case-sensitive.
Option Compare Text
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Documents
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile.VerifyIf
Imports Common.ProcessThePPCommand.WriteToPCDFile
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeature

Partial Public Class ClsCompareModule
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Sets IsChangeOn for K2005, K2006, K2434.
    ''' </summary>
    ''' <param name="IsChangeOn_K2005"></param>
    ''' <param name="IsChangeOn_K2006"></param>
    ''' <param name="IsChangeOn_K2434"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Before import in CSVToPCDConverter:
    ''' If K-Param is written and new File is WPCDCmd.Csv, then Tolerance values mustn't be changed
    ''' - a change in the K-Param values should be detected.
    ''' </remarks>
    Private Function Compare_IfKFieldIsMissing(ByVal CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                               ByVal VM_ArributesPerAxis As ViewModel.ViewModel_LanromexAttributesPerAxis,
                                               ByRef IsChangeOn_K2005 As Boolean,
                                               ByRef IsChangeOn_K2006 As Boolean,
                                               ByRef IsChangeOn_K2434 As Boolean,
                                               ByRef IsChangeOn_K2005_Reason As String,
                                               ByRef IsChangeOn_K2006_Reason As String,
                                               ByRef IsChangeOn_K2434_Reason As String) As Boolean
        ' Stays False when the K fields are absent, when dimension creation is switched off, or
        ' when all three K values are empty; any filled K value turns it True.
        Dim IsSuccess As Boolean = False

        Dim CurrentMethodName As String
        ' Used as the title of the error dialog so the message can be traced to this method.
        CurrentMethodName = String.Format("{0} - {1}", _
                                          ConstClassName, _
                                          "Compare_IfKFieldIsMissing")

        Try
            ' With CreateDimensions off nothing is examined, so the ByRef flags and reasons keep
            ' whatever values the caller passed in.
            Dim IsCreateDimensions As Boolean = CSVFeatureViewItem.VM_CSVFeatures.VM_CSVSettings.CreateDimensions
            If VM_ArributesPerAxis.KFieldsPerAxis Is Nothing OrElse Not IsCreateDimensions Then
                IsSuccess = False
                Exit Try
            End If

            Dim K2005 As String = VM_ArributesPerAxis.KFieldsPerAxis.K2005.sValue
            Dim K2006 As String = VM_ArributesPerAxis.KFieldsPerAxis.K2006.sValue
            Dim K2434 As String = VM_ArributesPerAxis.KFieldsPerAxis.K2434.sValue

            ' A filled value counts as a change on its own; it is not compared with anything. For
            ' example K2005 = "0.1" with K2006 and K2434 empty sets only IsChangeOn_K2005 and
            ' returns True.
            If Not String.IsNullOrEmpty(K2005) Then
                ' Only K2005 also marks its field object through IsChangeDetected; K2006 and K2434
                ' report only through the ByRef flags and reasons.
                VM_ArributesPerAxis.KFieldsPerAxis.K2005.IsChangeDetected = True
                IsChangeOn_K2005 = True
                IsChangeOn_K2005_Reason = GetLocalizedValue("")
                IsSuccess = True
            End If

            If Not String.IsNullOrEmpty(K2006) Then
                IsChangeOn_K2006 = True
                IsChangeOn_K2006_Reason = GetLocalizedValue("")
                IsSuccess = True
            End If

            If Not String.IsNullOrEmpty(K2434) Then
                IsChangeOn_K2434 = True
                IsChangeOn_K2434_Reason = GetLocalizedValue("")
                IsSuccess = True
            End If

        Catch ex As Exception
            ' The dialog adds the feature ID after a blank line; IsSuccess keeps whatever value it
            ' had reached before the exception.
            ViewModel.Services.PresenterServices.DialogService.ShowError(String.Concat(ex.Message, vbCrLf & vbCrLf, CSVFeatureViewItem.ID),
                                                                         CurrentMethodName)
        End Try

        Return IsSuccess
    End Function

    ''' <summary>
    ''' Verify if the Current Command is different then signal CSVFeature
    ''' </summary>
    ''' <param name="CSVFeatureViewItem"></param>
    ''' <param name="VWFeature"></param>
    ''' <param name="IsToolkitCommand"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Compare_IsChangeOnKommentar(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                                 ByVal VWFeature As ClsVWFeature,
                                                 ByVal IsToolkitCommand As Boolean) As Boolean
        ' True on both early exits and on normal completion; it is False only when an exception
        ' was caught.
        Dim IsSuccess As Boolean
        Dim Kommentar_Missing As String
        Dim VM_PCD_ChangeDetected As ViewModel.ViewModel_IsChangeOnFeature = Nothing

        ' Used as the dialog title and as the prefix of the timing keys below.
        Dim CurrentMethodName As String
        CurrentMethodName = String.Format("{0} - {1}", _
                                          ConstClassName, _
                                          "Compare_IsChangeOnKommentar")

        IsSuccess = False
        Try

            ' A feature that already carries an IppDmsFeature skips the whole comment comparison
            ' and reports success.
            If CSVFeatureViewItem.CSVFeature IsNot Nothing Then
                If CSVFeatureViewItem.CSVFeature.IppDmsFeature IsNot Nothing Then
                    IsSuccess = True
                    Exit Try
                End If
            End If

            ' When change-manager support for comments is disabled in the settings, nothing is
            ' compared and the method reports success.
            If Not CSVFeatureViewItem.VM_CSVFeatures.VM_CSVSettingsTELRILIN.IsChangemanagerSupportEnabledFor_Comments Then
                IsSuccess = True
                Exit Try
            End If

            Dim IsDimensionNameIsWrittenInRPSAlignementSection As Boolean = False
            ' Master-part label that is removed from the CSV texts when the command sits in the
            ' RPS alignment section; for feature ID "A12" it is "MP A12".
            Dim StrMasterPart As String = String.Format("MP {0}", VWFeature.ID)
            Dim Firma As ENUM_COMPANIES = CSVFeatureViewItem.CSVFeature.CSVSettings.Firma

            ' Only for this company setting is the extra change view model fetched;
            ' VM_PCD_ChangeDetected stays Nothing otherwise, and it is written further down only
            ' under the same company check.
            If Firma = ENUM_COMPANIES.BMW Then
                VM_PCD_ChangeDetected = CSVFeatureViewItem.VM_BMWIppProperties.VM_IsChangeFeature
            End If

#Region "Measure Preformance"
            ' One stopwatch is restarted and stopped around each phase, and each elapsed time is
            ' added to the shared measuring object under a key built from CurrentMethodName, so
            ' timings of all calls collect under the same names.
            Dim PerformanceTimer As New Stopwatch
            Dim MeasurePreformance As MeasurePreformance.ClsMeasurePreformance = CSVFeaturesPresenter.ChangeManagerCompare.MeasurePreformance
            PerformanceTimer.Restart()
#End Region


' For a toolkit command the texts of the feature itself are compared; bore roles and
' approach-point roles are left out by the Select Case and compare nothing here.
If IsToolkitCommand Then
            Select Case VWFeature.RoleName
                    Case ClsVWFeature.ENUM_ROLE.BF_Bohrung, ClsVWFeature.ENUM_ROLE.BF_UserDefinedBohrung  'Bohrung ausmitteln
                    Case ClsVWFeature.ENUM_ROLE.AF_Anfahrpunkt, ClsVWFeature.ENUM_ROLE.AF_UserDefinedAnfahrpunkt  'Erfordert Kommentar aus der SL. Generierung_Toolkit.GeneratePointFromFeature
                        'Nothing needed
                    Case Else
                        'Die erste Dimension der eigentliches Aufmass
                        Dim T1 As String = CSVFeatureViewItem.T1.Trim
                        Dim T2 As String = CSVFeatureViewItem.T2.Trim
                        Dim T3 As String = CSVFeatureViewItem.T3.Trim

                        ' When the command is written in the alignment section the master-part
                        ' label is stripped first, so a CSV text of exactly "MP A12" becomes empty
                        ' and no longer counts against a missing comment.
                        IsDimensionNameIsWrittenInRPSAlignementSection = IsCommandWrittenInRPSAlignment(VWFeature.WPCDCmd)
                        If IsDimensionNameIsWrittenInRPSAlignementSection Then
                            T1 = T1.Replace(StrMasterPart, "")
                            T2 = T2.Replace(StrMasterPart, "")
                            T3 = T3.Replace(StrMasterPart, "")
                        End If

                        ' Program has no T1: a change only if the CSV has text, with the localized
                        ' missing-comment tooltip as reason. Otherwise the trimmed texts are
                        ' compared case-sensitively and, unlike the per-dimension loop below, a
                        ' difference counts even when the CSV text is empty; the program text
                        ' becomes the reason.
                        If VWFeature.T1 Is Nothing Then
                            If Not String.IsNullOrEmpty(T1) Then
                                CSVFeatureViewItem.IsChangeOn_T1 = True
                                CSVFeatureViewItem.IsChangeOn_T1_Reason = CSVFeatureViewItem.Localize.ToolTip.ChangeManager_CommentIsMissing
                            End If
                        Else
                            If Not String.Equals(VWFeature.T1.Trim, T1) Then
                                CSVFeatureViewItem.IsChangeOn_T1 = True
                                CSVFeatureViewItem.IsChangeOn_T1_Reason = VWFeature.T1
                            End If
                        End If

                        ' T2 follows exactly the same rules as T1.
                        If VWFeature.T2 Is Nothing Then
                            If Not String.IsNullOrEmpty(T2) Then
                                CSVFeatureViewItem.IsChangeOn_T2 = True
                                CSVFeatureViewItem.IsChangeOn_T2_Reason = CSVFeatureViewItem.Localize.ToolTip.ChangeManager_CommentIsMissing
                            End If
                        Else
                            If Not String.Equals(VWFeature.T2.Trim, T2) Then
                                CSVFeatureViewItem.IsChangeOn_T2 = True
                                CSVFeatureViewItem.IsChangeOn_T2_Reason = VWFeature.T2
                            End If
                        End If

                        ' T3 follows exactly the same rules as T1.
                        If VWFeature.T3 Is Nothing Then
                            If Not String.IsNullOrEmpty(T3) Then
                                CSVFeatureViewItem.IsChangeOn_T3 = True
                                CSVFeatureViewItem.IsChangeOn_T3_Reason = CSVFeatureViewItem.Localize.ToolTip.ChangeManager_CommentIsMissing
                            End If
                        Else
                            If Not String.Equals(VWFeature.T3.Trim, T3) Then
                                CSVFeatureViewItem.IsChangeOn_T3 = True
                                CSVFeatureViewItem.IsChangeOn_T3_Reason = VWFeature.T3
                            End If
                        End If
                End Select
End If

#Region "Measure Preformance"
            PerformanceTimer.Stop()
            MeasurePreformance.AddTiming(String.Format("{0}.ToolkitCmd-Block", CurrentMethodName), PerformanceTimer.ElapsedMilliseconds)
#End Region

            Kommentar_Missing = CSVFeatureViewItem.Localize.ToolTip.ChangeManager_CommentIsMissing
            ' Computed once for the feature command and copied into the flag at the start of every
            ' dimension, so all dimensions use the same alignment decision even if the toolkit
            ' block changed the flag.
            Dim IsCommandInRPSAlignment As Boolean = IsCommandWrittenInRPSAlignment(VWFeature.WPCDCmd)

            For Each VWDim As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                IsDimensionNameIsWrittenInRPSAlignementSection = IsCommandInRPSAlignment

#Region "Measure Preformance"
                PerformanceTimer.Restart()
#End Region

                If VWDim.Comments.Count = 1 Then
                    Dim Comment As PCDLRN.Comment = VWDim.Comments(0)
                    VWDim.T1 = Comment.GetLine(1)
                    VWDim.T2 = Comment.GetLine(2)
                    VWDim.T3 = Comment.GetLine(3)
                Else
                    For Each Comment As PCDLRN.Comment In VWDim.Comments
                        ' The position in the list decides which text slot the comment fills.
                        Select Case VWDim.Comments.IndexOf(Comment)
                            Case 0  'Die erste Dimension der eigentliches Aufmass
                                VWDim.T1 = Comment.GetLine(1)
                            Case 1
                                VWDim.T2 = Comment.GetLine(1)
                            Case 2
                                VWDim.T3 = Comment.GetLine(1)
                        End Select
                    Next
                End If

#Region "Measure Preformance"
                PerformanceTimer.Stop()
                MeasurePreformance.AddTiming(String.Format("{0}.Loop.Einlesen", CurrentMethodName), PerformanceTimer.ElapsedMilliseconds)
#End Region


                'Die erste Dimension der eigentliches Aufmass
                If VWDim.DIMENSION_START_LOCATION IsNot Nothing Then
                    ' Such dimensions still had their T1 to T3 read above; only the comparison and
                    ' its timing are skipped.
                    If VWDim.DIMENSION_START_LOCATION.ID.StartsWith("ESP_") Then   'Doesn't need to compare ESP-Label Comment
                        Continue For
                    End If

#Region "Measure Preformance"
                    PerformanceTimer.Restart()
#End Region

                    ' The CSV texts are trimmed afresh for each dimension, so the label removal
                    ' starts from the original texts every time.
                    Dim T1 As String = CSVFeatureViewItem.T1.Trim
                    Dim T2 As String = CSVFeatureViewItem.T2.Trim
                    Dim T3 As String = CSVFeatureViewItem.T3.Trim

                    If IsDimensionNameIsWrittenInRPSAlignementSection Then
                        T1 = T1.Replace(StrMasterPart, "")
                        T2 = T2.Replace(StrMasterPart, "")
                        T3 = T3.Replace(StrMasterPart, "")
                    End If

                    ' Dimension has no T1: flagged only when the CSV has text; the reason is the
                    ' missing-comment text followed by the start location ID in parentheses, e.g.
                    ' "… (P1)".
                    If VWDim.T1 Is Nothing Then
                        If Not String.IsNullOrEmpty(T1) Then
                            CSVFeatureViewItem.IsChangeOn_T1 = True
                            CSVFeatureViewItem.IsChangeOn_T1_Reason = String.Concat(Kommentar_Missing, " (", VWDim.DIMENSION_START_LOCATION.ID, ")")
                        End If
                    Else
                        ' Here an empty CSV text never counts as a change; a differing non-empty
                        ' text is flagged with the program text and the location ID as reason. All
                        ' dimensions write to the same flags, so the last differing dimension
                        ' decides the reason shown.
                        If Not String.IsNullOrEmpty(T1) AndAlso
                            Not String.Equals(VWDim.T1.Trim, T1) Then
                            CSVFeatureViewItem.IsChangeOn_T1 = True
                            CSVFeatureViewItem.IsChangeOn_T1_Reason = String.Concat(VWDim.T1, " (", VWDim.DIMENSION_START_LOCATION.ID, ")")
                            ' For that company setting a T1 difference is also copied to the
                            ' comment flag of the change view model fetched above; T2 and T3
                            ' differences are not.
                            If Firma = ENUM_COMPANIES.BMW Then
                                VM_PCD_ChangeDetected.IsChangeOn_Comment = True
                                VM_PCD_ChangeDetected.IsChangeOn_Comment_Reason = String.Concat(VWDim.T1, " (", VWDim.DIMENSION_START_LOCATION.ID, ")")
                            End If
                        End If
                    End If

                    ' T2 follows the same rules as T1, without the extra company-specific flag.
                    If VWDim.T2 Is Nothing Then
                        If Not String.IsNullOrEmpty(T2) Then
                            CSVFeatureViewItem.IsChangeOn_T2 = True
                            CSVFeatureViewItem.IsChangeOn_T2_Reason = String.Concat(Kommentar_Missing, " (", VWDim.DIMENSION_START_LOCATION.ID, ")")
                        End If
                    Else
                        If Not String.IsNullOrEmpty(T2) AndAlso
                             Not String.Equals(VWDim.T2.Trim, T2) Then
                            CSVFeatureViewItem.IsChangeOn_T2 = True
                            CSVFeatureViewItem.IsChangeOn_T2_Reason = String.Concat(VWDim.T2, " (", VWDim.DIMENSION_START_LOCATION.ID, ")")
                        End If
                    End If

                    ' T3 follows the same rules as T1, without the extra company-specific flag.
                    If VWDim.T3 Is Nothing Then
                        If Not String.IsNullOrEmpty(T3) Then
                            CSVFeatureViewItem.IsChangeOn_T3 = True
                            CSVFeatureViewItem.IsChangeOn_T3_Reason = String.Concat(Kommentar_Missing, " (", VWDim.DIMENSION_START_LOCATION.ID, ")")
                        End If
                    Else
                        If Not String.IsNullOrEmpty(T3) AndAlso
                            Not String.Equals(VWDim.T3.Trim, T3) Then
                            CSVFeatureViewItem.IsChangeOn_T3 = True
                            CSVFeatureViewItem.IsChangeOn_T3_Reason = String.Concat(VWDim.T3, " (", VWDim.DIMENSION_START_LOCATION.ID, ")")
                        End If
                    End If

#Region "Measure Preformance"
                    PerformanceTimer.Stop()
                    MeasurePreformance.AddTiming(String.Format("{0}.Loop.T1T2T3-Vergleich", CurrentMethodName), PerformanceTimer.ElapsedMilliseconds)
#End Region

                End If

            Next
            ' Reached after all dimensions were processed, including the ones skipped by Continue
            ' For.
            IsSuccess = True

        Catch ex As Exception
            ' The dialog shows the message and the feature ID; the flags already set before the
            ' exception stay set.
            ViewModel.Services.PresenterServices.DialogService.ShowError(String.Concat(ex.Message, vbCrLf & vbCrLf,
                                                                                       CSVFeatureViewItem.ID),
                                                                         CurrentMethodName)
        End Try

        Return IsSuccess
    End Function

    ''' <summary>
    ''' Compares the current PCD file with the last Version created by CSVToPCDConverter
    ''' </summary>
    ''' <param name="_CSVFeaturePresenter"></param>
    ''' <param name="VWFeature"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Compare_IsChangeOnMSTForCSVFeature(ByRef _CSVFeaturePresenter As ViewModel.ViewModel_CSVFeature,
                                                        ByVal VWFeature As ClsVWFeature) As Boolean

        ' True only when a strategy name exists and starts with the checked prefix; it gates all
        ' the parameter comparisons.
        Dim blnStandardparameters As Boolean
        Dim sMstName As String
        Dim dblParamValue As Double
        Dim VM_MSTParamPair As ViewModel.ViewModel_CSV_MSTParamPair
        Dim CurrentMethodName As String

        CurrentMethodName = String.Format("{0} - {1}", _
                                          ConstClassName, _
                                          "Compare_IsChangeOnMSTForCSVFeature")

        ' A parameter value that CDbl cannot convert throws, which ends the whole comparison in
        ' the Catch block; parameters after it are then not checked, while flags set before it
        ' stay set.
        Try
            ' The strategy name is read from the feature reached through OPR rather than directly
            ' from this feature.
            sMstName = _CSVFeaturePresenter.CSVFeature.OPR.CSVFeature.GetMessStrategyName

            ' Only names starting with "TELRILIN_B" get the probing-distance comparison below. A
            ' missing name skips it without raising an error.
            blnStandardparameters = sMstName IsNot Nothing
            If blnStandardparameters Then
                ' StartsWith stays case-sensitive despite Option Compare Text.
                blnStandardparameters = sMstName.StartsWith("TELRILIN_B")
            End If

            If blnStandardparameters AndAlso
              _CSVFeaturePresenter IsNot Nothing Then

                'für Freies Mass Throughholes kein MST Param testen.
                If sMstName = "TELRILIN_BF" Then
                    ' Because of Option Compare Text this name match ignores case, unlike the
                    ' prefix check above.
                    Exit Try
                End If

                'TELRILIN_OFFSET_PROBING_PT (X,-X, Y usw.)
                dblParamValue = CDbl(_CSVFeaturePresenter.VM_CSV_MST.GetParmValueByParamName("TELRILIN_OFFSET_PROBING_PT"))
                ' Every parameter below uses the same rule: the absolute difference between
                ' program and CSV value is rounded to 4 decimals and flagged when it reaches the
                ' XYZ threshold. With threshold 0.01, program 2.5 against CSV 2.49 gives 0.01 and
                ' is flagged, while 2.5 against 2.49999 rounds to 0.0000 and is not.
                If Math.Round(Math.Abs(VWFeature.TELRILIN_OFFSET_PROBING_PT - dblParamValue), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                    ' The indexer marks the named parameter on the view item; the matching
                    ' parameter pair, when found, also gets its flag and the program value
                    ' formatted with FORMAT_COORD as reason.
                    _CSVFeaturePresenter("TELRILIN_OFFSET_PROBING_PT") = True
                    VM_MSTParamPair = _CSVFeaturePresenter.VM_CSV_MST.FindParamPairByParamName("TELRILIN_OFFSET_PROBING_PT")
                    If VM_MSTParamPair IsNot Nothing Then
                        VM_MSTParamPair.IsChangeOn_ParamValue = True
                        VM_MSTParamPair.IsChangeOn_ParamValue_Reason = String.Format(FORMAT_COORD, VWFeature.TELRILIN_OFFSET_PROBING_PT)
                    End If
                End If

                '********************************
                'TELRILIN_DIST_PRE_PROBING_PT1
                dblParamValue = CDbl(_CSVFeaturePresenter.VM_CSV_MST.GetParmValueByParamName("TELRILIN_DIST_PRE_PROBING_PT1"))
                ' Pre-probing distance of the first point, same threshold rule.
                If Math.Round(Math.Abs(VWFeature.TELRILIN_DIST_PRE_PROBING_PT1 - dblParamValue), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                    _CSVFeaturePresenter("TELRILIN_DIST_PRE_PROBING_PT1") = True
                    VM_MSTParamPair = _CSVFeaturePresenter.VM_CSV_MST.FindParamPairByParamName("TELRILIN_DIST_PRE_PROBING_PT1")
                    If VM_MSTParamPair IsNot Nothing Then
                        VM_MSTParamPair.IsChangeOn_ParamValue = True
                        VM_MSTParamPair.IsChangeOn_ParamValue_Reason = String.Format(FORMAT_COORD, VWFeature.TELRILIN_DIST_PRE_PROBING_PT1)
                    End If
                End If

                '********************************
                'TELRILIN_DIST_PRE_PROBING_PT2
                dblParamValue = CDbl(_CSVFeaturePresenter.VM_CSV_MST.GetParmValueByParamName("TELRILIN_DIST_PRE_PROBING_PT2"))
                ' Pre-probing distance of the second point, same threshold rule.
                If Math.Round(Math.Abs(VWFeature.TELRILIN_DIST_PRE_PROBING_PT2 - dblParamValue), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                    _CSVFeaturePresenter("TELRILIN_DIST_PRE_PROBING_PT2") = True
                    VM_MSTParamPair = _CSVFeaturePresenter.VM_CSV_MST.FindParamPairByParamName("TELRILIN_DIST_PRE_PROBING_PT2")
                    If VM_MSTParamPair IsNot Nothing Then
                        VM_MSTParamPair.IsChangeOn_ParamValue = True
                        VM_MSTParamPair.IsChangeOn_ParamValue_Reason = String.Format(FORMAT_COORD, VWFeature.TELRILIN_DIST_PRE_PROBING_PT2)
                    End If
                End If

                '********************************
                'TELRILIN_DIST_FORM_PT1
                dblParamValue = CDbl(_CSVFeaturePresenter.VM_CSV_MST.GetParmValueByParamName("TELRILIN_DIST_FORM_PT1"))
                ' Form distance of the first point, same threshold rule.
                If Math.Round(Math.Abs(VWFeature.TELRILIN_DIST_FORM_PT1 - dblParamValue), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                    _CSVFeaturePresenter("TELRILIN_DIST_FORM_PT1") = True
                    VM_MSTParamPair = _CSVFeaturePresenter.VM_CSV_MST.FindParamPairByParamName("TELRILIN_DIST_FORM_PT1")
                    If VM_MSTParamPair IsNot Nothing Then
                        VM_MSTParamPair.IsChangeOn_ParamValue = True
                        VM_MSTParamPair.IsChangeOn_ParamValue_Reason = String.Format(FORMAT_COORD, VWFeature.TELRILIN_DIST_FORM_PT1)
                    End If
                End If

                '********************************
                'TELRILIN_DIST_FORM_PT2
                dblParamValue = CDbl(_CSVFeaturePresenter.VM_CSV_MST.GetParmValueByParamName("TELRILIN_DIST_FORM_PT2"))
                ' Form distance of the second point, same threshold rule.
                If Math.Round(Math.Abs(VWFeature.TELRILIN_DIST_FORM_PT2 - dblParamValue), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                    _CSVFeaturePresenter("TELRILIN_DIST_FORM_PT2") = True
                    VM_MSTParamPair = _CSVFeaturePresenter.VM_CSV_MST.FindParamPairByParamName("TELRILIN_DIST_FORM_PT2")
                    If VM_MSTParamPair IsNot Nothing Then
                        VM_MSTParamPair.IsChangeOn_ParamValue = True
                        VM_MSTParamPair.IsChangeOn_ParamValue_Reason = String.Format(FORMAT_COORD, VWFeature.TELRILIN_DIST_FORM_PT2)
                    End If
                End If

                '********************************
                'TELRILIN_DIST_FORM_PT_BK
                dblParamValue = CDbl(_CSVFeaturePresenter.VM_CSV_MST.GetParmValueByParamName("TELRILIN_DIST_FORM_PT_BK"))
                ' Form distance of the BK point, same threshold rule.
                If Math.Round(Math.Abs(VWFeature.TELRILIN_DIST_FORM_PT_BK - dblParamValue), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                    _CSVFeaturePresenter("TELRILIN_DIST_FORM_PT_BK") = True
                    VM_MSTParamPair = _CSVFeaturePresenter.VM_CSV_MST.FindParamPairByParamName("TELRILIN_DIST_FORM_PT_BK")
                    If VM_MSTParamPair IsNot Nothing Then
                        VM_MSTParamPair.IsChangeOn_ParamValue = True
                        VM_MSTParamPair.IsChangeOn_ParamValue_Reason = String.Format(FORMAT_COORD, VWFeature.TELRILIN_DIST_FORM_PT_BK)
                    End If
                End If

                '********************************
                'TELRILIN_DIST_PRE_PROBING_PT_BK
                dblParamValue = CDbl(_CSVFeaturePresenter.VM_CSV_MST.GetParmValueByParamName("TELRILIN_DIST_PRE_PROBING_PT_BK"))
                ' Pre-probing distance of the BK point, same threshold rule.
                If Math.Round(Math.Abs(VWFeature.TELRILIN_DIST_PRE_PROBING_PT_BK - dblParamValue), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                    _CSVFeaturePresenter("TELRILIN_DIST_PRE_PROBING_PT_BK") = True
                    VM_MSTParamPair = _CSVFeaturePresenter.VM_CSV_MST.FindParamPairByParamName("TELRILIN_DIST_PRE_PROBING_PT_BK")
                    If VM_MSTParamPair IsNot Nothing Then
                        VM_MSTParamPair.IsChangeOn_ParamValue = True
                        VM_MSTParamPair.IsChangeOn_ParamValue_Reason = String.Format(FORMAT_COORD, VWFeature.TELRILIN_DIST_PRE_PROBING_PT_BK)
                    End If
                End If

            End If

        Catch ex As Exception
            ' Unlike the other methods, the dialog here shows only the message, without the
            ' feature ID.
            ViewModel.Services.PresenterServices.DialogService.ShowError(ex.Message,
                                                                          CurrentMethodName)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Compares the current PCD file with the last Version created by CSVToPCDConverter
    ''' </summary>
    ''' <param name="CSVFeatureViewItem"></param>
    ''' <param name="VWFeature"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Compare_IsChangeOnMSTForToolkitFeature(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                                            ByVal VWFeature As ClsVWFeature) As Boolean

        ' Set to True after any path through the checks, including when the feature is not a
        ' toolkit command; False only after a caught exception.
        Dim IsSuccess As Boolean = False
        Dim CurrentMethodName As String

        CurrentMethodName = String.Format("{0} - {1}", _
                                          ConstClassName, _
                                          "Compare_IsChangeOnMSTForToolkitFeature")

        Try

            ' Non-toolkit features fall straight through and report success without any
            ' comparison.
            If VWFeature.IsToolkitCommand Then

                ' A feature measured inside a contour point compares nothing itself; it hands over
                ' to the CSV-feature comparison only when the OPR feature carries the same name,
                ' so the parameters are checked once, on the original feature.
                If CSVFeatureViewItem.CSVFeature.IsMeasuredAsFeatureInsideAContourPoint Then

                    If CSVFeatureViewItem.CSVFeature.OPR IsNot Nothing Then

                        'Send only the original CSVFeature
                        If String.Equals(CSVFeatureViewItem.CSVFeature.OPR.CSVFeature.CSVFeatureName,
                                         CSVFeatureViewItem.CSVFeature.CSVFeatureName) Then
                            Trace.WriteLine("Found")

                            CSVFeatureViewItem.VM_CSVFeatures.FindByID_VMCSVFeature(CSVFeatureViewItem.CSVFeature.OPR.CSVFeature.CSVFeatureName)

                            ' Errors in that comparison are shown by the called method itself, so
                            ' this method continues and reports success.
                            Compare_IsChangeOnMSTForCSVFeature(CSVFeatureViewItem, VWFeature)

                        End If

                    Else
                        Trace.WriteLine("OPR Is Nothing ?!")
                    End If


                Else

                    ' Here the strategy name comes from the feature itself, not from its OPR
                    ' feature.
                    Dim sMstName As String = CSVFeatureViewItem.CSVFeature.GetMessStrategyName
                    'TELRILIN_PLANE, TELRILIN_OFFSET_PROBING_PT

                    If sMstName IsNot Nothing AndAlso
                       Not sMstName.StartsWith("TELRILIN_B") Then 'keine Bohrungen

                        'TELRILIN_DIST_PLANE_PT (Auf welcher Axis, in der Feature gemessen wurde. Z.B. bei K3170.X - X Value )
                        Dim dblParamValue As Double = CDbl(CSVFeatureViewItem.VM_CSV_MST.GetParmValueByParamName("TELRILIN_DIST_PLANE_PT"))
                        ' TELRILIN_DIST_PLANE_PT is the distance on the axis the feature was measured
                        ' in. The program value becomes the reason text.
                        If Math.Round(Math.Abs(VWFeature.TELRILIN_DIST_PLANE_PT - dblParamValue), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                            ' Same marking scheme as in the CSV-feature comparison: indexer flag,
                            ' then flag and formatted program value on the parameter pair if one
                            ' is found.
                            CSVFeatureViewItem("TELRILIN_DIST_PLANE_PT") = True
                            Dim VM_MSTParamPair As ViewModel.ViewModel_CSV_MSTParamPair = CSVFeatureViewItem.VM_CSV_MST.FindParamPairByParamName("TELRILIN_DIST_PLANE_PT")
                            If VM_MSTParamPair IsNot Nothing Then
                                VM_MSTParamPair.IsChangeOn_ParamValue = True
                                VM_MSTParamPair.IsChangeOn_ParamValue_Reason = String.Format(FORMAT_COORD, VWFeature.TELRILIN_DIST_PLANE_PT)
                            End If
                        End If

                        ' The probing offset is compared with the same threshold rule.
                        dblParamValue = CDbl(CSVFeatureViewItem.VM_CSV_MST.GetParmValueByParamName("TELRILIN_OFFSET_PROBING_PT"))
                        If Math.Round(Math.Abs(VWFeature.TELRILIN_OFFSET_PROBING_PT - dblParamValue), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                            CSVFeatureViewItem("TELRILIN_OFFSET_PROBING_PT") = True
                            Dim VM_MSTParamPair As ViewModel.ViewModel_CSV_MSTParamPair = CSVFeatureViewItem.VM_CSV_MST.FindParamPairByParamName("TELRILIN_OFFSET_PROBING_PT")
                            If VM_MSTParamPair IsNot Nothing Then
                                VM_MSTParamPair.IsChangeOn_ParamValue = True
                                VM_MSTParamPair.IsChangeOn_ParamValue_Reason = String.Format(FORMAT_COORD, VWFeature.TELRILIN_OFFSET_PROBING_PT)
                            End If
                        End If

                        ' Rad is compared with the program DistanceFromCorner only when filled; a
                        ' blank Rad is skipped. CDbl parses with the current culture, and a
                        ' non-numeric Rad ends the method in the Catch block.
                        If Not String.IsNullOrWhiteSpace(CSVFeatureViewItem.Rad) Then
                            dblParamValue = CDbl(CSVFeatureViewItem.Rad)

                            If Math.Round(Math.Abs(VWFeature.DistanceFromCorner - dblParamValue), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                                CSVFeatureViewItem.IsChangeOn_Rad = True
                                CSVFeatureViewItem.IsChangeOn_Rad_Reason = String.Format(FORMAT_COORD, VWFeature.DistanceFromCorner)
                            End If
                        End If

                    End If

                    'Ist weil VWFeature.TELRILIN_STANDARDPART als Node upgedated wurde.
                    If VerifyIf.IsVWStandardpart(sMstName) Then
                        'TELRILIN_STANDARDPART

                        If CSVFeatureViewItem.VM_StandardPart IsNot Nothing Then
                            ' A CSV value of "0" means no standard part is set in the CSV: then no
                            ' change is flagged, and the part named in the program is taken over
                            ' if it exists. Any other value is compared case-sensitively with the
                            ' program value and the program value becomes the reason.
                            Dim TELRILIN_STANDARDPART As String = CSVFeatureViewItem.VM_CSV_MST.GetParmValueByParamName("TELRILIN_STANDARDPART")
                            If Not String.Equals(TELRILIN_STANDARDPART, "0") Then

                                If Not String.Equals(TELRILIN_STANDARDPART, VWFeature.TELRILIN_STANDARDPART) Then
                                    CSVFeatureViewItem("TELRILIN_STANDARDPART") = True
                                    Dim VM_MSTParamPair As ViewModel.ViewModel_CSV_MSTParamPair = CSVFeatureViewItem.VM_CSV_MST.FindParamPairByParamName("TELRILIN_STANDARDPART")
                                    If VM_MSTParamPair IsNot Nothing Then
                                        VM_MSTParamPair.IsChangeOn_ParamValue = True
                                        VM_MSTParamPair.IsChangeOn_ParamValue_Reason = VWFeature.TELRILIN_STANDARDPART
                                    End If
                                End If
                            Else
                                ' Len returns 0 for Nothing as well as for an empty string, so a
                                ' missing program value leaves the view item unchanged.
                                If Len(VWFeature.TELRILIN_STANDARDPART) > 0 Then

                                    ' The program part is looked up among the available standard
                                    ' parts; when it is not found the current VM_StandardPart
                                    ' stays as it is.
                                    Dim VM_FoundStandardPart As ViewModel.ViewModel_StandardPart = CSVFeatureViewItem.VM_CSVFeatures.VM_StandardParts_LayoutDocument.VM_VorhandeneNormteile.FindByID(VWFeature.TELRILIN_STANDARDPART)
                                    If VM_FoundStandardPart IsNot Nothing Then
                                        CSVFeatureViewItem.VM_StandardPart = VM_FoundStandardPart
                                    End If
                                End If
                            End If
                        End If 'CSVFeatureViewItem.VM_StandardPart IsNot Nothing
                    End If 'IsVWStandardpart(sMstName)

                End If 'Signal
            End If 'VWFeature.IsToolkitCommand

            IsSuccess = True

        Catch ex As Exception
            ' The dialog shows the message and the feature ID after a blank line; IsSuccess stays
            ' False.
            ViewModel.Services.PresenterServices.DialogService.ShowError(String.Concat(ex.Message, _
                                                                                        vbCrLf & vbCrLf, _
                                                                                        CSVFeatureViewItem.ID),
                                                                          CurrentMethodName)
        End Try

        Return IsSuccess
    End Function


End Class
