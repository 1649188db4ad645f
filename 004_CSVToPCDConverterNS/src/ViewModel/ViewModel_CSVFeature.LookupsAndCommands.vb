' Option Compare Text makes the Select Case on MP codes below case-insensitive, but it does not
' affect String.Equals, which stays ordinal and case-sensitive. The class part maps a contour
' point's sub-features to this feature by role and looks up MST parameter pairs in this feature
' and in the seven feature slots of VM_OPR. It also updates the standard parts and the error list
' tied to this feature's ID, switches tolerance-item flags from the XYZ output setting, and builds
' BMW IPP view models and child view models. Most methods catch any exception, show it in a
' warning message box and return their default (False or Nothing) instead of rethrowing. The
' lookups scan in a fixed order and jump to Exit_Function on the first hit. The command properties
' create their RelayCommand lazily.
Option Compare Text

Imports System.Windows
Imports Common.ProcessINSFile
Imports CSVConverter.Viewmodel
Imports CSVConverter.Viewmodel.Base
Imports CSVConverter.Viewmodel.ViewModel
Imports CSVToPCDConverter_NS.Interfaces
Imports CSVToPCDConverter_NS.Main
Imports CSVToPCDConverter_NS.Main.Helper_Main

Namespace ViewModel

Partial Public Class ViewModel_CSVFeature
    Inherits ViewModelBase_Feature
    Implements Common.WpfCustomControlLib.SearchBox.ISearchableFeature, IViewModel_CSVFeature, IViewModel_FeatureProperties, Common.BasisKlassen.Interfaces.Interface_AlignmentStatus


    ''' <summary>
    ''' Picks which slot of VWMP (PPP1, PPP2, DP1 to DP5) becomes VWFeature, from the point's MP
    ''' code and the role returned by Get_EnumRoleFromRolename. VWFeature is not cleared first, so
    ''' for an unknown MP code or an unmatched role it keeps what it held before the call. The
    ''' result is True whenever VWFeature is non-null afterwards. VWMP is passed ByRef but is only
    ''' read.
    ''' </summary>
    Public Function Assign_VWFeatureByRolename(ByRef VWMP As ProcessINSFile.VWContourPoint) As Boolean
        Dim functionReturnValue As Boolean = False
        Try
            Dim RoleEnum As ProcessINSFile.ClsVWFeature.ENUM_ROLE = Get_EnumRoleFromRolename()
            Select Case VWMP.MP
                ' For VWBA each role goes to the slot of the same name, e.g. DP2 gives VWMP.DP2.
                Case "VWBA"
                    Select Case RoleEnum
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP1
                            VWFeature = VWMP.PPP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP2
                            VWFeature = VWMP.PPP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP1
                            VWFeature = VWMP.DP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP2
                            VWFeature = VWMP.DP2
                    End Select
                ' VWBD adds one crossover to the same-name mapping: role SP1 takes VWMP.DP3.
                Case "VWBD"
                    Select Case RoleEnum
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP1
                            VWFeature = VWMP.PPP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP2
                            VWFeature = VWMP.PPP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP1
                            VWFeature = VWMP.DP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP2
                            VWFeature = VWMP.DP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.SP1
                            VWFeature = VWMP.DP3
                    End Select
                ' VWBF shifts the numbering: PPP3 and PPP4 land in PPP1 and PPP2, DP3 in DP1, and
                ' DP1 in DP2, so role DP1 here never reads VWMP.DP1.
                Case "VWBF"
                    Select Case RoleEnum
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP3
                            VWFeature = VWMP.PPP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP4
                            VWFeature = VWMP.PPP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP3
                            VWFeature = VWMP.DP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP1
                            VWFeature = VWMP.DP2
                    End Select
                Case "VWBH"
                    Select Case RoleEnum
                        ' VB Case blocks do not fall through, so SP3 and SP4 match here but assign
                        ' nothing and leave VWFeature as it was.
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.SP3
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.SP4
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP1
                            VWFeature = VWMP.PPP1
                        ' The PlusPoint roles take the second slots: DP2_PlusPoint reads PPP2 and
                        ' DP3_PlusPoint reads DP2.
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP2_PlusPoint
                            VWFeature = VWMP.PPP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP1
                            VWFeature = VWMP.DP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP3_PlusPoint
                            VWFeature = VWMP.DP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP3
                            VWFeature = VWMP.DP3
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP4
                            VWFeature = VWMP.DP4
                    End Select
                ' For VWBK the SP roles fill the second slots: SP3 reads PPP2 and SP4 reads DP2.
                Case "VWBK"
                    Select Case RoleEnum
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP1
                            VWFeature = VWMP.PPP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.SP3
                            VWFeature = VWMP.PPP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP1
                            VWFeature = VWMP.DP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.SP4
                            VWFeature = VWMP.DP2
                    End Select
                Case "VWBN"
                    Select Case RoleEnum
                        ' As with VWBH, SP1 and SP2 are matched with empty bodies, so they assign
                        ' nothing.
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.SP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.SP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP1
                            VWFeature = VWMP.PPP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP2
                            VWFeature = VWMP.PPP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP2
                            VWFeature = VWMP.DP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP3
                            VWFeature = VWMP.DP3
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP1
                            VWFeature = VWMP.DP1
                        ' MP1 is the only role that reads DP4 for a VWBN point.
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.MP1
                            VWFeature = VWMP.DP4
                    End Select
                ' VWBM maps PPP1, PPP2 and DP1 to DP3 straight onto their same-name slots.
                Case "VWBM"
                    Select Case RoleEnum
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP1
                            VWFeature = VWMP.PPP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP2
                            VWFeature = VWMP.PPP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP1
                            VWFeature = VWMP.DP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP2
                            VWFeature = VWMP.DP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP3
                            VWFeature = VWMP.DP3
                    End Select
                Case "VWBP"
                    Select Case RoleEnum
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP1
                            VWFeature = VWMP.PPP1
                        ' The comma lists send two roles to one slot, e.g. both PPP2 and
                        ' DP2_PlusPoint read VWMP.PPP2.
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.PPP2,
                             ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP2_PlusPoint
                            VWFeature = VWMP.PPP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP1
                            VWFeature = VWMP.DP1
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP2,
                             ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP3_PlusPoint
                            VWFeature = VWMP.DP2
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP3
                            VWFeature = VWMP.DP3
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.DP4
                            VWFeature = VWMP.DP4
                        ' VWBP is the only code that reads DP5; it does so for SP1 and for MP2.
                        Case ProcessINSFile.ClsVWFeature.ENUM_ROLE.SP1,
                             ProcessINSFile.ClsVWFeature.ENUM_ROLE.MP2
                            VWFeature = VWMP.DP5
                    End Select
            End Select
            ' Stamps the resolved role onto whichever sub-feature was picked, so that object
            ' carries the role it was assigned under.
            If VWFeature IsNot Nothing Then
                VWFeature.RoleName = RoleEnum
                functionReturnValue = True
            End If

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - Assign_VWFeatureByRolename()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Searches in ViewModel_CSV_OPR and in ViewModel_CSV_MST for an entry that matches sParamName
    ''' </summary>
    ''' <param name="sParamName"></param>
    Public Function Find_ParamPairByParamName(ByVal sParamName As String) As ViewModel_CSV_MSTParamPair
        ' Returns the first MST parameter pair whose ParamName equals sParamName. It searches this
        ' feature first, then VM_OPR.VM_Feature1 to VM_Feature7 in order, skipping null slots. If
        ' the name exists both here and in VM_Feature3, this feature's pair wins. Matching is
        ' ordinal and case-sensitive, through Find_VM_MSTParamPair. It returns Nothing when no
        ' slot has the name or VM_OPR is Nothing.
        Dim functionReturnValue As ViewModel_CSV_MSTParamPair = Nothing
        Try
            Dim PPP As ViewModel_CSV_MSTParamPair = Nothing
            '1.Search in this CSVFeature
            PPP = Find_VM_MSTParamPair(sParamName, Me)
            If PPP IsNot Nothing Then
                functionReturnValue = PPP
                GoTo Exit_Function
            End If
            '2.If not found search in the VM_CSV_OPR
            If VM_OPR IsNot Nothing Then
                ' Each of the seven slots is checked for Nothing before the search, because
                ' Find_VM_MSTParamPair dereferences the feature it is given.
                If VM_OPR.VM_Feature1 IsNot Nothing Then
                    PPP = Find_VM_MSTParamPair(sParamName, VM_OPR.VM_Feature1)
                    If PPP IsNot Nothing Then
                        functionReturnValue = PPP
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature2 IsNot Nothing Then
                    PPP = Find_VM_MSTParamPair(sParamName, VM_OPR.VM_Feature2)
                    If PPP IsNot Nothing Then
                        functionReturnValue = PPP
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature3 IsNot Nothing Then
                    PPP = Find_VM_MSTParamPair(sParamName, VM_OPR.VM_Feature3)
                    If PPP IsNot Nothing Then
                        functionReturnValue = PPP
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature4 IsNot Nothing Then
                    PPP = Find_VM_MSTParamPair(sParamName, VM_OPR.VM_Feature4)
                    If PPP IsNot Nothing Then
                        functionReturnValue = PPP
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature5 IsNot Nothing Then
                    PPP = Find_VM_MSTParamPair(sParamName, VM_OPR.VM_Feature5)
                    If PPP IsNot Nothing Then
                        functionReturnValue = PPP
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature6 IsNot Nothing Then
                    PPP = Find_VM_MSTParamPair(sParamName, VM_OPR.VM_Feature6)
                    If PPP IsNot Nothing Then
                        functionReturnValue = PPP
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature7 IsNot Nothing Then
                    PPP = Find_VM_MSTParamPair(sParamName, VM_OPR.VM_Feature7)
                    If PPP IsNot Nothing Then
                        functionReturnValue = PPP
                        GoTo Exit_Function
                    End If
                End If

            End If
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - Find_ParamPairByParamName()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
' Reached both by falling out of the Try and by the GoTo jumps, so an exception or a full miss
' returns Nothing.
Exit_Function:
        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Searches in ViewModel_CSV_OPR and in ViewModel_CSV_MST for an entry that has an ViewModel_CSV_MSTParamPair
    ''' </summary>
    ''' <returns><see cref="ViewModel_CSVFeature"/></returns>
    Public Function Find_VM_CSVFeatureWithVM_MSTParamPair() As ViewModel_CSVFeature
        ' Returns the first of VM_OPR.VM_Feature1 to VM_Feature7 whose MST holds at least one
        ' parameter pair. Only those slots are inspected, not this instance itself. Unlike
        ' Find_VM_MSTParamPair, VM_CSV_MST is read without a null check. A slot whose MST is
        ' Nothing raises an exception, which shows the message and ends the scan with Nothing.
        Dim functionReturnValue As ViewModel_CSVFeature = Nothing
        Try
            If VM_OPR IsNot Nothing Then
                If VM_OPR.VM_Feature1 IsNot Nothing Then
                    If VM_OPR.VM_Feature1.VM_CSV_MST.VM_MSTParamPairs.Count > 0 Then
                        functionReturnValue = VM_OPR.VM_Feature1
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature2 IsNot Nothing Then
                    If VM_OPR.VM_Feature2.VM_CSV_MST.VM_MSTParamPairs.Count > 0 Then
                        functionReturnValue = VM_OPR.VM_Feature2
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature3 IsNot Nothing Then
                    If VM_OPR.VM_Feature3.VM_CSV_MST.VM_MSTParamPairs.Count > 0 Then
                        functionReturnValue = VM_OPR.VM_Feature3
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature4 IsNot Nothing Then
                    If VM_OPR.VM_Feature4.VM_CSV_MST.VM_MSTParamPairs.Count > 0 Then
                        functionReturnValue = VM_OPR.VM_Feature4
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature5 IsNot Nothing Then
                    If VM_OPR.VM_Feature5.VM_CSV_MST.VM_MSTParamPairs.Count > 0 Then
                        functionReturnValue = VM_OPR.VM_Feature5
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature6 IsNot Nothing Then
                    If VM_OPR.VM_Feature6.VM_CSV_MST.VM_MSTParamPairs.Count > 0 Then
                        functionReturnValue = VM_OPR.VM_Feature6
                        GoTo Exit_Function
                    End If
                End If

                If VM_OPR.VM_Feature7 IsNot Nothing Then
                    If VM_OPR.VM_Feature7.VM_CSV_MST.VM_MSTParamPairs.Count > 0 Then
                        functionReturnValue = VM_OPR.VM_Feature7
                        GoTo Exit_Function
                    End If
                End If

            End If
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - Find_VM_CSVFeatureWithVM_MSTParamPair()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
Exit_Function:
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Removes succeeded errors
    ''' </summary>
    Public Function UpdateRelatedLists() As Boolean
        ' Runs two passes tied to this feature's ID. The first copies this feature's standard part
        ' type onto every required part listed for it. The second removes messages for this
        ' feature that have succeeded and are of type CSVMessageFirstSetup. It returns True only
        ' when both passes finish without an exception.
        Dim functionReturnValue As Boolean = False
        Dim FunctionName As String = $"{ViewModel_CSVFeature.ConstClassName} - UpdateRelatedLists"
        Try
            'Update VM_BenötigteNormteile
            Dim VM_StandardParts As ViewModel_StandardParts _
            = VM_FeatOrOPR.VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures.VM_StandardParts_LayoutDocument.VM_BenötigteNormteile
            ' The copy needs this feature's own VM_StandardPart, whose Typ is written onto each
            ' required part whose FuerCSVFeature equals Me.ID (ordinal comparison).
            If VM_StandardPart IsNot Nothing Then
                For Each VM_BenötigterNormteil As ViewModel_StandardPart In
                                    VM_StandardParts.Where(Function(x)
                                                               Return String.Equals(x.FuerCSVFeature, Me.ID)
                                                           End Function). _
                                                           ToList
                    VM_BenötigterNormteil.Typ = VM_StandardPart.Typ
                Next
            End If
            'Update VM_ErrorWarningMessages
            Dim VM_ErrorWarningMessages As ViewModel_ErrorsWarningsMessages = Me.VM_CSVFeatures.VM_ErrorWarningMessages
            If VM_ErrorWarningMessages IsNot Nothing Then
                ' ToList takes a snapshot first, because the loop removes items from
                ' AllErrorsWarningsMessages, and changing a collection while enumerating it
                ' directly would throw.
                For Each VM_Error As ViewModel_ErrorWarningMessage In
                                    VM_ErrorWarningMessages.AllErrorsWarningsMessages.Where(Function(x)
                                                                                                Return String.Equals(x.CSVFeature.ID, Me.ID)
                                                                                            End Function).ToList
                    ' A message is removed only when it is both Succeeded and of type
                    ' CSVMessageFirstSetup; succeeded messages of other types and every
                    ' non-succeeded message stay.
                    If VM_Error.ErrorWarningMessageStatus = ProcessINSFile.ENUM_STATUS.Succeeded Then
                        If VM_Error.StatusFeature.Type = ProcessINSFile.ENUM_STATUS_TYPE.CSVMessageFirstSetup Then 'Remove succeeded CSV Message
                            VM_ErrorWarningMessages.AllErrorsWarningsMessages.Remove(VM_Error)
                        End If
                    End If
                Next
            End If
            functionReturnValue = True
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, FunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' VB Mod keeps the sign of the dividend: -3 Mod 2 is -1, giving False, and -4 Mod 2 is 0,
    ''' giving True, so negative numbers are classified correctly.
    ''' </summary>
    Private Shared Function IsEvenNumber(Zahl As Integer) As Boolean
        Return (Zahl Mod 2) = 0
    End Function

    ''' <summary>
    ''' Transfers the value of CSVfeature.CSVSettings.IsXYZOutputUnconditioned to the IsUpperFromDefaultTolerance and IsLowerFromDefaultTolerance properties of all TolItems (TolItem1, TolItem2, TolItem3) with OutputFlag "0".
    ''' </summary>
    Public Function UpdateViewForIsXYZOutputUnconditioned() As Boolean
        ' Sets Is_TolItem_n_ERuleDimension, IsUpperFromDefaultTolerance and
        ' IsLowerFromDefaultTolerance of TolItem_1 to TolItem_3 equal to
        ' CSVSettings.IsXYZOutputUnconditioned. Only items whose OutputFlag is exactly "0" are
        ' changed. Example: with the setting True, TolItem_1 flagged "0" and TolItem_2 flagged
        ' "1", only TolItem_1 and its ERuleDimension flag become True. It returns False only if an
        ' exception was caught.
        Dim functionReturnValue As Boolean = False
        Try
            ' Borrows the shared settings object from VM_CSVSettings when the feature has none, so
            ' the flag can be read next. If that is also Nothing, the read throws and the method
            ' returns False.
            If CSVFeature.CSVSettings Is Nothing Then
                CSVFeature.CSVSettings = Me.VM_CSVFeatures.VM_CSVSettings.CSVSettings
            End If

            If CSVFeature.CSVSettings.IsXYZOutputUnconditioned Then 'Transfer the value of CSVfeature.CSVSettings.IsXYZOutputUnconditioned to the IsUpperFromDefaultTolerance and IsLowerFromDefaultTolerance properties
                If TolItem_1 IsNot Nothing AndAlso String.Equals(TolItem_1.OutputFlag, "0") Then
                    Is_TolItem_1_ERuleDimension = True
                    TolItem_1.IsUpperFromDefaultTolerance = True
                    TolItem_1.IsLowerFromDefaultTolerance = True
                End If
                If TolItem_2 IsNot Nothing AndAlso String.Equals(TolItem_2.OutputFlag, "0") Then
                    Is_TolItem_2_ERuleDimension = True
                    TolItem_2.IsUpperFromDefaultTolerance = True
                    TolItem_2.IsLowerFromDefaultTolerance = True
                End If
                If TolItem_3 IsNot Nothing AndAlso String.Equals(TolItem_3.OutputFlag, "0") Then
                    Is_TolItem_3_ERuleDimension = True
                    TolItem_3.IsUpperFromDefaultTolerance = True
                    TolItem_3.IsLowerFromDefaultTolerance = True
                End If
            Else
                ' The Else branch writes False to the same items, overwriting any True set earlier
                ' by hand, so turning the setting off resets every "0"-flagged item.
                If TolItem_1 IsNot Nothing AndAlso String.Equals(TolItem_1.OutputFlag, "0") Then
                    Is_TolItem_1_ERuleDimension = False
                    TolItem_1.IsUpperFromDefaultTolerance = False
                    TolItem_1.IsLowerFromDefaultTolerance = False
                End If
                If TolItem_2 IsNot Nothing AndAlso String.Equals(TolItem_2.OutputFlag, "0") Then
                    Is_TolItem_2_ERuleDimension = False
                    TolItem_2.IsUpperFromDefaultTolerance = False
                    TolItem_2.IsLowerFromDefaultTolerance = False
                End If
                If TolItem_3 IsNot Nothing AndAlso String.Equals(TolItem_3.OutputFlag, "0") Then
                    Is_TolItem_3_ERuleDimension = False
                    TolItem_3.IsUpperFromDefaultTolerance = False
                    TolItem_3.IsLowerFromDefaultTolerance = False
                End If
            End If
            functionReturnValue = True
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - UpdateViewForIsXYZOutputUnconditioned()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return functionReturnValue
    End Function

    ''' <Summary>
    ''' Searches in VM_CSVFeature.VM_CSV_MST for an entry that has an VM_CSV_MSTParamPair with the same ParamName as sParamName
    ''' </Summary>
    ''' <param name="sParamName">name of ViewModel_CSV_MSTParamPair</param>
    ''' <param name="VM_CSVFeature">instance of ViewModel_CSVFeature that serves as Parent for <see cref="ViewModel_CSV_MSTParamPair"/> </param>
    ''' <returns><see cref="ViewModel_CSV_MSTParamPair"/></returns>
    Private Shared Function Find_VM_MSTParamPair(ByVal sParamName As String, ByVal VM_CSVFeature As ViewModel_CSVFeature) As ViewModel_CSV_MSTParamPair
        ' Does a linear scan of the feature's VM_MSTParamPairs and returns the first pair with a
        ' matching ParamName. A feature without VM_CSV_MST yields Nothing. A Nothing feature
        ' throws, which shows the message and returns Nothing, which is why the callers check for
        ' Nothing first.
        Dim functionReturnValue As ViewModel_CSV_MSTParamPair = Nothing
        Try
            If VM_CSVFeature.VM_CSV_MST IsNot Nothing Then
                For Each VM_MSTParamPair As ViewModel_CSV_MSTParamPair In VM_CSVFeature.VM_CSV_MST.VM_MSTParamPairs
                    ' String.Equals ignores Option Compare Text, so "Abc" does not match "ABC"
                    ' here, while the Select Case on MP codes above would match them.
                    If String.Equals(VM_MSTParamPair.ParamName, sParamName) Then
                        functionReturnValue = VM_MSTParamPair
                        GoTo Exit_Function
                    End If
                Next
            End If
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - Find_VM_MSTParamPair()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
Exit_Function:
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' The ByRef parameter CSVFeature hides the class member of the same name, so both conditions
    ''' read the object passed in. Both view models are created only for an SPC_IPP import whose
    ''' settings name BMW. Otherwise the method returns False and leaves the existing
    ''' _VM_BMWIppChanges and _VM_BMWIppProperties untouched. AndAlso means CSVSettings is read only
    ''' for SPC_IPP imports.
    ''' </summary>
    Public Function Initialize_BMWIppProperties(ByRef CSVFeature As ProcessINSFile.ClsCSVFeature) As Boolean
        Dim functionReturnValue As Boolean = False
        Try
            'Create Properties for CSVFeatures for BMW
            If CSVFeature.ImportType = ProcessINSFile.ENUM_IMPORT_FROM.SPC_IPP AndAlso
                CSVFeature.CSVSettings.Firma = Common.CommonEnumerations.ENUM_COMPANIES.BMW Then

                ' Both view models receive Me as their owner, and ViewModel_BMWIppProperties also
                ' gets the source feature.
                _VM_BMWIppChanges = New ViewModel_BMWIppChanges(Me)
                _VM_BMWIppProperties = New ViewModel_BMWIppProperties(CSVFeature, Me)
                functionReturnValue = True
            End If
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - Initialize_BMWIppProperties()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Adds the <see cref="ViewModel_CSV_MST"/> and <see cref="ViewModel_CSV_TG"/> to the Children.
    ''' </summary>
    Protected Overrides Sub LoadChildren()
        ' Adds the MST child before the TG child, each only when that part of _CSVFeature exists,
        ' so a feature with neither part gets no children from here.
        Try
            If _CSVFeature.MST IsNot Nothing Then
                Me.Children.Add(New ViewModel.ViewModel_CSV_MST(_CSVFeature.MST, Me))
            End If

            If _CSVFeature.TG IsNot Nothing Then
                Me.Children.Add(New ViewModel_CSV_TG(_CSVFeature.TG, Me))
            End If
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "ViewModel_CSVFeature - LoadChildren()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public ReadOnly Property Command_AssignStandardPart() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            ' Created on the first Get and cached in the backing field, so every binding receives
            ' the same command instance, with CanAssignStandardPart deciding whether it is
            ' enabled.
            If _Command_AssignStandardPart Is Nothing Then
                _Command_AssignStandardPart = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf AssignStandardPart, AddressOf CanAssignStandardPart)
            End If
            Return _Command_AssignStandardPart
        End Get
    End Property

    ''' <summary>
    ''' Create PCD commands from Feature and writes them.
    ''' </summary>
    Public ReadOnly Property Command_WriteCSVFeatureToPCD() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            ' Created once on first access; WriteCSVFeatureToPCD runs only while
            ' CanWriteCSVFeatureToPCD allows it.
            If _Command_WriteCSVFeatureToPCD Is Nothing Then
                _Command_WriteCSVFeatureToPCD = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf WriteCSVFeatureToPCD, AddressOf CanWriteCSVFeatureToPCD)
            End If
            Return _Command_WriteCSVFeatureToPCD
        End Get
    End Property


    Public ReadOnly Property Command_SetExecutionBlock() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            ' The same lazy creation; execution goes to SetExecutionBlockForFeature, gated by
            ' CanSetExecutionBlock.
            If _Command_SetExecutionBlock Is Nothing Then
                _Command_SetExecutionBlock = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf SetExecutionBlockForFeature, AddressOf CanSetExecutionBlock)
            End If
            Return _Command_SetExecutionBlock
        End Get
    End Property


    Public ReadOnly Property Command_WriteTieflochbohrungFromButton() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            ' Whatever its name suggests, this command runs WriteAutoFeatureFromButton. It shares
            ' CanWriteFromButton with the next command, so both buttons are enabled or disabled
            ' together.
            If _Command_WriteTieflochbohrungFromButton Is Nothing Then
                _Command_WriteTieflochbohrungFromButton = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf WriteAutoFeatureFromButton, AddressOf CanWriteFromButton)
            End If
            Return _Command_WriteTieflochbohrungFromButton
        End Get
    End Property

    Public ReadOnly Property Command_WriteMessbareTieflochbohrungFromButton() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If _Command_WriteMessbareTieflochbohrungFromButton Is Nothing Then
                ' This command runs WriteTieflochbohrungFromButton and is gated by the same
                ' CanWriteFromButton as the command above.
                _Command_WriteMessbareTieflochbohrungFromButton = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf WriteTieflochbohrungFromButton, AddressOf CanWriteFromButton)
            End If
            Return _Command_WriteMessbareTieflochbohrungFromButton
        End Get
    End Property

End Class


End Namespace
