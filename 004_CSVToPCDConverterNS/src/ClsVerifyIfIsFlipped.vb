' Checks one feature view model against the part program in the PCDLRN application and measures
' how long each stage takes. The constructor walks the Parent chain from a Commands collection up
' to the part program, the part program collection and the application, and keeps those handles.
' Each check stores the current presenters in instance fields. It then passes the presenter and
' this instance to ClsVerify, whose IsWrittenFlipped does the flip detection, and afterwards
' reconciles the presence flags. Calls overwrite the same fields, so a single instance holds the
' state of only one feature check at a time.
Imports System.Windows
Imports Common.Localization
Imports Common.MeasuredFeatures
Imports Common.PCDCommandsMVVM
Imports Common.PCDWrapperPresenter
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib

Imports PCDLRN

Imports CSVConverter.Common.Enumerables_DataAccess

Imports CSVToPCDConverter_NS.View
Imports CSVToPCDConverter_NS.ViewModel


Public Class ClsVerifyIfIsFlipped
    ''' <summary>
    ''' Overwritten at the start of each public method and holds the feature that is currently being
    ''' checked.
    ''' </summary>
    Dim FeatOrOprPresenter As ViewModel_FeatureAndOperation
    ''' <summary>
    ''' Set by the constructor, then replaced in Sub_Verify_IfFeatureIsFlipped by the presenter's
    ''' own VM_CSVFeatures, so the constructor value only counts until the first such call.
    ''' </summary>
    Dim CSVFeaturesPresenter As ViewModel_CSVFeatures

#Region "PROPERTIES"

    Private m_Cmds As Commands
    Public ReadOnly Property Cmds As Commands
        Get
            Return m_Cmds
        End Get
    End Property

    Private _PP As PartProgram
    Public ReadOnly Property PP As PartProgram
        Get
            Return _PP
        End Get
    End Property

    Public ReadOnly Property PPs As PartPrograms
        Get
            Return _PPs
        End Get
    End Property

    Private _PPs As PartPrograms

    Public ReadOnly Property Pcd As PCDLRN.Application
        Get
            Return _Pcd
        End Get
    End Property
    Private _Pcd As PCDLRN.Application

#End Region

#Region "CONSTRUCTOR"
    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures, ByVal _cmds As Commands)
        ' Cmds is stored before the Parent chain is walked. If a Parent lookup throws, the message
        ' box shows the error and PP, PPs or Pcd stay Nothing. If _cmds is Nothing, every field
        ' stays empty and Sub_Verify_IfFeatureIsFlipped returns at once.
        Dim strMethodeName As String = $"{ NameOf(ClsVerifyIfIsFlipped)} - Sub New()"

        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            m_Cmds = _cmds
            _PP = Cmds.Parent
            _PPs = PP.Parent
            _Pcd = PPs.Parent
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub
#End Region

	''' <summary>
	''' Verifies whether a given feature is flipped during a specific pass.
	''' </summary>
	''' <remarks>
	''' This method is critical for processing flipped features in multi-pass measurement routines. It ensures 
	''' that features are correctly identified and translated during each pass, maintaining consistency in the part 
	''' program.
	''' </remarks>
	''' <param name="_FeatOrOprPresenter">The feature or operation to be verified.</param>
	''' <returns>outputStatistics (elapsed milliseconds) : 
	''' 1_WrapperClassElapsedTime,
	''' 2_FlipDetectionElapsedTime,
	''' 3_InitialWrapper (status reset),
	''' 4a_FindByUniqueID (Step2_FindFeatureInPPs),
	''' 3b_CreateInitialWrapper (Step3_CreateInitialWrapper),
	''' 4b_findByIndex (Step4a_WrapperReuse),
	''' 4c_IsAlreadyPresentInPP (Step4b_FindByUniqueID),
	''' 5a_RefDimCmdItemText (Step4c_CSVPreparation),
	''' 5b_NominalPositionVector (Step5_VectorCalculation),
	''' 9_Step3VerifyFlip (Step6_VerifyIfVectorIsFlipped),
	''' followed by the wrapper count and the per-file step timings.
	''' </returns>
	Public Function Sub_Verify_IfFeatureIsFlipped(ByVal _FeatOrOprPresenter As ViewModel_FeatureAndOperation) As (Long, Long, Long, Long, Long, Long, Long, (Long, Long, Long, Integer, Long, Long, Long, (Long, Long, Long, Long, Long)))

		Dim strMethodeName As String = $"{ NameOf(ClsVerifyIfIsFlipped)} - { NameOf(Sub_Verify_IfFeatureIsFlipped)}"
        ' One stopwatch is restarted for each timed stage. ElapsedMilliseconds truncates, so a
        ' stage shorter than one millisecond reports 0.
        Dim s As Stopwatch = New Stopwatch()

        Dim outputStatistics_1_WrapperClassElapsedTime As Long = 0
        Dim outputStatistics_2_FlipDetectionElapsedTime As Long = 0
        Dim outputStatistics_3_initialWrapper As Long = 0
        Dim outputStatistics_3b_createInitialWrapper As Long = 0
        Dim outputStatistics_4a_findByUniqueID As Long = 0
        Dim outputStatistics_4b_findByIndex As Long = 0
        Dim outputStatistics_4c_IsAlreadyPresentInPP As Long = 0
        Dim outputStatistics_5a_RefDimCmdItemText As Long = 0
        Dim outputStatistics_5b_NominalPositionVector As Long = 0
        Dim outputStatistics_6a_BuildFeatureVector As Long = 0
        Dim outputStatistics_6b_NominalOrientationVector1Step As Long = 0
        Dim outputStatistics_6c_Step2GetVectorPoint As Long = 0
        Dim outputStatistics_6d_Step3GetVectorRoutine As Long = 0
        Dim outputStatistics_7_BuildNominalNormalVector_Step2ResolveParent As Long = 0
        Dim outputStatistics_8_Step2ComputeVectors As Long = 0
        Dim outputStatistics_9_Step3VerifyFlip As Long = 0

		' The count and these per-file timings come only from ClsVerify.LastOperationTiming, and
		' they stay 0 when that object is Nothing.
		Dim outputStatistics_PF_wrapIterCount As Integer = 0
		Dim outputStatistics_PF_step3a_UidPCDCmd As Long = 0
		Dim outputStatistics_PF_step3b_IndexInPP As Long = 0
		Dim outputStatistics_PF_step3c_UpdateIsPresent As Long = 0
		Dim outputStatistics_PF_step3d_VWFeature As Long = 0
		Dim outputStatistics_PF_step5a_CheckPOComment As Long = 0
		Dim outputStatistics_PF_step5b_ReadTheoVector As Long = 0
		Dim outputStatistics_PF_step6a_VerifyFlip As Long = 0
		Dim outputStatistics_PF_step6b_FindIsFlippedLabel As Long = 0

        Try

            ' Exit Function skips the Return below, so the caller gets the default tuple with
            ' every timing and the count at zero, and IsVerified is not set.
            If Cmds Is Nothing Then Exit Function

            CSVFeaturesPresenter = _FeatOrOprPresenter.VM_CSVFeatures
            FeatOrOprPresenter = _FeatOrOprPresenter

            s.Restart()
			'1  - initialWrapper
			
            Dim CSVFeature As ProcessINSFile.ClsCSVFeature = FeatOrOprPresenter.FeatureOrOperation.GetCSVFeature

            If CSVFeature IsNot Nothing Then
                ' The write mode is looked up by the CSV feature's measurement strategy name. When
                ' no ESF list is loaded, IsWrittenAs keeps its earlier value.
                If CSVFeaturesPresenter.VM_AvailableESFsTactileAndOptical IsNot Nothing Then FeatOrOprPresenter.IsWrittenAs = CSVFeaturesPresenter.VM_AvailableESFsTactileAndOptical. _
                    GetWriteMode(CSVFeature.GetMessStrategyName)

                Dim theoVector As String = String.Empty

                ' Passes the CSV setting for unconditioned XYZ output on to the feature's
                ' tolerance object, if it has one.
                If CSVFeature.TOL IsNot Nothing Then CSVFeature.TOL.IsXYZOutputUnconditioned = _
                    CSVFeaturesPresenter.VM_CSVSettings.IsXYZOutputUnconditioned
            End If
            s.Stop()
            outputStatistics_1_WrapperClassElapsedTime = s.ElapsedMilliseconds

            ' Both flags are read before flip detection, so that the step after it can tell
            ' whether detection cleared a presence that existed before.
            Dim isAlreadyPresentInMatchCodePP As Boolean = FeatOrOprPresenter.IsAlreadyPresentInPP
            Dim isVectorPointAlreadyPresentInPP As Boolean = FeatOrOprPresenter.IsVectorPointAlreadyPresentInPP

            '2  - flip detection
            s.Restart()
			' ClsVerify receives this instance as well as the presenter, so the public Cmds, PP,
			' PPs and Pcd handles are reachable from it.
			Dim clsVerifyFlip As New ClsVerify(_FeatOrOprPresenter, Me)

            clsVerifyFlip.IsWrittenFlipped()
            s.Stop()
            outputStatistics_2_FlipDetectionElapsedTime = s.ElapsedMilliseconds

            'Capture granular timing if available
            If clsVerifyFlip.LastOperationTiming IsNot Nothing Then
                ' The timing names do not follow the local names. For example,
                ' Step2_FindFeatureInPPs goes into the fourth element of the returned tuple, and
                ' Step4a_WrapperReuse into the sixth.
                outputStatistics_4a_findByUniqueID = clsVerifyFlip.LastOperationTiming.Step2_FindFeatureInPPs
                outputStatistics_3b_createInitialWrapper = clsVerifyFlip.LastOperationTiming.Step3_CreateInitialWrapper
                outputStatistics_4b_findByIndex = clsVerifyFlip.LastOperationTiming.Step4a_WrapperReuse
                outputStatistics_4c_IsAlreadyPresentInPP = clsVerifyFlip.LastOperationTiming.Step4b_FindByUniqueID
                outputStatistics_5a_RefDimCmdItemText = clsVerifyFlip.LastOperationTiming.Step4c_CSVPreparation
                outputStatistics_5b_NominalPositionVector = clsVerifyFlip.LastOperationTiming.Step5_VectorCalculation
                outputStatistics_9_Step3VerifyFlip = clsVerifyFlip.LastOperationTiming.Step6_VerifyIfVectorIsFlipped

                outputStatistics_PF_wrapIterCount = clsVerifyFlip.LastOperationTiming.WrapperCount
                outputStatistics_PF_step3a_UidPCDCmd = clsVerifyFlip.LastOperationTiming.Step3a_UidPCDCmd
                outputStatistics_PF_step3b_IndexInPP = clsVerifyFlip.LastOperationTiming.Step3b_IndexInPP
                outputStatistics_PF_step3c_UpdateIsPresent = clsVerifyFlip.LastOperationTiming.Step3c_UpdateIsPresentStatus
                outputStatistics_PF_step3d_VWFeature = clsVerifyFlip.LastOperationTiming.Step3d_VWFeature
                outputStatistics_PF_step5a_CheckPOComment = clsVerifyFlip.LastOperationTiming.Step5a_CheckPOComment
                outputStatistics_PF_step5b_ReadTheoVector = clsVerifyFlip.LastOperationTiming.Step5b_ReadTheoVector
                outputStatistics_PF_step6a_VerifyFlip = clsVerifyFlip.LastOperationTiming.Step6a_VerifyFlip
                outputStatistics_PF_step6b_FindIsFlippedLabel = clsVerifyFlip.LastOperationTiming.Step6b_FindIsFlippedLabel
            End If

			' >>> Does my feature have already been translated in the PP? <<<
			s.Restart()
			
            ' Runs only if the feature was present before detection. Example: IsAlreadyPresentInPP
            ' was True and both flags are False after IsWrittenFlipped, so the routine and change
            ' status are reset. If either flag is still True, nothing changes.
            If isAlreadyPresentInMatchCodePP OrElse isVectorPointAlreadyPresentInPP Then

                If Not FeatOrOprPresenter.IsAlreadyPresentInPP AndAlso Not FeatOrOprPresenter.IsVectorPointAlreadyPresentInPP Then
                    FeatOrOprPresenter.ResetFeatureInRoutineStatus()
                    FeatOrOprPresenter.ResetChangeStatus()
                End If
            End If
            ' This stage's time goes into the third tuple element, even though the stage runs
            ' last.
            s.Stop()
            outputStatistics_3_initialWrapper = s.ElapsedMilliseconds

            ' Reached only without an exception. After an exception the method still returns the
            ' timings gathered up to that point.
            FeatOrOprPresenter.IsVerified = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        ' The eighth element is itself a tuple of eight, and its eighth element is a tuple of
        ' five. So the wrapper count is Item8.Item4 and the label search time is
        ' Item8.Item8.Item5.
        Return (outputStatistics_1_WrapperClassElapsedTime, outputStatistics_2_FlipDetectionElapsedTime, outputStatistics_3_initialWrapper, outputStatistics_4a_findByUniqueID, outputStatistics_3b_createInitialWrapper, outputStatistics_4b_findByIndex, outputStatistics_4c_IsAlreadyPresentInPP, (outputStatistics_5a_RefDimCmdItemText, outputStatistics_5b_NominalPositionVector, outputStatistics_9_Step3VerifyFlip, _
                outputStatistics_PF_wrapIterCount, _
                outputStatistics_PF_step3a_UidPCDCmd, _
                outputStatistics_PF_step3b_IndexInPP, _
                outputStatistics_PF_step3c_UpdateIsPresent, _
                (outputStatistics_PF_step3d_VWFeature, outputStatistics_PF_step5a_CheckPOComment, outputStatistics_PF_step5b_ReadTheoVector, outputStatistics_PF_step6a_VerifyFlip, outputStatistics_PF_step6b_FindIsFlippedLabel)))
	End Function

	''' <summary>
	''' Resets the status flags of a feature and verifies whether it is written flipped in the Part Program (PP).
	''' </summary>
	''' <param name="VM_FeatureAndOPR">The feature object to be verified.</param>
	Public Sub IsFeatureFlipped(ByRef VM_FeatureAndOPR As ViewModel_FeatureAndOperation)

        Dim strMethodeName As String = $"{ NameOf(ClsVerifyIfIsFlipped)} - { NameOf(IsFeatureFlipped)}"

        Try

            FeatOrOprPresenter = VM_FeatureAndOPR

			' Unlike Sub_Verify_IfFeatureIsFlipped, every presence and change flag is cleared
			' before ClsVerify runs, so the flags left afterwards come from this run alone. No
			' timing is collected, and CSVFeaturesPresenter and IsVerified are left as they were.
			FeatOrOprPresenter.IsAlreadyPresentInPP = False
			FeatOrOprPresenter.IsVectorPointAlreadyPresentInPP = False
			FeatOrOprPresenter.IsFoundInPPButNotPresentInCSVList = False
			FeatOrOprPresenter.IsMarkedToReplaceWithATKFeature = False
			FeatOrOprPresenter.IsChangeFeature = False
			FeatOrOprPresenter.IsExChangeNormteil = False
            FeatOrOprPresenter.IsPCDAutoFeatureByUser = False
			FeatOrOprPresenter.IsNotChangeManagementSupported = False

			' Same detection call as the timed method. No before-and-after comparison follows, so
			' ResetFeatureInRoutineStatus and ResetChangeStatus are never called here.
			Dim clsVerifyFlip As New ClsVerify(VM_FeatureAndOPR, Me)
			clsVerifyFlip.IsWrittenFlipped()

		Catch ex As Exception
            ' Errors end in a message box and are not rethrown, so the caller cannot tell a failed
            ' check from a finished one.
            CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

	End Sub

End Class
