' Compares the BMW IPP distance characteristics of a CSV feature view model with the distance
' dimensions held by a VW feature's change manager, and stores per-axis change flags and reason
' texts for display. The public method optionally reads the feature label for BMWIPP imports, puts
' a fresh change view model on the feature, and then calls the private per-axis comparer for six
' axes in a fixed order. Each per-axis call pairs one distance command with one of
' Characteristic_1 to Characteristic_6, checks nominal, upper and lower tolerance against
' configured thresholds, and writes into that axis's numbered slots of the shared change view
' model. Option Compare Text makes the axis letter matching below case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.Runtime.CompilerServices

Partial Public Class ClsCompareModule
    Implements INotifyPropertyChanged

#Region "Const Definitions"

#Region "Literals"

#End Region
#End Region

#Region "Services"

#End Region

#Region "Services"
#End Region

#Region "Compare BMWProperties"
    ''' <summary>
    ''' Compares one axis and writes its result into slot 1 to 6 of the feature's change view model.
    ''' It returns True only when that model exists and no exception occurred, and False otherwise.
    ''' </summary>
    Private Function Compare_IsChangeOnBMWIppDistanceDimensionAxisNew(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature, ByVal VW_Feature As ClsVWFeature, ByVal sAxisLetter As String) As Boolean
        Dim Success As Boolean = False
        Dim sMethod As String = $"{ConstClassName} - Compare_IsChangeOnBMWIppDistanceDimensionAxisNew"

        Try
            ' Without change manager distance data the method exits before any slot is written, so
            ' the slots keep the values they held before.
            If VW_Feature Is Nothing OrElse VW_Feature.ChangeManagerDistanceDimensions Is Nothing Then Return False

            ' Copies the change view model into a member field shared by this class.
            ' Compare_IsChangeOnBMWIppDistanceDimensions must create it first, or the results are
            ' computed and then dropped at the Nothing check further down.
            Me.IsChangeOnFeatureView = CSVFeatureViewItem.VM_BMWIppProperties.VM_IsChangeFeature

            Dim CMDist As ChangeManager_DistanceDimensionCommand = Nothing
            Dim HasChange As Boolean = False
            Dim HasChangeOnLoTol As Boolean = False
            Dim HasChangeOnUpTol As Boolean = False

            Dim sReason As String = String.Empty
            Dim sUpTolMessage As String
            Dim sLoTolMessage As String

            Dim ViewModel_Chacteristic As ViewModel.ViewModel_BMWIppProperties.ViewModel_Chacteristic = Nothing

            ' An axis letter outside these six leaves both the command and the characteristic as
            ' Nothing. The missing branch then flags nothing, and no slot matches when the results
            ' are stored.
            Select Case sAxisLetter
                Case "D"
                    CMDist = VW_Feature.ChangeManagerDistanceDimensions.Distance3D
                    ViewModel_Chacteristic = CSVFeatureViewItem.VM_BMWIppProperties.Characteristic_1
                Case "X"
                    CMDist = VW_Feature.ChangeManagerDistanceDimensions.DistanceAlongXAxis
                    ViewModel_Chacteristic = CSVFeatureViewItem.VM_BMWIppProperties.Characteristic_2
                Case "Y"
                    CMDist = VW_Feature.ChangeManagerDistanceDimensions.DistanceAlongYAxis
                    ViewModel_Chacteristic = CSVFeatureViewItem.VM_BMWIppProperties.Characteristic_3
                Case "Z"
                    CMDist = VW_Feature.ChangeManagerDistanceDimensions.DistanceAlongZAxis
                    ViewModel_Chacteristic = CSVFeatureViewItem.VM_BMWIppProperties.Characteristic_4
                Case "DA"
                    CMDist = VW_Feature.ChangeManagerDistanceDimensions.DistanceDA
                    ViewModel_Chacteristic = CSVFeatureViewItem.VM_BMWIppProperties.Characteristic_5
                Case "DB"
                    CMDist = VW_Feature.ChangeManagerDistanceDimensions.DistanceDB
                    ViewModel_Chacteristic = CSVFeatureViewItem.VM_BMWIppProperties.Characteristic_6
            End Select

            Dim lHasChangeReason = New List(Of String)
            Dim lHasChangeOnUpTolReason = New List(Of String)
            Dim lHasChangeOnLoTolReason = New List(Of String)

            Dim sAxisName As String = CSVFeatureViewItem.VM_CSVFeatures.Localize.ToolTip.ChangeManager_Axis
            ' Builds a fixed-width label for the tolerance reasons: the letter, a space and the
            ' trimmed localized axis name, padded to 15 characters and followed by " = ".
            Dim sAxisDimension As String = $"{String.Concat(sAxisLetter, " ", sAxisName.Trim()).PadRight(15)} = "
            Dim sCMDimension As String = String.Empty

            ' Missing command: flags are raised only when output is requested for the
            ' characteristic. All three flags then get the same missing-dimension text. Otherwise
            ' the joined empty lists produce empty reason strings.
            If CMDist Is Nothing Then
                sCMDimension = $"{sDimensionIsMissing} (BMWIPP_{sAxisLetter}_{CSVFeatureViewItem.ID})"
                If ViewModel_Chacteristic IsNot Nothing AndAlso ViewModel_Chacteristic.IsOutputRequested Then
                    HasChange = True
                    lHasChangeReason.Add(sCMDimension)

                    HasChangeOnUpTol = True
                    lHasChangeOnUpTolReason.Add(sCMDimension)

                    HasChangeOnLoTol = True
                    lHasChangeOnLoTolReason.Add(sCMDimension)
                End If

                sReason = $"{String.Join(vbNewLine, lHasChangeReason)}"
                sUpTolMessage = $"{String.Join(vbNewLine, lHasChangeOnUpTolReason)}"
                sLoTolMessage = $"{String.Join(vbNewLine, lHasChangeOnLoTolReason)}"
            Else
                ' Nominal check, done whether or not output is requested. The characteristic's
                ' nominal is made positive before the subtraction, but the command nominal is not.
                ' Example: dNennwert -12.5 and Nominal 12.3 give 0.2, which flags a change when
                ' Threshold_XYZ is 0.1.
                If ViewModel_Chacteristic IsNot Nothing AndAlso Math.Round(Math.Abs(Math.Abs(ViewModel_Chacteristic.dNennwert) - CMDist.Nominal), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                    Dim VW_Dimension As String = $"{sDimension}{String.Format(Me.FORMAT_COORD, CMDist.Nominal)} ({CMDist.ID})".PadRight(15)
                    HasChange = True
                    sReason = VW_Dimension
                End If

                ' Tolerance checks run only for characteristics marked for output, and each needs
                ' its own tolerance text and a dimension command.
                If ViewModel_Chacteristic IsNot Nothing AndAlso ViewModel_Chacteristic.IsOutputRequested Then
                    ' Upper tolerance counts as changed when Plus and UpTol differ by at least
                    ' Threshold_TOL after rounding to four decimals. CDbl parses the text with the
                    ' current culture, and text that does not parse throws into the handler below.
                    If Not String.IsNullOrEmpty(ViewModel_Chacteristic.UpTol) AndAlso CMDist.DimensionCmd IsNot Nothing AndAlso Math.Round(Math.Abs(CMDist.DimensionCmd.Plus - CDbl(ViewModel_Chacteristic.UpTol)), 4) >= CDbl(SettingsPresenter.Threshold_TOL) Then
                        HasChangeOnUpTol = True
                        lHasChangeOnUpTolReason.Add($"{sAxisDimension}{String.Format(Me.FORMAT_COORD, CMDist.DimensionCmd.Plus.ToString("F3"))} ({CMDist.DimensionCmd.ID})")
                    End If

                    ' Lower tolerance adds rather than subtracts, so Minus is matched against the
                    ' negated LoTol. Example: Minus 0.2 with LoTol -0.2 gives 0 (no change), while
                    ' LoTol -0.5 gives 0.3, which is flagged when Threshold_TOL is 0.1.
                    If Not String.IsNullOrEmpty(ViewModel_Chacteristic.LoTol) AndAlso CMDist.DimensionCmd IsNot Nothing AndAlso Math.Round(Math.Abs(CMDist.DimensionCmd.Minus + CDbl(ViewModel_Chacteristic.LoTol)), 4) >= CDbl(SettingsPresenter.Threshold_TOL) Then
                        HasChangeOnLoTol = True
                        lHasChangeOnLoTolReason.Add($"{sAxisDimension}{String.Format(Me.FORMAT_COORD, CMDist.DimensionCmd.Minus.ToString("F3"))} ({CMDist.DimensionCmd.ID})")
                    End If
                End If

                ' Each list holds at most one entry here, so the join gives one line or an empty
                ' string.
                sUpTolMessage = $"{String.Join(vbNewLine, lHasChangeOnUpTolReason)}"
                sLoTolMessage = $"{String.Join(vbNewLine, lHasChangeOnLoTolReason)}"
            End If

            ' This check comes after all the computation, so a missing change model discards the
            ' results and the method reports False.
            If Me.IsChangeOnFeatureView Is Nothing Then Return False

            ' Slot numbers follow the same axis order as the first Select: D=1, X=2, Y=3, Z=4,
            ' DA=5, DB=6. Each slot receives three flags and three reason texts.
            Select Case sAxisLetter
                Case "D"
                    Me.IsChangeOnFeatureView.IsChangeOn_1 = HasChange
                    Me.IsChangeOnFeatureView.IsChangeOn_1_LoTol = HasChangeOnLoTol
                    Me.IsChangeOnFeatureView.IsChangeOn_1_UpTol = HasChangeOnUpTol
                    Me.IsChangeOnFeatureView.IsChangeOn_1_Reason = sReason
                    Me.IsChangeOnFeatureView.IsChangeOn_1_LoTol_Reason = sLoTolMessage
                    Me.IsChangeOnFeatureView.IsChangeOn_1_UpTol_Reason = sUpTolMessage

                Case "X"
                    Me.IsChangeOnFeatureView.IsChangeOn_2 = HasChange
                    Me.IsChangeOnFeatureView.IsChangeOn_2_LoTol = HasChangeOnLoTol
                    Me.IsChangeOnFeatureView.IsChangeOn_2_UpTol = HasChangeOnUpTol
                    Me.IsChangeOnFeatureView.IsChangeOn_2_Reason = sReason
                    Me.IsChangeOnFeatureView.IsChangeOn_2_LoTol_Reason = sLoTolMessage
                    Me.IsChangeOnFeatureView.IsChangeOn_2_UpTol_Reason = sUpTolMessage

                Case "Y"
                    Me.IsChangeOnFeatureView.IsChangeOn_3 = HasChange
                    Me.IsChangeOnFeatureView.IsChangeOn_3_LoTol = HasChangeOnLoTol
                    Me.IsChangeOnFeatureView.IsChangeOn_3_UpTol = HasChangeOnUpTol
                    Me.IsChangeOnFeatureView.IsChangeOn_3_Reason = sReason
                    Me.IsChangeOnFeatureView.IsChangeOn_3_LoTol_Reason = sLoTolMessage
                    Me.IsChangeOnFeatureView.IsChangeOn_3_UpTol_Reason = sUpTolMessage

                Case "Z"
                    Me.IsChangeOnFeatureView.IsChangeOn_4 = HasChange
                    Me.IsChangeOnFeatureView.IsChangeOn_4_LoTol = HasChangeOnLoTol
                    Me.IsChangeOnFeatureView.IsChangeOn_4_UpTol = HasChangeOnUpTol
                    Me.IsChangeOnFeatureView.IsChangeOn_4_Reason = sReason
                    Me.IsChangeOnFeatureView.IsChangeOn_4_LoTol_Reason = sLoTolMessage
                    Me.IsChangeOnFeatureView.IsChangeOn_4_UpTol_Reason = sUpTolMessage

                Case "DA"
                    Me.IsChangeOnFeatureView.IsChangeOn_5 = HasChange
                    Me.IsChangeOnFeatureView.IsChangeOn_5_LoTol = HasChangeOnLoTol
                    Me.IsChangeOnFeatureView.IsChangeOn_5_UpTol = HasChangeOnUpTol
                    Me.IsChangeOnFeatureView.IsChangeOn_5_Reason = sReason
                    Me.IsChangeOnFeatureView.IsChangeOn_5_LoTol_Reason = sLoTolMessage
                    Me.IsChangeOnFeatureView.IsChangeOn_5_UpTol_Reason = sUpTolMessage

                Case "DB"
                    Me.IsChangeOnFeatureView.IsChangeOn_6 = HasChange
                    Me.IsChangeOnFeatureView.IsChangeOn_6_LoTol = HasChangeOnLoTol
                    Me.IsChangeOnFeatureView.IsChangeOn_6_UpTol = HasChangeOnUpTol
                    Me.IsChangeOnFeatureView.IsChangeOn_6_Reason = sReason
                    Me.IsChangeOnFeatureView.IsChangeOn_6_LoTol_Reason = sLoTolMessage
                    Me.IsChangeOnFeatureView.IsChangeOn_6_UpTol_Reason = sUpTolMessage

            End Select

            Return True

        Catch ex As Exception
            ' Shows the error with the feature ID. The method then falls through and returns
            ' False.
            PresenterServices.DialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{CSVFeatureViewItem.ID}", sMethod)

        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Public entry that refreshes all six axis comparisons for one feature. It returns True unless
    ''' creating the change model or reading the label throws.
    ''' </summary>
    Public Function Compare_IsChangeOnBMWIppDistanceDimensions(ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature, ByVal VWFeature As ClsVWFeature) As Boolean
        Dim Success As Boolean = False
        Dim sMethod As String = $"{ConstClassName} - Compare_IsChangeOnBMWIppDistanceDimensions"

        Try
            ' For a BMWIPP import, read the values from the feature label if present
            If CSVFeatureViewItem.CSVFeature.ImportType = Common.ProcessINSFile.ProcessINSFile.ENUM_IMPORT_FROM.BMWIPP Then
                ' The label is read before the comparisons, so any values it provides are already
                ' on the view model when the axes are checked.
                CreateCSVFeature.ReadBMWIppFeatureLabelIfPresent(VWFeature, CSVFeatureViewItem)
            End If

            ' A new change model replaces earlier results, so every axis starts from a clean
            ' state. The per-axis method reads this instance back through VM_IsChangeFeature.
            CSVFeatureViewItem.VM_BMWIppProperties.VM_IsChangeFeature = New ViewModel.ViewModel_IsChangeOnFeature(CSVFeatureViewItem)

            ' The per-axis return values are ignored. An axis that fails shows its own dialog, and
            ' the remaining axes still run.
            Me.Compare_IsChangeOnBMWIppDistanceDimensionAxisNew(CSVFeatureViewItem, VWFeature, "D")
            Me.Compare_IsChangeOnBMWIppDistanceDimensionAxisNew(CSVFeatureViewItem, VWFeature, "X")
            Me.Compare_IsChangeOnBMWIppDistanceDimensionAxisNew(CSVFeatureViewItem, VWFeature, "Y")
            Me.Compare_IsChangeOnBMWIppDistanceDimensionAxisNew(CSVFeatureViewItem, VWFeature, "Z")
            Me.Compare_IsChangeOnBMWIppDistanceDimensionAxisNew(CSVFeatureViewItem, VWFeature, "DA")
            Me.Compare_IsChangeOnBMWIppDistanceDimensionAxisNew(CSVFeatureViewItem, VWFeature, "DB")

            Return True
        Catch ex As Exception
            ' Reached only for failures outside the per-axis calls, because each of those calls
            ' catches its own exceptions.
            PresenterServices.DialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{CSVFeatureViewItem.ID}", sMethod)
        End Try

        Return Success
    End Function

#End Region

End Class
