' Compares one CSV feature's data with the values found in the measurement program for the same
' feature, and records any mismatch as per-axis or per-variable change flags with readable reasons
' on the view-model item. The constructor takes its presenters from the CSV features view model
' and builds localized, padded label prefixes that every comparison puts in front of its reason
' text. Alignment checks compare translation offsets for reference features and then pass the item
' to a contour-point check chosen by its role. A difference counts as a change once its absolute
' value, rounded to four decimals, reaches Threshold_XYZ or Threshold_VAR. The flags are only ever
' set to True here, so they build up across the calls, and errors go to the dialog service instead
' of being thrown. Option Compare Text makes every Select Case string match below
' case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Common.CommonEnumerations
Imports Common.Math.WAI
Imports Common.ProcessINSFile.ProcessINSFile
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services

Partial Public Class ClsCompareModule
    Implements INotifyPropertyChanged

#Region "private Member"

    ''' <summary>
    ''' Right-aligned in 9 characters with three decimals, so 12.3456 becomes "   12.346"; every
    ''' coordinate, offset and nominal in a reason text uses this width, which keeps the tooltip
    ''' values lined up.
    ''' </summary>
    Public Property FORMAT_COORD As String = "{0,9:0.000}"
    ''' <summary>
    ''' Right-aligned in 10 characters with six decimals, so 0.7071068 becomes "  0.707107".
    ''' </summary>
    Public Property FORMAT_VECTOR As String = "{0,10:0.000000}"
    ''' <summary>
    ''' Left-aligned and padded to 15 characters, so the labels built in the constructor all end at
    ''' the same column before their " = ".
    ''' </summary>
    Public Property FORMAT_1 As String = "{0,-15}"

    ' Fehler übergreigend

#Region "Presenter, Browser"
#End Region

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Property initializers have already run when this body starts, so FORMAT_1 can be used for
    ''' the labels. An exception is shown in a dialog and not rethrown, so the object can be left
    ''' with only some of its labels and presenters set.
    ''' </summary>
    Public Sub New(ByRef _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim ConstSourceMethodeName As String = $"{ConstClassName} - Sub New()"

        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            FeatureAndOperationsPresenter = _CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            SettingsPresenter = _CSVFeaturesPresenter.VM_CSVSettings
            CreateCSVFeature = New ClsCreateCSVFeature()
            regexLanromexID = Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexLanromexFeature

            ' Each label is the localized tooltip text padded by FORMAT_1 with " = " appended. For
            ' example, "Feature" becomes "Feature" followed by 8 spaces, then " = ", and a
            ' comparison appends the formatted value to it.
            Dim toolTip = _CSVFeaturesPresenter.Localize.ToolTip
            sFeature = String.Format(FORMAT_1, toolTip.ChangeManager_Feature) & " = "
            sDimension = String.Format(FORMAT_1, toolTip.ChangeManager_Dimension) & " = "
            sAlignment = String.Format(FORMAT_1, toolTip.ChangeManager_Alignment) & " = "
            sNominal = String.Format(FORMAT_1, toolTip.ChangeManager_Nominal) & " = "
            sPlaneVector = String.Format(FORMAT_1, toolTip.ChangeManager_PlaneVector) & " = "
            sTargCoord = String.Format(FORMAT_1, toolTip.ChangeManager_TargCoord) & " = "
            sTheoVector = String.Format(FORMAT_1, toolTip.ChangeManager_TheoVector) & " = "
            sReportVector = String.Format(FORMAT_1, toolTip.ChangeManager_ReportVector) & " = "
            sSlotVector = String.Format(FORMAT_1, toolTip.ChangeManager_SlotVector) & " = "
            sEdgeVector = String.Format(FORMAT_1, toolTip.ChangeManager_EdgeVector) & " = "
            sAxis = String.Format(FORMAT_1, toolTip.ChangeManager_Axis) & " = "
            ' These three messages are kept without padding or separator because they stand as
            ' whole messages and are not prefixes for a value.
            sAxisIsMissing = toolTip.ChangeManager_AxisIsMissing
            sDimensionIsMissing = toolTip.ChangeManager_DimensionIsMissing
            sRTAxisIsMandatory = toolTip.ChangeManager_RTAxisIsMandatory
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, ConstSourceMethodeName)
        End Try
    End Sub
#End Region

#Region "private Methods"
    ''' <summary>
    ''' Sets the X/Y/Z change flags when a reference feature's coordinate disagrees with the
    ''' TRANSOFF_ALIGN offset of its alignment command. It also runs the contour-point offset check
    ''' for every role except the skipped BP/BD cases. When VM_RMEASReference is given, the
    ''' coordinate compared is the distance from that reference and not the absolute value. The
    ''' result is True when any X/Y/Z flag on the item is set, including flags that earlier
    ''' comparisons set.
    ''' </summary>
    Private Function Compare_IsChangeOnTransOffsetAlignment(ByRef CSVFeatureViewItem As ViewModel_CSVFeature,
                                                          ByVal VW_Feature As ClsVWFeature,
                                                          Optional VM_RMEASReference As ViewModel_CSVFeature = Nothing) As Boolean
        Dim res As Boolean = False
        Const ConstMethodeName As String = "Compare_IsChangeOnTransOffsetAlignment"
        Dim ConstSourceMethodeName As String = $"{ConstClassName} - {ConstMethodeName}"

        Try
            ' When alignment support is off, no check runs and the method returns False without
            ' touching any flag.
            If CSVFeatureViewItem.VM_CSVFeatures.VM_CSVSettings.IsChangemanagerSupportEnabledFor_Alignments = False Then Exit Try

            Dim IsReference As Boolean = False


            ' A feature counts as a reference if it carries a TELRILIN_MEASURE_REF parameter or is the
            ' one named as TELRILIN_PRE_PROBING_PT1 in its OPR. Only references are checked against the
            ' TRANSOFF_ALIGN offsets.
            If CSVFeatureViewItem.Find_ParamPairByParamName("TELRILIN_MEASURE_REF") IsNot Nothing Then
                IsReference = True
            End If

            Dim col = CSVFeatureViewItem.CSVFeature.OPR
            If col IsNot Nothing Then
                Dim TELRILIN_PRE_PROBING_PT1 As oPair = col.Pairs.FindPairByRoleName("TELRILIN_PRE_PROBING_PT1")
                ' TELRILIN_PRE_PROBING_PT1 muss immer da sein
                If TELRILIN_PRE_PROBING_PT1 IsNot Nothing Then
                    ' String.Equals is an ordinal, case-sensitive comparison that Option Compare
                    ' Text does not affect, so the IDs must match exactly.
                    If String.Equals(CSVFeatureViewItem.CSVFeature.ID, TELRILIN_PRE_PROBING_PT1.FeatureName) Then
                        IsReference = True
                    End If
                End If
            End If


            ' Non-reference features skip the TRANSOFF_ALIGN comparison but still reach the
            ' role-based contour-point check below.
            If IsReference Then
                If VW_Feature.ChangeManagerAlignmentCommand IsNot Nothing Then
                    If VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_X IsNot Nothing Then

                        ' The coordinate is converted to Double implicitly. Without a reference,
                        ' the reason shows the command's offset, formatted by FORMAT_COORD.
                        Dim vmxValue As Double = CSVFeatureViewItem.X
                        Dim vmxFormat As String = String.Format(FORMAT_COORD, VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_X.Offset)

                        ' With a reference, the value compared is the difference and the reason
                        ' records the calculation. For X = 105.2 and reference X = 100.0 the value
                        ' is 5.2 and the text is "(105.2) - (100.0) =     5.200".
                        If VM_RMEASReference IsNot Nothing Then
                            vmxValue = CDbl(CSVFeatureViewItem.X) - CDbl(VM_RMEASReference.X)
                            vmxFormat = $"({Trim(CSVFeatureViewItem.X)}) - ({Trim(VM_RMEASReference.X)}) = {String.Format(FORMAT_COORD, vmxValue)}"
                        End If

                        Dim xx As Double = Math.Abs(VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_X.Offset - vmxValue)
                        ' Rounding to four decimals keeps floating-point noise from tipping the
                        ' comparison, and equality counts as a change. With offset 5.0, value 5.05
                        ' and threshold 0.05, the rounded difference 0.05 sets the flag.
                        If Math.Round(xx, 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                            CSVFeatureViewItem.IsChangeOn_X_Reason = $"{sAlignment}{vmxFormat}"
                            CSVFeatureViewItem.IsChangeOn_X = True
                        End If

                    End If

                    If VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Y IsNot Nothing Then
                        Dim vmyValue As Double = CSVFeatureViewItem.Y
                        Dim vmyFormat As String = String.Format(FORMAT_COORD, VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Y.Offset)

                        If VM_RMEASReference IsNot Nothing Then
                            vmyValue = CDbl(CSVFeatureViewItem.Y) - CDbl(VM_RMEASReference.Y)
                            vmyFormat = $"({Trim(CSVFeatureViewItem.Y)}) - ({Trim(VM_RMEASReference.Y)}) = {String.Format(FORMAT_COORD, vmyValue)}"
                        End If

                        Dim yy As Double = Math.Abs(VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Y.Offset - vmyValue)
                        If Math.Round(yy, 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                            CSVFeatureViewItem.IsChangeOn_Y_Reason = $"{sAlignment}{vmyFormat}"
                            CSVFeatureViewItem.IsChangeOn_Y = True
                        End If

                    End If

                    If VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Z IsNot Nothing Then
                        Dim vmzValue As Double = CSVFeatureViewItem.Z
                        Dim vmzFormat As String = String.Format(FORMAT_COORD, VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Z.Offset)

                        If VM_RMEASReference IsNot Nothing Then
                            vmzValue = CDbl(CSVFeatureViewItem.Z) - CDbl(VM_RMEASReference.Z)
                            vmzFormat = $"({Trim(CSVFeatureViewItem.Z)}) - ({Trim(VM_RMEASReference.Z)}) = {String.Format(FORMAT_COORD, vmzValue)}"
                        End If

                        Dim zz As Double = Math.Abs(VW_Feature.ChangeManagerAlignmentCommand.TRANSOFF_ALIGN_Z.Offset - vmzValue)
                        If Math.Round(zz, 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                            CSVFeatureViewItem.IsChangeOn_Z_Reason = $"{sAlignment}{vmzFormat}"
                            CSVFeatureViewItem.IsChangeOn_Z = True
                        End If

                    End If
                End If
            End If

            ' The role decides which program feature supplies the contour-point offsets. A
            ' PRE_PROBING_PT2 with VWMP BP or BD, and a CORNER_PT with VWMP BD, get no contour
            ' check at all.
            Select Case CSVFeatureViewItem.RoleName
                Case "TELRILIN_PRE_PROBING_PT2"

                    Select Case CSVFeatureViewItem.CSVFeature.VWMP
                        Case "BP", "BD"

                        Case Else
                            Compare_IsChangeOnTransOffsetAlignment_Konturpunkte(CSVFeatureViewItem, VW_Feature)
                    End Select
                Case "TELRILIN_CORNER_PT"
                    ' wenn "BD" dann Kontrollieren ob TELRILIN_PRE_PROBING_PT2 verodert ist
                    Select Case CSVFeatureViewItem.CSVFeature.VWMP
                        Case "BD"
                        Case Else
                            ' Hole den sweat-Partner
                            Dim sweat As ClsVWFeature = CSVFeatureViewItem.VM_FeatOrOPR _
                                                        ?.VM_Operation _
                                                        ?.Find_VM_CSVFeature_ByRoleName("TELRILIN_PRE_PROBING_PT2") _
                                                        ?.VWFeature
                            ' The partner is checked first and the own feature second, so when
                            ' both differ on the same axis, the own feature's reason overwrites
                            ' the partner's.
                            If sweat IsNot Nothing Then Compare_IsChangeOnTransOffsetAlignment_Konturpunkte(CSVFeatureViewItem, sweat)
                            Compare_IsChangeOnTransOffsetAlignment_Konturpunkte(CSVFeatureViewItem, VW_Feature)
                    End Select
                Case Else
                    Compare_IsChangeOnTransOffsetAlignment_Konturpunkte(CSVFeatureViewItem, VW_Feature)
            End Select


            ' The flags may already have been True before this call, because nothing in this
            ' method clears them.
            If CSVFeatureViewItem.IsChangeOn_X OrElse CSVFeatureViewItem.IsChangeOn_Y OrElse CSVFeatureViewItem.IsChangeOn_Z Then
                res = True
            End If
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, ConstSourceMethodeName)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Compares each contour-point TRANSOFF alignment offset of the program feature with the item's
    ''' DX/DY/DZ and sets the matching axis flag and reason. Results reach the caller only through
    ''' the item's flags; the calling method ignores the return value.
    ''' </summary>
    Private Function Compare_IsChangeOnTransOffsetAlignment_Konturpunkte(ByRef CSVFeatureViewItem As ViewModel_CSVFeature,
                                                          ByVal _VW_Feature As ClsVWFeature) As Boolean
        Dim res As Boolean = False
        Const ConstMethodeName As String = "Compare_IsChangeOnTransOffsetAlignment_Konturpunkte"
        Dim ConstSourceMethodeName As String = $"{ConstClassName} - {ConstMethodeName}"
        Try
            ' A missing feature or a missing in-PCD part means there is nothing to compare, so no
            ' flag is changed.
            If _VW_Feature Is Nothing OrElse _VW_Feature.CM_VWFeatureInPCD Is Nothing Then
                res = False
                Exit Try
            End If

            If _VW_Feature.CM_VWFeatureInPCD.CM_TransOffset_AlignCmds_Kontourpoint IsNot Nothing Then
                ' The ID of the first command labels every reason from this loop, whichever axis
                ' entry produced it.
                Dim alignCMD_ID As String = _VW_Feature _
                          .CM_VWFeatureInPCD _
                          .CM_TransOffset_AlignCmds_Kontourpoint(0) _
                          .ID.Trim

                ' The dictionary keys are axes, and each key is used to look up its own command.
                ' An axis whose command is not found adds nothing.
                For Each alignCmd In _VW_Feature _
                                        .CM_VWFeatureInPCD _
                                        .CM_TransOffset_AlignCmds_Kontourpoint _
                                        .TransOffsetAlignDictionary

                    Dim punkt = _VW_Feature _
                                .CM_VWFeatureInPCD _
                                .CM_TransOffset_AlignCmds_Kontourpoint _
                                .Find_TransOffsetAlign_ByAxis(alignCmd.Key)

                    If punkt IsNot Nothing Then
                        Dim offsetValue = String.Format(FORMAT_COORD, punkt.AlignmentCommand.Offset)
                        Dim errorMssage As String = $"{sAlignment}{offsetValue} ({alignCMD_ID})"

                        ' The axis type picks the coordinate: RIGHT/CENTER map to X, Forward/Rear
                        ' to Y and Down/Up to Z. Any other axis value sets no flag. If two entries
                        ' map to the same axis, the later one overwrites the reason.
                        Select Case punkt.AlignmentCommand.AXIS
                            Case PCDLRN.ENUM_AXIS_TYPE.RIGHT, PCDLRN.ENUM_AXIS_TYPE.CENTER
                                ' The offset is negated before the comparison, so an offset of
                                ' -2.0 matches DX = 2.0 (difference 0). An offset of 1.5 against
                                ' DX = 1.5 gives |−1.5 − 1.5| = 3.0, which sets the flag.
                                If Math.Round(Math.Abs(-punkt.AlignmentCommand.Offset - CSVFeatureViewItem.DX), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                                    CSVFeatureViewItem.IsChangeOn_X_Reason = errorMssage
                                    CSVFeatureViewItem.IsChangeOn_X = True
                                End If
                            Case PCDLRN.ENUM_AXIS_TYPE.Forward, PCDLRN.ENUM_AXIS_TYPE.Rear
                                If Math.Round(Math.Abs(-punkt.AlignmentCommand.Offset - CSVFeatureViewItem.DY), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                                    CSVFeatureViewItem.IsChangeOn_Y_Reason = errorMssage
                                    CSVFeatureViewItem.IsChangeOn_Y = True
                                End If
                            Case PCDLRN.ENUM_AXIS_TYPE.Down, PCDLRN.ENUM_AXIS_TYPE.Up
                                If Math.Round(Math.Abs(-punkt.AlignmentCommand.Offset - CSVFeatureViewItem.DZ), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                                    CSVFeatureViewItem.IsChangeOn_Z_Reason = errorMssage
                                    CSVFeatureViewItem.IsChangeOn_Z = True
                                End If
                        End Select


                    End If
                Next
            End If

        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, ConstSourceMethodeName)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Compares a nominal point with an actual point axis by axis and returns True only when no
    ''' axis difference reaches Threshold_XYZ. For each differing axis it writes the same reason to
    ''' the item, to its StatusView axis view when present, and to the BMW change-feature view model
    ''' when present.
    ''' </summary>
    Private Function Compare_TwoPoints(ByRef CSVFeatureViewItem As ViewModel_CSVFeature,
                                       ByVal NomPunkt As Point,
                                       ByVal IstPunkt As oPoint,
                                       ByVal sToolTipMessage As String) As Boolean
        ' The result starts as True and any differing axis turns it False. The flags are only set
        ' and never cleared, so an axis that now matches keeps whatever state it had before.
        Dim res As Boolean = True
        Const ConstMethodeName As String = "Compare_TwoPoints"
        Dim ConstSourceMethodeName As String = $"{ConstClassName} - {ConstMethodeName}"

        Try
            Dim FIRMA As ENUM_COMPANIES = CSVFeatureViewItem.CSVFeature.CSVSettings.Firma
            Dim VM_BMWProperties As ViewModel_BMWIppProperties = CSVFeatureViewItem.VM_BMWIppProperties
            If FIRMA = ENUM_COMPANIES.BMW AndAlso CSVFeatureViewItem.VM_BMWIppProperties IsNot Nothing Then
                If CSVFeatureViewItem.VM_BMWIppProperties.VM_IsChangeFeature Is Nothing Then
                End If
            End If

            ' Fehlermeldung für den Tooltip reset
            Dim FehlermeldungXValue As String = String.Empty
            ' The reason is the caller's tooltip prefix plus the actual value. For nominal X 10.0,
            ' actual X 10.1234 and threshold 0.1, the rounded difference 0.1234 flags X with the
            ' prefix followed by "   10.123".
            If Math.Round(Math.Abs(NomPunkt.X - IstPunkt.X), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                res = False
                FehlermeldungXValue = sToolTipMessage & String.Format(FORMAT_COORD, IstPunkt.X)
                CSVFeatureViewItem.IsChangeOn_X_Reason = FehlermeldungXValue
                CSVFeatureViewItem.IsChangeOn_X = True

                ' StatusView and the BMW properties are optional, and each is updated
                ' independently only when it exists.
                If CSVFeatureViewItem.StatusView IsNot Nothing Then
                    CSVFeatureViewItem.StatusView.XView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.XView.IsChangeOnPropertyReason = FehlermeldungXValue
                End If

                If VM_BMWProperties IsNot Nothing Then
                    If VM_BMWProperties.VM_IsChangeFeature IsNot Nothing Then
                        VM_BMWProperties.VM_IsChangeFeature.IsChangeOn_X = True
                        VM_BMWProperties.VM_IsChangeFeature.IsChangeOn_X_Reason = FehlermeldungXValue
                    End If
                End If

            End If

            Dim FehlermeldungYValue As String = String.Empty
            If Math.Round(Math.Abs(NomPunkt.Y - IstPunkt.Y), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                res = False
                FehlermeldungYValue = sToolTipMessage & String.Format(FORMAT_COORD, IstPunkt.Y)
                CSVFeatureViewItem.IsChangeOn_Y_Reason = FehlermeldungYValue
                CSVFeatureViewItem.IsChangeOn_Y = True

                If CSVFeatureViewItem.StatusView IsNot Nothing Then
                    CSVFeatureViewItem.StatusView.YView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.YView.IsChangeOnPropertyReason = FehlermeldungYValue
                End If

                If VM_BMWProperties IsNot Nothing Then
                    If VM_BMWProperties.VM_IsChangeFeature IsNot Nothing Then
                        VM_BMWProperties.VM_IsChangeFeature.IsChangeOn_Y = True
                        VM_BMWProperties.VM_IsChangeFeature.IsChangeOn_Y_Reason = FehlermeldungYValue
                    End If
                End If
            End If

            Dim FehlermeldungZValue As String = String.Empty
            If Math.Round(Math.Abs(NomPunkt.Z - IstPunkt.Z), 4) >= CDbl(SettingsPresenter.Threshold_XYZ) Then
                res = False
                FehlermeldungZValue = sToolTipMessage & String.Format(FORMAT_COORD, IstPunkt.Z)
                CSVFeatureViewItem.IsChangeOn_Z_Reason = FehlermeldungZValue
                CSVFeatureViewItem.IsChangeOn_Z = True

                If CSVFeatureViewItem.StatusView IsNot Nothing Then
                    CSVFeatureViewItem.StatusView.ZView.IsChangeOnProperty = True
                    CSVFeatureViewItem.StatusView.ZView.IsChangeOnPropertyReason = FehlermeldungZValue
                End If

                If VM_BMWProperties IsNot Nothing Then
                    If VM_BMWProperties.VM_IsChangeFeature IsNot Nothing Then
                        VM_BMWProperties.VM_IsChangeFeature.IsChangeOn_Z = True
                        VM_BMWProperties.VM_IsChangeFeature.IsChangeOn_Z_Reason = FehlermeldungZValue
                    End If
                End If
            End If
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, ConstSourceMethodeName)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Checks the first feature variable against the program feature's Var1 and against every D
    ''' location dimension nominal, setting IsChangeOn_VAR1 and, when present, the BMW IsChangeOn_1.
    ''' It returns True whenever the checks finish, including the cases where they are skipped, and
    ''' returns False only when there is no PCD command or an exception occurs.
    ''' </summary>
    Private Function Compare_IsChangeOnVAR1(ByRef CSVFeatureViewItem As ViewModel_CSVFeature,
                                            ByVal VWFeature As ClsVWFeature) As Boolean
        Dim res As Boolean = False
        Const ConstMethodeName As String = "Compare_IsChangeOnVAR1"
        Dim ConstSourceMethodeName As String = $"{ConstClassName} - {ConstMethodeName}"

        Try
            If VWFeature.PCDCmd Is Nothing Then
                res = False
                Exit Try
            End If

            Dim VM_BMWProperties As ViewModel_BMWIppProperties = CSVFeatureViewItem.VM_BMWIppProperties
            ' REPORT commands carry no Var1 to compare, so they fall through to res = True with no
            ' flag set.
            Select Case VWFeature.PCDCmd.Type
                Case PCDLRN.OBTYPE.REPORT

                Case Else
                    Dim messStrategie As String = CSVFeatureViewItem.CSVFeature.GetMessStrategyName
                    ' HD Ausnahme, weil VarX bei TELRILIN_HD, TELRILIN_La, TELRILIN_LF, TELRILIN_VB, TELRILIN_VP die VAR als z-Level enthalten
                    ' deshalb werden die als Defaultwerte gesetzt und beim Offset-Vergleich 
                    ' nicht als Var_X festgehalten
                    Select Case messStrategie
                        ' For these strategies the variable holds a z-level and not a dimension,
                        ' so it is not compared. The match is case-insensitive because of Option
                        ' Compare Text, so "TELRILIN_LA" also matches "TELRILIN_La".
                        Case "TELRILIN_HD", "TELRILIN_LA", "TELRILIN_LF", "TELRILIN_VB", "TELRILIN_VP"


                        Case Else
                            If Not String.IsNullOrWhiteSpace(CSVFeatureViewItem.Var1) Then
                                ' The value comes from the item's Var1 by implicit conversion. An
                                ' empty or whitespace Var1 skips the whole comparison.
                                Dim VAR1 As Double = CSVFeatureViewItem.Var1

                                ' A standard part replaces the value with its diameter. The checks
                                ' run in order, so a later one wins: Kugel over Zylinder over
                                ' Gewindestift. For example, Var1 "8.0" with a Zylinder of D 10.0
                                ' is compared as 10.0.
                                If CSVFeatureViewItem.VM_StandardPart IsNot Nothing AndAlso CSVFeatureViewItem.VM_StandardPart.Normteil IsNot Nothing Then
                                    If CSVFeatureViewItem.VM_StandardPart.Normteil.Gewindestift IsNot Nothing Then
                                        VAR1 = CSVFeatureViewItem.VM_StandardPart.Normteil.Gewindestift.D
                                    End If
                                    If CSVFeatureViewItem.VM_StandardPart.Normteil.Zylinder IsNot Nothing Then
                                        VAR1 = CSVFeatureViewItem.VM_StandardPart.Normteil.Zylinder.D
                                    End If
                                    If CSVFeatureViewItem.VM_StandardPart.Normteil.Kugel IsNot Nothing Then
                                        VAR1 = CSVFeatureViewItem.VM_StandardPart.Normteil.Kugel.D
                                    End If
                                    ' A Hutmutter ends the method at once with True, before any
                                    ' comparison and regardless of the diameter chosen above.
                                    If CSVFeatureViewItem.VM_StandardPart.Normteil.Hutmutter IsNot Nothing Then
                                        res = True
                                        Exit Try
                                    End If
                                End If

                                ' Exit Select leaves the strategy Select, so a toolkit command for
                                ' a standard part skips both comparisons and still returns True.
                                If VWFeature.IsToolkitCommand AndAlso CSVFeatureViewItem.VM_StandardPart IsNot Nothing Then
                                    ' wenn toolkit verwendet wurde (Normteile), dann die Dimension nicht vergleichen
                                    Exit Select
                                End If


                                ' With VWFeature.Var1 10.02, a value of 10.0 and Threshold_VAR
                                ' 0.05, the rounded difference 0.02 stays below the threshold and
                                ' nothing is flagged.
                                If Math.Round(Math.Abs(VWFeature.Var1 - VAR1), 4) >= CDbl(SettingsPresenter.Threshold_VAR) Then
                                    Dim vtext As String = $"{sFeature}{String.Format(FORMAT_COORD, VWFeature.Var1)}"
                                    CSVFeatureViewItem.IsChangeOn_VAR1 = True
                                    CSVFeatureViewItem.IsChangeOn_VAR1_Reason = vtext

                                    If VM_BMWProperties IsNot Nothing Then
                                        If VM_BMWProperties.VM_IsChangeFeature IsNot Nothing Then
                                            VM_BMWProperties.VM_IsChangeFeature.IsChangeOn_1 = True
                                            VM_BMWProperties.VM_IsChangeFeature.IsChangeOn_1_Reason = vtext
                                        End If
                                    End If
                                End If

                                ' Each D location dimension is checked against the same value.
                                ' When several differ, the last one's text, which carries the
                                ' dimension's start-location ID, stays as the reason.
                                For Each dim_D As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                    If dim_D.DIMENSION_D_LOCATION IsNot Nothing Then
                                        If Math.Round(Math.Abs(dim_D.DIMENSION_D_LOCATION.NOMINAL - VAR1), 4) >= CDbl(SettingsPresenter.Threshold_VAR) Then
                                            Dim vtext As String = $"{sDimension}{String.Format(FORMAT_COORD, dim_D.DIMENSION_D_LOCATION.NOMINAL)} ({dim_D.DIMENSION_START_LOCATION.ID})"
                                            CSVFeatureViewItem.IsChangeOn_VAR1 = True
                                            CSVFeatureViewItem.IsChangeOn_VAR1_Reason = vtext

                                            If VM_BMWProperties IsNot Nothing Then
                                                If VM_BMWProperties.VM_IsChangeFeature IsNot Nothing Then
                                                    VM_BMWProperties.VM_IsChangeFeature.IsChangeOn_1 = True
                                                    VM_BMWProperties.VM_IsChangeFeature.IsChangeOn_1_Reason = vtext
                                                End If
                                            End If
                                        End If
                                    End If
                                Next

                            End If

                    End Select
            End Select

            res = True
        Catch ex As Exception
            ' The item ID is appended to the error so the dialog shows which feature failed. res
            ' stays False.
            PresenterServices.DialogService.ShowError($"{ex.Message}{vbCrLf}{vbCrLf}{CSVFeatureViewItem.ID}", ConstSourceMethodeName)
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Works like the Var1 check for the second variable: it compares against the program feature's
    ''' Var2 and every L location dimension nominal, and sets only IsChangeOn_VAR2 and its reason.
    ''' It has no standard-part diameter override and does not update BMW properties.
    ''' </summary>
    Private Function Compare_IsChangeOnVAR2(ByRef CSVFeatureViewItem As ViewModel_CSVFeature,
                                            ByVal VWFeature As ClsVWFeature) As Boolean
        Dim res As Boolean = False
        Const ConstMethodeName As String = "Compare_IsChangeOnVAR2"
        Dim ConstSourceMethodeName As String = $"{ConstClassName} - {ConstMethodeName}"

        Try
            If VWFeature.PCDCmd Is Nothing Then
                res = False
                Exit Try
            End If

            Select Case VWFeature.PCDCmd.Type
                Case PCDLRN.OBTYPE.REPORT

                Case Else
                    If Not String.IsNullOrWhiteSpace(CSVFeatureViewItem.Var2) Then
                        ' For the GA, GB and GD strategies (matched case-insensitively), Var2 is
                        ' not compared and the method still returns True.
                        Select Case CSVFeatureViewItem.CSVFeature.GetMessStrategyName
                            Case "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GD"

                            Case Else

                                ' As in the Var1 check, a toolkit command for a standard part
                                ' skips both comparisons by leaving the strategy Select.
                                If VWFeature.IsToolkitCommand AndAlso
                                   CSVFeatureViewItem.VM_StandardPart IsNot Nothing Then
                                    ' wenn toolkit verwendet wurde (Normteile), dann die Dimension nicht vergleichen
                                    Exit Select
                                End If

                                ' The item's Var2 string is converted to Double implicitly, and a
                                ' difference that rounds to Threshold_VAR or more counts as a
                                ' change.
                                If Math.Round(Math.Abs(VWFeature.Var2 - CSVFeatureViewItem.Var2), 4) >= CDbl(SettingsPresenter.Threshold_VAR) Then
                                    CSVFeatureViewItem.IsChangeOn_VAR2_Reason = $"{sFeature}{String.Format(FORMAT_COORD, VWFeature.Var2)}"
                                    CSVFeatureViewItem.IsChangeOn_VAR2 = True
                                End If

                                ' A later differing L dimension overwrites the reason written by
                                ' the feature comparison or by an earlier dimension.
                                For Each dim_L As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                                    If dim_L.DIMENSION_L_LOCATION IsNot Nothing Then
                                        If Math.Round(Math.Abs(dim_L.DIMENSION_L_LOCATION.NOMINAL - CSVFeatureViewItem.Var2), 4) >= CDbl(SettingsPresenter.Threshold_VAR) Then
                                            CSVFeatureViewItem.IsChangeOn_VAR2_Reason = $"{sDimension}{String.Format(FORMAT_COORD, dim_L.DIMENSION_L_LOCATION.NOMINAL)} ({dim_L.DIMENSION_START_LOCATION.ID})"
                                            CSVFeatureViewItem.IsChangeOn_VAR2 = True
                                        End If
                                    End If
                                Next

                        End Select
                    End If

            End Select

            res = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError($"{ex.Message}{vbCrLf}{vbCrLf}{CSVFeatureViewItem.ID}", ConstSourceMethodeName)
        End Try
        Return res
    End Function
#End Region

End Class
