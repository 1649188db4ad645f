' Tracks and clears per-feature change flags, marks features for vector flipping, and builds and
' links feature identifiers. ResetChangeStatus clears this feature's change flags and reasons and
' those of its attached views. UpdateChangeStatus then rolls the flags up into the parent
' ViewModel_FeatureAndOperation as IsChangeFeature and IsMarkedForWriteIt. The shared
' UpdateChangeStatusForRMeasOnOPR gathers the InternalRMEASFeatureID changes of every feature in
' an OPR onto one TELRILIN_MEASURE_REF parameter pair. The flip methods only set or clear flags on
' CSVFeature. Each method catches any exception and shows it in a warning message box instead of
' rethrowing, so callers only see the returned value.
Option Strict On
Option Explicit On
Option Infer Off

Imports Common.WpfCustomControlLib.SearchBox
Imports Common.BasisKlassen.Interfaces
Imports CSVConverter.Viewmodel.Interfaces
Imports CSVConverter.Viewmodel.Base

Namespace ViewModel

    Partial Public Class ViewModel_CSVFeature
        Inherits ViewModelBase_Feature
        Implements ISearchableFeature
        Implements IViewModel_CSVFeature
        Implements IViewModel_FeatureProperties
        Implements Interface_AlignmentStatus

#Region "----------ClassName/Methodname-------------------"
#End Region

#Region "--------------Methods" 'Reset, Update -------------------------------------

        ''' <summary>
        ''' Clears every change flag and reason so that the next comparison starts from a clean
        ''' state. Nested views are reset first, then this feature's own properties, and ChangeCase
        ''' is set last. If any step throws, such as a Nothing VM_CSV_MST in the parameter loop, the
        ''' message box is shown and every later step, including ChangeCase, is skipped. Returns
        ''' False on every path.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean Implements IViewModel_CSVFeature.ResetChangeStatus
            Dim bODeviation As Boolean = False
            Dim sMethodName As String = String.Format("{0} - {1}", ConstClassName, "ResetChangeStatus")
            Try

                ' The IppDmsFeatureView keeps its own change state, which UpdateChangeStatus reads
                ' through GetChangeStatus, so it must be cleared here or a stale change would
                ' still mark the parent for writing.
                If Not IsNothing(Me.VM_FeatOrOPR) AndAlso Not IsNothing(Me.VM_FeatOrOPR.IppDmsFeatureView) Then 'and not nothing for the VM_FeatOrOPR is just only for the moment but it should be set everywhere in the program...
                    Call Me.VM_FeatOrOPR.IppDmsFeatureView.ResetChangeStatus()
                End If

                ' Replaces the previous change object with a new ViewModel_IsChangeOnFeature built
                ' on this feature, instead of clearing its fields. UpdateChangeStatus later reads
                ' IsChangeOn_AnyProperty from this new object.
                If Not IsNothing(Me.VM_BMWIppProperties) Then Me.VM_BMWIppProperties.VM_IsChangeFeature = New ViewModel_IsChangeOnFeature(Me)

                If IsNothing(Me.StatusView) = False Then
                    Call Me.StatusView.ResetChangeStatus()
                End If

                If Not IsNothing(CSVFeature) Then CSVFeature.IsAlreadyPresentPartially = False

                Me.IsChangeFeature = False

                Me.IsChangeOn_XYZFeature = False
                Me.IsChangeOn_IJKFeature = False


                Me.IsChangeOn_ID = False
                Me.IsChangeOn_ID_Reason = String.Empty

                Me.IsChangeOn_DimensionID = False

                Me.IsChangeOn_X = False
                Me.IsChangeOn_X_Reason = String.Empty

                Me.IsChangeOn_Y = False
                Me.IsChangeOn_Y_Reason = String.Empty

                Me.IsChangeOn_Z = False
                Me.IsChangeOn_Z_Reason = String.Empty

                Me.IsChangeOn_I = False
                Me.IsChangeOn_I_Reason = String.Empty

                Me.IsChangeOn_J = False
                Me.IsChangeOn_J_Reason = String.Empty

                Me.IsChangeOn_K = False
                Me.IsChangeOn_K_Reason = String.Empty

                Me.IsChangeOn_I1 = False
                Me.IsChangeOn_I1_Reason = String.Empty

                Me.IsChangeOn_J1 = False
                Me.IsChangeOn_J1_Reason = String.Empty

                Me.IsChangeOn_K1 = False
                Me.IsChangeOn_K1_Reason = String.Empty

                Me.IsChangeOn_I2 = False
                Me.IsChangeOn_I2_Reason = String.Empty

                Me.IsChangeOn_J2 = False
                Me.IsChangeOn_J2_Reason = String.Empty

                Me.IsChangeOn_K2 = False
                Me.IsChangeOn_K2_Reason = String.Empty

                Me.IsChangeOn_Tolerance = False

                Me.IsChangeOn_LoTolItem_1 = False
                Me.IsChangeOn_LoTolItem_1_Reason = String.Empty

                Me.IsChangeOn_LoTolItem_2 = False
                Me.IsChangeOn_LoTolItem_2_Reason = String.Empty

                Me.IsChangeOn_LoTolItem_3 = False
                Me.IsChangeOn_LoTolItem_3_Reason = String.Empty

                Me.IsChangeOn_LoTolItem_4 = False
                Me.IsChangeOn_LoTolItem_4_Reason = String.Empty

                Me.IsChangeOn_LoTolItem_5 = False
                Me.IsChangeOn_LoTolItem_5_Reason = String.Empty

                Me.IsChangeOn_UpTolItem_1 = False
                Me.IsChangeOn_UpTolItem_1_Reason = String.Empty

                Me.IsChangeOn_UpTolItem_2 = False
                Me.IsChangeOn_UpTolItem_2_Reason = String.Empty

                Me.IsChangeOn_UpTolItem_3 = False
                Me.IsChangeOn_UpTolItem_3_Reason = String.Empty

                Me.IsChangeOn_UpTolItem_4 = False
                Me.IsChangeOn_UpTolItem_4_Reason = String.Empty

                Me.IsChangeOn_UpTolItem_5 = False
                Me.IsChangeOn_UpTolItem_5_Reason = String.Empty

                Me.IsChangeOn_T1 = False
                Me.IsChangeOn_T1_Reason = String.Empty

                Me.IsChangeOn_T2 = False
                Me.IsChangeOn_T2_Reason = String.Empty

                Me.IsChangeOn_T3 = False
                Me.IsChangeOn_T3_Reason = String.Empty

                Me.IsChangeOn_VAR1 = False
                Me.IsChangeOn_VAR1_Reason = String.Empty

                Me.IsChangeOn_VAR2 = False
                Me.IsChangeOn_VAR2_Reason = String.Empty

                Me.IsChangeOn_Thick = False
                Me.IsChangeOn_Thick_Reason = String.Empty

                Me.IsChangeOn_Rad = False
                Me.IsChangeOn_Rad_Reason = String.Empty

                Me.IsChangeOn_InternalRMEASFeatureID = False
                Me.IsChangeOn_InternalRMEASFeatureID_Reason = String.Empty

                ' The default indexer holds change flags keyed by parameter name. The empty key is
                ' one of these entries and is also tested as Me("") in UpdateChangeStatus.
                Me(String.Empty) = False

                ' Each pair's own flag is cleared, together with the indexer entry under its
                ' ParamName. The loop below then clears the entry of every supported parameter
                ' name, so names that have no pair are reset as well.
                For Each ParamPair As ViewModel_CSV_MSTParamPair In Me.VM_CSV_MST.VM_MSTParamPairs
                    ParamPair.IsChangeOn_ParamValue = False
                    Me(ParamPair.ParamName) = False
                Next

                For Each sParam As String In ViewModel_CSV_MST.CM_SupportedParameters
                    Me(sParam) = False
                Next

                Me.IsChangeOn_KField = False
                Me.IsChangeOn_KField_Reason = String.Empty
                ' After a reset the KField reason is not empty when Localize exists: it holds the
                ' localized tooltip text, even though the flag itself is False.
                If Not IsNothing(Me.Localize) Then
                    Me.IsChangeOn_KField_Reason = Me.Localize.ToolTip.QDASKField
                End If

                Me.IsChangeOn_K2005_TolItem_1 = False
                Me.IsChangeOn_K2005_TolItem_1_Reason = String.Empty

                Me.IsChangeOn_K2005_TolItem_2 = False
                Me.IsChangeOn_K2005_TolItem_2_Reason = String.Empty

                Me.IsChangeOn_K2005_TolItem_3 = False
                Me.IsChangeOn_K2005_TolItem_3_Reason = String.Empty

                Me.IsChangeOn_K2005_TolItem_4 = False
                Me.IsChangeOn_K2005_TolItem_4_Reason = String.Empty

                Me.IsChangeOn_K2005_TolItem_5 = False
                Me.IsChangeOn_K2005_TolItem_5_Reason = String.Empty

                Me.IsChangeOn_K2006_TolItem_1 = False
                Me.IsChangeOn_K2006_TolItem_1_Reason = String.Empty

                Me.IsChangeOn_K2006_TolItem_2 = False
                Me.IsChangeOn_K2006_TolItem_2_Reason = String.Empty

                Me.IsChangeOn_K2006_TolItem_3 = False
                Me.IsChangeOn_K2006_TolItem_3_Reason = String.Empty

                Me.IsChangeOn_K2006_TolItem_4 = False
                Me.IsChangeOn_K2006_TolItem_4_Reason = String.Empty

                Me.IsChangeOn_K2006_TolItem_5 = False
                Me.IsChangeOn_K2006_TolItem_5_Reason = String.Empty

                Me.IsChangeOn_K2434_TolItem_1 = False
                Me.IsChangeOn_K2434_TolItem_1_Reason = String.Empty

                Me.IsChangeOn_K2434_TolItem_2 = False
                Me.IsChangeOn_K2434_TolItem_2_Reason = String.Empty

                Me.IsChangeOn_K2434_TolItem_3 = False
                Me.IsChangeOn_K2434_TolItem_3_Reason = String.Empty

                Me.IsChangeOn_K2434_TolItem_4 = False
                Me.IsChangeOn_K2434_TolItem_4_Reason = String.Empty

                Me.IsChangeOn_K2434_TolItem_5 = False
                Me.IsChangeOn_K2434_TolItem_5_Reason = String.Empty

                Me.IsChangeOn_FidesLines = False
                Me.IsChangeOn_FidesLines_Reason = String.Empty

                Me.IsChangeOn_BMWIpp_MissingFeatureLabel = False

                If Not IsNothing(Me.VM_BMWIppChanges) Then
                    Me.VM_BMWIppChanges.IsChangeOn_FeatureComments = False
                    Me.VM_BMWIppChanges.IsChangeOn_FeatureComments_Reason = String.Empty
                End If

                ' Reached only when every step above succeeded, so ChangeCase reports no change
                ' only after a complete reset.
                Me.ChangeCase = ENUM_CHANGE_CASE.IsNoChangeFound
            Catch ex As Exception
                ' The feature name is appended to the message so the user can tell which feature
                ' failed during a bulk reset.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeatureName, sMethodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return bODeviation
        End Function

        ''' <summary>
        ''' Rolls this feature's change state up into the parent. When the parent has an
        ''' IppDmsFeatureView, that view alone decides the result and the method returns True.
        ''' Otherwise the individual flags decide, and the method returns False. If _LocVM_Parent is
        ''' Nothing on the flag path, the assignment to IsMarkedForWriteIt throws and is reported
        ''' through the message box.
        ''' </summary>
        Public Function UpdateChangeStatus(ByRef _LocVM_Parent As ViewModel_FeatureAndOperation) As Boolean Implements IViewModel_CSVFeature.UpdateChangeStatus
            Dim bIsSuccess As Boolean = False
            Dim sMethodName As String = String.Format("{0} - {1}", ConstClassName, "UpdateChangeStatus")
            Try
                Dim bIsANominalChange As Boolean = Me.IsChangeFeature

                ' In this path the parent's IsChangeFeature and IsMarkedForWriteIt always end up
                ' equal, both taken from GetChangeStatus, and the flag checks below are never
                ' reached.
                If Not IsNothing(_LocVM_Parent) AndAlso Not IsNothing(_LocVM_Parent.IppDmsFeatureView) Then
                    _LocVM_Parent.IsChangeFeature = _LocVM_Parent.IppDmsFeatureView.GetChangeStatus
                    If _LocVM_Parent.IsChangeFeature Then
                        _LocVM_Parent.IsMarkedForWriteIt = True


                    Else
                        _LocVM_Parent.IsMarkedForWriteIt = False
                    End If

                    Return True
                End If

                'Below here is old code

                If Not IsChangeOn_ID AndAlso
                   Not IsChangeOn_X AndAlso Not IsChangeOn_Y AndAlso Not IsChangeOn_Z AndAlso
                   Not IsChangeOn_I AndAlso Not IsChangeOn_J AndAlso Not IsChangeOn_K AndAlso
                   Not IsChangeOn_I1 AndAlso Not IsChangeOn_J1 AndAlso Not IsChangeOn_K1 AndAlso
                   Not IsChangeOn_I2 AndAlso Not IsChangeOn_J2 AndAlso Not IsChangeOn_K2 AndAlso
                   Not IsChangeOn_UpTolItem_1 AndAlso Not IsChangeOn_UpTolItem_2 AndAlso Not IsChangeOn_UpTolItem_3 AndAlso Not IsChangeOn_UpTolItem_4 AndAlso Not IsChangeOn_UpTolItem_5 AndAlso Not IsChangeOn_LoTolItem_1 AndAlso
                   Not IsChangeOn_LoTolItem_2 AndAlso Not IsChangeOn_LoTolItem_3 AndAlso Not IsChangeOn_LoTolItem_4 AndAlso Not IsChangeOn_LoTolItem_5 AndAlso Not IsChangeOn_T1 AndAlso Not IsChangeOn_T2 AndAlso Not IsChangeOn_T3 AndAlso Not IsChangeOn_VAR1 AndAlso
                   Not IsChangeOn_VAR2 AndAlso
                   Not IsChangeOn_Thick AndAlso
                   Not IsChangeOn_Rad AndAlso
                   Not IsChangeOn_InternalRMEASFeatureID AndAlso
                   Not IsChangeOn_ReferencedPlane AndAlso
                   Not Me("") AndAlso
                   Not IsChangeOn_K2005_TolItem_1 AndAlso Not IsChangeOn_K2005_TolItem_2 AndAlso Not IsChangeOn_K2005_TolItem_3 AndAlso Not IsChangeOn_K2005_TolItem_4 AndAlso Not IsChangeOn_K2005_TolItem_5 AndAlso
                   Not IsChangeOn_K2006_TolItem_1 AndAlso Not IsChangeOn_K2006_TolItem_2 AndAlso Not IsChangeOn_K2006_TolItem_3 AndAlso Not IsChangeOn_K2006_TolItem_4 AndAlso Not IsChangeOn_K2006_TolItem_5 AndAlso
                   Not IsChangeOn_K2434_TolItem_1 AndAlso Not IsChangeOn_K2434_TolItem_2 AndAlso Not IsChangeOn_K2434_TolItem_3 AndAlso Not IsChangeOn_K2434_TolItem_4 AndAlso Not IsChangeOn_K2434_TolItem_5 AndAlso
                   Not IsChangeOn_FidesLines AndAlso Not IsChangeOn_BMWIppFeatureAttributes AndAlso
                   Not IsChangeOn_BMWIpp_MissingFeatureLabel Then

                    ' No checked flag is set. Note that the parent's IsChangeFeature is not
                    ' cleared here, only its write mark. Flags outside the condition, such as
                    ' IsChangeOn_DimensionID, IsChangeOn_Tolerance and IsChangeOn_KField, do not
                    ' mark the parent on their own.
                    Me.IsChangeFeature = False
                    _LocVM_Parent.IsMarkedForWriteIt = False
                Else
                    ' Any single checked flag is enough. For example, a changed X alone sets this
                    ' feature and the parent as changed and marks the parent for writing.
                    Me.IsChangeFeature = True
                    _LocVM_Parent.IsChangeFeature = True
                    _LocVM_Parent.IsMarkedForWriteIt = True
                End If

                If Not IsNothing(Me.VM_BMWIppProperties) Then
                    ' Overrides the parent's IsChangeFeature set above, but leaves
                    ' IsMarkedForWriteIt unchanged. For example, if IsChangeOn_X is True and
                    ' IsChangeOn_AnyProperty is False, the parent ends up marked for writing with
                    ' IsChangeFeature False.
                    _LocVM_Parent.IsChangeFeature = Me.VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_AnyProperty
                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, sMethodName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return bIsSuccess
        End Function


        ''' <summary>
        ''' For a feature measured inside a contour point, this derives the change state of the
        ''' TELRILIN_MEASURE_REF parameter pair from the InternalRMEASFeatureID changes of all features
        ''' in the same OPR. The method always returns False.
        ''' </summary>
        Public Shared Function UpdateChangeStatusForRMeasOnOPR(ByRef VM_CSVFeature As ViewModel_CSVFeature) As Boolean
            Dim bIsSuccess As Boolean = False

            Try
                Dim list_RoleInsideContourPoint As List(Of String)

                ' Without an OPR there are no sibling features to gather from, so nothing is reset
                ' or set.
                If Not IsNothing(VM_CSVFeature.VM_OPR) Then
                    If VM_CSVFeature.CSVFeature.IsMeasuredAsFeatureInsideAContourPoint Then
                        'Diese Punkte können innerhalb einer Kontur gemessen werden!
                        list_RoleInsideContourPoint = New List(Of String)
                        '"TELRILIN_EDGE_PT"
                        '"TELRILIN_EDGE_CONTROL_PT"
                        '"TELRILIN_EDGE_PROBING_PT"
                        '"TELRILIN_EDGE_PROBING_AUTO_RM_PT"

                        '"TELRILIN_PRE_PROBING_PROBING_PT" --> nur wenn probing = auto!
                        '"TELRILIN_PRE_PROBING_PROBING_AUTO_RM_PT" --> wenn probing = auto!

                        For Each FeatOfOPR As ViewModel_CSVFeature In VM_CSVFeature.VM_OPR.VM_CSVFeaturesList
                            ' Collects the non-empty reasons of every feature in the OPR,
                            ' including VM_CSVFeature itself. A reason is collected even when that
                            ' feature's InternalRMEASFeatureID flag is False.
                            If Not String.IsNullOrEmpty(FeatOfOPR.IsChangeOn_InternalRMEASFeatureID_Reason) Then
                                list_RoleInsideContourPoint.Add(FeatOfOPR.IsChangeOn_InternalRMEASFeatureID_Reason)
                            End If
                        Next

                        ' The pair is searched on the feature returned by
                        ' Find_VM_CSVFeatureWithVM_MSTParamPair. When that returns Nothing, or has
                        ' no pair with the role name TELRILIN_MEASURE_REF, nothing in this method
                        ' changes any state.
                        Dim VM_CSVFeat_WithVM_MSTParamPair As ViewModel_CSVFeature = VM_CSVFeature.Find_VM_CSVFeatureWithVM_MSTParamPair
                        Dim VM_MSTParamPair As ViewModel_CSV_MSTParamPair = Nothing

                        If Not IsNothing(VM_CSVFeat_WithVM_MSTParamPair) Then
                            VM_MSTParamPair = VM_CSVFeat_WithVM_MSTParamPair.VM_CSV_MST.VM_MSTParamPairs.FindByRoleName("TELRILIN_MEASURE_REF")

                            If Not IsNothing(VM_MSTParamPair) Then
                                ' The pair is cleared before it is derived again. Without this, a
                                ' flag set by an earlier call would stay True after every
                                ' feature's InternalRMEASFeatureID change had been cleared.
                                VM_MSTParamPair.IsChangeOn_ParamValue_Reason = ""   'reset
                                VM_MSTParamPair.IsChangeOn_ParamValue = False
                            End If
                        End If

                        ' With no collected reasons or no TELRILIN_MEASURE_REF pair, the pair stays in
                        ' the reset state.
                        If list_RoleInsideContourPoint.Count > 0 AndAlso Not IsNothing(VM_MSTParamPair) Then
                            ' The pair counts as changed if at least one feature in the OPR has
                            ' IsChangeOn_InternalRMEASFeatureID set. Collected reasons alone do
                            ' not set the flag.
                            For Each FeatOfOPR As ViewModel_CSVFeature In VM_CSVFeature.VM_OPR.VM_CSVFeaturesList
                                If FeatOfOPR.IsChangeOn_InternalRMEASFeatureID Then
                                    VM_MSTParamPair.IsChangeOn_ParamValue = True
                                End If
                            Next

                            If VM_MSTParamPair.IsChangeOn_ParamValue Then
                                For Each sReason As String In list_RoleInsideContourPoint
                                    ' Each reason overwrites the one before it, so only the last
                                    ' collected reason remains. If features A and B in list order
                                    ' both have reasons, the pair shows B's reason.
                                    VM_MSTParamPair.IsChangeOn_ParamValue_Reason = sReason
                                Next
                            End If
                        End If

                    End If
                End If
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - UpdateChangeStatusForRMeasOnOPR()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return bIsSuccess
        End Function

#End Region

#Region "-------------Methods"

        ''' <summary>
        ''' Only sets markers on CSVFeature and changes no coordinates here. The two cut point roles
        ''' return True without setting either flag, so they are never marked for flipping.
        ''' </summary>
        Public Function FlipVector() As Boolean
            Dim bIsSuccess As Boolean = False
            Try
                ' String.Equals on two strings compares by ordinal value and is case-sensitive, so
                ' a role name that differs only in case takes the flip path.
                If String.Equals(RoleName, "TELRILIN_CUT_PT") OrElse
                   String.Equals(RoleName, "TELRILIN_PRE_PROBING_CUT_PT") Then
                    Return True 'No FlipVector for TELRILIN_CUT_PT and TELRILIN_PRE_PROBING_CUT_PT needed, because X, Y, Z values are the same for flipped as for unflipped!!!!!!!!

                Else

                    ' IsFlipped and IsMarkedForFlipVector are set together. ResetToUnflippedVector
                    ' clears both.
                    CSVFeature.IsFlipped = True


                End If

                CSVFeature.IsMarkedForFlipVector = True

                bIsSuccess = True
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "FlipVector - " & CSVFeatureName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return bIsSuccess
        End Function

        ''' <summary>
        ''' Negates one vector component given as text and formats it with seven decimals, so "0.5"
        ''' becomes "-0.5000000" and "-1" becomes "1.0000000". Parsing and formatting use the
        ''' current culture. Nothing or empty text is returned as passed, and non-numeric text is
        ''' returned unchanged.
        ''' </summary>
        Private Function Get_FlippedIJKComponent(ByRef sIJK As String) As String
            Dim sFlip As String = sIJK
            Try
                If String.IsNullOrEmpty(sIJK) Then
                    Return sIJK
                Else
                    If IsNumeric(sIJK) Then
                        sFlip = String.Format("{0:0.0000000}", -(CDbl(sIJK)))
                    End If
                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Get_FlippedIJKComponent - " & CSVFeatureName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return sFlip
        End Function

        ''' <summary>
        ''' Undoes FlipVector for any role, including the cut point roles that FlipVector skips, and
        ''' clears both flags in one step.
        ''' </summary>
        Public Function ResetToUnflippedVector() As Boolean
            Dim bIsSuccess As Boolean = False
            Try
                CSVFeature.IsFlipped = False
                CSVFeature.IsMarkedForFlipVector = False
                bIsSuccess = True
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ResetToUnflippedVector", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return bIsSuccess
        End Function

        ''' <summary>
        ''' Changes no feature state; the result is True unless an exception is raised.
        ''' </summary>
        Public Shared Function ResetToUnflippedTELRILIN_OFFSET_PROBING_PT() As Boolean
            Dim bIsSuccess As Boolean = False
            Try
                bIsSuccess = True
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ResetToUnflippedTELRILIN_OFFSET_PROBING_PT", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return bIsSuccess
        End Function

#End Region

#Region "-------------Methods/Functions"
        ''' <summary>
        ''' Builds the full name as "AttachID:ToolKitID.ITEM[ID]" and also stores it in IDFullName.
        ''' For example, one attach point "P1", ToolKitID "TK" and ID "7" give "P1:TK.ITEM[7]". With
        ''' two attach points and no ToolKitID the result is just "7".
        ''' </summary>
        Public Function Create_IDFullName() As String
            Dim sRetVal As String = String.Empty
            Try

                ' The attach prefix is used only when there is exactly one attach point and it has
                ' an ID. Zero or several attach points leave it out.
                If Me.VM_AttachPPs.Count = 1 AndAlso Not String.IsNullOrEmpty(Me.VM_AttachPPs.Item(0).ID) Then
                    sRetVal &= Me.VM_AttachPPs.Item(0).ID & ":"
                End If

                ' Only Nothing leaves out the ToolKitID part. An empty ToolKitID still produces
                ' ".ITEM[ID]".
                If Not IsNothing(Me.ToolKitID) Then
                    sRetVal &= Me.ToolKitID & ".ITEM[" & Me.ID & "]"
                Else
                    sRetVal &= Me.ID
                End If

                IDFullName = sRetVal
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - Create_IDFullName()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return sRetVal
        End Function
        ''' <summary>
        ''' Same composition as the overload without arguments, but with sID in place of Me.ID. It
        ''' also overwrites IDFullName, so building a name for another ID changes this feature's
        ''' stored name.
        ''' </summary>
        Public Function Create_IDFullName(ByVal sID As String) As String
            Dim sRetVal As String = String.Empty
            Try

                If Me.VM_AttachPPs.Count = 1 AndAlso Not String.IsNullOrEmpty(Me.VM_AttachPPs.Item(0).ID) Then
                    sRetVal += Me.VM_AttachPPs.Item(0).ID & ":"
                End If

                If Not IsNothing(Me.ToolKitID) Then
                    sRetVal += Me.ToolKitID & ".ITEM[" & sID & "]"
                Else
                    sRetVal += sID
                End If

                IDFullName = sRetVal
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - Create_IDFullName(sID)", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return sRetVal
        End Function

        ''' <summary>
        ''' Matches RoleName against the enum member names with a case-sensitive, ordinal
        ''' comparison. When no member matches, the uninitialized local is returned, which holds the
        ''' enum value zero.
        ''' </summary>
        Public Function Get_EnumRoleFromRolename() As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature.ENUM_ROLE
            Dim eReturnEnumRole As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature.ENUM_ROLE
            Try
                Dim arrString() As String = System.Enum.GetNames(GetType(Common.ProcessINSFile.ProcessINSFile.ClsVWFeature.ENUM_ROLE))
                For Each sEnum As String In arrString

                    If String.Equals(sEnum, RoleName) Then
                        ' Parsing a name taken from GetNames of the same enum type always matches
                        ' a member.
                        eReturnEnumRole = CType([Enum].Parse(GetType(Common.ProcessINSFile.ProcessINSFile.ClsVWFeature.ENUM_ROLE), sEnum), Common.ProcessINSFile.ProcessINSFile.ClsVWFeature.ENUM_ROLE)
                        Return eReturnEnumRole
                    End If

                Next

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Get_EnumRoleFromRolename()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return eReturnEnumRole

        End Function

        ''' <summary>
        ''' Links this feature to the first contour point member whose ID equals Me.ID, checked in
        ''' the order PPP1, PPP2, DP1 to DP5. When none matches, VWFeature keeps its previous value.
        ''' The result is seen through VWFeature, and the returned value stays False.
        ''' </summary>
        Public Function Assign_VWFeatureByID(ByRef VWMP As Common.ProcessINSFile.ProcessINSFile.VWContourPoint) As Boolean
            Dim bIsSuccess As Boolean = False
            Try
                If Not IsNothing(VWMP.PPP1) AndAlso String.Equals(VWMP.PPP1.ID, Me.ID) Then
                    Me.VWFeature = VWMP.PPP1
                ElseIf Not IsNothing(VWMP.PPP2) AndAlso String.Equals(VWMP.PPP2.ID, Me.ID) Then
                    Me.VWFeature = VWMP.PPP2
                ElseIf Not IsNothing(VWMP.DP1) AndAlso String.Equals(VWMP.DP1.ID, Me.ID) Then
                    Me.VWFeature = VWMP.DP1
                ElseIf Not IsNothing(VWMP.DP2) AndAlso String.Equals(VWMP.DP2.ID, Me.ID) Then
                    Me.VWFeature = VWMP.DP2
                ElseIf Not IsNothing(VWMP.DP3) AndAlso String.Equals(VWMP.DP3.ID, Me.ID) Then
                    Me.VWFeature = VWMP.DP3
                ElseIf Not IsNothing(VWMP.DP4) AndAlso String.Equals(VWMP.DP4.ID, Me.ID) Then
                    Me.VWFeature = VWMP.DP4
                ElseIf Not IsNothing(VWMP.DP5) AndAlso String.Equals(VWMP.DP5.ID, Me.ID) Then
                    Me.VWFeature = VWMP.DP5
                End If

                If Not IsNothing(Me.VWFeature) Then
                    ' Writes this feature's RoleName, converted to the enum, onto the linked VW
                    ' feature. This also applies when VWFeature was kept from an earlier
                    ' assignment because no ID matched.
                    Me.VWFeature.RoleName = Get_EnumRoleFromRolename()
                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - Assign_VWFeatureByID()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
            Return bIsSuccess
        End Function

#End Region


    End Class
End Namespace
