' Decides whether a CSV feature's thickness setting differs from the thickness held by the
' matching ClsVWFeature, and records the finding on the CSV view item. The one function first
' builds a comparison thickness and an offset from the CSV values and the feature's state. It then
' takes one of two paths: a toolkit path that compares raw thickness and the feature's
' ThicknessToggle, or a path chosen by the sMessStrategie name. Findings go to IsChangeOn_Thick
' and IsChangeOn_Thick_Reason on the view item. The flag is only ever set to True here, never
' cleared, so an earlier True survives and a later matching check overwrites the earlier reason.
Option Compare Text

Imports System.ComponentModel
Imports CSVConverter.Viewmodel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile.VerifyIf
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessThePPCommands

Partial Public Class ClsCompareModule
    Implements INotifyPropertyChanged

#Region "Consts"

#End Region

#Region "Private Fields"

#End Region


#Region "Private Methods"


#Region "Compare Thickness"
    ''' <summary>
    ''' Returns True only through the toolkit branch, where the item's IsChangeOn_Thick is handed
    ''' back; every other path, including a caught exception, ends with the False held in
    ''' ReturnValue, so callers of the strategy path must read the outcome from the item itself.
    ''' </summary>
    Private Function Compare_IsChangeOnThickness(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                                 VWFeature As ClsVWFeature,
                                                 IsToolkitCommand As Boolean,
                                                 sMessStrategie As String) As Boolean
        Dim ReturnValue As Boolean = False

        ' Prefixing the class constant lets the error dialog show which class and function raised
        ' the exception.
        Dim LogFunctionName As String = $"{ConstClassName} - {NameOf(Compare_IsChangeOnThickness)}"
        Try

            ' An empty or whitespace Thick means the CSV gives no thickness, so nothing is
            ' compared and no flag is touched; a non-numeric Thick passes this test but makes CDbl
            ' throw further down, which lands in the Catch.
            If String.IsNullOrWhiteSpace(CSVFeatureViewItem.Thick) Then
                Return False
            End If

            Dim ActlThickness As Double = 0.0
            Dim ThickneesOffset As Double = CDbl(CSVFeatureViewItem.CSVFeature.ThicknessOffset)
            ' With a flipped vector the comparison value is the distance between the feature's
            ' actual thickness and the CSV thickness, e.g. 2.5 and "1.0" give 1.5; otherwise it is
            ' the absolute actual thickness and the CSV offset is dropped. Both are rounded to
            ' four decimals.
            If CSVFeatureViewItem.IsMarkedForFlipVector Then
                ActlThickness = Math.Round(Math.Abs(VWFeature.ActlThickness - CDbl(CSVFeatureViewItem.Thick)), 4)  'NEW Thickness  
            Else
                ActlThickness = Math.Round(Math.Abs(VWFeature.ActlThickness), 4)
                ThickneesOffset = 0.0
            End If

            ' A feature whose IsCmdIsDCCFeature and IsPCDAutoElementByUser are both False, yet
            ' which carries both a PCD command and an auto-feature command, never uses the CSV
            ' offset, even when the vector is flipped.
            If Not VWFeature.IsCmdIsDCCFeature _
                AndAlso Not VWFeature.IsPCDAutoElementByUser _
                AndAlso VWFeature.PCDCmd IsNot Nothing _
                   AndAlso VWFeature.PCDAutoFeatCmd IsNot Nothing Then
                ThickneesOffset = 0.0
            End If

            ' The toolkit path runs three independent checks; each match sets the flag and
            ' overwrites the reason, so the message left on the item comes from the last check
            ' that matched.
            If IsToolkitCommand Then
                ' Compares raw values rather than the rounded ActlThickness; the test is
                ' inclusive, so with a threshold of 0.01 a difference of exactly 0.01 is flagged.
                If Math.Abs(VWFeature.ActlThickness - CDbl(CSVFeatureViewItem.Thick)) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                    CSVFeatureViewItem.IsChangeOn_Thick_Reason = $"Thickness = {String.Format(FORMAT_COORD, VWFeature.ActlThickness)}"
                    CSVFeatureViewItem.IsChangeOn_Thick = True
                End If

                ' A flipped item is flagged when its toggle is 0, reported as NONE; an unflipped
                ' item is flagged when its toggle is 1, reported as ACTUAL.
                If CSVFeatureViewItem.IsMarkedForFlipVector Then
                    If VWFeature.ThicknessToggle = 0 Then
                        CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = NONE"
                        CSVFeatureViewItem.IsChangeOn_Thick = True
                    End If
                Else
                    If VWFeature.ThicknessToggle = 1 Then
                        CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = ACTUAL"
                        CSVFeatureViewItem.IsChangeOn_Thick = True
                    End If
                End If

                Return CSVFeatureViewItem.IsChangeOn_Thick

            Else

                'Thickness
                Select Case sMessStrategie
                    ' Option Compare Text makes these strategy names match regardless of case.
                    ' Here the offset is added back: actual -0.5 with offset 0.5 gives 0 and is
                    ' not flagged, while the same feature with the offset zeroed above gives 0.5.
                    Case "TELRILIN_LA", "TELRILIN_LB"
                        ActlThickness = Math.Round(Math.Abs(VWFeature.ActlThickness + ThickneesOffset), 4)

                        If ActlThickness >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                            CSVFeatureViewItem.IsChangeOn_Thick_Reason = $"Thickness = {String.Format(FORMAT_COORD, ActlThickness)}"
                            CSVFeatureViewItem.IsChangeOn_Thick = True
                        End If

                    ' These two strategies ignore both the flip state and the offset and test the
                    ' absolute actual thickness alone.
                    Case "TELRILIN_LG", "TELRILIN_LF"
                        ActlThickness = Math.Round(Math.Abs(VWFeature.ActlThickness - 0.0), 4)
                        If ActlThickness >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                            CSVFeatureViewItem.IsChangeOn_Thick_Reason = $"Thickness = {String.Format(FORMAT_COORD, ActlThickness)}"
                            CSVFeatureViewItem.IsChangeOn_Thick = True
                        End If
                    ' For this group the outcome depends on the flip state, whether the feature is
                    ' DCC or laser, and the CSV role name; the ActlThickness computed earlier is
                    ' not used.
                    Case "TELRILIN_AA", "TELRILIN_AC", "TELRILIN_CA", "TELRILIN_CB", "TELRILIN_CD", "TELRILIN_CO",
                     "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI", "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI",
                     "TELRILIN_HA", "TELRILIN_HB", "TELRILIN_HD", "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II",
                     "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GD",
                     "TELRILIN_LC", "TELRILIN_LD", "TELRILIN_LE",
                     "TELRILIN_BA", "TELRILIN_BD", "TELRILIN_BF", "TELRILIN_BK", "TELRILIN_BH", "TELRILIN_BM", "TELRILIN_BN", "TELRILIN_BP",
                     "TELRILIN_HM"
                        If CSVFeatureViewItem.IsMarkedForFlipVector Then
                            If VWFeature.IsCmdIsDCCFeature OrElse IsLaserFeature(VWFeature.PCDCmd) Then
                                ' ToggleValue drives the type checks below: depending on the
                                ' branch, values 1 and 3 or values 1 and 2 raise a reason, and any
                                ' other value passes.
                                Dim ToggleValue As Integer = VWFeature.PCDCmd.GetToggleValue(41, 0)
                                Select Case CSVFeatureViewItem.RoleName
                                    Case "TELRILIN_CUT_PT", "TELRILIN_PRE_PROBING_CUT_PT"
                                        ' For cut-point roles a laser feature is flagged for
                                        ' toggle 1 or 3 and also has its command thickness
                                        ' compared to the CSV offset; a feature that is DCC but
                                        ' not laser only has toggle 1 or 2 flagged.
                                        If IsLaserFeature(VWFeature.PCDCmd) Then
                                            Select Case ToggleValue
                                                Case 1
                                                    CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = TheoCenter"
                                                    CSVFeatureViewItem.IsChangeOn_Thick = True
                                                Case 3
                                                    CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = NONE"
                                                    CSVFeatureViewItem.IsChangeOn_Thick = True
                                            End Select

                                            ' The thickness check runs after the toggle check, so
                                            ' when both match the reason reports the thickness
                                            ' value.
                                            If Math.Abs(VWFeature.PCDFeatCmd.Thickness - CDbl(CSVFeatureViewItem.CSVFeature.ThicknessOffset)) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                                                CSVFeatureViewItem.IsChangeOn_Thick_Reason = $"Thickness = {String.Format(FORMAT_COORD, VWFeature.PCDFeatCmd.Thickness)}"
                                                CSVFeatureViewItem.IsChangeOn_Thick = True
                                            End If

                                        Else
                                            Select Case ToggleValue
                                                Case 1
                                                    CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = TheoCenter"
                                                    CSVFeatureViewItem.IsChangeOn_Thick = True
                                                Case 2
                                                    CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = ACTL"
                                                    CSVFeatureViewItem.IsChangeOn_Thick = True
                                            End Select
                                        End If
                                    ' Other roles get the same checks as laser cut points, whether
                                    ' the feature is DCC or laser.
                                    Case Else
                                        Select Case ToggleValue
                                            Case 1
                                                CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = TheoCenter"
                                                CSVFeatureViewItem.IsChangeOn_Thick = True
                                            Case 3
                                                CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = NONE"
                                                CSVFeatureViewItem.IsChangeOn_Thick = True
                                        End Select

                                        If Math.Abs(VWFeature.PCDFeatCmd.Thickness - CDbl(CSVFeatureViewItem.CSVFeature.ThicknessOffset)) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                                            CSVFeatureViewItem.IsChangeOn_Thick_Reason = $"Thickness = {String.Format(FORMAT_COORD, VWFeature.PCDFeatCmd.Thickness)}"
                                            CSVFeatureViewItem.IsChangeOn_Thick = True
                                        End If
                                End Select
                            Else
                                ' Without a DCC or laser command the CSV offset is checked against
                                ' each thickness alignment command instead; the alignment offset's
                                ' sign is ignored, every exceeding item overwrites the reason so
                                ' the last one is shown, and an empty collection flags nothing.
                                For Each item In VWFeature.ChangeManager_ThicknessAlignmentCommand
                                    Dim ChangeManagerTRANSOFF_ALIGN = item.TRANSOFF_ALIGN
                                    If Math.Abs(Math.Abs(ChangeManagerTRANSOFF_ALIGN.Offset) - CDbl(CSVFeatureViewItem.CSVFeature.ThicknessOffset)) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                                        CSVFeatureViewItem.IsChangeOn_Thick_Reason = $"TRANS_OFF Thickness = {String.Format(FORMAT_COORD, ChangeManagerTRANSOFF_ALIGN.Offset)}"
                                        CSVFeatureViewItem.IsChangeOn_Thick = True
                                    End If
                                Next
                            End If
                        Else
                            ' Unflipped items are only checked when the feature is DCC or laser;
                            ' otherwise nothing is flagged for this strategy group.
                            If VWFeature.IsCmdIsDCCFeature OrElse IsLaserFeature(VWFeature.PCDCmd) Then
                                Dim ToggleValue As Integer = VWFeature.PCDCmd.GetToggleValue(41, 0)
                                Select Case CSVFeatureViewItem.RoleName
                                    Case "TELRILIN_CUT_PT", "TELRILIN_PRE_PROBING_CUT_PT"
                                        ' Cut-point roles only have their toggle checked, with 1
                                        ' or 2 flagged; unlike the flipped laser case, 3 passes
                                        ' here.
                                        Select Case ToggleValue
                                            Case 1
                                                CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = TheoCenter"
                                                CSVFeatureViewItem.IsChangeOn_Thick = True
                                            Case 2
                                                CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = ACTL"
                                                CSVFeatureViewItem.IsChangeOn_Thick = True
                                        End Select
                                    Case Else
                                        Select Case ToggleValue
                                            Case 1
                                                CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = TheoCenter"
                                                CSVFeatureViewItem.IsChangeOn_Thick = True
                                            Case 2
                                                CSVFeatureViewItem.IsChangeOn_Thick_Reason = "Thickness Type = ACTL"
                                                CSVFeatureViewItem.IsChangeOn_Thick = True
                                        End Select

                                        ' Other roles also compare the command thickness against
                                        ' the CSV offset, and this check runs last, so its reason
                                        ' wins.
                                        If Math.Abs(VWFeature.PCDFeatCmd.Thickness - CDbl(CSVFeatureViewItem.CSVFeature.ThicknessOffset)) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                                            CSVFeatureViewItem.IsChangeOn_Thick_Reason = $"Thickness = {String.Format(FORMAT_COORD, VWFeature.PCDFeatCmd.Thickness)}"
                                            CSVFeatureViewItem.IsChangeOn_Thick = True
                                        End If
                                End Select

                            End If
                        End If
                    ' Any other strategy tests the value from the flip step, that is the
                    ' difference to the CSV thickness when flipped or the absolute actual
                    ' thickness otherwise, yet the reason prints the raw actual thickness rather
                    ' than that compared value.
                    Case Else

                        If ActlThickness >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                            CSVFeatureViewItem.IsChangeOn_Thick_Reason = $"Thickness = {String.Format(FORMAT_COORD, VWFeature.ActlThickness)}"
                            CSVFeatureViewItem.IsChangeOn_Thick = True
                        End If
                End Select

            End If

            Dim Angle = CSVFeatureViewItem.OPR

        Catch ex As Exception
            ' Any failure, such as a non-numeric Thick, offset or threshold, shows an error dialog
            ' titled with LogFunctionName, after which the function returns False.
            PresenterServices.DialogService.ShowError(ex.Message, LogFunctionName)
        End Try

        Return ReturnValue
    End Function
#End Region
    
#End Region


End Class
