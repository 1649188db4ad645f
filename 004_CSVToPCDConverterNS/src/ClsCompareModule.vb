Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions

Imports PCDLRN

Imports Common.CommonEnumerations
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.PCDWrapper
Imports Common.Math.SOLLETIX
Imports Common.Math.WAI

Partial Public Class ClsCompareModule
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Prefix of every MethodName, which is passed to the error dialog together with the exception
    ''' text when a check fails.
    ''' </summary>
    Private Const ConstClassName As String = "ClsCompareModule"

#Region "Attributes: PCD, CSV"

    ''' <summary>
    ''' Receives the vector that GetData returns in the eBMWIpp branch of Compare_IsChangeOnIJK, and
    ''' is then compared component by component with the chosen IJK. Because it is a field, its
    ''' contents persist between calls.
    ''' </summary>
    Private i_TargIJK_ReadFormFeature As ClsPCDPointDataWrapper

    Private i_VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature

#End Region ' Attributes: PCD, CSV

#Region "Compare String Constants"

    ''' <summary>
    ''' These are ReadOnly, so they can be set only where they are declared or in a constructor of
    ''' this class. sTheoVector, sReportVector, sSlotVector and sPlaneVector are the leading words
    ''' of the reason texts that the checks below build.
    ''' </summary>
    Private ReadOnly sAxisIsMissing As String
    Private ReadOnly sDimensionIsMissing As String

    Private ReadOnly sFeature As String
    Private ReadOnly sDimension As String
    Private ReadOnly sAlignment As String
    Private ReadOnly sNominal As String
    Private ReadOnly sPlaneVector As String
    Private ReadOnly sTargCoord As String
    Private ReadOnly sTheoVector As String
    Private ReadOnly sReportVector As String
    Private ReadOnly sSlotVector As String
    Private ReadOnly sEdgeVector As String
    Private ReadOnly sAxis As String
    Private ReadOnly sRTAxisIsMandatory As String

#End Region ' Compare String Constants

    Private i_Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV

    Private ReadOnly regexLanromexID As Regex

#Region "Properties: IsChangeOn Properties"

#Region "In order to Recognize for LanromexID that Feature has to be created"

    Private ReadOnly CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures

    ''' <summary>
    ''' Supplies Threshold_IJK, the one tolerance that every vector comparison in this file tests
    ''' against.
    ''' </summary>
    Private ReadOnly SettingsPresenter As ViewModel.ViewModel_Settings

    Private ReadOnly CreateCSVFeature As ClsCreateCSVFeature

#End Region ' In order to Recognize for LanromexID that Feature has to be created

    Private ReadOnly FeatureAndOperationsPresenter As ViewModel.ViewModel_FeaturesAndOperationsInExecutionOrder

    Private _IsChangeOnFeatureView As ViewModel.ViewModel_IsChangeOnFeature

#End Region ' Properties: IsChangeOn Properties

#Region "Methods: IsChangeOn Methods"

#Region "Nested ClassMethods: IsChangeOn Methods"

#Region "IJK Methods"

    ''' <summary>
    ''' Compares the nominal vector (THEO) with the feature's IJK. For eBMWIpp imports it also
    ''' compares the target vector, and for DCC or laser commands the report vector. True is
    ''' returned only when the check is skipped early. A comparison that runs to the end returns
    ''' False, as do a TELRILIN_VB parent and an exception.
    ''' </summary>
    Private Function Compare_IsChangeOnIJK(
                                       ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                       ByVal VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature) As Boolean

        ' Stays False on every path except the early skips that set it to True just before Exit
        ' Try, so an exception thrown later also returns False.
        Dim Success As Boolean = False
        Dim MethodName As String = String.Format("{0} - {1}", _
                                                 ConstClassName,
                                                       "Compare_IsChangeOnIJK")
        Try


            ' A distance dimension has no direction vector to compare, so the check is skipped and
            ' counts as passed.
            If VWFeature.IsDistanceDimension Then
                Success = True
                Exit Try
            End If

            Dim tempVektor3 As Vektor3
            Dim ISBMWIppFeatureView As ViewModel.ViewModel_IsChangeOnFeature
            Dim tempStr As String
            Dim tempReportVectorI As Double
            Dim tempReportVectorJ As Double
            Dim tempReportVectorK As Double
            ' Nothing is to be updated for this feature, so the vector is not checked.
            Select Case VWFeature.UpdateCase
                Case Common.ProcessINSFile.ProcessINSFile.ENUM_UPDATE_CASE.eUpdate_None
                    Success = True
                    Exit Try
            End Select

            ' The CSV IJK is the default reference vector. For flipped DCC or laser features it is
            ' replaced below by the unflipped vector, so the comparison runs against the direction
            ' stored in the command.
            tempVektor3 = CSVFeatureViewItem.IJK

            If Not VWFeature.PCDCmd Is Nothing Then
                If VWFeature.PCDCmd.IsDCCFeature OrElse _
                    Common.ProcessINSFile.ProcessINSFile.VerifyIf.IsLaserFeature(VWFeature.PCDCmd) Then

                    ' Only items marked for a flipped vector take this path. Cut-point roles keep
                    ' the unflipped direction as it is, and every other role uses its negation;
                    ' for example, an unflipped (0,0,1) becomes (0,0,-1).
                    If CSVFeatureViewItem.IsMarkedForFlipVector Then

                        ' Under Option Compare Text these role names match in any letter case.
                        Select Case CSVFeatureViewItem.RoleName

                            Case "TELRILIN_CUT_PT",
                                 "TELRILIN_PRE_PROBING_CUT_PT"

                                tempVektor3 = CSVFeatureViewItem.IJKUnflipped

                            Case Else

                                tempVektor3 = -CSVFeatureViewItem.IJKUnflipped
                        End Select
                    End If
                End If

            End If

            If CSVFeatureViewItem.VM_FeatOrOPR.UpdateCase = Common.ProcessINSFile.ProcessINSFile.ENUM_UPDATE_CASE.eChange Then
                'Idea: Wurde das Feature neu erstellt, so muss ich nicht IsIsChange... abprüfen.
                'Das Feature ist nicht neu, ansonsten gäbe es dieses nicht mehr im Ausgangs .ins-File
                Success = True
                Exit Try
            End If

            ' String.Equals compares ordinally and ignores Option Compare Text, so only the exact
            ' upper-case role name takes this exit.
            If String.Equals(CSVFeatureViewItem.RoleName, "TELRILIN_CORNER_PT") Then

                '26.07.2024
                'TELRILIN_CORNER_PT hat keine I,J Vektoren!!!

                Success = True
                Exit Try
            End If

            ' Stays Nothing for other import types, so every mirror write to the BMWIpp view below
            ' is skipped for them.
            ISBMWIppFeatureView = Nothing
            If CSVFeatureViewItem.CSVFeature.ImportType = Common.ProcessINSFile.ProcessINSFile.ENUM_IMPORT_FROM.eBMWIpp Then
                ISBMWIppFeatureView = CSVFeatureViewItem.VM_BMWIppProperties.VM_IsChangeFeature
            End If

            ' A parent operation with the TELRILIN_VB strategy stops the check before any flag is
            ' set. Each part of the AndAlso chain guards the next against Nothing.
            If (Not CSVFeatureViewItem.OPR Is Nothing) AndAlso
               (Not CSVFeatureViewItem.OPR.CSVFeature Is Nothing) AndAlso
               (Not CSVFeatureViewItem.OPR.CSVFeature.MST Is Nothing) AndAlso
                CSVFeatureViewItem.OPR.CSVFeature.MST.StrategyName = "TELRILIN_VB" Then

                Success = False
                Exit Try
            End If

            ' Each component is tested on its own. The absolute difference is rounded to six
            ' decimals and then compared with the threshold. For example, THEO.I 0.7071068 against
            ' 0.7071060 gives 0.0000008, which rounds to 0.000001 and is flagged if the threshold
            ' is 0.000001, while any difference below 0.0000005 rounds to 0 and never reaches a
            ' positive threshold.
            tempStr = String.Empty

            ' A hit sets the reason and flag on the item, the matching status sub-view (IView,
            ' JView, KView) and, for eBMWIpp, the BMWIpp view. The reason shows the THEO value
            ' with seven decimals and ends in "(TheoVector)".
            If (Math.Round(Math.Abs(VWFeature.THEO.I - tempVektor3.I), 6) >= SettingsPresenter.Threshold_IJK) Then

                tempStr = String.Format("{0}{1}(TheoVector)",
                                                  sTheoVector,
                                                  String.Format("{0:0.0000000}", VWFeature.THEO.I))

                CSVFeatureViewItem.IsChangeOn_I_Reason = tempStr
                CSVFeatureViewItem.IsChangeOn_I = True

                CSVFeatureViewItem.StatusView.IView.IsChangeOnProperty = True
                CSVFeatureViewItem.StatusView.IView.IsChangeOnPropertyReason = tempStr

                If Not ISBMWIppFeatureView Is Nothing Then
                    ISBMWIppFeatureView.IsChangeOn_I = True
                    ISBMWIppFeatureView.IsChangeOn_I_Reason = tempStr
                End If
            End If

            If (Math.Round(Math.Abs(VWFeature.THEO.J - tempVektor3.J), 6) >= SettingsPresenter.Threshold_IJK) Then

                tempStr = String.Format("{0}{1}(TheoVector)",
                                                  sTheoVector,
                                                  String.Format("{0:0.0000000}", VWFeature.THEO.J))

                CSVFeatureViewItem.IsChangeOn_J_Reason = tempStr
                CSVFeatureViewItem.IsChangeOn_J = True

                CSVFeatureViewItem.StatusView.JView.IsChangeOnProperty = True
                CSVFeatureViewItem.StatusView.JView.IsChangeOnPropertyReason = tempStr

                If Not ISBMWIppFeatureView Is Nothing Then
                    ISBMWIppFeatureView.IsChangeOn_J = True
                    ISBMWIppFeatureView.IsChangeOn_J_Reason = tempStr
                End If
            End If

            If (Math.Round(Math.Abs(VWFeature.THEO.K - tempVektor3.K), 6) >= SettingsPresenter.Threshold_IJK) Then

                tempStr = String.Format("{0}{1}(TheoVector)",
                                                  sTheoVector,
                                                  String.Format("{0:0.0000000}", VWFeature.THEO.K))

                CSVFeatureViewItem.IsChangeOn_K_Reason = tempStr
                CSVFeatureViewItem.IsChangeOn_K = True

                CSVFeatureViewItem.StatusView.KView.IsChangeOnProperty = True
                CSVFeatureViewItem.StatusView.KView.IsChangeOnPropertyReason = tempStr

                If Not ISBMWIppFeatureView Is Nothing Then
                    ISBMWIppFeatureView.IsChangeOn_K = True
                    ISBMWIppFeatureView.IsChangeOn_K_Reason = tempStr
                End If

            End If
            Dim tempFeatCmd As PCDLRN.FeatCmd
            Dim tempCommands As PCDLRN.Commands

            ' The target-vector comparison for eBMWIpp imports reuses the sTheoVector prefix but
            ' ends its reason in "(TARG)". Because it runs after the THEO block, its text replaces
            ' a THEO reason on the same component.
            If CSVFeatureViewItem.CSVFeature.ImportType = Common.ProcessINSFile.ProcessINSFile.ENUM_IMPORT_FROM.eBMWIpp Then

                tempCommands = VWFeature.PCDCmd.Parent

                tempFeatCmd = VWFeature.PCDCmd.FeatureCommand
                If tempFeatCmd Is Nothing Then
                    tempCommands.InsertionPointAfter(VWFeature.PCDCmd)

                    tempFeatCmd.GetData(i_TargIJK_ReadFormFeature,
                                       CType(1, FDATA_TYPES),
                                       CType(27, FDATA_DATASET),
                                       CType(13, FDATA_COORDSYS),
                                       tempCommands.CurrentAlignment.ID,
                                       CType(0, ENUM_PLANE_TYPE))

                    ' Same rounding and threshold test as above, applied to the vector held in
                    ' i_TargIJK_ReadFormFeature.
                    If (Math.Round(Math.Abs(i_TargIJK_ReadFormFeature.I - tempVektor3.I), 6) >= SettingsPresenter.Threshold_IJK) Then

                        tempStr = String.Format("{0}{1}(TARG)",
                                                          sTheoVector,
                                                          String.Format("{0:0.0000000}", i_TargIJK_ReadFormFeature.I))

                        CSVFeatureViewItem.IsChangeOn_I_Reason = tempStr
                        CSVFeatureViewItem.IsChangeOn_I = True

                        CSVFeatureViewItem.StatusView.IView.IsChangeOnProperty = True
                        CSVFeatureViewItem.StatusView.IView.IsChangeOnPropertyReason = tempStr

                        If Not ISBMWIppFeatureView Is Nothing Then
                            ISBMWIppFeatureView.IsChangeOn_I = True
                            ISBMWIppFeatureView.IsChangeOn_I_Reason = tempStr
                        End If
                    End If

                    If (Math.Round(Math.Abs(i_TargIJK_ReadFormFeature.J - tempVektor3.J), 6) >= SettingsPresenter.Threshold_IJK) Then

                        tempStr = String.Format("{0}{1}(TARG)",
                                                          sTheoVector,
                                                          String.Format("{0:0.0000000}", i_TargIJK_ReadFormFeature.J))

                        CSVFeatureViewItem.IsChangeOn_J_Reason = tempStr
                        CSVFeatureViewItem.IsChangeOn_J = True

                        CSVFeatureViewItem.StatusView.JView.IsChangeOnProperty = True
                        CSVFeatureViewItem.StatusView.JView.IsChangeOnPropertyReason = tempStr

                        If Not ISBMWIppFeatureView Is Nothing Then
                            ISBMWIppFeatureView.IsChangeOn_J = True
                            ISBMWIppFeatureView.IsChangeOn_J_Reason = tempStr
                        End If
                    End If

                    If (Math.Round(Math.Abs(i_TargIJK_ReadFormFeature.K - tempVektor3.K), 6) >= SettingsPresenter.Threshold_IJK) Then

                        tempStr = String.Format("{0}{1}(TARG)",
                                                          sTheoVector,
                                                          String.Format("{0:0.0000000}", i_TargIJK_ReadFormFeature.K))

                        CSVFeatureViewItem.IsChangeOn_K_Reason = tempStr
                        CSVFeatureViewItem.IsChangeOn_K = True

                        CSVFeatureViewItem.StatusView.KView.IsChangeOnProperty = True
                        CSVFeatureViewItem.StatusView.KView.IsChangeOnPropertyReason = tempStr

                        If Not ISBMWIppFeatureView Is Nothing Then
                            ISBMWIppFeatureView.IsChangeOn_K = True
                            ISBMWIppFeatureView.IsChangeOn_K_Reason = tempStr
                        End If
                    End If
                End If

            End If

            ' These values only feed the reason text. For eLanromex they are replaced by
            ' ReportVectorSoll below.
            tempReportVectorI = VWFeature.ReportVector.I
            tempReportVectorJ = VWFeature.ReportVector.J
            tempReportVectorK = VWFeature.ReportVector.K

            'ReportVector ist nur für Lanromex anzuwenden

            Select Case CSVFeatureViewItem.CSVFeature.CSVSettings.Firma
                Case ENUM_COMPANIES.eLanromex

                    ' Contains is case-sensitive here. A name containing "_01" ends the check with
                    ' True before the report vector is looked at, but any THEO or TARG flags
                    ' already raised in this call stay set.
                    If CSVFeatureViewItem.CSVFeature.CSVFeatureName.Contains("_01") Then

                        'Explicit Characteristics

                        Success = True
                        Exit Try
                    End If


                    ' Without LanromexIDAttributes, ReportVectorSoll keeps whatever value it held
                    ' on entry.
                    If CSVFeatureViewItem.CSVFeature.LanromexIDAttributes IsNot Nothing Then
                        ' Measuring tasks "A" and "W" (any case under Option Compare Text) take
                        ' the report vector from the command, and all other tasks take the surface
                        ' vector. The value is written onto the CSV feature, so it remains there
                        ' after this call.
                        Select Case CSVFeatureViewItem.CSVFeature.LanromexIDAttributes.MeasuringTask

                            Case "A", "W"

                                CSVFeatureViewItem.CSVFeature.ReportVectorSoll = CSVFeatureViewItem.CSVFeature.GetReportVectorFromCommandForLanromex(VWFeature.PCDCmd)

                            Case Else

                                CSVFeatureViewItem.CSVFeature.ReportVectorSoll = VWFeature.SurfaceVector

                        End Select

                    End If

                    ' For eLanromex the reason texts below show the target report vector rather
                    ' than the one read from the program.
                    tempReportVectorI = CSVFeatureViewItem.CSVFeature.ReportVectorSoll.I
                    tempReportVectorJ = CSVFeatureViewItem.CSVFeature.ReportVectorSoll.J
                    tempReportVectorK = CSVFeatureViewItem.CSVFeature.ReportVectorSoll.K

            End Select

            ' This block runs for every company. For non-eLanromex imports this method does not
            ' set ReportVectorSoll, so the comparison uses the value the feature already
            ' carries.
            If Not VWFeature.PCDCmd Is Nothing Then
                If VWFeature.PCDCmd.IsDCCFeature OrElse _
                    Common.ProcessINSFile.ProcessINSFile.VerifyIf.IsLaserFeature(VWFeature.PCDCmd) Then

                    ' The test always compares the program's ReportVector with ReportVectorSoll,
                    ' while the text shows tempReportVectorI, which holds ReportVectorSoll for
                    ' eLanromex and the program's own value for every other company.
                    If (Math.Round(Math.Abs(VWFeature.ReportVector.I - CSVFeatureViewItem.CSVFeature.ReportVectorSoll.I), 6) >= SettingsPresenter.Threshold_IJK) Then

                        tempStr = String.Format("{0}{1}", _
                                                          sReportVector,
                                                          String.Format("{0:0.0000000}", tempReportVectorI))

                        CSVFeatureViewItem.IsChangeOn_I_Reason = tempStr
                        CSVFeatureViewItem.IsChangeOn_I = True

                        CSVFeatureViewItem.StatusView.IView.IsChangeOnProperty = True
                        CSVFeatureViewItem.StatusView.IView.IsChangeOnPropertyReason = tempStr

                        If Not ISBMWIppFeatureView Is Nothing Then
                            ISBMWIppFeatureView.IsChangeOn_I = True
                            ISBMWIppFeatureView.IsChangeOn_I_Reason = tempStr
                        End If

                        ' IsChangeOn_IJKFeature is raised only by report-vector differences, not
                        ' by the THEO or TARG comparisons above.
                        CSVFeatureViewItem.IsChangeOn_IJKFeature = True

                    End If

                    If (Math.Round(Math.Abs(VWFeature.ReportVector.J - CSVFeatureViewItem.CSVFeature.ReportVectorSoll.J), 6) >= SettingsPresenter.Threshold_IJK) Then

                        tempStr = String.Format("{0}{1}", _
                                                           sReportVector,
                                                          String.Format("{0:0.0000000}", tempReportVectorJ))

                        CSVFeatureViewItem.IsChangeOn_J_Reason = tempStr

                        CSVFeatureViewItem.StatusView.JView.IsChangeOnProperty = True
                        CSVFeatureViewItem.StatusView.JView.IsChangeOnPropertyReason = tempStr

                        CSVFeatureViewItem.IsChangeOn_J = True

                        If Not ISBMWIppFeatureView Is Nothing Then
                            ISBMWIppFeatureView.IsChangeOn_J = True
                            ISBMWIppFeatureView.IsChangeOn_J_Reason = tempStr
                        End If

                        CSVFeatureViewItem.IsChangeOn_IJKFeature = True

                    End If

                    Dim k As Double = Math.Abs(VWFeature.ReportVector.K - CSVFeatureViewItem.CSVFeature.ReportVectorSoll.K)
                    If (Math.Round(Math.Abs(VWFeature.ReportVector.K - CSVFeatureViewItem.CSVFeature.ReportVectorSoll.K), 6) >= SettingsPresenter.Threshold_IJK) Then

                        tempStr = String.Format("{0}{1}", _
                                                           sReportVector,
                                                          String.Format("{0:0.0000000}", tempReportVectorK))

                        CSVFeatureViewItem.IsChangeOn_K_Reason = tempStr
                        CSVFeatureViewItem.IsChangeOn_K = True

                        CSVFeatureViewItem.StatusView.KView.IsChangeOnProperty = True
                        CSVFeatureViewItem.StatusView.KView.IsChangeOnPropertyReason = tempStr

                        If Not ISBMWIppFeatureView Is Nothing Then
                            ISBMWIppFeatureView.IsChangeOn_K = True
                            ISBMWIppFeatureView.IsChangeOn_K_Reason = tempStr
                        End If

                        CSVFeatureViewItem.IsChangeOn_IJKFeature = True

                    End If

                End If
            End If

        Catch ex As Exception
            ' The dialog shows the exception message, a blank line and the item ID, so the failing
            ' feature can be identified. Success is still False at this point.
            ViewModel.Services.PresenterServices.DialogService.ShowError(String.Format("{0}{1}{2}{3}", ex.Message, vbCrLf, vbCrLf, CSVFeatureViewItem.ID),
                                                                         MethodName)
            Exit Try
        End Try

        Return Success

    End Function

    ''' <summary>
    ''' Compares the theoretical slot vector of the program feature with the CSV values I1/J1/K1 and
    ''' raises I1/J1/K1 flags on the item, its status views and the BMWIpp view. True comes only
    ''' from the distance-dimension and eUpdate_None skips; every other exit, including "no vector
    ''' to compare", returns False.
    ''' </summary>
    Private Function Compare_IsChangeOnIJK1(
                                       ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                       ByVal VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature) As Boolean

        Dim Success As Boolean = False
        Dim MethodName As String = String.Format("{0} - {1}",
                                                      ConstClassName,
                                                      "Compare_IsChangeOnIJK1")
        Try

            If VWFeature.IsDistanceDimension Then
                Success = True
                Exit Try
            End If

            Dim ISBMWIppFeatureView As ViewModel.ViewModel_IsChangeOnFeature
            Select Case VWFeature.UpdateCase
                Case Common.ProcessINSFile.ProcessINSFile.ENUM_UPDATE_CASE.eUpdate_None
                    Success = True
                    Exit Try
            End Select

            ' A TELRILIN_VB parent operation stops the check with False, the same as in
            ' Compare_IsChangeOnIJK.
            If (Not CSVFeatureViewItem.OPR Is Nothing) AndAlso
               (Not CSVFeatureViewItem.OPR.CSVFeature Is Nothing) AndAlso
               (Not CSVFeatureViewItem.OPR.CSVFeature.MST Is Nothing) AndAlso
                CSVFeatureViewItem.OPR.CSVFeature.MST.StrategyName = "TELRILIN_VB" Then

                Success = False
                Exit Try
            End If

            ' Unlike the IJK check, this one needs the command, because its Type decides below
            ' whether anything is compared.
            If VWFeature.PCDCmd Is Nothing Then
                Success = False
                Exit Try
            End If

            ISBMWIppFeatureView = Nothing
            ' For eBMWIpp imports the BMWIpp view receives mirrored flags, and features of type
            ' "KPT" (any case) are not compared at all.
            If CSVFeatureViewItem.CSVFeature.ImportType = Common.ProcessINSFile.ProcessINSFile.ENUM_IMPORT_FROM.eBMWIpp Then
                ISBMWIppFeatureView = CSVFeatureViewItem.VM_BMWIppProperties.VM_IsChangeFeature
                If CSVFeatureViewItem.FeatureType = "KPT" Then
                    Success = False
                    Exit Try
                End If
            End If

            ' Commands of type 512 or 603 fall into an empty case, so no slot-vector comparison is
            ' made for them.
            Select Case VWFeature.PCDCmd.Type

                Case CType(512, OBTYPE),
                     CType(603, OBTYPE)

                Case Else

                    Dim tempVector1 As Vektor3 = Nothing

                    ' If any of the three texts is empty, tempVector1 stays Nothing and the length
                    ' check below leaves the method.
                    If Not String.IsNullOrEmpty(CSVFeatureViewItem.I1) AndAlso
                       Not String.IsNullOrEmpty(CSVFeatureViewItem.J1) AndAlso
                       Not String.IsNullOrEmpty(CSVFeatureViewItem.K1) Then

                        tempVector1 = New Vektor3(CSVFeatureViewItem.I1,
                                                  CSVFeatureViewItem.J1,
                                                  CSVFeatureViewItem.K1)

                    End If

                    ' A theoretical slot vector no longer than the threshold, such as (0,0,0) with
                    ' length 0, counts as absent, so there is nothing to compare.
                    If VWFeature.SlotVectorTheo.Lenght <= SettingsPresenter.Threshold_IJK Then
                        Exit Try
                    End If

                    ' OrElse keeps Lenght from being read on Nothing when the CSV vector could not
                    ' be built.
                    If tempVector1 Is Nothing OrElse
                        tempVector1.Lenght <= SettingsPresenter.Threshold_IJK Then
                        Exit Try
                    End If

                    ' The strategy name is read once and then used by both Select Case blocks that
                    ' follow.
                    Dim tempMeasStrategy As String = CSVFeatureViewItem.CSVFeature.GetMessStrategyName

                    Select Case tempMeasStrategy

                        Case "TELRILIN_EG",
                             "TELRILIN_EH",
                             "TELRILIN_EI"
                            With CSVFeatureViewItem
                                Dim r As Double = CType(.Var1, Double) - CType(.Var1, Double)
                            End With
                    End Select

                    Dim tempStr As String = String.Empty

                    ' Strategies GA, GB and GD are never compared, and every other strategy gets
                    ' the same per-component rounded threshold test as the IJK vector.
                    Select Case tempMeasStrategy

                        Case "TELRILIN_GA",
                             "TELRILIN_GB",
                             "TELRILIN_GD"

                        Case Else

                            If (Math.Round(Math.Abs(VWFeature.SlotVectorTheo.I - tempVector1.I), 6) >= SettingsPresenter.Threshold_IJK) Then

                                ' ToString("F6") already returns a String, and a String argument
                                ' ignores the "0.0000000" pattern, so this reason text shows six
                                ' decimals while the IJK reasons show seven.
                                tempStr = String.Format("{0}{1}",
                                                        sSlotVector,
                                                        String.Format("{0:0.0000000}", VWFeature.SlotVectorTheo.I.ToString("F6")))

                                CSVFeatureViewItem.IsChangeOn_I1_Reason = tempStr
                                CSVFeatureViewItem.IsChangeOn_I1 = True

                                CSVFeatureViewItem.StatusView.I1View.IsChangeOnProperty = True
                                CSVFeatureViewItem.StatusView.I1View.IsChangeOnPropertyReason = tempStr

                                If Not ISBMWIppFeatureView Is Nothing Then
                                    ISBMWIppFeatureView.IsChangeOn_I1 = True
                                    ISBMWIppFeatureView.IsChangeOn_I1_Reason = tempStr
                                End If
                            End If

                            If (Math.Round(Math.Abs(VWFeature.SlotVectorTheo.J - tempVector1.J), 6) >= SettingsPresenter.Threshold_IJK) Then

                                tempStr = String.Format("{0}{1}",
                                                        sSlotVector,
                                                        String.Format("{0:0.0000000}", VWFeature.SlotVectorTheo.J.ToString("F6")))


                                CSVFeatureViewItem.IsChangeOn_J1_Reason = tempStr
                                CSVFeatureViewItem.IsChangeOn_J1 = True

                                CSVFeatureViewItem.StatusView.J1View.IsChangeOnProperty = True
                                CSVFeatureViewItem.StatusView.J1View.IsChangeOnPropertyReason = tempStr

                                If Not ISBMWIppFeatureView Is Nothing Then
                                    ISBMWIppFeatureView.IsChangeOn_J1 = True
                                    ISBMWIppFeatureView.IsChangeOn_J1_Reason = tempStr
                                End If
                            End If

                            If (Math.Round(Math.Abs(VWFeature.SlotVectorTheo.K - tempVector1.K), 6) >= SettingsPresenter.Threshold_IJK) Then

                                tempStr = String.Format("{0}{1}",
                                                        sSlotVector,
                                                        String.Format("{0:0.0000000}", VWFeature.SlotVectorTheo.K.ToString("F6")))


                                CSVFeatureViewItem.IsChangeOn_K1_Reason = tempStr
                                CSVFeatureViewItem.IsChangeOn_K1 = True

                                CSVFeatureViewItem.StatusView.K1View.IsChangeOnProperty = True
                                CSVFeatureViewItem.StatusView.K1View.IsChangeOnPropertyReason = tempStr

                                If Not ISBMWIppFeatureView Is Nothing Then
                                    ISBMWIppFeatureView.IsChangeOn_K1 = True
                                    ISBMWIppFeatureView.IsChangeOn_K1_Reason = tempStr
                                End If
                            End If
                    End Select

            End Select

        Catch ex As Exception
            ViewModel.Services.PresenterServices.DialogService.ShowError(String.Format("{0}{1}{2}{3}", ex.Message, vbCrLf, vbCrLf, CSVFeatureViewItem.ID),
                                                                         MethodName)
            Exit Try
        End Try

        Return Success

    End Function

    ''' <summary>
    ''' Compares the plane vector of the program feature with the CSV values I2/J2/K2. Unlike the
    ''' other two checks, it writes only the flags and reasons on the item itself, not the status
    ''' sub-views or the BMWIpp view, and it never sets IsChangeOn_IJKFeature.
    ''' </summary>
    Private Function Compare_IsChangeOnIJK2(
                                       ByRef CSVFeatureViewItem As ViewModel.ViewModel_CSVFeature,
                                       ByVal VWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature) As Boolean

        Dim Success As Boolean = False
        Dim MethodName As String = String.Format("{0} - {1}",
                                                  ConstClassName,
                                                  "Compare_IsChangeOnIJK2")
        Try

            If VWFeature.IsDistanceDimension Then
                Success = True
                Exit Try
            End If

            Select Case VWFeature.UpdateCase
                Case Common.ProcessINSFile.ProcessINSFile.ENUM_UPDATE_CASE.eUpdate_None
                    Success = True
                    Exit Try
            End Select

            ' As in the other checks, a TELRILIN_VB parent operation returns False without
            ' comparing.
            If (Not CSVFeatureViewItem.OPR Is Nothing) AndAlso
               (Not CSVFeatureViewItem.OPR.CSVFeature Is Nothing) AndAlso
               (Not CSVFeatureViewItem.OPR.CSVFeature.MST Is Nothing) AndAlso
                CSVFeatureViewItem.OPR.CSVFeature.MST.StrategyName = "TELRILIN_VB" Then

                Success = False
                Exit Try
            End If

            ' All three plane components must be present in the CSV. Otherwise nothing is compared
            ' and the method returns False.
            If (Not String.IsNullOrEmpty(CSVFeatureViewItem.I2)) AndAlso
               (Not String.IsNullOrEmpty(CSVFeatureViewItem.J2)) AndAlso
               (Not String.IsNullOrEmpty(CSVFeatureViewItem.K2)) Then

                '2022-05-06 Hier wird nun geprüft ob wirklich ein PlaneVector vorhanden ist
                If VWFeature.PlaneVector.Lenght <= SettingsPresenter.Threshold_IJK Then
                    Exit Try
                End If

                ' I2 is a String. With Option Strict Off it is converted to Double for the
                ' subtraction, so text that is not a number throws and ends in the Catch below.
                ' For example, PlaneVector.I 0 against "1" gives a difference of 1, which is
                ' flagged.
                If (Math.Round(Math.Abs(VWFeature.PlaneVector.I - CSVFeatureViewItem.I2), 6) >= SettingsPresenter.Threshold_IJK) Then

                    CSVFeatureViewItem.IsChangeOn_I2_Reason = String.Format("{0}{1}",
                                                                            sPlaneVector,
                                                                            String.Format("{0:0.0000000}", VWFeature.PlaneVector.I.ToString("F6")))
                    CSVFeatureViewItem.IsChangeOn_I2 = True
                End If

                If (Math.Round(Math.Abs(VWFeature.PlaneVector.J - CSVFeatureViewItem.J2), 6) >= SettingsPresenter.Threshold_IJK) Then

                    CSVFeatureViewItem.IsChangeOn_J2_Reason = String.Format("{0}{1}",
                                                                            sPlaneVector,
                                                                            String.Format("{0:0.0000000}", VWFeature.PlaneVector.J.ToString("F6")))
                    CSVFeatureViewItem.IsChangeOn_J2 = True
                End If

                If (Math.Round(Math.Abs(VWFeature.PlaneVector.K - CSVFeatureViewItem.K2), 6) >= SettingsPresenter.Threshold_IJK) Then

                    CSVFeatureViewItem.IsChangeOn_K2_Reason = String.Format("{0}{1}",
                                                                            sPlaneVector,
                                                                            String.Format("{0:0.0000000}", VWFeature.PlaneVector.K.ToString("F6")))
                    CSVFeatureViewItem.IsChangeOn_K2 = True
                End If


            End If

        Catch ex As Exception
            ViewModel.Services.PresenterServices.DialogService.ShowError(String.Format("{0}{1}{2}{3}", ex.Message, vbCrLf, vbCrLf, CSVFeatureViewItem.ID),
                                                                         MethodName)
            Exit Try
        End Try

        ' A completed comparison returns False whether or not any flag was raised, so callers must
        ' read the IsChangeOn flags rather than this value to learn about differences.
        Return Success

    End Function

#End Region ' IJK Methods

#End Region ' Nested ClassMethods: IsChangeOn Methods

#End Region ' Methods: IsChangeOn Methods

End Class
