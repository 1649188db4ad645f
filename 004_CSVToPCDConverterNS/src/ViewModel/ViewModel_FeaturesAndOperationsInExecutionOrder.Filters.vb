' Decides which feature and operation rows the collection views show. FilteredFeatures is the main
' predicate. It first applies the optional change-type filters, then a per-company side test built
' from LeftFeatures, RightFeatures, CenterFeatures, IPEGroupFeatures and Level4Features, and
' Get_CenterlineFeaturesConditionally settles centre items. A lighter predicate pair,
' FeatureFilter and FeatureFilterPO, is installed by InitializeCollectionViews and matches IDs
' against search text kept in _filterCtx. UpdateFilterContext changes that context, and
' ScheduleViewsRefresh merges refresh requests through _refreshTimer and _refreshScheduled so that
' OnRefreshTick re-filters once on the dispatcher. Predicate errors go to s_dialogService, and the
' predicate then returns whatever value it held at that point.
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading
Imports AvalonDock.Layout
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.CommonEnumerations
Imports Common.MTObservableCollection
Imports System.ComponentModel
Imports Common.Localization

Namespace ViewModel

Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder
    Inherits Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)

    ''' <summary>
    ''' Main row predicate. Any input that is not a ViewModel_FeatureAndOperation throws here, is
    ''' caught below, shows an error dialog and yields False. Because this runs once per row, a
    ''' broken setting can raise one dialog for each row.
    ''' </summary>
    Public Function FilteredFeatures(de As Object) As Boolean
        Dim ReturnValue As Boolean = False
        Dim ID As String = String.Empty
        Dim FeatureOrOperationView As ViewModel_FeatureAndOperation
        Try
            FeatureOrOperationView = TryCast(de, ViewModel_FeatureAndOperation)

            If Not FeatureOrOperationView Is Nothing Then
                ID = FeatureOrOperationView.ID

            Else
                Throw New Exception($"FeatureOrOperationView is Nothing")
            End If

            ' With the change filter on, rows that are not change features are rejected at once.
            ' At most one sub-option narrows them further, and the without-XYZ option reverses the
            ' XYZ test. Rows that pass are not accepted here: they still go through the company
            ' side test below.
            If Me.IsChangeFeaturesFilterSelected Then
                If Not ChangeFeatures(de) Then
                    ReturnValue = False

                    Exit Try

                Else
                    If Not Me.IsChangeFeaturesSelectedAll Then
                        If Me.IsChangeFeaturesSelectedWithXYZOnly Then
                            If Not ChangeFeaturesOnXYZ(de) Then
                                ReturnValue = False

                                Exit Try

                            End If

                        ElseIf Me.IsChangeFeaturesSelectedWithoutXYZOnly Then
                            If ChangeFeaturesOnXYZ(de) Then
                                ReturnValue = False

                                Exit Try

                            End If

                        ElseIf Me.IsFilterSelectedFidesLinesMissing Then
                            If Not ChangeFeaturesMissingFidesLine(de) Then
                                ReturnValue = False

                                Exit Try

                            End If

                        ElseIf Me.IsFilterSelectedToleranceChangeDetected Then
                            If Not ChangeFeaturesOnTolerance(de) Then
                                ReturnValue = False

                                Exit Try

                            End If

                        ElseIf Me.IsFilterSelectedKFieldChangeDetected Then
                            If Not ChangeFeaturesOnKField(de) Then
                                ReturnValue = False
                                Exit Try

                            End If

                        ElseIf Me.IsFilterSelectedChangeDetectedOnReportVector Then
                            If Not ChangeFeaturesOnIJK(de) Then
                                ReturnValue = False

                                Exit Try
                            End If

                        End If
                    End If
                End If
            End If

            ' Each Case sets ReturnValue only when a side test matches, so a row that matches
            ' nothing stays False. Example: with the company that uses Level4Features, left-only
            ' selected and ID "R12", LeftFeatures sees a leading R and returns False,
            ' CenterFeatures returns False, and the row is shown only if IPEGroupFeatures is True.
            Dim company As ENUM_COMPANIES = Me.VM_CSVFeatures.VM_CSVSettings.CSVSettings.Firma
            Select Case company
                Case ENUM_COMPANIES.Lanromex
                    Level4Features(de)

                    ' With the level-4 filter on, a side match must also pass Level4Features.
                    ' Features without the level-4 attributes still count as level 4 there, so
                    ' they are not removed.
                    If Me.IsLevel4FilterSelected Then
                        If Me.IsBothSidesSelected Then
                            If (LeftFeatures(de) OrElse RightFeatures(de) OrElse CenterFeatures(de) OrElse IPEGroupFeatures(de)) AndAlso Level4Features(de) Then
                                ' A side match is not final. Get_CenterlineFeaturesConditionally
                                ' can still turn it to False for centre IDs.
                                ReturnValue = Get_CenterlineFeaturesConditionally(de)

                                Exit Try
                            End If

                        ElseIf Me.IsLeftSideOnlySelected Then
                            If (LeftFeatures(de) OrElse CenterFeatures(de) OrElse IPEGroupFeatures(de)) AndAlso Level4Features(de) Then
                                ReturnValue = Get_CenterlineFeaturesConditionally(de)

                                Exit Try
                            End If

                        ElseIf Me.IsRightSideOnlySelected Then
                            If (RightFeatures(de) OrElse CenterFeatures(de) OrElse IPEGroupFeatures(de)) AndAlso Level4Features(de) Then
                                ReturnValue = Get_CenterlineFeaturesConditionally(de)

                                Exit Try
                            End If
                        End If

                    Else
                        If Me.IsBothSidesSelected Then
                            If (LeftFeatures(de) OrElse RightFeatures(de) OrElse CenterFeatures(de) OrElse IPEGroupFeatures(de)) Then
                                ReturnValue = Get_CenterlineFeaturesConditionally(de)

                                Exit Try
                            End If

                        ElseIf Me.IsLeftSideOnlySelected Then
                            If (LeftFeatures(de) OrElse CenterFeatures(de) OrElse IPEGroupFeatures(de)) Then
                                ReturnValue = Get_CenterlineFeaturesConditionally(de)

                                Exit Try
                            End If

                        ElseIf Me.IsRightSideOnlySelected Then
                            If (RightFeatures(de) OrElse CenterFeatures(de) OrElse IPEGroupFeatures(de)) Then
                                ReturnValue = Get_CenterlineFeaturesConditionally(de)

                                Exit Try
                            End If
                        End If
                    End If

                ' These companies rely only on LeftFeatures and RightFeatures, which use the DY
                ' sign here. If no side option is selected, no row passes.
                Case ENUM_COMPANIES.VW_BWM, ENUM_COMPANIES.BAIC, ENUM_COMPANIES.PSA
                    If Me.IsBothSidesSelected Then
                        If (LeftFeatures(de) OrElse RightFeatures(de)) Then
                            ReturnValue = True

                            Exit Try
                        End If

                    Else
                        If Me.IsLeftSideOnlySelected AndAlso LeftFeatures(de) Then
                            ReturnValue = True

                            Exit Try

                        ElseIf Me.IsRightSideOnlySelected AndAlso RightFeatures(de) Then
                            ReturnValue = True

                            Exit Try

                        End If
                    End If

                ' Selecting both sides accepts every row without any side test. This includes rows
                ' whose Y is exactly 0, which neither LeftFeatures nor RightFeatures counts for
                ' two of these companies.
                Case ENUM_COMPANIES.TorlaRia, ENUM_COMPANIES.BMW, ENUM_COMPANIES.FiatCrisler
                    If Me.IsBothSidesSelected Then
                        ReturnValue = True

                        Exit Try

                    Else
                        If Me.IsLeftSideOnlySelected AndAlso LeftFeatures(de) Then
                            ReturnValue = True

                            Exit Try
                        ElseIf Me.IsRightSideOnlySelected AndAlso RightFeatures(de) Then
                            ReturnValue = True

                            Exit Try
                        End If
                    End If

                Case ENUM_COMPANIES.CustomerExportIPDImportIPP
                    ' For the first and last IPP feature operations, FilterIPPFeaturesByType can
                    ' reject the row before any side test. Return False leaves the method directly
                    ' from inside the Try.
                    Select Case enumOperation
                        Case ENUM_OPERATION.IPPFIRSTFEATURES2IPD,
                             ENUM_OPERATION.IPPLASTFEATURES2IPD
                            Select Case FilterIPPFeaturesByType(CType(de, ViewModel_FeatureAndOperation))
                                Case False
                                    Return False

                            End Select

                    End Select

                    If Me.IsBothSidesSelected Then
                        ReturnValue = True

                        Exit Try

                    Else
                        If Me.IsLeftSideOnlySelected AndAlso LeftFeatures(de) Then
                            ReturnValue = True

                            Exit Try

                        ElseIf Me.IsRightSideOnlySelected AndAlso RightFeatures(de) Then
                            ReturnValue = True

                            Exit Try
                        End If
                    End If

                Case Else
                    ' An unlisted company throws, so the Catch shows the company name in a dialog
                    ' and the row is hidden.
                    Throw New Exception($"Unsupported company {Me.VM_CSVSettings.CSVSettings.Firma.ToString} was found")
            End Select

        Catch ex As Exception
            ' The ID is added so the dialog shows which row failed. It is still empty when the
            ' cast failed.
            Dim MethodName As String = $"{ConstClassName} - {NameOf(FilteredFeatures)}"
            Me.s_dialogService.ShowError($"{ex.Message} {ID}", MethodName)
        End Try

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Reads one change flag of the row. CType throws for any other type, and FilteredFeatures
    ''' catches that. The five methods below follow the same pattern with other flags.
    ''' </summary>
    Public Function ChangeFeatures(de As Object) As Boolean

        Dim ReturnValue As Boolean = False

        If (CType(de, ViewModel_FeatureAndOperation)).IsChangeFeature Then
            ReturnValue = True
        End If

        Return ReturnValue

    End Function
    ''' <summary>
    ''' FilteredFeatures uses this both as it is, for XYZ-only, and negated, for without-XYZ.
    ''' </summary>
    Public Function ChangeFeaturesOnXYZ(de As Object) As Boolean

        Dim ReturnValue As Boolean = False

        If (CType(de, ViewModel_FeatureAndOperation)).IsChangeOn_XYZFeature Then
            ReturnValue = True

        End If

        Return ReturnValue
    End Function
    Public Function ChangeFeaturesMissingFidesLine(de As Object) As Boolean

        Dim ReturnValue As Boolean = False

        If (CType(de, ViewModel_FeatureAndOperation)).IsChangeOn_FidesLines_MissingFidesLines Then
            ReturnValue = True

        End If

        Return ReturnValue

    End Function
    Public Function ChangeFeaturesOnTolerance(de As Object) As Boolean
        Dim ReturnValue As Boolean = False
        If (CType(de, ViewModel_FeatureAndOperation)).IsChangeOn_Tolerance Then
            ReturnValue = True
        End If

        Return ReturnValue

    End Function
    Public Function ChangeFeaturesOnKField(de As Object) As Boolean

        Dim ReturnValue As Boolean = False

        If (CType(de, ViewModel_FeatureAndOperation)).IsChangeOn_KField Then
            ReturnValue = True
        End If

        Return ReturnValue
    End Function
    Public Function ChangeFeaturesOnIJK(de As Object) As Boolean
        Dim ReturnValue As Boolean = False

        If (CType(de, ViewModel_FeatureAndOperation)).IsChangeOn_IJKFeature Then
            ReturnValue = True
        End If

        Return ReturnValue

    End Function
    Public Function Level4Features(de As Object) As Boolean
        ' This starts as True, so non-Lanromex companies, items without a CSV feature and features
        ' without Lanromex attributes all pass the level-4 check. Only the Lanromex attributes can turn it
        ' to False.
        Dim Level4Feature As Boolean = True
        ' If de is not a ViewModel_FeatureAndOperation this is Nothing. The level-4 branch then
        ' throws on .VM, reports a dialog and still returns True.
        Dim ippDMSObjekt As ViewModel_FeatureAndOperation = TryCast(de, ViewModel_FeatureAndOperation)
        Dim oCSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = Nothing
        Dim vmCSVOPR As ViewModel_CSV_OPR
        Dim vmCSVFeature As ViewModel_CSVFeature

        Select Case Me.VM_CSVFeatures.VM_CSVSettings.Firma
            Case ENUM_COMPANIES.Lanromex
                Try
                    vmCSVOPR = TryCast(ippDMSObjekt.VM, ViewModel_CSV_OPR)
                    If Not vmCSVOPR Is Nothing Then
                        If Not vmCSVOPR.VM_CSVFeature Is Nothing Then
                            oCSVFeature = vmCSVOPR.VM_CSVFeature.CSVFeature
                        End If
                    End If

                    ' This cast is checked after the OPR cast, so when it succeeds its CSVFeature
                    ' replaces any feature found through the OPR view model.
                    vmCSVFeature = TryCast(ippDMSObjekt.VM, ViewModel_CSVFeature)

                    If Not vmCSVFeature Is Nothing Then
                        oCSVFeature = vmCSVFeature.CSVFeature
                    End If

                    If Not oCSVFeature Is Nothing Then
                        If Not oCSVFeature.LanromexIDAttributes Is Nothing Then
                            Level4Feature = oCSVFeature.LanromexIDAttributes.IsTypeFour
                        End If
                    End If

                Catch ex As Exception
                    Dim MethodName As String = $"{ConstClassName} - {NameOf(Level4Features)}"
                    Me.s_dialogService.ShowError(ex.Message, MethodName)
                End Try
        End Select

        Return Level4Feature
    End Function

    ''' <summary>
    ''' Left-side test. The order matters: group rows return early, then rows with an IPE feature
    ''' view are decided by geometry alone, and only rows without one reach the company rules. A row
    ''' with a feature view but no IPEGeometric returns False without reaching the company rules.
    ''' </summary>
    Public Function LeftFeatures(de As Object) As Boolean
        Dim ReturnValue As Boolean = False
        Dim ID As String = String.Empty
        Dim ippDMSObjekt As ViewModel_FeatureAndOperation
        Dim DMSFUserFeature As ViewModel_FeatureAndOperation
        Dim charArr As Char()

        Try
            ippDMSObjekt = TryCast(de, ViewModel_FeatureAndOperation)

            ' Unlike RightFeatures, a row of another type returns False quietly here, with no
            ' dialog.
            If ippDMSObjekt Is Nothing Then
                ReturnValue = False

                Exit Try
            End If

            ID = ippDMSObjekt.ID
            charArr = ippDMSObjekt.ID.ToCharArray

            DMSFUserFeature = TryCast(ippDMSObjekt, ViewModel_FeatureAndOperation)
            If DMSFUserFeature IsNot Nothing Then
                ' Group rows count as left when the change filter is off, so they appear on both
                ' sides. With the change filter on, they go through the normal tests.
                If DMSFUserFeature.IppDmsGroupFeatureView IsNot Nothing Then
                    If Not Me.IsChangeFeaturesFilterSelected Then
                        Return True

                    End If

                End If
            End If

            If ippDMSObjekt.IppDmsFeatureView IsNot Nothing Then
                If ippDMSObjekt.IppDmsFeatureView.IPEGeometric IsNot Nothing Then
                    ' The test is inclusive, and RightFeatures uses >= 0, so an origin at Y = 0
                    ' counts as both left and right.
                    If CDbl(ippDMSObjekt.IppDmsFeatureView.IPEGeometric.Origin.y) <= 0 Then
                        ReturnValue = True

                        Exit Try
                    End If

                End If

            Else
                Select Case VM_CSVSettings.Firma
                    Case ENUM_COMPANIES.VW_BWM, ENUM_COMPANIES.BAIC, ENUM_COMPANIES.PSA
                        If ippDMSObjekt.FeatureOrOperation IsNot Nothing Then
                            ' DY = 0 counts as left only, because RightFeatures requires DY > 0.
                            If CDbl(ippDMSObjekt.FeatureOrOperation.GetCSVFeature.DY) <= 0 Then
                                ReturnValue = True

                                Exit Try
                            End If

                        End If

                    ' For Lanromex the side comes from the ID. A leading L is left. A leading U, or an
                    ' ID starting with MU, is decided by the sign of the CSV Y, and 0 counts as
                    ' left. An empty ID throws on charArr(0), and the catch reports that with a
                    ' dialog and returns False.
                    Case ENUM_COMPANIES.Lanromex
                        '18.10.2021 Das Ist nicht ganz richtig, da wenn man Features auswäät wie L34 dann wird diese fälschlicherweise als LeftFeatuers aufgefasst.
                        If charArr(0) = "L"c Then
                            ReturnValue = True

                            Exit Try

                        ElseIf charArr(0) = "U"c OrElse ippDMSObjekt.ID.StartsWith("MU") Then
                            If CDbl(ippDMSObjekt.VM_CSV.CSVFeature.Y) <= 0 Then
                                ReturnValue = True

                                Exit Try
                            End If

                        End If

                    Case ENUM_COMPANIES.TorlaRia, ENUM_COMPANIES.BMW
                        ' If the row's view model is not a ViewModel_CSVFeature, or has no
                        ' CSVFeature, the row is not left.
                        Dim vmCSVFeature As ViewModel_CSVFeature = TryCast(ippDMSObjekt.VM, ViewModel_CSVFeature)

                        If vmCSVFeature IsNot Nothing AndAlso vmCSVFeature.CSVFeature IsNot Nothing Then
                            Dim csvFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = vmCSVFeature.CSVFeature

                            ' For TorlaRia and BMW a MoveCenterlineLeft status makes the
                            ' feature left whatever its Y. Otherwise only a Y below 0 counts, so Y
                            ' = 0 is neither left nor right for these companies.
                            If csvFeature.TorlaRiaIDAttributes IsNot Nothing AndAlso
                            csvFeature.TorlaRiaIDAttributes.FeatureStatus = Common.ProcessINSFile.ProcessINSFile.oTorlaRiaIDAttributes.ENUM_GM_FEATURESTATUS.MoveCenterlineLeft Then
                                Return True
                            End If

                            ' Ursprüngliche Y-Prüfung als Fallback
                            If csvFeature.FeatureData.XYZ.Y < 0 Then
                                Return True
                            End If
                        End If

                    Case ENUM_COMPANIES.CustomerExportIPDImportIPP, ENUM_COMPANIES.FiatCrisler
                        ' Y = 0 is left here and also right in RightFeatures, so such rows show
                        ' with either side.
                        If CDbl(ippDMSObjekt.VM_CSV.CSVFeature.Y) <= 0 Then
                            ReturnValue = True

                            Exit Try
                        End If

                    Case Else
                        ' For any other company the second character decides. Example: "XL5" is
                        ' left. An ID shorter than two characters throws, and the Catch shows a
                        ' dialog and returns False.
                        If charArr(1) = "L"c AndAlso charArr(1) <> "N"c Then
                            ReturnValue = True

                            Exit Try
                        End If

                End Select
            End If

        Catch ex As Exception
            Dim MethodName As String = $"{ConstClassName} - {NameOf(LeftFeatures)}"
            Me.s_dialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{ID}", MethodName)

        End Try

        Return ReturnValue
    End Function
    ''' <summary>
    ''' True only after a last import from IPP DMS, and only when the row's CSV feature carries an
    ''' IppDmsFeature with an IPEGroup. A Nothing row or a missing VM_CSV throws, shows a dialog and
    ''' returns False.
    ''' </summary>
    Public Function IPEGroupFeatures(de As Object) As Boolean
        Dim ReturnValue As Boolean = False
        Dim ID As String = String.Empty
        Dim MethodName As String = $"{ConstClassName} - {NameOf(IPEGroupFeatures)}"
        Dim ippDMSObjekt As ViewModel_FeatureAndOperation

        Try
            ippDMSObjekt = TryCast(de, ViewModel_FeatureAndOperation)
            ID = ippDMSObjekt.ID

            If Me.VM_CSVSettings.IsLastImportIPPDms Then
                If ippDMSObjekt.VM_CSV.CSVFeature.IppDmsFeature IsNot Nothing AndAlso ippDMSObjekt.VM_CSV.CSVFeature.IppDmsFeature.IPEGroup IsNot Nothing Then
                    ReturnValue = True
                End If
            End If


        Catch ex As Exception
            Me.s_dialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{ID}", MethodName)

        End Try

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Right-side test, mirroring LeftFeatures in the same order. Here a row of another type throws
    ''' on .ID, and the Catch reports it with a dialog and returns False.
    ''' </summary>
    Public Function RightFeatures(de As Object) As Boolean
        Dim ReturnValue As Boolean = False
        Dim ID As String = String.Empty
        Dim ippDMSObjekt As ViewModel_FeatureAndOperation
        Dim DMSFUserFeature As ViewModel_FeatureAndOperation
        Dim charArr As Char()


        Try

            ippDMSObjekt = TryCast(de, ViewModel_FeatureAndOperation)
            ID = ippDMSObjekt.ID
            charArr = ippDMSObjekt.ID.ToCharArray

            DMSFUserFeature = TryCast(ippDMSObjekt, ViewModel_FeatureAndOperation)

            If DMSFUserFeature IsNot Nothing Then
                If DMSFUserFeature.IppDmsGroupFeatureView IsNot Nothing Then
                    If Not Me.IsChangeFeaturesFilterSelected Then
                        Return True

                    End If

                End If
            End If


            If ippDMSObjekt.IppDmsFeatureView IsNot Nothing Then
                If ippDMSObjekt.IppDmsFeatureView.IPEGeometric IsNot Nothing Then
                    ' Inclusive, like the left test, so Y = 0 matches both sides.
                    If CDbl(ippDMSObjekt.IppDmsFeatureView.IPEGeometric.Origin.y) >= 0 Then
                        ReturnValue = True

                        Exit Try
                    End If

                End If

            Else
                Select Case VM_CSVSettings.Firma
                    Case ENUM_COMPANIES.VW_BWM, ENUM_COMPANIES.BAIC, ENUM_COMPANIES.PSA
                        If ippDMSObjekt.FeatureOrOperation IsNot Nothing Then
                            ' Strictly greater than 0: a DY of exactly 0 is left only.
                            If CDbl(ippDMSObjekt.FeatureOrOperation.GetCSVFeature.DY) > 0 Then
                                ReturnValue = True
                                Exit Try
                            End If

                        End If

                    ' Mirrors the Lanromex left rule: a leading R, or a U or MU ID with a CSV Y of 0
                    ' or more.
                    Case ENUM_COMPANIES.Lanromex
                        '18.10.2021 Das Ist nicht ganz richtig, da wenn man Features auswäät wie R34 dann wird diese fälschlicherweise als RightFeatuers aufgefasst.
                        If charArr(0) = "R"c Then
                            ReturnValue = True

                            Exit Try

                        ElseIf charArr(0) = "U"c OrElse ippDMSObjekt.ID.StartsWith("MU") Then
                            If CDbl(ippDMSObjekt.VM_CSV.CSVFeature.Y) >= 0 Then
                                ReturnValue = True

                                Exit Try
                            End If
                        End If

                    Case ENUM_COMPANIES.TorlaRia, ENUM_COMPANIES.BMW
                        ' Same requirements as the left branch. A row without a
                        ' ViewModel_CSVFeature that has a CSVFeature is never right.
                        Dim vmCSVFeature As ViewModel_CSVFeature = TryCast(ippDMSObjekt.VM, ViewModel_CSVFeature)

                        If vmCSVFeature IsNot Nothing AndAlso vmCSVFeature.CSVFeature IsNot Nothing Then
                            Dim csvFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature = vmCSVFeature.CSVFeature

                            If csvFeature.TorlaRiaIDAttributes IsNot Nothing AndAlso
                            csvFeature.TorlaRiaIDAttributes.FeatureStatus = Common.ProcessINSFile.ProcessINSFile.oTorlaRiaIDAttributes.ENUM_GM_FEATURESTATUS.MoveCenterlineRight Then
                                Return True
                            End If

                            ' Ursprüngliche Y-Prüfung als Fallback
                            If csvFeature.FeatureData.XYZ.Y > 0 Then
                                Return True
                            End If
                        End If

                    Case ENUM_COMPANIES.CustomerExportIPDImportIPP, ENUM_COMPANIES.FiatCrisler
                        ' Y = 0 passes here as well as in LeftFeatures.
                        If CDbl(ippDMSObjekt.VM_CSV.CSVFeature.Y) >= 0 Then
                            ReturnValue = True

                            Exit Try
                        End If

                    Case Else
                        ' Second character decides. Example: "XR5" is right. A one-character ID
                        ' throws and is reported.
                        If charArr(1) = "R"c AndAlso charArr(1) <> "N"c Then
                            ReturnValue = True

                            Exit Try
                        End If

                End Select
            End If



        Catch ex As Exception
            Dim MethodName As String = $"{ConstClassName} - {NameOf(RightFeatures)}"
            Me.s_dialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{ID}", MethodName)

        End Try

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Called both from FilteredFeatures and from Get_CenterlineFeaturesConditionally, so one row
    ''' can be tested twice per filter pass.
    ''' </summary>
    Public Function CenterFeatures(de As Object) As Boolean
        Dim ReturnValue As Boolean = False
        Dim ID As String = String.Empty

        Dim DMSFUserFeature As ViewModel_FeatureAndOperation
        Dim charArr As Char()

        Try
            ' A Nothing row or an empty ID raises inside the Try. The dialog is shown and False is
            ' returned.
            DMSFUserFeature = TryCast(de, ViewModel_FeatureAndOperation)
            ID = DMSFUserFeature.ID
            charArr = DMSFUserFeature.ID.ToCharArray

            Select Case Me.VM_CSVSettings.Firma
                Case ENUM_COMPANIES.Lanromex
                    ' Only Lanromex IDs starting with C are centre features. Every other company
                    ' always gets False.
                    If charArr(0) = "C"c Then
                        ReturnValue = True
                    End If

            End Select

        Catch ex As Exception
            Dim MethodName As String = $"{ConstClassName} - {NameOf(CenterFeatures)}"
            Me.s_dialogService.ShowError($"{ex.Message}{vbNewLine}{vbNewLine}{ID}", MethodName)

        End Try

        Return ReturnValue

    End Function
    ''' <summary>
    ''' Reached only after a row has matched a side, and its result becomes the row's final filter
    ''' value.
    ''' </summary>
    Private Function Get_CenterlineFeaturesConditionally(de As Object) As Boolean

        Dim ReturnValue As Boolean = False

        Try

            ' With the centerline filter off, Lanromex centre features are hidden even when they
            ' matched a side. With it on, everything that reaches this point passes.
            If Not Me.IsCenterlineFilterSelected Then
                ' Example: ID "C10" with the centerline filter off makes CenterFeatures True, so
                ' the row is hidden even though it matched a side.
                If CenterFeatures(de) Then
                    ReturnValue = False

                Else
                    ReturnValue = True

                End If

            Else
                ReturnValue = True

            End If

        Catch ex As Exception
            Dim MethodName As String = $"{ConstClassName} - {NameOf(Get_CenterlineFeaturesConditionally)}"
            Me.s_dialogService.ShowError(ex.Message, MethodName)

        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Only takes effect when the view's SourceCollection is a CollectionViewSource. Otherwise the
    ''' cast gives Nothing and nothing changes.
    ''' </summary>
    Public Sub BeginBulkUpdate()
        ' Live-Filtering/-Sorting abschalten während des Neu-Füllens

        If Not CollectionView_FeatureAndOperation Is Nothing Then
            Dim vs = TryCast(CollectionView_FeatureAndOperation.SourceCollection, CollectionViewSource)
            If vs IsNot Nothing Then
                vs.IsLiveFilteringRequested = False
                vs.IsLiveSortingRequested = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Live filtering and sorting stay off here as well. The single refresh that follows is
    ''' requested only when the view exists.
    ''' </summary>
    Public Sub EndBulkUpdate()
        If Not CollectionView_FeatureAndOperation Is Nothing Then
            Dim vs = TryCast(CollectionView_FeatureAndOperation.SourceCollection, CollectionViewSource)

            If vs IsNot Nothing Then
                vs.IsLiveFilteringRequested = False
                vs.IsLiveSortingRequested = False

            End If

            ScheduleViewsRefresh()

        End If


    End Sub
    ''' <summary>
    ''' The timer is stopped so that each schedule fires only once. The flag is cleared before the
    ''' refresh is queued, so a request made during the refresh starts a new cycle. ContextIdle lets
    ''' pending input and rendering run first, and any exception from the refresh is caught without
    ''' a report.
    ''' </summary>
    Private Sub OnRefreshTick(sender As Object, e As EventArgs)
        _refreshTimer.Stop()
        _refreshScheduled = False
        System.Windows.Application.Current.Dispatcher.BeginInvoke(Sub()
                                                                      Try
                                                                          UpdateAll_ListCollectionViews()

                                                                      Catch ex As Exception
                                                                      End Try

                                                                  End Sub, DispatcherPriority.ContextIdle)
    End Sub
    ' Neue Helper-Methode: merkt sich Anforderung & wirft Timer an
    Public Sub ScheduleViewsRefresh()
        ' While a refresh is pending, further calls return at once. The delay therefore runs from
        ' the first request, not the last, and a burst of filter changes produces one refresh.
        If _refreshScheduled Then Return
        _refreshScheduled = True
        _refreshTimer.Stop()
        _refreshTimer.Start()
    End Sub


    ''' <summary>
    ''' Filter initialisieren
    ''' </summary>
    Public Sub InitializeCollectionViews()
        ' Filters are assigned only when a view has none, so repeated calls keep whatever
        ' predicate a view already has.
        Dim viewAll As ListCollectionView = Me.CollectionView_FeatureAndOperation

        If viewAll IsNot Nothing AndAlso viewAll.Filter Is Nothing Then
            viewAll.Filter = AddressOf FeatureFilter

        End If

        If Me.CollectionView_POPointFeatures IsNot Nothing AndAlso Me.CollectionView_POPointFeatures.Filter Is Nothing Then
            Me.CollectionView_POPointFeatures.Filter = AddressOf FeatureFilterPO

        End If

    End Sub

    ''' <summary>Zentraler Filter – liegt AUSSERHALB von MT-Anpassungen.</summary>
    Private Function FeatureFilter(item As Object) As Boolean
        ' Reads _filterCtx at call time, so changes made through UpdateFilterContext apply at the
        ' next refresh. Example: search text "l3" matches ID "UL34", because the comparison
        ' ignores case.
        Dim vmfao As ViewModel_FeatureAndOperation = TryCast(item, ViewModel_FeatureAndOperation)
        If vmfao Is Nothing Then Return False

        Dim fc As ClsFilterContext = _filterCtx

        ' Textsuche (vereinfacht, schnell)
        If Not String.IsNullOrEmpty(fc.SearchText) Then
            Dim txt As String = vmfao.ID
            ' When a search is active, rows with an empty ID are always hidden. A Nothing or empty
            ' search lets every row of the right type through.
            If String.IsNullOrEmpty(txt) OrElse
           txt.IndexOf(fc.SearchText, StringComparison.OrdinalIgnoreCase) < 0 Then
                Return False
            End If
        End If


        Return True
    End Function

    ''' <summary>
    ''' PO view: only rows already present as a vector point in PP, after which the same ID search
    ''' applies.
    ''' </summary>
    Private Function FeatureFilterPO(item As Object) As Boolean
        Dim vmfao As ViewModel_FeatureAndOperation = TryCast(item, ViewModel_FeatureAndOperation)
        If vmfao Is Nothing Then Return False

        If vmfao.IsVectorPointAlreadyPresentInPP = False Then Return False

        Return FeatureFilter(item)

    End Function

    ''' <summary>UI setzt die Werte – KEIN Refresh.</summary>
    Public Sub UpdateFilterContext(
        Optional searchText As String = Nothing,
        Optional bitMask As Integer? = Nothing,
        Optional showOnlyChanged As Boolean? = Nothing)

        ' A Nothing argument leaves that field unchanged, so callers pass only what changed. An
        ' empty string, unlike Nothing, clears the search.
        If searchText IsNot Nothing Then _filterCtx.SearchText = searchText
        If bitMask IsNot Nothing Then _filterCtx.BitMask = bitMask.Value
        If showOnlyChanged IsNot Nothing Then _filterCtx.ShowOnlyChanged = showOnlyChanged.Value


        ' Nur IMMER HIER: nach allen Anpassungen EINMAL neu filtern
        ScheduleViewsRefresh()
    End Sub
    ''' <summary>
    ''' Sends the cursor through the default WeakReferenceMessenger to whichever recipients are
    ''' registered for SwitchCursor. With none registered, nothing happens.
    ''' </summary>
    Public Sub SwitchTheCursor(_Cursor As Cursor)
        Dim methodName As String = $"{ConstClassName} - {NameOf(Me.SwitchTheCursor)}"

        Try
            Dim IppDMSSwitchCursor As Messages.SwitchCursor = New Messages.SwitchCursor(_Cursor)
            WeakReferenceMessenger.Default.Send(IppDMSSwitchCursor)

        Catch ex As Exception
            Me.s_dialogService.ShowError(ex.Message, methodName)

        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as SwitchTheCursor, for status bar text.
    ''' </summary>
    Public Sub SentStatusbarMessage(_Message As String)
        Dim methodName As String = $"{ConstClassName} - {NameOf(Me.SentStatusbarMessage)}"

        Try
            Dim messagesstatusbarMessage As Messages.SentStatusbarMessage = New Messages.SentStatusbarMessage(_Message)
            WeakReferenceMessenger.Default.Send(messagesstatusbarMessage)

        Catch ex As Exception
            Me.s_dialogService.ShowError(ex.Message, methodName)

        End Try
    End Sub
    ''' <summary>
    ''' Picks IPP rows by the mode in settings. BOTH accepts all rows, GROUPS needs a group view,
    ''' ALL_FEATURES needs a feature view, and FEATURES also needs a feature that is not an IPE
    ''' plane. Example: a plane feature passes ALL_FEATURES but fails FEATURES. Any other mode
    ''' leaves False.
    ''' </summary>
    Private Function FilterIPPFeaturesByType(obj As ViewModel_FeatureAndOperation) As Boolean
        Dim ReturnValue As Boolean = False

        Select Case Me.VM_Settings.EnumShowIppFeatureMode
            Case ENUM_SHOW_IPPFEATURE_MODE.BOTH
                ReturnValue = True
            Case ENUM_SHOW_IPPFEATURE_MODE.GROUPS
                If obj.IppDmsGroupFeatureView IsNot Nothing Then
                    ReturnValue = True
                End If
            Case ENUM_SHOW_IPPFEATURE_MODE.ALL_FEATURES
                If obj.IppDmsFeatureView IsNot Nothing Then
                    ReturnValue = True
                End If
            Case ENUM_SHOW_IPPFEATURE_MODE.FEATURES
                If obj.IppDmsFeatureView IsNot Nothing AndAlso obj.IppDmsFeatureView.IppDMSFeature IsNot Nothing AndAlso
                    obj.IppDmsFeatureView.IppDMSFeature.IsIPEPlane = False Then
                    ReturnValue = True
                End If
            Case Else
        End Select

        Return ReturnValue

    End Function
End Class

End Namespace
