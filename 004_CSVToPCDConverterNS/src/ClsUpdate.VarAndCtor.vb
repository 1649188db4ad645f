' Applies the VAR1 and VAR2 values edited on a CSV feature view model to the PCDLRN commands
' behind that feature, and builds the point-data wrappers the class keeps in its fields. Each
' update method turns the text value into a point triple with all three components equal. It
' writes that triple as the nominal of the wrapped feature command, then to the feature itself or,
' for a constructed circle, to its line and point targets, and finally to the linked location
' dimensions. On success the view model's change flag is cleared and the point-data COM object is
' released. Errors are shown through the dialog service and come back as a False result, not as an
' exception.
Option Explicit On
Option Compare Binary
Option Infer On

Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.ExceptionServices
Imports System.Text.RegularExpressions
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports System.Collections.ObjectModel
Imports Common.OperatingSystem
Imports Common.PCDWrapper
Imports System.Runtime.Intrinsics
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Common.Math
Imports Common.CADAccessLibrary
Imports Common.ProcessINSFile
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices
Imports System.Windows.Automation

Partial Public Class ClsUpdate

#Region "Fields"
#End Region

#Region "Update_VAR1(ref VM_CSVFeature As ViewModel_CSVFeature, cmdFeature As the Update of Update_VAR1 object) As UpdateOperationDone"
    ''' <summary>
    ''' Returns True when there was nothing to change or the whole write chain finished, and False
    ''' when an exception was caught or the wrapped feature command is missing.
    ''' </summary>
    Private Function Update_VAR1(ByRef VM_CSVFeature As ViewModel.ViewModel_CSVFeature, cmdFeature As PCDLRN.Command) As Boolean
        Dim UpdateOperationDone As Boolean = False
        ' Used as the caption of the error dialog and as the prefix of the exception messages
        ' thrown below.
        Dim strMethodName As String = $"{ConstClassName} - {NameOf(Update_VAR1)}"
        ' Declared outside the Try so the Catch block can release the COM object if any step after
        ' its creation fails.
        Dim wPCDPointData As Common.PCDWrapper.ClsPCDPointDataWrapper = Nothing
        Try
            Dim myVWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature = VM_CSVFeature.VWFeature
            Dim myCM_VWFeatureInPCD As Common.ProcessINSFile.ProcessINSFile.ChangeManager_VWFeatureInPCD = myVWFeature.CM_VWFeatureInPCD
            Dim myCM_VWFeatureCmds As Collection(Of ProcessINSFile.ChangeManager_Command) = myCM_VWFeatureInPCD.CM_VWFeatureCommands
            Dim myCM_FeatCmds As Common.ProcessINSFile.ProcessINSFile.ChangeManager_FeatCmds = myCM_VWFeatureInPCD.CM_FeatCmds
            ' The Commands collection that owns cmdFeature; constructed-circle targets are looked
            ' up in it by name.
            Dim cmds As PCDLRN.Commands = cmdFeature.Parent

            'Change the value VAR1 for PCD
            If VM_CSVFeature.IsChangeOn_VAR1 AndAlso Not String.IsNullOrWhiteSpace(VM_CSVFeature.Var1) AndAlso Not Nothing Is VM_CSVFeature.Var1 Then
                ' Created only when a change is pending, so the release calls below and in the
                ' Catch run only in that case.
                wPCDPointData = New Common.PCDWrapper.ClsPCDPointDataWrapper

                ' CDbl runs before the standard-part check, so Var1 must be numeric even when a
                ' standard part later replaces the value; non-numeric text throws and ends in the
                ' error dialog.
                Dim d As Double = CDbl(VM_CSVFeature.Var1)
                ' A standard part's diameter overrides the typed value, and the checks run in
                ' order, so the last non-empty part wins: with Var1 "12", a thread pin D of 8 and
                ' a cylinder D of 10, d ends as 10.
                If Not VM_CSVFeature.VM_StandardPart Is Nothing AndAlso Not VM_CSVFeature.VM_StandardPart.Normteil Is Nothing Then
                    If Not VM_CSVFeature.VM_StandardPart.Normteil.Gewindestift Is Nothing Then
                        d = VM_CSVFeature.VM_StandardPart.Normteil.Gewindestift.D
                    End If
                    If Not VM_CSVFeature.VM_StandardPart.Normteil.Zylinder Is Nothing Then
                        d = VM_CSVFeature.VM_StandardPart.Normteil.Zylinder.D
                    End If
                    If Not VM_CSVFeature.VM_StandardPart.Normteil.Kugel Is Nothing Then
                        d = VM_CSVFeature.VM_StandardPart.Normteil.Kugel.D
                    End If
                End If
                ' All three components carry d, so any later read of X, Y or Z gives the same
                ' size.
                wPCDPointData.XYZ(d, d, d)

                'Insert the points in PCD
                With myVWFeature.WPCDFeatCmd
                    ' Without a wrapped feature command the method leaves early and returns False;
                    ' IsChangeOn_VAR1 stays set, so the change is still pending.
                    If .IsNothing Then
                        wPCDPointData.FinalReleasePointDataComObject()
                        Exit Function
                    End If
                    If Not .PutData(wPCDPointData, PCDLRN.FDATA_TYPES.FDATA_DISTANCE, PCDLRN.FDATA_DATASET.FD_NOMINAL) Then
                        Throw New InvalidOperationException($"{strMethodName}: the nominal size could not be written.")
                    End If
                End With

                ' Measured (DCC) and laser features take the size directly, with no dataset
                ' argument; constructed features are handled in the branch below.
                If (myVWFeature.PCDCmd.IsDCCFeature OrElse ProcessINSFile.VerifyIf.IsLaserFeature(myVWFeature.PCDCmd)) Then
                    If Not myVWFeature.PCDFeatCmd.PutData(wPCDPointData, PCDLRN.FDATA_TYPES.FDATA_DISTANCE) Then
                        Throw New InvalidOperationException($"{strMethodName}: the size could not be written.")
                    End If
                ElseIf myVWFeature.PCDCmd.IsConstructedFeature Then
                    If myVWFeature.PCDCmd.Type = PCDLRN.OBTYPE.obCIRCLE Then
                        ' A constructed circle is fed by targets read by index 1 and 2; each
                        ' target that resolves to a line or point receives the size, and the
                        ' circle itself is written, evaluated and redrawn once for each such
                        ' target.
                        For intargIndex As Integer = 1 To 2
                            Dim targSName As String = myVWFeature.PCDCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FTYPE_TARGET, intargIndex)
                            Dim targCmd As PCDLRN.Command = cmds.Item(targSName)
                            If Not targCmd Is Nothing Then
                                Select Case targCmd.Type
                                    Case PCDLRN.OBTYPE.obLINE, PCDLRN.OBTYPE.obPOINT
                                        If Not targCmd.FeatureCommand.PutData(wPCDPointData, PCDLRN.FDATA_TYPES.FDATA_DISTANCE, PCDLRN.FDATA_DATASET.FD_NOMINAL) Then
                                        End If
                                        targCmd.ReDraw()
                                        If Not myVWFeature.PCDFeatCmd.PutData(wPCDPointData, PCDLRN.FDATA_TYPES.FDATA_DISTANCE) Then
                                        End If
                                        myVWFeature.PCDFeatCmd.Evaluate()
                                        myVWFeature.PCDCmd.ReDraw()
                                End Select
                            End If
                        Next
                    End If
                End If

                'Update Dimension Nominal Value
                With myVWFeature

                    ' Every location dimension linked to the feature that has a D location gets
                    ' the new size as its nominal; X is used because all components are equal.
                    For Each dim_D_Loc In .ChangeManagerLocationDimensionCommands
                        If Not dim_D_Loc.DIMENSION_D_LOCATION Is Nothing Then
                            dim_D_Loc.DIMENSION_D_LOCATION.NOMINAL = wPCDPointData.X
                        End If
                    Next

                End With

                ' Passes the written point data to the feature's change manager; this must happen
                ' before the wrapper is released below.
                myCM_FeatCmds.UpdateVar1(wPCDPointData)

                'Reset Changed Boolean value
                VM_CSVFeature.IsChangeOn_VAR1 = False

                'Release COM Object
                wPCDPointData.FinalReleasePointDataComObject()

            End If
            ' Also reached when no change is pending, so an unchanged VAR1 counts as a successful
            ' update.
            UpdateOperationDone = True
        Catch ex As Exception
            ' Releases the wrapper on the failure path; the flag is not reset, so the same change
            ' is attempted again on a later call.
            If wPCDPointData IsNot Nothing Then wPCDPointData.FinalReleasePointDataComObject()
            ' The exception is shown to the user instead of being rethrown, so callers only see
            ' the False return value.
            PresenterServices.DialogService.ShowError(ex.Message, strMethodName)
        End Try
        Return UpdateOperationDone
    End Function
#End Region

#Region "Update_VAR2(ref VM_CSVFeature As ViewModel_CSVFeature, cmdFeature As the Update of Update_VAR2 object) As UpdateOperationDone"
    ''' <summary>
    ''' Same flow as Update_VAR1, but VAR2 is written as a length, no standard-part diameter is
    ''' applied, and laser features get no separate treatment.
    ''' </summary>
    Private Function Update_VAR2(ByRef VM_CSVFeature As ViewModel.ViewModel_CSVFeature, cmdFeature As PCDLRN.Command) As Boolean

        Dim strMethodName As String = $"{ConstClassName} - {NameOf(Update_VAR2)}"
        Dim bRetValue As Boolean = False
        Dim wPCDPointData As Common.PCDWrapper.ClsPCDPointDataWrapper = Nothing
        Try
            Dim myVWFeature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature = VM_CSVFeature.VWFeature
            Dim myCM_VWFeatureInPCD As Common.ProcessINSFile.ProcessINSFile.ChangeManager_VWFeatureInPCD = myVWFeature.CM_VWFeatureInPCD
            Dim myCM_VWFeatureCmds As Collection(Of ProcessINSFile.ChangeManager_Command) = myCM_VWFeatureInPCD.CM_VWFeatureCommands
            Dim myCM_FeatCmds As Common.ProcessINSFile.ProcessINSFile.ChangeManager_FeatCmds = myCM_VWFeatureInPCD.CM_FeatCmds
            Dim cmds As PCDLRN.Commands = cmdFeature.Parent
            ' Wrapped command of the feature, fetched next to the other change-manager references.
            Dim wPCMLSF_Cmd As PCDLRN.Command = myVWFeature.WPCDCmd

            'Change the value VAR2 for PCD
            If VM_CSVFeature.IsChangeOn_VAR2 AndAlso Not String.IsNullOrWhiteSpace(VM_CSVFeature.Var2) AndAlso Not Nothing Is VM_CSVFeature.Var2 Then
                wPCDPointData = New Common.PCDWrapper.ClsPCDPointDataWrapper
                ' The text is converted once per component; a non-numeric Var2 throws here and is
                ' reported by the Catch block.
                wPCDPointData.XYZ(CDbl(VM_CSVFeature.Var2), CDbl(VM_CSVFeature.Var2), CDbl(VM_CSVFeature.Var2))

                'Insert the points in PCD
                With myVWFeature.WPCDFeatCmd
                    ' A missing wrapped feature command exits with bRetValue still False and
                    ' leaves IsChangeOn_VAR2 set.
                    If .IsNothing Then
                        wPCDPointData.FinalReleasePointDataComObject()
                        Exit Function
                    End If
                    If Not .PutData(wPCDPointData, PCDLRN.FDATA_TYPES.FDATA_LENGTH, PCDLRN.FDATA_DATASET.FD_NOMINAL) Then
                        Throw New InvalidOperationException($"{strMethodName}: the nominal length could not be written.")
                    End If
                End With

                ' For a measured (DCC) feature the length goes into the nominal dataset; other
                ' feature types fall through to the constructed-circle handling.
                If myVWFeature.PCDCmd.IsDCCFeature Then
                    'Insert the points in PCD
                    With myVWFeature.PCDFeatCmd
                        If Not .PutData(wPCDPointData, PCDLRN.FDATA_TYPES.FDATA_LENGTH, PCDLRN.FDATA_DATASET.FD_NOMINAL) Then
                        End If
                    End With
                Else
                    If myVWFeature.PCDCmd.IsConstructedFeature Then
                        If myVWFeature.PCDCmd.Type = PCDLRN.OBTYPE.obCIRCLE Then
                            ' Each line or point target among the first two of a constructed
                            ' circle gets the length, and the circle is rewritten, evaluated and
                            ' redrawn after each one.
                            For intargIndex As Integer = 1 To 2
                                Dim targSName As String = myVWFeature.PCDCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FTYPE_TARGET, intargIndex)
                                Dim targCmd As PCDLRN.Command = cmds.Item(targSName)
                                If Not targCmd Is Nothing Then
                                    Select Case targCmd.Type
                                        Case PCDLRN.OBTYPE.obLINE, PCDLRN.OBTYPE.obPOINT
                                            ' Here targets receive the length as a nominal,
                                            ' as Update_VAR1 writes the size.
                                            If Not targCmd.FeatureCommand.PutData(wPCDPointData, PCDLRN.FDATA_TYPES.FDATA_LENGTH, PCDLRN.FDATA_DATASET.FD_NOMINAL) Then
                                            End If
                                            targCmd.ReDraw()
                                            If Not myVWFeature.PCDFeatCmd.PutData(wPCDPointData, PCDLRN.FDATA_TYPES.FDATA_LENGTH) Then
                                            End If
                                            myVWFeature.PCDFeatCmd.Evaluate()
                                            myVWFeature.PCDCmd.ReDraw()
                                    End Select
                                End If
                            Next
                        End If
                    End If
                End If

                'Update Dimension Nominal Value
                With myVWFeature

                    ' Only the L location of each linked location dimension is updated; the D
                    ' location belongs to the VAR1 path.
                    For Each dim_D_Loc In .ChangeManagerLocationDimensionCommands
                        If Not dim_D_Loc.DIMENSION_L_LOCATION Is Nothing Then
                            dim_D_Loc.DIMENSION_L_LOCATION.NOMINAL = wPCDPointData.X
                        End If
                    Next

                End With

                'Reset Changed Boolean value
                VM_CSVFeature.IsChangeOn_VAR2 = False

                'Release COM Object
                wPCDPointData.FinalReleasePointDataComObject()

                ' Success is set only after the flag reset and the COM release, so any exception
                ' before this point leaves the result False.
                bRetValue = True
            Else
                ' No pending change, or an empty value, is treated as success without touching
                ' PCDLRN.
                bRetValue = True
            End If
        Catch ex As Exception
            ' Releases the wrapper only if it was created before the failure.
            If wPCDPointData IsNot Nothing Then wPCDPointData.FinalReleasePointDataComObject()
            PresenterServices.DialogService.ShowError(ex.Message, strMethodName)
        End Try
        Return bRetValue
    End Function
#End Region

#Region "i_Update_Vector"

#End Region

#Region "i_Update_MoveXYZ"



#End Region

    ''' <summary>
    '''  Sub New, Constructor Base Class 
    ''' </summary>
    ''' <param name="_CSVFeaturesPresenter"> Presenter class of View CSV Feature</param>
    Public Sub New(_CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)
        ' Caption for the error dialog if any part of construction fails.
        Dim strMethodName As String = $"{ConstClassName} - Sub New()"

        ' Exceptions are shown instead of thrown, so a failure here can leave the object only
        ' partly set up while the caller still receives an instance.
        Try
            ' Stored first because the PCD check below reads VM_PCD through this field.
            CSVFeaturesPresenter = _CSVFeaturesPresenter

            'Create the module compare INS  with the PCD File
            CompareModule = New ClsCompareModule(_CSVFeaturesPresenter)

            ' Uses a shared, already compiled regex instance instead of building a new one for
            ' each object.
            regexLanromexID = Common.ProcessThePPCommands.SharedRegex.SharedCompiledRegex.RegexLanromexFeature

            ' The point-data wrappers are created only when a PCD application object is available;
            ' otherwise these fields are not set here.
            If Not CSVFeaturesPresenter.VM_PCD.PCD Is Nothing Then

                'Instanciate point data
                i_Update_TheoXYZ = New ClsPCDPointDataWrapper
                ' Each field gets its own wrapper, so the update routines can fill target, vector,
                ' offset and CAD points independently.
                i_Update_TargXYZ = New ClsPCDPointDataWrapper
                i_Update_TheoIJK = New ClsPCDPointDataWrapper
                i_Update_RprtIJK = New ClsPCDPointDataWrapper
                i_Update_Vector = New ClsPCDPointDataWrapper
                i_Update_Offset = New ClsPCDPointDataWrapper
                THEO_SLOT_VECTOR = New ClsPCDPointDataWrapper
                ReportVector = New ClsPCDPointDataWrapper
                i_CAD_TheoXYZ = New ClsPCDPointDataWrapper
                i_CAD_TargXYZ = New ClsPCDPointDataWrapper
                i_Update_MoveXYZ = New ClsPCDPointDataWrapper

            End If

        Catch ex As Exception
            ' Reports construction errors under the constructor's name.
            PresenterServices.DialogService.ShowError(ex.Message, strMethodName)
        End Try
    End Sub

End Class
