' Determines, for one feature or operation view model, where its command already sits in the
' wrapped programs (as the feature itself, a PO vector point or a _PO_N point) and whether the
' written vector is flipped against the CSV definition, recording per-step Stopwatch timings in
' LastOperationTiming. IsWrittenFlipped drives this through numbered steps that write their
' findings into the presenter, and the private readers supply the theoretical vector it compares.
' The shared members classify change-management update cases, detect _S/_E label pairs, check the
' iterative alignment loop and collect alignment features and RPS comments into the shared
' AlignmentFeaturesFromMR, which GetAlignmentStatus replaces with its argument. Option Compare
' Text makes the =, <> and Select Case string tests here case-insensitive, while String.Equals,
' Contains and IndexOf keep their own rules.
Option Compare Text

Imports System.Text.RegularExpressions
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Math.WAI
Imports Common.MTObservableCollection
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.Presentation
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.WpfCustomControlLib
Imports System.Windows

''' <summary>
''' Instance members work on the one presenter and collaborator given to the constructor; every
''' Shared member takes its inputs as parameters and reads no instance field, so it can be called
''' without an instance.
''' </summary>
Public Class ClsVerify

    ''' <summary>
    ''' Prefix for the MethodName strings that title every warning message box raised from this
    ''' class.
    ''' </summary>
    Private Const ConstClassName As String = NameOf(ClsVerify)
    ''' <summary>
    ''' Source of the feature ID, the CSV data and the flags that IsWrittenFlipped reads and
    ''' overwrites; set only in the constructor.
    ''' </summary>
    Private ReadOnly FeatureAndOprPresenter As ViewModel_FeatureAndOperation
    ''' <summary>
    ''' Supplies the command list and the other PCDLRN handles through the forwarding properties
    ''' below, so its state at call time decides which commands IsWrittenFlipped searches.
    ''' </summary>
    Private ReadOnly VerifyIfIsFlipped As ClsVerifyIfIsFlipped
    ''' <summary>
    ''' Taken from the presenter's VM_CSVFeatures once at construction; a later swap of that
    ''' property on the presenter is not seen here. Gives the company setting and the WrappedPPs
    ''' searched in each step.
    ''' </summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

    ' Performance timing for IsWrittenFlipped breakdown
    Public Class IsWrittenFlippedTiming
        ''' <summary>
        ''' Each property holds the elapsed time of one step of the last IsWrittenFlipped call; a
        ''' step that an early return skips keeps its default of zero.
        ''' </summary>
        Public Property Step1_IDPreparation As Long
        Public Property Step2_FindFeatureInPPs As Long
        Public Property Step3_CreateInitialWrapper As Long
        ''' <summary>
        ''' Step3a to Step3d are filled from Stopwatch.ElapsedTicks, not milliseconds, so they must
        ''' be divided by Stopwatch.Frequency before being compared with the other steps.
        ''' </summary>
        Public Property Step3a_UidPCDCmd As Long
        Public Property Step3b_IndexInPP As Long
        Public Property Step3c_UpdateIsPresentStatus As Long
        Public Property Step3d_VWFeature As Long
        Public Property Step4a_WrapperReuse As Long
        Public Property Step4b_FindByUniqueID As Long
        Public Property Step4c_CSVPreparation As Long
        Public Property Step5_VectorCalculation As Long
        Public Property Step5a_CheckPOComment As Long
        Public Property Step5b_ReadTheoVector As Long
        Public Property Step6_VerifyIfVectorIsFlipped As Long
        Public Property Step6a_VerifyFlip As Long
        Public Property Step6b_FindIsFlippedLabel As Long
        ''' <summary>
        ''' Set only on the normal end of IsWrittenFlipped or through FinalizeStep4cTiming; the
        ''' return inside Step 5 and the exception path leave it at zero.
        ''' </summary>
        Public Property Total As Long
        ''' <summary>
        ''' Counts wrapper hits of Steps 3 and 4a: one for a find in Step 3 and one more when Step
        ''' 4a reuses the feature wrapper, so it is 0, 1 or 2.
        ''' </summary>
        Public Property WrapperCount As Integer
    End Class

    ' Timing of the last IsWrittenFlipped run
    Public Property LastOperationTiming As IsWrittenFlippedTiming

    ''' <summary>
    ''' One instance shared by all ClsVerify objects and callers; GetAlignmentStatus replaces it
    ''' with the object passed to it, after which both names refer to the same collections.
    ''' </summary>
    Public Shared Property AlignmentFeaturesFromMR As ClsAlignmentFeaturesFromMeasurementRoutine = New ClsAlignmentFeaturesFromMeasurementRoutine

    ''' <summary>
    ''' Stores the presenter, its VM_CSVFeatures and the collaborator; the ByRef parameter is only
    ''' read. If the presenter is Nothing, reading VM_CSVFeatures throws, the warning box is shown
    ''' and the ReadOnly fields after it stay Nothing, so later calls fail inside their own
    ''' handlers.
    ''' </summary>
    Public Sub New(ByRef _FeatureAndOprPresenter As ViewModel_FeatureAndOperation, _VerifyIfIsFlipped As ClsVerifyIfIsFlipped)
        Dim MethodName As String = $"{ConstClassName} - Sub New()"

        Try
            FeatureAndOprPresenter = _FeatureAndOprPresenter
            CSVFeaturesPresenter = FeatureAndOprPresenter.VM_CSVFeatures
            VerifyIfIsFlipped = _VerifyIfIsFlipped
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Cmds and the three properties after it re-read the collaborator on every access instead of
    ''' caching, so a changed value in the collaborator is seen by the next read.
    ''' </summary>
    Private ReadOnly Property Cmds As PCDLRN.Commands
        Get
            Return VerifyIfIsFlipped.Cmds
        End Get
    End Property

    Private ReadOnly Property PP As PCDLRN.PartProgram
        Get
            Return VerifyIfIsFlipped.PP
        End Get
    End Property

    Private ReadOnly Property PPs As PCDLRN.PartPrograms
        Get
            Return VerifyIfIsFlipped.PPs
        End Get
    End Property

    Private ReadOnly Property Pcd As PCDLRN.Application
        Get
            Return VerifyIfIsFlipped.Pcd
        End Get
    End Property

    ''' <summary>
    ''' Locates the presenter's command in the wrapped programs, records what it found on the
    ''' presenter and returns IsMarkedForFlipVector. It returns False without a flip verdict for
    ''' DMIS features, DIST operations under the Case Else company settings, the company case that
    ''' stops after Step 4c and VA/VB/VC items; an exception shows a warning and also returns False.
    ''' Presenter flags such as IsAlreadyPresentInPP, IndexInPP and UidPOVektorPunkt are changed
    ''' even on these early returns.
    ''' </summary>
    Public Function IsWrittenFlipped() As Boolean
        Dim MethodName As String = $"{ConstClassName} - {NameOf(IsWrittenFlipped)}"

        ' Initialize timing object (accessible via LastOperationTiming)
        LastOperationTiming = New IsWrittenFlippedTiming()
        ' swTotal spans the whole call; swStep is restarted for each numbered step and its
        ' milliseconds are copied into LastOperationTiming after the step.
        Dim swTotal As Stopwatch = New Stopwatch()
        Dim swStep As Stopwatch = New Stopwatch()

        swTotal.Start()

        Try
            ' Cmds is read again in nearly every later step, so a missing command list is turned
            ' into an exception here; the handler shows it and the method returns False with only
            ' the timing object created.
            If Cmds Is Nothing Then
                Throw New Exception("Cmds Is Nothing")
            End If

            ' Filled only in Step 5; when no reader writes it, Verify_IfVectorIsFlipped receives
            ' the components a new Vektor3 starts with.
            Dim Vektor As New Vektor3

            ' STEP 1: ID PREPARATION
            swStep.Restart()
            ' Search key for Step 2; the DIST branch below may replace it with the ID of an
            ' existing dimension command so that Step 2 finds that command instead of the feature.
            Dim commandID As String = FeatureAndOprPresenter.ID
            ' The PO point is searched under the names its writers give it: first the company's
            ' name for it ("_A12" for ID "A12" for MBG, BMWIpp, MBGIpp, Mercedes and BMWFupa, else
            ' "A12_PO"), then "A12_PO", then the setting point "A12_PO_N" for every company.
            Dim sPOVektorpunkt As String = Common.PCDWrapper.SharedClasses.ClsGiveMe.PO_PointIDBasedOnCompanyName(CSVFeaturesPresenter.VM_CSVSettings.Firma, FeatureAndOprPresenter.ID, False)
            ' A hit on this name is the only path here that sets IsNebenRPS and checks membership
            ' in the WKS alignment loop.
            Dim sPOVektorpunkt_N As String = FeatureAndOprPresenter.ID & "_PO_N"
            ' True once Step 3 finds a PO or _PO_N point; it stops Step 4a from treating that
            ' point as the feature command.
            Dim IsPOVektorpunktAlreadyPresent As Boolean = False
            ' Remembers presence established without a wrapper (the DIST label checks or the
            ' unique-ID lookup in Step 4b), so the reset after Step 6 does not clear
            ' IsAlreadyPresentInPP.
            Dim IsPresentWithoutWrapper As Boolean = False
            ' Ends up holding whichever command Step 3 found last: the feature itself, its PO
            ' point or its _PO_N point; later steps read the vector and the file info from it.
            Dim WrappedCmd As ClsCommandWrapper

            ' Only the two Ipp company settings listed get the distance-dimension check; every
            ' other setting leaves commandID as the plain ID.
            Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                Case ENUM_COMPANIES.BMWIpp, ENUM_COMPANIES.MBGIpp
                    ' Items without VM_CSV skip the check, so the Select Case below never
                    ' dereferences a missing CSV view model.
                    If FeatureAndOprPresenter.VM_CSV Is Nothing = False Then
                        ' Under Option Compare Text this Select Case matches "DIST" and "DIST-C"
                        ' in any letter case.
                        Select Case FeatureAndOprPresenter.VM_CSV.CSVFeature.CSVFeatureType
                            Case "DIST", "DIST-C"
                                ' verify if feature is already created in a PP
                                ' as Ipp distance type dimension feature with Normwert + tolerances
                                Dim IppDimensionCmd As PCDLRN.Command = Nothing

                                ' Check if the required dimension command is already present in PP
                                FeatureAndOprPresenter.IsAlreadyPresentInPP =
                                    ProcessINSFile.VerifyIf.IsDistanceDimensionWithBMWNamePresentInPP(Cmds, FeatureAndOprPresenter.VM_CSV.CSVFeature, IppDimensionCmd)
                                ' The found dimension command's ID is taken whenever the ByRef
                                ' result is set, regardless of the returned flag, so Step 2 then
                                ' searches the wrapped programs for that ID.
                                If IppDimensionCmd Is Nothing = False Then
                                    commandID = IppDimensionCmd.ID
                                End If

                                ' Fallback: a command under the presenter's Ipp feature label
                                ' counts as present only when the CSV item is defined without
                                ' tolerances; with tolerances the label alone is not enough. A
                                ' Nothing result from Cmds.Item is treated as absent.
                                If FeatureAndOprPresenter.IsAlreadyPresentInPP = False Then
                                    ' try again with 'FeatureLabel.Label_BWMIppFeature'
                                    Dim Norminalwert As PCDLRN.Command = Cmds.Item(FeatureAndOprPresenter.FeatureLabel.Label_BWMIppFeature)
                                    If Norminalwert Is Nothing = False Then
                                        If FeatureAndOprPresenter.VM_CSV.VM_BMWIppProperties.IsDefinedWithTolerances = False Then
                                            ' if Normwert is for NOMINAL VALUE 
                                            FeatureAndOprPresenter.IsAlreadyPresentInPP = True
                                        End If
                                    End If
                                End If
                                ' Copied so that a DIST item found this way keeps
                                ' IsAlreadyPresentInPP = True at the end even when Step 2 finds no
                                ' wrapper for it.
                                IsPresentWithoutWrapper = FeatureAndOprPresenter.IsAlreadyPresentInPP

                        End Select
                    End If
            End Select

            swStep.Stop()
            ' Milliseconds; the same ElapsedMilliseconds pattern is used for every numbered step.
            LastOperationTiming.Step1_IDPreparation = swStep.ElapsedMilliseconds

            ' STEP 2: FIND FEATURE IN PPs
            swStep.Restart()
            ' Searches every program held in WrappedPPs by commandID, not only the current Cmds,
            ' so a command in another wrapped program also counts as found.
            WrappedCmd = ClsGiveMe.FeatureWCmdFromWrappedCommands(CSVFeaturesPresenter.WrappedPPs, commandID)
            swStep.Stop()
            LastOperationTiming.Step2_FindFeatureInPPs = swStep.ElapsedMilliseconds

            ' STEP 3: CREATE INITIAL WRAPPER
            swStep.Restart()

            ' Reusable Stopwatch for inner timing operations
            Dim swInner As New Stopwatch()

            Dim wrapperCount As Integer = 0 ' Track number of wrapper objects used

            ' Feature found directly: the presenter gets the wrapper, its Uid and its index, and
            ' its present status is refreshed against WrappedPPs; each sub-step is timed
            ' separately in Stopwatch ticks.
            If WrappedCmd Is Nothing = False Then
                wrapperCount += 1
                swInner.Restart()
                FeatureAndOprPresenter.WrappedCmd = WrappedCmd
                FeatureAndOprPresenter.UidPCDCmd = WrappedCmd.Uid
                swInner.Stop()
                LastOperationTiming.Step3a_UidPCDCmd = swInner.ElapsedTicks

                ' get the Index of the Feature Command in PP
                swInner.Restart()
                FeatureAndOprPresenter.IndexInPP = WrappedCmd.IndexInPP
                swInner.Stop()
                LastOperationTiming.Step3b_IndexInPP = swInner.ElapsedTicks

                swInner.Restart()
                FeatureAndOprPresenter.UpdateIsPresentStatus(True, CSVFeaturesPresenter.WrappedPPs)
                swInner.Stop()
                LastOperationTiming.Step3c_UpdateIsPresentStatus = swInner.ElapsedTicks

                swInner.Restart()
                ' A VWFeature that already exists is kept even if it was built from a different
                ' wrapper; only a missing one is created from this wrapper.
                If FeatureAndOprPresenter.VWFeature Is Nothing Then
                    FeatureAndOprPresenter.VWFeature = New ClsVWFeature(WrappedCmd)
                End If
                swInner.Stop()
                LastOperationTiming.Step3d_VWFeature = swInner.ElapsedTicks

            Else
                ' we might have directly a POVektorPunkt command in PP
                WrappedCmd = ClsGiveMe.FeatureWCmdFromWrappedCommands(CSVFeaturesPresenter.WrappedPPs, sPOVektorpunkt)
                ' Retries with ID & "_PO" only when the company name differs from it. Example: ID
                ' "A12" with company name "_A12" searches "_A12", then "A12_PO". The <> is
                ' case-insensitive under Option Compare Text, so a name differing only in letter
                ' case is not searched twice.
                If WrappedCmd Is Nothing AndAlso sPOVektorpunkt <> FeatureAndOprPresenter.ID & "_PO" Then
                    WrappedCmd = ClsGiveMe.FeatureWCmdFromWrappedCommands(CSVFeaturesPresenter.WrappedPPs, FeatureAndOprPresenter.ID & "_PO")
                End If
                ' PO point found: flagged as vector point, and its Uid and index are stored; a
                ' missing Uid hits Debugger.Break and leaves UidPOVektorPunkt and IndexInPP as
                ' they were.
                If WrappedCmd Is Nothing = False Then
                    wrapperCount += 1
                    IsPOVektorpunktAlreadyPresent = True
                    FeatureAndOprPresenter.IsVectorPointAlreadyPresentInPP = True
                    Dim uidPOVektorPunkt As ClsUID = WrappedCmd.Uid
                    If uidPOVektorPunkt Is Nothing = False Then
                        FeatureAndOprPresenter.UidPOVektorPunkt = uidPOVektorPunkt
                        FeatureAndOprPresenter.IndexInPP = uidPOVektorPunkt.IndexInPP
                    Else
                        Debugger.Break()
                    End If

                    ' Kept so Step 4b can attach it to the rebuilt UidPOVektorPunkt.
                    FeatureAndOprPresenter.POPunktWrapped = WrappedCmd
                Else
                    ' "_PO_N" is searched only when neither the feature nor its PO point was found.
                    ' we might have directly a neben RPS POVektorPunktN command in PP
                    WrappedCmd = ClsGiveMe.FeatureWCmdFromWrappedCommands(CSVFeaturesPresenter.WrappedPPs, sPOVektorpunkt_N)
                    ' _PO_N point found: stored like a PO point, but the item is also marked
                    ' IsNebenRPS and checked for membership in the "WKS" alignment loop; this
                    ' method only ever sets IsNebenRPS to True, never clears it.
                    If WrappedCmd Is Nothing = False Then
                        wrapperCount += 1
                        IsPOVektorpunktAlreadyPresent = True
                        FeatureAndOprPresenter.IsVectorPointAlreadyPresentInPP = True
                        Dim uidPOVektorPunkt As ClsUID = WrappedCmd.Uid
                        If uidPOVektorPunkt Is Nothing = False Then
                            FeatureAndOprPresenter.UidPOVektorPunkt = uidPOVektorPunkt
                            FeatureAndOprPresenter.IndexInPP = uidPOVektorPunkt.IndexInPP
                        Else
                            Debugger.Break()
                        End If

                        FeatureAndOprPresenter.IsNebenRPS = True

                        ' does the Nachbar RPS command belong to the WKS Alignment loop in PCD
                        FeatureAndOprPresenter.IsNebenRPSInWKSAlignmentLoop = ProcessINSFile.VerifyIf.IsFeatureInAlignmentLoop(WrappedCmd.Command, "WKS")

                        FeatureAndOprPresenter.POPunktWrapped = WrappedCmd
                    End If
                End If
            End If
            swStep.Stop()
            ' Step 3 total in milliseconds, while its sub-steps above are in ticks.
            LastOperationTiming.Step3_CreateInitialWrapper = swStep.ElapsedMilliseconds

            ' STEP 4a: WRAPPER REUSE
            swStep.Restart()
            ' Runs only when the feature itself was found in Step 3, since a PO or _PO_N hit sets
            ' IsPOVektorpunktAlreadyPresent. It links the Uid back to the wrapper and loads file
            ' info from the full name of the program owning the command, which need not be the
            ' active one.
            If WrappedCmd Is Nothing = False AndAlso FeatureAndOprPresenter.UidPCDCmd Is Nothing = False AndAlso IsPOVektorpunktAlreadyPresent = False Then
                wrapperCount += 1
                FeatureAndOprPresenter.UidPCDCmd.WrappedCmd = WrappedCmd ' update the Uid of the PCDCmd with the new Wrapped cmd

                FeatureAndOprPresenter.FeatureCommandWrapped = WrappedCmd
                FeatureAndOprPresenter.VM_FileInfo_MeasurementRoutine = New ViewModel_FileInfo(WrappedCmd.Commands.Parent.FullName, CSVFeaturesPresenter)
                FeatureAndOprPresenter.FileInfoPP = FeatureAndOprPresenter.VM_FileInfo_MeasurementRoutine.FI
            End If
            swStep.Stop()
            LastOperationTiming.Step4a_WrapperReuse = swStep.ElapsedMilliseconds

            ' STEP 4b: FIND BY UNIQUE ID
            swStep.Restart()
            ' No wrapper in any program, but a Uid from an earlier run: its Hi/Lo pair is looked
            ' up in the current Cmds only, and a hit marks the item present without a wrapper.
            If WrappedCmd Is Nothing AndAlso FeatureAndOprPresenter.UidPCDCmd Is Nothing = False Then
                If Cmds.FindByUniqueID(FeatureAndOprPresenter.UidPCDCmd.Hi, FeatureAndOprPresenter.UidPCDCmd.Lo) Is Nothing = False Then
                    FeatureAndOprPresenter.IsAlreadyPresentInPP = True
                    IsPresentWithoutWrapper = True
                End If
            End If

            ' Rebuilds UidPOVektorPunkt from the found command against the current Cmds, replacing
            ' the Uid set in Step 3, and attaches POPunktWrapped to it; otherwise the presenter's
            ' vector-point Uid is cleared.
            If FeatureAndOprPresenter.IsVectorPointAlreadyPresentInPP AndAlso WrappedCmd Is Nothing = False Then
                FeatureAndOprPresenter.UidPOVektorPunkt = New ClsUID(WrappedCmd.Cmd, Cmds) With {
                    .WrappedCmd = FeatureAndOprPresenter.POPunktWrapped
                }
            Else
                FeatureAndOprPresenter.UidPOVektorPunkt = Nothing
            End If
            swStep.Stop()
            LastOperationTiming.Step4b_FindByUniqueID = swStep.ElapsedMilliseconds
            ' Recorded before Step 4c so the early returns that follow still report it.
            LastOperationTiming.WrapperCount = wrapperCount ' Number of wrappers used in Step 3 and 4

            ' ============================================================================
            ' STEP 4c: CSV FEATURE PREPARATION
            ' ============================================================================
            swStep.Restart()
            ' LocCSVFeature may be Nothing; OPR is Nothing unless the item is a CSV_OPR, and it
            ' later decides between the feature and the operation flip checks.
            Dim LocCSVFeature As ClsCSVFeature = FeatureAndOprPresenter.FeatureOrOperation.GetCSVFeature
            Dim OPR As CSV_OPR = TryCast(FeatureAndOprPresenter.FeatureOrOperation, CSV_OPR)

            If LocCSVFeature Is Nothing = False Then
                If LocCSVFeature.TOL Is Nothing = False Then
                    ' The tolerance takes the unconditioned-XYZ setting before any later
                    ' processing reads the CSV feature.
                    LocCSVFeature.TOL.IsXYZOutputUnconditioned = CSVFeaturesPresenter.VM_CSVSettings.IsXYZOutputUnconditioned
                End If
            End If

            ' Process only DMIS Probe Data - Feature
            If FeatureAndOprPresenter.VWFeature Is Nothing = False Then
                ' DMIS elements are handed to ClsProcessCmd.DMISFeature and never get a flip
                ' verdict; Step 5 and Step 6 timings stay zero.
                If FeatureAndOprPresenter.VWFeature.IsDMISElement = True Then
                    ClsProcessCmd.DMISFeature(FeatureAndOprPresenter)
                    ' Finalize timing for DMIS early return
                    FinalizeStep4cTiming(swStep, swTotal)
                    Return False
                End If
            End If

            ' First company switch: the listed settings do nothing here; for all others a DIST
            ' operation is verified against the distance commands and the method returns False.
            Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                Case ENUM_COMPANIES.BMW, ENUM_COMPANIES.BMWIpp
                Case ENUM_COMPANIES.MBGIpp

                Case Else
                    ' OperationType is compared case-insensitively under Option Compare Text.
                    If OPR Is Nothing = False AndAlso OPR.OperationType = "DIST" Then
                        ' The result overwrites whatever presence Steps 1 to 4b established.
                        FeatureAndOprPresenter.IsAlreadyPresentInPP = ClsCSVFeatures.Verify_IfCorrectDistanceCommandsExistsInPP(Cmds, OPR)
                        If FeatureAndOprPresenter.IsAlreadyPresentInPP AndAlso OPR.UidCollection.Count > 0 Then
                            ' Setting NOM command Uid
                            FeatureAndOprPresenter.UidPCDCmd = OPR.UidCollection.First
                            ' The first Uid of the collection is taken as the NOM command; its
                            ' index is set only if it resolves in the current Cmds, and an IndexOf
                            ' failure is swallowed, keeping the previous IndexInPP.
                            Dim NOMCmd As PCDLRN.Command = Cmds.FindByUniqueID(FeatureAndOprPresenter.UidPCDCmd.Hi, FeatureAndOprPresenter.UidPCDCmd.Lo)
                            If NOMCmd Is Nothing = False Then
                                Try
                                    FeatureAndOprPresenter.IndexInPP = Cmds.IndexOf(NOMCmd)
                                Catch
                                End Try
                            End If
                        End If

                        ' Finalize timing for OPR early return
                        FinalizeStep4cTiming(swStep, swTotal)
                        Return False
                    End If
            End Select
            ' ===================== DIMENSIONS ==================================================================================

            ' Changemanagement - for VA, VB, VC skip for selected feature
            Select Case CSVFeaturesPresenter.VM_CSVSettings.Firma
                ' The first Firma case always stops here, so for that setting IsWrittenFlipped
                ' never reaches the vector check; for every other setting VA/VB/VC items stop
                ' here.
                Case ENUM_COMPANIES.BMW
                    FinalizeStep4cTiming(swStep, swTotal)
                    Return False
                Case Else
                    If FeatureAndOprPresenter.IsVAorVBorVC Then
                        FinalizeStep4cTiming(swStep, swTotal)
                        Return False
                    End If
            End Select

            ' Normal end of Step 4c; the early returns above record the same values through
            ' FinalizeStep4cTiming.
            swStep.Stop()
            LastOperationTiming.Step4c_CSVPreparation = swStep.ElapsedMilliseconds

            ' ============================================================================
            ' STEP 5: VECTOR CALCULATION
            ' ============================================================================
            swStep.Restart()

            ' Steps 5 and 6a need a command to read a vector from. Without one, the result depends
            ' only on the label check below and otherwise keeps the presenter's previous
            ' IsMarkedForFlipVector.
            If WrappedCmd Is Nothing = False Then
                swInner.Restart()
                ' Runs before the vector read; it acts only when the vector-point flag is set and
                ' can only set the status view flag to True.
                CheckPOVektorpunktComment(WrappedCmd)
                swInner.Stop()
                LastOperationTiming.Step5a_CheckPOComment = swInner.ElapsedMilliseconds

                swInner.Restart()
                ' ES features carry their vector in toolkit data; all others take it from the
                ' feature wrapper with the sign rules of ReadTheoVectorFromRegularFeature.
                If ProcessINSFile.VerifyIf.IsESFeatureForVW(WrappedCmd) = True Then
                    ReadTheoVectorFromESFeature(WrappedCmd, LocCSVFeature, Vektor)
                Else
                    If FeatureAndOprPresenter.IsVAorVBorVC = True Then
                        ' Returns without stopping the stopwatches, so Step5, Step6 and Total stay
                        ' zero on this path.
                        Return False
                    Else
                        ReadTheoVectorFromRegularFeature(WrappedCmd, Vektor)
                    End If
                End If
                swInner.Stop()
                LastOperationTiming.Step5b_ReadTheoVector = swInner.ElapsedMilliseconds

                swStep.Stop()
                LastOperationTiming.Step5_VectorCalculation = swStep.ElapsedMilliseconds

                ' ============================================================================
                ' STEP 6: VERIFY IF VECTOR IS FLIPPED
                ' ============================================================================
                swStep.Restart()

                swInner.Restart()
                ' For a feature the flip is decided by its own CSV definition; for an operation
                ' the block below uses OPR.CSVFeature, and its assignment is the one kept.
                Dim myCSVfun As ClsCSVFeature = TryCast(FeatureAndOprPresenter.FeatureOrOperation, ClsCSVFeature)
                If myCSVfun Is Nothing = False Then
                    ' Passes the vector components and the wrapper; the verdict overwrites
                    ' IsMarkedForFlipVector before the label check below can still force it to
                    ' True.
                    FeatureAndOprPresenter.IsMarkedForFlipVector = myCSVfun.Verify_IfVectorIsFlipped(Vektor.I, Vektor.J, Vektor.K, WrappedCmd)

                    ' With the IsTELRILIN setting, features measurable with a Normteil also read
                    ' their Normteil from the written command.
                    If CSVFeaturesPresenter.CSVSettings.IsTELRILIN Then
                        ' ActualNormTeil verification for disabled info cmd
                        If myCSVfun.IsMeasureableWithNormteil AndAlso WrappedCmd Is Nothing = False Then
                            ClsGiveMe.NormteilFromPP(WrappedCmd.Cmd, FeatureAndOprPresenter)
                        End If
                    End If
                End If

                If OPR Is Nothing = False Then
                    ' Using Measurement Routine
                    Dim myCSVfunLoc As ClsCSVFeature = OPR.CSVFeature
                    FeatureAndOprPresenter.IsMarkedForFlipVector = myCSVfunLoc.Verify_IfVectorIsFlipped(Vektor.I, Vektor.J, Vektor.K, WrappedCmd)
                End If
                swInner.Stop()
                LastOperationTiming.Step6a_VerifyFlip = swInner.ElapsedMilliseconds
            End If

            swInner.Restart()
            ' A label named ID & "_ISMEASUREDFLIPPED" anywhere in WrappedPPs forces the result to
            ' True, overriding a False vector verdict; for ID "A12" the label is
            ' "A12_ISMEASUREDFLIPPED".
            If CSVFeaturesPresenter.WrappedPPs.FindFeatureByID(FeatureAndOprPresenter.ID & "_ISMEASUREDFLIPPED") Is Nothing = False Then
                FeatureAndOprPresenter.IsMarkedForFlipVector = True
            End If
            swInner.Stop()
            LastOperationTiming.Step6b_FindIsFlippedLabel = swInner.ElapsedMilliseconds

            ' Without a wrapper the item counts as absent unless Step 1 or Step 4b found it
            ' another way, and the vector-point flag is always cleared.
            If WrappedCmd Is Nothing Then
                If IsPresentWithoutWrapper = False Then
                    FeatureAndOprPresenter.IsAlreadyPresentInPP = False
                End If
                FeatureAndOprPresenter.IsVectorPointAlreadyPresentInPP = False
            End If

            swStep.Stop()
            LastOperationTiming.Step6_VerifyIfVectorIsFlipped = swStep.ElapsedMilliseconds
            swTotal.Stop()
            LastOperationTiming.Total = swTotal.ElapsedMilliseconds

            ' On the full path the verdict is the presenter flag set in Step 6, not a local value.
            Return FeatureAndOprPresenter.IsMarkedForFlipVector
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        ' Reached only after the handler has shown the exception.
        Return False
    End Function

    ''' <summary>
    ''' Stops Step 4c and total stopwatches (used for early returns in Step 4c)
    ''' </summary>
    Private Sub FinalizeStep4cTiming(swStep As Stopwatch, swTotal As Stopwatch)
        ' Shared by the three early returns of Step 4c so that Step4c_CSVPreparation and Total are
        ' still filled; both stopwatches are stopped here.
        swStep.Stop()
        LastOperationTiming.Step4c_CSVPreparation = swStep.ElapsedMilliseconds
        swTotal.Stop()
        LastOperationTiming.Total = swTotal.ElapsedMilliseconds
    End Sub

    ''' <summary>
    ''' Sets IsWrittenToPPAsPOVektorpunkt on the status view when the vector point's name-field
    ''' comment names an axis. It never resets the flag, does nothing when the vector-point flag is
    ''' off, and exits quietly when the command cannot be resolved.
    ''' </summary>
    Private Sub CheckPOVektorpunktComment(wCmd As ClsCommandWrapper)
        ' do we have created a POVektorPunkt Command
        If FeatureAndOprPresenter.IsVectorPointAlreadyPresentInPP = True Then
            Dim POVectorpunkt_Command As PCDLRN.Command
            ' A wrapper without a live command is resolved through its Uid Hi/Lo pair in the
            ' wrapper's own command list.
            If wCmd.Cmd Is Nothing Then
                POVectorpunkt_Command = wCmd.Commands.FindByUniqueID(wCmd.Uid.Hi, wCmd.Uid.Lo)
                If POVectorpunkt_Command Is Nothing = True Then
                    Exit Sub
                End If
            Else
                POVectorpunkt_Command = wCmd.Cmd
            End If

            ' The comment is read from the first FT_NAME field of the command.
            Dim Kommentar As String = POVectorpunkt_Command.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_NAME, 1)

            ' if written by 3DExperience we do not need to verify the Kommentar (ESPxxx(VW_Punkt) oder ESPxxx(VW_KonturPunkt))
            If String.IsNullOrEmpty(Kommentar) = False AndAlso Kommentar.Contains("STANDARTPART", StringComparison.OrdinalIgnoreCase) = False Then
                ' Contains with a Char is ordinal and case-sensitive even under Option Compare
                ' Text, so only upper-case X, Y or Z count; "STANDARTPART" is matched ignoring
                ' case and excludes the comment.
                If Kommentar.Contains("X"c) OrElse Kommentar.Contains("Y"c) OrElse Kommentar.Contains("Z"c) _
                Then
                    ' Vektorpunkt Command is written to PP with a Kommentar
                    If FeatureAndOprPresenter.StatusEinstellpunktView Is Nothing = False Then
                        FeatureAndOprPresenter.StatusEinstellpunktView.IsWrittenToPPAsPOVektorpunkt = True
                    End If
                End If
            End If

        End If
    End Sub


    ''' <summary>
    ''' Overwrites all three components of theoVector. For operation view models the toolkit keys
    ''' get a prefix: "DP2" when the strategy name is exactly "TELRILIN_BF" (ordinal, case-sensitive),
    ''' otherwise "DP1", for example "DP2TheoVector.X". Other view models read the keys without a
    ''' prefix.
    ''' </summary>
    Private Sub ReadTheoVectorFromESFeature(wCmd As ClsCommandWrapper, LocCSV As ClsCSVFeature, theoVector As Vektor3)
        ' Uses the wrapper's live command directly, without the Uid fallback of
        ' CheckPOVektorpunktComment.
        Dim Cmd As PCDLRN.Command = wCmd.Cmd

        ' get the theoVector from a ESF PCD command
        If TypeOf FeatureAndOprPresenter.VM Is ViewModel_CSV_OPR Then
            ' LocCSV is dereferenced only in this branch, so a Nothing CSV feature matters only
            ' for operation view models.
            Dim strMessStrategie = If(String.Equals(LocCSV.GetMessStrategyName, "TELRILIN_BF"),
                                   $"DP2",
                                   $"DP1")
            ' use the VOR1 two point PCD Command
            theoVector.I = Cmd.GetToolkitData($"{strMessStrategie}TheoVector.X")
            theoVector.J = Cmd.GetToolkitData($"{strMessStrategie}TheoVector.Y")
            theoVector.K = Cmd.GetToolkitData($"{strMessStrategie}TheoVector.Z")
        Else
            theoVector.I = Cmd.GetToolkitData($"TheoVector.X")
            theoVector.J = Cmd.GetToolkitData($"TheoVector.Y")
            theoVector.K = Cmd.GetToolkitData($"TheoVector.Z")
        End If
    End Sub

    ''' <summary>
    ''' Copies the feature wrapper's theoretical vector for DCC and for other non-dimension
    ''' commands; dimensions and missing feature wrappers leave the vector untouched. Then, for
    ''' three company settings and IDs matching the shared compiled regex, the sign is inverted by
    ''' command type.
    ''' </summary>
    Private Sub ReadTheoVectorFromRegularFeature(wCmd As ClsCommandWrapper, theoVector As Vektor3)
        Dim wFeat As ClsFeatureCommandWrapper = wCmd.WFeature
        ' Locals carry each component from the wrapper's TheoVector into the caller's Vektor3,
        ' which the caller reads after return.
        Dim dI, dJ, dK As Double

        If (wCmd.IsDCCFeature) Then
            If wFeat Is Nothing = False Then
                dI = wFeat.TheoVector.I
                dJ = wFeat.TheoVector.J
                dK = wFeat.TheoVector.K
                theoVector.I = dI
                theoVector.J = dJ
                theoVector.K = dK
            End If
        ElseIf (wCmd.IsDimension) Then
            ' was written by PP create and belongs to another Feature that is selected by the user, which we process
            Trace.WriteLine("Cmd.IsDimension")
        Else
            If wFeat Is Nothing = False Then
                dI = wFeat.TheoVector.I
                dJ = wFeat.TheoVector.J
                dK = wFeat.TheoVector.K
                theoVector.I = dI
                theoVector.J = dJ
                theoVector.K = dK
            End If
        End If

        ' True only for the three Firma values in the Case; all other settings keep the vector as
        ' read.
        Dim IsSpecialNeben As Boolean = False
        Select Case CSVFeaturesPresenter.CSVSettings.Firma
            Case ENUM_COMPANIES.None, ENUM_COMPANIES.VW, ENUM_COMPANIES.Seat
                IsSpecialNeben = True
        End Select

        ' wFeat must exist because the pierce-point and line cases read its Parent.
        If IsSpecialNeben AndAlso wFeat Is Nothing = False AndAlso SharedRegex.SharedCompiledRegex.RegexVW.IsMatch(wCmd.ID) Then

            Select Case wCmd.Type
                ' Dimensions and these measured types keep the vector's sign.
                Case PCDLRN.OBTYPE.OBJ_DIMENSION
                Case PCDLRN.OBTYPE.OBJ_MEAS_PLANE, PCDLRN.OBTYPE.OBJ_MEAS_RADIUS_SPHERE, PCDLRN.OBTYPE.OBJ_MEAS_CIRCLE_3D

                ' For these types every component is negated: a read vector (0, 0, 1) becomes (0,
                ' 0, -1).
                Case PCDLRN.OBTYPE.OBJ_FEATURE_NEBENRPS, PCDLRN.OBTYPE.OBJ_MEAS_ROUNDSLOT, PCDLRN.OBTYPE.OBJ_FEATURE_NEBENKONTUR
                    theoVector.I *= -1
                    theoVector.J *= -1
                    theoVector.K *= -1

                Case PCDLRN.OBTYPE.OBJ_MEAS_PIERCEPOINT
                    ' the ESF is defined with vector (0,0,1), if the auto feature is not measured with Punkt (0,0,1) in direction of the intended ESF
                    Dim cmdRefAutoFeat As PCDLRN.Command = Common.PCDWrapper.SharedClasses.ClsGiveMe.ReferencedAutoFeatureFromPiercePoint(wFeat.Parent)
                    ' Negates only when the referenced auto feature is one of the three types
                    ' negated directly above; a missing reference keeps the sign.
                    If cmdRefAutoFeat Is Nothing = False Then
                        If cmdRefAutoFeat.Type = PCDLRN.OBTYPE.OBJ_FEATURE_NEBENKONTUR OrElse
                           cmdRefAutoFeat.Type = PCDLRN.OBTYPE.OBJ_MEAS_ROUNDSLOT OrElse
                           cmdRefAutoFeat.Type = PCDLRN.OBTYPE.OBJ_FEATURE_NEBENRPS Then
                            theoVector.I *= -1
                            theoVector.J *= -1
                            theoVector.K *= -1
                        End If
                    End If

                Case PCDLRN.OBTYPE.OBJ_MEAS_LINE 'Kante wurde als Gerade gesucht, unterklasse von Punkt
                    ' The line's parent names, in FT_P, the command it refers to. When that is a
                    ' pierce point whose own FT_P names an auto feature of the three negated
                    ' types, the vector is replaced by that feature's actual flat vector from
                    ' GetData and then negated.
                    Dim ParentCmd As PCDLRN.Command = wFeat.Parent
                    Dim P1 As New Common.Math.WAI.Point(ParentCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_V, 1),
                                                       ParentCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_W, 1),
                                                       ParentCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_X, 1))
                    Dim locXAchseAls_STR As String = ParentCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_P, 1)

                    ' check to ESF or a Feature from AutoFeat
                    Dim cmdLocXAchse As PCDLRN.Command = Cmds.Item(locXAchseAls_STR)
                    If cmdLocXAchse Is Nothing = False Then
                        If cmdLocXAchse.Type = PCDLRN.OBTYPE.OBJ_MEAS_PIERCEPOINT Then
                            ' IsContourLineInESFCreatedWithPrincipalAutoPoint
                            Dim cmdOfRefAutoFeat As PCDLRN.Command = Cmds.Item(cmdLocXAchse.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_P, 1))
                            If cmdOfRefAutoFeat Is Nothing = False Then
                                If cmdOfRefAutoFeat.Type = PCDLRN.OBTYPE.OBJ_FEATURE_NEBENKONTUR _
                                OrElse cmdOfRefAutoFeat.Type = PCDLRN.OBTYPE.OBJ_MEAS_ROUNDSLOT _
                                OrElse cmdOfRefAutoFeat.Type = PCDLRN.OBTYPE.OBJ_FEATURE_NEBENRPS Then

                                    ' 2D ESF Punkt AUF KONTUR/Gerade
                                    Dim FeatCmd As PCDLRN.FeatCmd = cmdOfRefAutoFeat.FeatureCommand
                                    FeatCmd.GetData(theoVector, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FDATA_FLAT, PCDLRN.FDATA_COORDSYS.FDATA_ACTUAL, "", 0)
                                    theoVector.I *= -1
                                    theoVector.J *= -1
                                    theoVector.K *= -1

                                End If

                            End If
                        End If
                    End If

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Compares the full name of the program two Parent levels above the command with the active
    ''' program's full name, ordinal and case-sensitive. A Nothing argument throws, shows the
    ''' warning and returns False.
    ''' </summary>
    Public Shared Function IsPCDCommandInActivePP(Cmd As PCDLRN.Command, ActivePartProgram As PCDLRN.PartProgram) As Boolean
        Dim MethodName As String = $"{ConstClassName} - {NameOf(IsPCDCommandInActivePP)}"
        Dim IsInActivePP As Boolean = False

        Try
            If String.Equals(Cmd.Parent.Parent.FullName, ActivePartProgram.FullName) Then
                IsInActivePP = True
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return IsInActivePP
    End Function

    ''' <summary>
    ''' Nothing for either argument returns False without a message. The label is looked up in
    ''' Cmd.Parent, so only the command collection holding Cmd is searched.
    ''' </summary>
    Public Shared Function IsSkippedForChangeManagement(Cmd As PCDLRN.Command, VM_FeatureAndOPR As ViewModel_FeatureAndOperation) As Boolean
        Dim MethodName As String = $"{ConstClassName} - {NameOf(IsSkippedForChangeManagement)}"
        Dim IsSkipped As Boolean = False

        Try
            If VM_FeatureAndOPR Is Nothing OrElse Cmd Is Nothing Then
                Return False
            End If

            ' a label <ID>_NOCM excludes the feature from change management
            If Cmd.Parent.Item(VM_FeatureAndOPR.ID & "_NOCM") Is Nothing = False Then
                IsSkipped = True
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return IsSkipped
    End Function

    ''' <summary>
    ''' Classifies the feature for change management: the first matching check stores its case in
    ''' VM_FeatOrOPR.UpdateCase and returns it, so the order of checks decides overlaps. A stored
    ''' DistanceDimension or Manual case survives a call that finds nothing newer. Errors show a
    ''' warning and return None; a Nothing VWFeature fails before UpdateCase is touched.
    ''' </summary>
    Public Shared Function IsSupportedFeatureForCM(VM_CSVFeature As ViewModel_CSVFeature) As ENUM_UPDATE_CASE
        Dim UpdateCase As ENUM_UPDATE_CASE = ENUM_UPDATE_CASE.None
        Dim MethodName As String = $"{ConstClassName} - {NameOf(IsSupportedFeatureForCM)}"

        Try
            Dim VWFeature As ClsVWFeature = VM_CSVFeature.VWFeature
            Dim VM_FeatOrOPR As ViewModel_FeatureAndOperation = VM_CSVFeature.VM_FeatOrOPR
            If VM_FeatOrOPR Is Nothing Then
                Throw New Exception($"{MethodName} -> VM_FeatOrOPR Is Nothing")
            End If

            ' ES features and distance dimensions are decided first, before the stored case is
            ' consulted.
            If VerifyIf.IsESFeatureForVW(VWFeature.PCDCmd) Then
                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ESFeature
                Return VM_FeatOrOPR.UpdateCase
            End If

            If VWFeature.IsDistanceDimension Then
                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.DistanceDimension
                Return VM_FeatOrOPR.UpdateCase
            End If

            ' A DistanceDimension stored by an earlier call is kept here.
            If VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.DistanceDimension Then
                Return VM_FeatOrOPR.UpdateCase
            End If

            If VWFeature.IsPCDAutoElementByUser Then
                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.AutoFeature
                Return VM_FeatOrOPR.UpdateCase
            End If

            If VerifyIf.IsLaserFeature(VWFeature.PCDCmd) Then
                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.LaserFeature
                Return VM_FeatOrOPR.UpdateCase
            End If

            ' DCC features default to AutoFeature; only auto circles and measured planes get their
            ' own cases.
            If VWFeature.IsCmdIsDCCFeature Then
                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.AutoFeature
                Select Case VWFeature.PCDCmd.Type
                    Case PCDLRN.OBTYPE.OBJ_AUTO_CIRCLE
                        VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.DCCCircle
                        Return VM_FeatOrOPR.UpdateCase
                    Case PCDLRN.OBTYPE.OBJ_MEAS_PLANE
                        VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.DCCPoint
                        Return VM_FeatOrOPR.UpdateCase
                    Case Else
                        Return VM_FeatOrOPR.UpdateCase
                End Select
            End If

            ' When an auto-feature command exists, only a pierce point returns here; other types
            ' skip every ElseIf below, including the company checks, and fall through to the
            ' Manual/None end.
            If VWFeature.PCDCmd Is Nothing = False AndAlso VWFeature.PCDAutoFeatCmd Is Nothing = False Then
                Select Case VWFeature.PCDCmd.Type
                    Case PCDLRN.OBTYPE.OBJ_MEAS_PIERCEPOINT
                        VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.PiercePoint
                        Return VM_FeatOrOPR.UpdateCase
                End Select

            ElseIf VWFeature.PCDCmd Is Nothing = False AndAlso VWFeature.PCDConstAlignPlane Is Nothing = False Then
                ' Alignment-plane constructions map by command type; unlisted types fall through
                ' to the end.
                Select Case VWFeature.PCDCmd.Type
                    Case PCDLRN.OBTYPE.OBJ_CONST_PLANE
                        VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.AlignPlane
                        Return VM_FeatOrOPR.UpdateCase
                    Case PCDLRN.OBTYPE.OBJ_CONST_LINE
                        VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.AlignLine
                        Return VM_FeatOrOPR.UpdateCase
                    Case PCDLRN.OBTYPE.OBJ_CONST_CIRCLE
                        VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.AlignCircle
                        Return VM_FeatOrOPR.UpdateCase
                    Case PCDLRN.OBTYPE.OBJ_CONST_POINT
                        VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.AlignPoint
                        Return VM_FeatOrOPR.UpdateCase
                    Case PCDLRN.OBTYPE.OBJ_MEAS_PIERCEPOINT
                        VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.PiercePoint
                        Return VM_FeatOrOPR.UpdateCase
                End Select

            ElseIf VerifyIf.IsLaserFeature(VWFeature.PCDCmd) Then
                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.LaserFeatureConstructed
                Return VM_FeatOrOPR.UpdateCase

            ElseIf VWFeature.PCDCmd Is Nothing = False Then
                ' The company is read from ClsVWFeature's shared settings, not from the view
                ' model.
                Select Case ClsVWFeature.CSVSettings.Firma
                    Case ENUM_COMPANIES.None, ENUM_COMPANIES.VW, ENUM_COMPANIES.Seat
                        Select Case VWFeature.PCDCmd.Type
                            Case PCDLRN.OBTYPE.OBJ_CONST_PLANE
                                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstPlane
                                Return VM_FeatOrOPR.UpdateCase
                            Case PCDLRN.OBTYPE.OBJ_CONST_LINE
                                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstLine
                                Return VM_FeatOrOPR.UpdateCase
                            Case PCDLRN.OBTYPE.OBJ_CONST_POINT
                                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstPoint
                                Return VM_FeatOrOPR.UpdateCase
                            Case PCDLRN.OBTYPE.OBJ_CONST_SET
                                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstSet
                                Return VM_FeatOrOPR.UpdateCase
                            Case PCDLRN.OBTYPE.OBJ_CONST_CIRCLE
                                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstCircle
                                Return VM_FeatOrOPR.UpdateCase
                            Case PCDLRN.OBTYPE.OBJ_CONST_SLOT, PCDLRN.OBTYPE.OBJ_CONST_ROUNDSLOT
                                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstSlot
                                Return VM_FeatOrOPR.UpdateCase
                            ' Points: DMIS elements become contour or plain DMIS points by their
                            ' ID; otherwise only a Hutmutter measurement maps to PiercePoint, and
                            ' any other point falls through.
                            Case PCDLRN.OBTYPE.OBJ_MEAS_POINT, PCDLRN.OBTYPE.OBJ_MEAS_PIERCEPOINT
                                If VWFeature.IsDMISElement Then
                                    If VerifyIf.IsVWContourPoint(VM_FeatOrOPR.ID) Then
                                        VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.DMISContourPoint
                                        Return ENUM_UPDATE_CASE.DMISContourPoint
                                    End If
                                    VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.DMISPoint
                                    Return VM_FeatOrOPR.UpdateCase
                                End If
                                If VerifyIf.IsPCDHutmutterMessung(VWFeature.PCDCmd) Then
                                    VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.PiercePoint
                                    Return VM_FeatOrOPR.UpdateCase
                                End If
                            Case PCDLRN.OBTYPE.OBJ_CONST_MIDPOINT
                                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstMidPoint
                                Return VM_FeatOrOPR.UpdateCase
                            Case PCDLRN.OBTYPE.OBJ_EXTERNAL_CONSTRUCT
                                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstExternal
                                Return VM_FeatOrOPR.UpdateCase
                        End Select

                    ' For these two settings any constructed feature gets one generic case; the
                    ' second setting separates symmetry constructions.
                    Case ENUM_COMPANIES.BMW
                        If VWFeature.PCDCmd.IsConstructedFeature Then
                            VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstructedFeature
                            Return VM_FeatOrOPR.UpdateCase
                        End If

                    Case ENUM_COMPANIES.MBGIpp
                        If VWFeature.PCDCmd.IsConstructedFeature Then
                            If VWFeature.PCDCmd.Type = PCDLRN.OBTYPE.OBJ_CONST_SYMMETRY Then
                                VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstructedSymmetryIpp
                                Return VM_FeatOrOPR.UpdateCase
                            End If
                            VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.ConstructedFeatureIpp
                            Return VM_FeatOrOPR.UpdateCase
                        End If
                End Select
            End If

            ' Manual is the only stored case besides DistanceDimension that survives; anything
            ' else is reset to None.
            If VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.Manual Then
                Return VM_FeatOrOPR.UpdateCase
            End If

            VM_FeatOrOPR.UpdateCase = ENUM_UPDATE_CASE.None
            UpdateCase = VM_FeatOrOPR.UpdateCase
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return UpdateCase
    End Function

    ''' <summary>
    ''' Reports a partial write when both ID &amp; "_S" and ID &amp; "_E" exist, for ID "A12" the
    ''' labels "A12_S" and "A12_E". With WrappedPPs available only those programs are searched and
    ''' cmds is not consulted; cmds is used only without them, yet a Nothing cmds returns False
    ''' first. IsAlreadyPresentPartially is only ever set to True here.
    ''' </summary>
    Public Shared Function VerifyIfFeatureIsWrittenPartially(ByRef VM_FeatureAndOPR As ViewModel_FeatureAndOperation, cmds As PCDLRN.Commands) As Boolean
        Dim IsWrittenPartially As Boolean = False
        Dim MethodName As String = $"{ConstClassName} - {NameOf(VerifyIfFeatureIsWrittenPartially)}"

        Try
            If cmds Is Nothing Then
                Return False
            End If

            Dim sLabel_S As String = VM_FeatureAndOPR.ID & "_S"
            Dim sLabel_E As String = VM_FeatureAndOPR.ID & "_E"

            Dim WrappedPPs As ClsPPsWrapper = VM_FeatureAndOPR.VM_CSVFeatures?.WrappedPPs
            If WrappedPPs Is Nothing = False Then
                If WrappedPPs.FindFeatureByID(sLabel_S) Is Nothing = False AndAlso WrappedPPs.FindFeatureByID(sLabel_E) Is Nothing = False Then
                    VM_FeatureAndOPR.IsAlreadyPresentPartially = True
                    Return True
                End If
                Return False
            End If

            Dim cmdLabel_S As PCDLRN.Command = cmds.Item(sLabel_S)
            Dim cmdLabel_E As PCDLRN.Command = cmds.Item(sLabel_E)
            If cmdLabel_S Is Nothing = False AndAlso cmdLabel_E Is Nothing = False Then
                VM_FeatureAndOPR.IsAlreadyPresentPartially = True
                IsWrittenPartially = True
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return IsWrittenPartially
    End Function

    ''' <summary>
    ''' Clears the three alignment flags, then returns True when both alignment labels exist in
    ''' _Cmds and False otherwise. IsPresentFully becomes True only when the iterative alignment
    ''' found before Label_Done reports no PO alignment; a PO alignment sets
    ''' IsPOWrittenAlignmentPresent instead.
    ''' </summary>
    Public Shared Function VerifyIsIterativeWKSAlignmentLoopPresent(_CSVFeaturesView As ViewModel_CSVFeatures, _Cmds As PCDLRN.Commands) As Boolean
        Dim IsPresent As Boolean = False
        Dim MethodName As String = $"{ConstClassName} - {NameOf(VerifyIsIterativeWKSAlignmentLoopPresent)}"

        Try
            If _Cmds Is Nothing Then
                Return False
            End If

            Dim locAlignmentFeatures As ViewModel_AlignmentFeatures = _CSVFeaturesView.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
            locAlignmentFeatures.IsPresentPartially = False
            locAlignmentFeatures.IsPresentFully = False
            locAlignmentFeatures.IsPOWrittenAlignmentPresent = False

            Dim sLabel_Alignment_S As String = locAlignmentFeatures.Label_Alignment_S
            Dim sLabel_Alignment_E As String = locAlignmentFeatures.Label_Alignment_E
            Dim sLabel_Start As String = locAlignmentFeatures.Label_Start
            Dim sAlignment_Name As String = locAlignmentFeatures.Alignment_Name
            Dim sLabel_Done As String = locAlignmentFeatures.Label_Done

            Dim cmdLabel_S As PCDLRN.Command = _Cmds.Item(sLabel_Alignment_S)
            Dim cmdLabel_E As PCDLRN.Command = _Cmds.Item(sLabel_Alignment_E)
            If cmdLabel_S Is Nothing = False AndAlso cmdLabel_E Is Nothing = False Then
                locAlignmentFeatures.IsPresentPartially = True

                Dim cmdLabel_Start As PCDLRN.Command = _Cmds.Item(sLabel_Start)
                Dim cmdAlignment As PCDLRN.Command = Nothing
                Dim cmdLabel_Done As PCDLRN.Command = _Cmds.Item(sLabel_Done)

                If cmdLabel_Start Is Nothing = False AndAlso cmdLabel_Done Is Nothing = False Then
                    Dim IndexDone As Integer = _Cmds.IndexOf(cmdLabel_Done)

                    ' search backwards from Label_Done for the alignment command
                    Do While cmdAlignment Is Nothing
                        ' The index is decremented before each read, so Label_Done itself is
                        ' skipped; reaching an index where Item returns Nothing returns True with
                        ' IsPresentFully still False.
                        IndexDone -= 1
                        Dim cmdLoc As PCDLRN.Command = _Cmds.Item(IndexDone)
                        If cmdLoc Is Nothing Then
                            Return True
                        End If
                        ' String.Equals here is ordinal and case-sensitive, unlike the Option
                        ' Compare Text operators.
                        If String.Equals(cmdLoc.ID, sAlignment_Name) Then
                            cmdAlignment = cmdLoc
                        End If
                    Loop

                    If cmdAlignment Is Nothing = False Then
                        Dim uidAlignment As New ClsUID(cmdAlignment, _Cmds)
                        ' The iterative alignment is taken from a commands wrapper built on the
                        ' alignment's Uid; without one IsPresentFully stays False.
                        Dim wIterativeAlignment As ClsAlignmentCommandWrapper = New ClsAlignmentCommandsWrapper(uidAlignment).WIteratAlignCommand
                        If wIterativeAlignment Is Nothing = False Then
                            locAlignmentFeatures.IsPOWrittenAlignmentPresent = wIterativeAlignment.IsPOAlignmentPresent
                            If locAlignmentFeatures.IsPOWrittenAlignmentPresent Then
                                locAlignmentFeatures.IsPresentFully = False
                            Else
                                locAlignmentFeatures.IsPresentFully = True
                            End If
                        Else
                            locAlignmentFeatures.IsPresentFully = False
                        End If
                    End If
                End If

                Return True
            End If

            ' Reached when either alignment label is missing; the method then returns False.
            _CSVFeaturesView.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.IsPresentPartially = False
            _CSVFeaturesView.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.IsPresentFully = False
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return IsPresent
    End Function


    ''' <summary>
    ''' Analysiert und protokolliert die Ausrichtungsfeatures (Label & Alignment Loop) aus einem Messroutine-Abschnitt.
    ''' 
    ''' Trackt und sammelt Features, die in der Alignment-Loop verwendet werden, sowie deren RPS-Achsreferenzen.
    ''' Differenziert zwischen Features in der Hauptalignment-Loop und Features in verschachtelten Alignment-Loops.
    ''' Verarbeitet Iterative Level-, Rotate- und Origin-Achsen zur Identifikation von RPS-Features.
    ''' Liest Kommentare von allen Features zur RPS-Kennzeichnung aus.
    ''' </summary>
    ''' <param name="cmds"></param>
    ''' <param name="_AlignmentFeaturesFromMR"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetAlignmentStatus(ByVal _CSVFeaturesView As ViewModel_CSVFeatures,
                                               ByVal cmds As PCDLRN.Commands,
                                               ByRef _AlignmentFeaturesFromMR As ClsAlignmentFeaturesFromMeasurementRoutine,
                                               Optional progress As IProgress(Of String) = Nothing,
                                               Optional progressInfo As IProgress(Of ClsStatusBarInfo) = Nothing) As Boolean

        ' Appends to the lists of the passed collection object and never clears them, so calling
        ' it twice with the same object accumulates entries. The Boolean result is always False;
        ' callers read AlignmentFeaturesFromMR instead. A missing label or any other error shows a
        ' warning.
        Dim MethodName As String = $"{ConstClassName} - {NameOf(GetAlignmentStatus)}"

        Try
            ' protect against not initialized 
            If cmds Is Nothing = True Then
                Throw New Exception($"cmds Is Nothing")
            End If

            ' Makes the passed object the shared instance; the ByRef parameter itself is not
            ' reassigned.
            AlignmentFeaturesFromMR = _AlignmentFeaturesFromMR

            Dim locCSVFeatures As ViewModel_AlignmentFeatures = _CSVFeaturesView.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures

            Dim sLabel_Alignment_S As String = locCSVFeatures.Label_Alignment_S
            Dim sLabel_Alignment_E As String = locCSVFeatures.Label_Alignment_E
            Dim sLabel_HRPS As String = locCSVFeatures.Label_HRPS
            Dim sLabel_HRPS_CHK As String = locCSVFeatures.Label_HRPS_CHK
            Dim sLabel_Start As String = locCSVFeatures.Label_Start
            Dim sAlignment_Name As String = locCSVFeatures.Alignment_Name

            Dim cmdLabel_S As PCDLRN.Command = cmds.Item(sLabel_Alignment_S)
            Dim cmdLabel_E As PCDLRN.Command = cmds.Item(sLabel_Alignment_E)
            ' Both alignment labels must exist; otherwise the exception ends the method through
            ' the handler.
            If cmdLabel_S Is Nothing OrElse cmdLabel_E Is Nothing Then
                Throw New Exception($"cmdLabel_S Is Nothing OrElse cmdLabel_E Is Nothing")
            End If

            ' build a collection from cmdLabel_S to cmdLabel_E
            Dim uidCollection As New List(Of ClsUID)
            ' Advances the start-label command with Next and adds each command after it, so the
            ' start label is excluded and the end label is the last entry. The <> is
            ' case-insensitive under Option Compare Text.
            Do While cmdLabel_S.ID <> cmdLabel_E.ID
                cmdLabel_S.Next()
                uidCollection.Add(New ClsUID(cmdLabel_S, cmds))
            Loop

            ' True between the START_ALIGN command named Alignment_Name and the next END_ALIGN;
            ' those commands go to CmoList.
            Dim NEBENRPS As Boolean = False ' collecting the commands of the alignment
            Dim IsAlignmentCollected As Boolean = False
            Dim CmoList As New List(Of ClsUID)
            ' Set by either HRPS label and never reset in the loop, so features after it are filed
            ' as neben RPS unless isMainLoop is True.
            Dim IsVermessungBereitschaftFlipped As Boolean = False
            Dim isMainLoop As Boolean = False
            Dim IsAfterLabelStart As Boolean = False

            Dim RuleTransAxis As PCDLRN.PAXISTYPE
            Dim RuleRotAxis As PCDLRN.PAXISTYPE
            Dim RuleOrigin As PCDLRN.PAXISTYPE

            ' Progress goes to both optional reporters with the same message; either may be
            ' Nothing.
            Dim totalUids As Integer = uidCollection.Count

            If progress IsNot Nothing Then
                progress.Report($"Analysiere Ausrichtungsblock ({totalUids} Befehle)...")
            End If

            If progressInfo IsNot Nothing Then
                progressInfo.Report(New ClsStatusBarInfo() With {
                    .Message = $"Analysiere Ausrichtungsblock ({totalUids} Befehle)...",
                    .Value = 0,
                    .PGBMaximum = totalUids,
                    .HasAllDefined = True,
                    .IsIndeterminate = False
                })
            End If

            ' main sort of the Collection of Uids and get the Outer Tracks of RPS and NEBENRPS
            Dim processedCount As Integer = 0
            For Each Uid As ClsUID In uidCollection
                processedCount += 1
                ' Progress is reported on every fifth command only: with 12 commands at 5 and 10,
                ' with no report for the last two.
                If processedCount Mod 5 = 0 Then ' Update every 5 items
                    If progress IsNot Nothing Then
                        progress.Report($"Analysiere Befehl {processedCount}/{totalUids}...")
                    End If

                    If progressInfo IsNot Nothing Then
                        progressInfo.Report(New ClsStatusBarInfo() With {
                            .Message = $"Analysiere Befehl {processedCount}/{totalUids}...",
                            .Value = processedCount,
                            .PGBMaximum = totalUids,
                            .HasAllDefined = True,
                            .IsIndeterminate = False
                        })
                    End If
                End If

                Dim cmd As PCDLRN.Command = Uid.Cmd
                ' The wrapper is created once per Uid and stored on it, so later lookups reuse the
                ' same wrapper.
                If Uid.WrappedCmd Is Nothing Then
                    Uid.WrappedCmd = New ClsCommandWrapper(cmd, Uid)
                End If
                AlignmentFeaturesFromMR.AlignmentCommmandsWrapper.Add(Uid.WrappedCmd)

                ' Label commands switch the state flags; because classification below uses the
                ' flags current at each feature, the order of labels in the block decides where
                ' features are filed.
                If cmd.Type = PCDLRN.OBTYPE.OBJ_STRING Then
                    If String.Equals(cmd.ID, sLabel_HRPS) Then
                        IsVermessungBereitschaftFlipped = True
                    End If

                    If String.Equals(cmd.ID, sLabel_HRPS_CHK) Then
                        IsVermessungBereitschaftFlipped = True
                    End If

                    If String.Equals(cmd.ID, sLabel_Alignment_S) Then
                        isMainLoop = True
                    End If

                    If String.Equals(cmd.ID, sLabel_Start) Then
                        isMainLoop = False
                        IsAfterLabelStart = True
                    End If
                End If

                ' check if the cmd is a Punkt and add the commands uid to the outer list
                If cmd.IsFeature OrElse VerifyIf.IsESFeatureForVW(cmd) Then

                    ' needed to make the original RPS list complete
                    AlignmentFeaturesFromMR.uidFeatureInAlignmentLoop.Add(Uid)
                    ' Precedence: main loop first, then the HRPS flag, then after Label_Start; a
                    ' feature matching none of them is only in uidFeatureInAlignmentLoop.
                    If isMainLoop = True Then
                        AlignmentFeaturesFromMR.uidFeatureOfTypeHoleList.Add(Uid)
                    ElseIf IsVermessungBereitschaftFlipped Then
                        AlignmentFeaturesFromMR.uidNebenRPSList.Add(Uid)
                    ElseIf IsAfterLabelStart Then
                        AlignmentFeaturesFromMR.uidFeatureOfTypePointInMainAlignmentLoopList.Add(Uid)
                    End If

                    ' build up the list of uidSymmetriePointFeature 'MD', necessary for changemanagement
                    If cmd.Type = PCDLRN.OBTYPE.OBJ_EXTERNAL_CONSTRUCT Then
                        ' External constructions record their Uid and the names of all features
                        ' they reference; a point later found in that name list is marked as used
                        ' for the symmetry.
                        AlignmentFeaturesFromMR.uidSymmetriePointFeatureInMainAlignmentLoopList.Add(Uid)
                        Dim myFeatureReferencesList As String() = Uid.WrappedCmd.WFeature.WConstructedFeature.ReferencedFeatures
                        ' Adding FeatureReferncesList to FeaturesReferencedInSymmetryPointsInMainAlignmentLoopList
                        For Each locString As String In myFeatureReferencesList
                            AlignmentFeaturesFromMR.FeaturesReferencedInSymmetryPointsInMainAlignmentLoopList.Add(locString)
                        Next
                    End If
                End If

                ' Recherche RPS-Spuren
                If cmd.Type = PCDLRN.OBTYPE.OBJ_START_ALIGN AndAlso String.Equals(cmd.ID, sAlignment_Name) Then
                    ' The START_ALIGN Uid is added here and again by the block below once NEBENRPS
                    ' is True, so it appears twice in CmoList.
                    CmoList.Add(Uid)
                    NEBENRPS = True
                End If

                If NEBENRPS = True Then
                    CmoList.Add(Uid)
                    ' END_ALIGN closes the block; IsAlignmentCollected is True only if the end was
                    ' reached.
                    If cmd.Type = PCDLRN.OBTYPE.OBJ_END_ALIGN Then
                        NEBENRPS = False
                        IsAlignmentCollected = True
                    End If
                End If

            Next Uid

            ' Snapshot of all wrappers collected so far that are features or ES features; the
            ' uidFeature loop below walks this list.
            AlignmentFeaturesFromMR.AlignmentCommmandsWrapper.FeatureListWrapped = AlignmentFeaturesFromMR.AlignmentCommmandsWrapper.Where(Function(x) x.IsFeature OrElse x.IsESF).ToList

            ' get the Rps Achse Namen and collect the RPS Commands from the Alignment block
            If IsAlignmentCollected Then
                ' Only the first align command of the block is used; its level, rotate and origin
                ' axes are paired with text fields 4, 5 and 6 in the calls below.
                For Each comUID As ClsUID In CmoList
                    Dim cmdAlign As PCDLRN.Command = comUID.Cmd
                    Dim myIterativeAlignment As PCDLRN.AlignCmnd = cmdAlign.AlignmentCommand
                    If (cmdAlign.Type = PCDLRN.OBTYPE.OBJ_ALIGN_COMMAND) Then

                        RuleTransAxis = myIterativeAlignment.IterativeLevelAxis
                        RuleRotAxis = myIterativeAlignment.IterativeRotateAxis
                        RuleOrigin = myIterativeAlignment.IterativeOriginAxis

                        CollectRPSAlignmentFeatures(AlignmentFeaturesFromMR, cmdAlign, cmds, PCDLRN.ENUM_FIELD_TYPES.FT_TEXT_4, RuleTransAxis)
                        CollectRPSAlignmentFeatures(AlignmentFeaturesFromMR, cmdAlign, cmds, PCDLRN.ENUM_FIELD_TYPES.FT_TEXT_5, RuleRotAxis)
                        CollectRPSAlignmentFeatures(AlignmentFeaturesFromMR, cmdAlign, cmds, PCDLRN.ENUM_FIELD_TYPES.FT_TEXT_6, RuleOrigin)
                        Exit For
                    End If
                Next
            End If

            ' Cache erstellen, um die alignmentFeature-Instanzen schnell wiederzufinden
            Dim featureDict As New Dictionary(Of String, ClsAlignmentFeatureFromMeasurementRoutine)(StringComparer.OrdinalIgnoreCase)
            ' Keys are the IDs without leading underscores and surrounding spaces, compared
            ' ignoring case, so "_A12 " and "a12" share a key; the first item wins on duplicates.
            For Each w In AlignmentFeaturesFromMR.Items

                ' normalize the strings to match the referenced and added strings
                Dim key = w.ID.TrimStart("_"c).Trim()

                If Not featureDict.ContainsKey(key) Then
                    featureDict(key) = w
                End If
            Next

            ' fill the uidFeatureCmd property with the commands uid
            For Each uidWrappedCmd In AlignmentFeaturesFromMR.AlignmentCommmandsWrapper.FeatureListWrapped
                Dim alignmentFeature As ClsAlignmentFeatureFromMeasurementRoutine = Nothing

                ' A feature's uidFeature is filled once; an existing value is not replaced.
                featureDict.TryGetValue(uidWrappedCmd.ID.TrimStart("_"c).Trim(), alignmentFeature)
                If Not alignmentFeature Is Nothing AndAlso alignmentFeature.uidFeature Is Nothing Then
                    alignmentFeature.uidFeature = New ClsUID(uidWrappedCmd.Cmd, cmds)
                End If
            Next

            ' add the neben RPS Points
            For Each uidNebenRPS In AlignmentFeaturesFromMR.uidNebenRPSList
                ' IDs of HexagonLocated automatic features are coming back as _<ID>
                Dim cmdNebenRPS = uidNebenRPS.Cmd

                ' Only neben RPS commands with a matching view model are processed; the view-model
                ' lookup uses the raw ID, the dictionary lookup the normalized one.
                If Not _CSVFeaturesView.VM_FeaturesAndOperationsInExecutionOrder.FindByID(cmdNebenRPS.ID) Is Nothing Then
                    ' assign the Tracks as Neben
                    Dim strID = cmdNebenRPS.ID.TrimStart("_"c).Trim()
                    Dim NebenRPSEintrag As ClsAlignmentFeatureFromMeasurementRoutine = Nothing

                    featureDict.TryGetValue(strID, NebenRPSEintrag)
                    If Not NebenRPSEintrag Is Nothing Then
                        ' An existing entry is only flagged; its ID and Uid stay as they were.
                        NebenRPSEintrag.IsNebenRPS = True
                    Else
                        ' falls nicht vorhanden, anlegen mit IsNebenRPS = True
                        Dim fallbackWrapped As ClsAlignmentFeatureFromMeasurementRoutine = New ClsAlignmentFeatureFromMeasurementRoutine(uidNebenRPS) With {
                            .ID = cmdNebenRPS.ID,
                            .IsNebenRPS = True
                        }
                        ' New entries are registered in the dictionary too, so the later loops
                        ' find them.
                        AlignmentFeaturesFromMR.Items.Add(fallbackWrapped)
                        featureDict(strID) = fallbackWrapped
                    End If
                End If
            Next

            ' add the Punkt Command to write correct Status for the RPS Punkt commands
            For Each uidPunktCmd In AlignmentFeaturesFromMR.uidFeatureOfTypePointInMainAlignmentLoopList
                ' Main-loop points without an entry are added only if a view model with their raw
                ' ID exists.
                Dim strID = uidPunktCmd.ID.TrimStart("_"c).Trim()

                Dim myPunktCmdEntry As ClsAlignmentFeatureFromMeasurementRoutine = Nothing
                featureDict.TryGetValue(strID, myPunktCmdEntry)
                If myPunktCmdEntry Is Nothing Then
                    Dim cmdPunktCmd As PCDLRN.Command = uidPunktCmd.Cmd

                    If ViewModel_FeaturesAndOperationsInExecutionOrder.FindByID(cmdPunktCmd.ID, _CSVFeaturesView.VM_FeaturesAndOperationsInExecutionOrder) Is Nothing = False Then
                        ' A new entry built from the point's Uid; its symmetry flag is then
                        ' decided by the referenced-name list and by the number in its comment.
                        Dim ESPUId As New ClsAlignmentFeatureFromMeasurementRoutine(uidPunktCmd)
                        AlignmentFeaturesFromMR.Items.Add(ESPUId)
                        featureDict(strID) = ESPUId

                        Dim strFound As String

                        ' FirstOrDefault takes the first match when the ID occurs more than once
                        ' in the referenced-features list. String.Equals here is ordinal and
                        ' case-sensitive.
                        strFound = (From value In AlignmentFeaturesFromMR.FeaturesReferencedInSymmetryPointsInMainAlignmentLoopList Where String.Equals(value, cmdPunktCmd.ID)).FirstOrDefault
                        If strFound Is Nothing = False Then
                            ESPUId.IsPunktZurBerechnungDerSymmetrie = True
                        End If

                        ' Punkt Sortierung
                        ESPUId.CommentOnFeature = ReadRPSCommentFromFeature(uidPunktCmd)
                        If String.IsNullOrEmpty(ESPUId.CommentOnFeature) = False Then
                            ' IndexOf here is case-sensitive; a missing "RPS" falls back to "ESP".
                            ' The text from there is split on '(', ')' and '_', and the second
                            ' part is the point number. Example: "RPS(12)" splits into RPS, 12 and
                            ' an empty part, giving 12; "RPS_7" gives only two parts and is
                            ' skipped.
                            Dim startIndex As Integer = ESPUId.CommentOnFeature.IndexOf("RPS")
                            If startIndex = -1 Then
                                startIndex = ESPUId.CommentOnFeature.IndexOf("ESP")
                            End If

                            If startIndex > -1 Then
                                Dim stringChecker As String() = ESPUId.CommentOnFeature.Substring(startIndex).Split(New Char() {"("c, ")"c, "_"c})
                                If stringChecker.Length > 2 Then
                                    Dim number As String = stringChecker(1)
                                    If String.IsNullOrEmpty(number) = False Then
                                        Dim intValue As Integer = -1
                                        Dim parsed = Int32.TryParse(number, intValue)
                                        If parsed Then
                                            ' Numbers below 50 or from 101 to 149 mark the point
                                            ' for the symmetry: 12 and 120 qualify, while 50, 75,
                                            ' 100 and 150 do not and hit Debugger.Break only when
                                            ' a debugger is attached; the flag may already be True
                                            ' from the referenced list.
                                            If intValue < 50 OrElse (intValue > 100 AndAlso intValue < 150) Then
                                                ESPUId.IsPunktZurBerechnungDerSymmetrie = True
                                            Else
                                                If Debugger.IsAttached Then
                                                    Debugger.Break()
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            Next

            ' read all comments of CsvToPCD written Features
            Dim sNameOfFeatureOrOperation As String = String.Empty

            Dim VM_FoundOnesInPPList = _CSVFeaturesView.VM_FeaturesAndOperationsInExecutionOrder
            ' Ordinal, case-sensitive keys, unlike featureDict; the first view model per ID wins.
            Dim foundOnesByID As New Dictionary(Of String, ViewModel_FeatureAndOperation)(StringComparer.Ordinal)
            For Each vmFeatureOperation In VM_FoundOnesInPPList
                If Not foundOnesByID.ContainsKey(vmFeatureOperation.ID) Then
                    foundOnesByID(vmFeatureOperation.ID) = vmFeatureOperation
                End If
            Next

            Dim totalFeatures = AlignmentFeaturesFromMR.uidFeatureInAlignmentLoop.Count

            If progress IsNot Nothing Then
                progress.Report($"Lese RPS-Kommentare ({totalFeatures} Elemente)...")
            End If

            If progressInfo IsNot Nothing Then
                progressInfo.Report(New ClsStatusBarInfo() With {
                    .Message = $"Lese RPS-Kommentare ({totalFeatures} Elemente)...",
                    .Value = 0,
                    .PGBMaximum = totalFeatures,
                    .HasAllDefined = True,
                    .IsIndeterminate = False
                })
            End If

            Dim idx As Integer = 0
            ' Each feature of the loop gets a comment read; the view-model lookup name has every
            ' "_PO_N" and then "_PO" removed and one leading underscore dropped.
            For Each myuid In AlignmentFeaturesFromMR.uidFeatureInAlignmentLoop
                idx += 1
                sNameOfFeatureOrOperation = myuid.ID
                ' "_PO_N" must be removed before "_PO": "_A12_PO_N" becomes "_A12" and then "A12",
                ' whereas removing "_PO" first would leave "_A12_N".
                For Each itm In {"_PO_N", "_PO"}

                    ' remove the end string from NameofFeatureOrOperation
                    If sNameOfFeatureOrOperation.Contains(itm) = True Then
                        sNameOfFeatureOrOperation = sNameOfFeatureOrOperation.Replace(itm, "")
                    End If
                Next

                Dim alignmentFeature As ClsAlignmentFeatureFromMeasurementRoutine = Nothing

                If sNameOfFeatureOrOperation.StartsWith("_"c) Then
                    sNameOfFeatureOrOperation = sNameOfFeatureOrOperation.Remove(0, 1)
                End If

                ' The dictionary is searched with the raw ID normalized, not with the
                ' suffix-stripped name, so a PO point matches only an entry that keeps its suffix.
                featureDict.TryGetValue(myuid.ID.TrimStart("_"c).Trim(), alignmentFeature)

                If progressInfo IsNot Nothing Then
                    progressInfo.Report(New ClsStatusBarInfo() With {
                        .Message = $"RPS-Kommentar {idx}/{totalFeatures}: {myuid.ID}",
                        .Value = idx,
                        .PGBMaximum = totalFeatures,
                        .HasAllDefined = True,
                        .IsIndeterminate = False
                    })
                End If

                If alignmentFeature Is Nothing = False Then
                    If progress IsNot Nothing Then
                        progress.Report($"Lese Kommentar {idx}/{totalFeatures}: {myuid.ID}")
                    End If

                    ' Read the alignment features Comment. It will have the RPS_xxxx details or 9.999
                    alignmentFeature.CommentOnFeature = ReadRPSCommentFromFeature(myuid)
                    ' An empty feature comment falls back to the first RPS line of the matching
                    ' view model's CSV TXT items.
                    If String.IsNullOrEmpty(alignmentFeature.CommentOnFeature) Then
                        Dim FeatureOrOperation As ViewModel_FeatureAndOperation = Nothing
                        ' Looked up with the suffix-stripped name, so for "_A12_PO" the view model
                        ' "A12" supplies the TXT lines.
                        foundOnesByID.TryGetValue(sNameOfFeatureOrOperation, FeatureOrOperation)

                        If FeatureOrOperation Is Nothing = False Then
                            ' An empty CSV_TXT stays when the view model has neither a CSV feature
                            ' nor an operation.
                            Dim csvTxt As CSV_TXT = New CSV_TXT()
                            If FeatureOrOperation.VM_CSVFeature Is Nothing = False Then
                                csvTxt = FeatureOrOperation.VM_CSVFeature.CSVFeature.TXT
                            ElseIf FeatureOrOperation.VM_Operation Is Nothing = False Then
                                csvTxt = FeatureOrOperation.VM_Operation.VM_CSVFeature.CSVFeature.TXT
                            End If

                            alignmentFeature.CommentOnFeature = ReadRPSCommentFromCSVTXTItems(csvTxt)
                        End If
                    End If
                End If
            Next myuid


        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        ' Always False, also after success; the results live in AlignmentFeaturesFromMR.
        Return False
    End Function

    ''' <summary>
    ''' Returns the text from the first "RPS" to the end of the first TXT line containing it, for
    ''' example "Punkt RPS(12)" gives "RPS(12)"; no match or a Nothing argument gives an empty
    ''' string. Contains is ordinal and case-sensitive.
    ''' </summary>
    Public Shared Function ReadRPSCommentFromCSVTXTItems(csvTXT As CSV_TXT) As String
        Dim strRPSComment As String = String.Empty
        Dim MethodName As String = $"{ConstClassName} - {NameOf(ReadRPSCommentFromCSVTXTItems)}"

        Try
            If csvTXT Is Nothing Then
                strRPSComment = String.Empty
                ' Exit Try leaves straight to the Return with the value built so far.
                Exit Try
            End If

            For Each TXTLine As String In csvTXT.Items
                If TXTLine.Contains("RPS") Then
                    Dim IndexRPS As Integer = TXTLine.IndexOf("RPS")
                    strRPSComment = TXTLine.Substring(IndexRPS)
                    Exit Try
                End If
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return strRPSComment

    End Function

    ''' <summary>
    ''' ES features read toolkit data "VWMP" to choose the point or contour-point reader, else
    ''' return toolkit data "T1"; other commands return their first FT_NAME field. A Nothing
    ''' WrappedCmd on the Uid throws, shows a warning and returns an empty string.
    ''' </summary>
    Public Shared Function ReadRPSCommentFromFeature(uidFeatureCommand As ClsUID) As String
        Dim strRPSComment As String = String.Empty
        Dim MethodName As String = $"{ConstClassName} - {NameOf(ReadRPSCommentFromFeature)}"

        Try
            Dim FeatureCMD As PCDLRN.Command = uidFeatureCommand.Cmd
            If uidFeatureCommand.WrappedCmd.IsESF Then
                Dim VWMP As String = FeatureCMD.GetToolkitData("VWMP")
                If VerifyIf.IsVWPoint(VWMP) Then
                    Dim myVWPoint As VW_Point = New VW_Point()
                    strRPSComment = myVWPoint.ReadTheRPSComment(FeatureCMD)
                ElseIf VerifyIf.IsVWContourPoint(VWMP) Then
                    Dim myVWPoint As VWContourPoint = New VWContourPoint()
                    strRPSComment = myVWPoint.ReadTheRPSComment(FeatureCMD)
                Else
                    strRPSComment = FeatureCMD.GetToolkitData("T1")
                End If
            Else
                ' regular feature
                strRPSComment = FeatureCMD.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_NAME, 1)
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return strRPSComment
    End Function

    ''' <summary>
    ''' Walks the alignment command's _FieldType entries with index 1, 2, 3 and so on, preferring
    ''' the expression over the plain text, maps each to its outer ES feature name and flags the
    ''' matching alignment feature for _AxisType. A name without an entry gets a new RPSFARE entry
    ''' whose Uid is that of the alignment command. Results are written into
    ''' _AlignmentFeaturesFromMR.
    ''' </summary>
    Public Shared Function CollectRPSAlignmentFeatures(ByRef _AlignmentFeaturesFromMR As ClsAlignmentFeaturesFromMeasurementRoutine,
                                                        cmd As PCDLRN.Command,
                                                        _cmds As PCDLRN.Commands,
                                                        _FieldType As PCDLRN.ENUM_FIELD_TYPES,
                                                        _AxisType As PCDLRN.PAXISTYPE) As List(Of String)
        Dim MethodName As String = $"{ConstClassName} - {NameOf(CollectRPSAlignmentFeatures)}"
        Dim FeatureList As New List(Of String)
        Dim PunktName As String

        Try
            ' Each RPS is defined in Translation, Rotation and Origin of the iterative alignment.
            ' BeispielRules: Rotationx=RPS_ZUG_LI-Y;
            ' Iterativ level RPS_ZUG_LI-Y
            ' Z 0
            ' X RPS_ZUG_LI-X
            ' Iterativ rotate = off
            Dim RPSCounter As Integer = 0
            Do
                RPSCounter += 1

                PunktName = cmd.GetExpression(_FieldType, RPSCounter)
                If String.IsNullOrEmpty(PunktName) Then
                    PunktName = cmd.GetText(_FieldType, RPSCounter)
                End If

                PunktName = GiveMe.ESFInfo.OuterESFFeatureName(PunktName)

                ' A Nothing or empty name also ends the loop below, because in VB Nothing <>
                ' String.Empty is False.
                If String.IsNullOrEmpty(PunktName) = False Then
                    ' FeatureIDsMatch ignores leading underscores, outer spaces and case, so "_P1"
                    ' matches "p1".
                    Dim found = _AlignmentFeaturesFromMR.Items.FirstOrDefault(Function(CmdWrapped) FeatureIDsMatch(CmdWrapped.ID, PunktName))

                    If found Is Nothing Then
                        found = New ClsAlignmentFeatureFromMeasurementRoutine(New ClsUID(cmd, _cmds)) With {
                            .Tpye = ClsAlignmentFeatureFromMeasurementRoutine.ENUM_ALIGN_FEATURETYPE.RPSFARE,
                            .ID = PunktName
                        }
                        _AlignmentFeaturesFromMR.Items.Add(found)
                    End If

                    ' Axis types other than X, Y and Z still find or add the entry but set no
                    ' flag.
                    Select Case _AxisType
                        Case PCDLRN.PAXISTYPE.PAXIS_X
                            found.IsRPS_Fx = True
                        Case PCDLRN.PAXISTYPE.PAXIS_Y
                            found.IsRPS_Fy = True
                        Case PCDLRN.PAXISTYPE.PAXIS_Z
                            found.IsRPS_Fz = True
                        Case Else
                    End Select

                End If
            Loop While PunktName <> String.Empty

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return FeatureList

    End Function

    ''' <summary>
    ''' For the two Ipp settings, searches every attached program for each prefix of the shared list
    ''' followed by the ID (with the feature-label indicator in front for the second setting) and
    ''' returns True with the last hit in cmd. Other settings, no hit or an exception return False
    ''' with cmd as Nothing.
    ''' </summary>
    Public Shared Function IsBMWDimensionCommandPresent(PCD As PCDLRN.Application,
                                                        Firma As ENUM_COMPANIES,
                                                        ByVal VM_FeatOrOPR As ViewModel_FeatureAndOperation, ByRef cmd As PCDLRN.Command) As Boolean
        Dim MethodName As String = $"{ConstClassName} - {NameOf(IsBMWDimensionCommandPresent)}"

        ' The implicit result variable is set first, so the paths that leave without a Return
        ' yield False.
        IsBMWDimensionCommandPresent = False

        cmd = Nothing
        Try

            Select Case Firma

                ' IsFlipped Verification
                Case ENUM_COMPANIES.BMWIpp, ENUM_COMPANIES.MBGIpp
                    Dim resultList As New List(Of PCDLRN.Command)
                    Dim ippDimensionLabels As String() = SharedPattern.SharedStrings.BMWIppDimensionPrefix
                    Dim RefFeatLabel As String = String.Empty

                    If Firma = ENUM_COMPANIES.MBGIpp Then
                        RefFeatLabel = SharedPattern.SharedStrings.BMWIppFeatureLabelIndicator
                    End If

                    For Each ippDimensionLabel As String In ippDimensionLabels
                        Dim uniqueID As String = RefFeatLabel & ippDimensionLabel & VM_FeatOrOPR.ID
                        Dim referenceFeatureCmd As PCDLRN.Command = Nothing

                        referenceFeatureCmd = ClsGiveMe.FeatureCmdFromAnyAttachedPP(VM_FeatOrOPR, uniqueID, PCD)

                        If Not referenceFeatureCmd Is Nothing Then
                            resultList.Add(referenceFeatureCmd)
                        End If
                    Next

                    If resultList.Count > 0 Then
                        cmd = resultList.Last
                        Return True
                    End If

                Case Else


                    Return False

            End Select

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function

    ''' <summary>
    ''' checks if all Dimension can be written below the Features. 
    ''' otherwise dimensions are disabled
    ''' </summary>
    ''' <param name="CSVFeaturesView"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IfDimensionsCanBeWrittenBelowFeatures(ByRef cmds As PCDLRN.Commands, ByVal CSVFeaturesView As ViewModel_CSVFeatures, ByRef DimensionsAboveFeaturesListView As MTObservableCollection(Of ViewModel_FeatureAndOperation)) As Boolean
        ' Rebuilds DimensionsAboveFeaturesListView with the marked items whose dimension cursor
        ' lies before their anchor command. The return value is False unless IndexOf throws for
        ' the cursor command, which returns True at once with the list filled only up to that
        ' item.
        Dim MethodName As String = $"{ConstClassName} - {NameOf(IfDimensionsCanBeWrittenBelowFeatures)}"

        Dim IsEnabled As Boolean = False

        Try

            Dim settings As oCSVSettings = CSVFeaturesView.VM_CSVSettings.CSVSettings

            DimensionsAboveFeaturesListView = New MTObservableCollection(Of ViewModel_FeatureAndOperation)
            Dim MarkedItems As MTObservableCollection(Of ViewModel_FeatureAndOperation) = CSVFeaturesView.VM_FeaturesAndOperationsInExecutionOrder.MarkedItems
            For Each VM_Feature_Operation As ViewModel_FeatureAndOperation In MarkedItems

                ' No check is needed when dimensions are off or when both features and dimensions
                ' are appended at the end.
                If settings.CreateDimensions Then
                    If settings.DimensionWriteAtMode = oCSVSettings.ENUM_INSERTATMODE.AtEnd _
                    AndAlso settings.InsertAtMode = oCSVSettings.ENUM_INSERTATMODE.AtEnd Then
                        ' not depending on the position of the feature to be written
                        ' because the dimension will be written at end

                    Else
                        ' The position check runs unless both modes are fromCursor and the item is
                        ' not VA.
                        If settings.DimensionWriteAtMode <> oCSVSettings.ENUM_INSERTATMODE.fromCursor _
                        OrElse settings.InsertAtMode <> oCSVSettings.ENUM_INSERTATMODE.fromCursor _
                        OrElse VM_Feature_Operation.IsVA Then

                            ' check if Dimension command is written above
                            Dim CommandAtCursor As PCDLRN.Command = PositionCursor.BasedOnSettings(cmds, settings, PositionCursor.ENUM_FOR.Dimension)

                            Dim AnchorIndex As Integer
                            Dim DimensionIndex As Integer

                            Try
                                AnchorIndex = cmds.IndexOf(CommandAtCursor)
                            Catch ex As Exception
                                ' a POVektorPunkt reference can not be added if it is above the position of the feature that is written
                                IsEnabled = True
                                Return IsEnabled
                            End Try

                            ' get command for insertion
                            Dim cmdDIstance As PCDLRN.Command

                            ' For VA items the anchor is the highest index among the commands of
                            ' all their CSV features, starting from -1; a failing lookup is
                            ' skipped. Example: indices 10 and 25 give 25, and a dimension cursor
                            ' at 20 lists the item.
                            If VM_Feature_Operation.IsVA Then
                                AnchorIndex = -1
                                For Each vmCSVFeature As ViewModel_CSVFeature In VM_Feature_Operation.VM_CSVFeatureList
                                    ' write no dimension above a WKS Feature, because we can not verify if a POVectorpoint is written above the feature in this case
                                    Try
                                        If vmCSVFeature.VM_FeatOrOPR.VWFeature Is Nothing = False _
                                AndAlso vmCSVFeature.VM_FeatOrOPR.VWFeature.PCDCmd Is Nothing = False Then
                                            Dim AnchorIndexLoc = cmds.IndexOf(vmCSVFeature.VM_FeatOrOPR.VWFeature.PCDCmd)
                                            If AnchorIndexLoc > AnchorIndex Then
                                                AnchorIndex = AnchorIndexLoc
                                            End If
                                        End If

                                    Catch ex As Exception

                                    End Try

                                Next

                                cmdDIstance = PositionCursor.BasedOnSettings(cmds, settings, PositionCursor.ENUM_FOR.Dimension)

                            Else
                                ' Non-VA items use the feature cursor as anchor and compare the
                                ' dimension cursor taken above against it.
                                AnchorIndex = cmds.IndexOf(PositionCursor.BasedOnSettings(cmds, settings, PositionCursor.ENUM_FOR.Feature))
                                cmdDIstance = CommandAtCursor
                            End If

                            DimensionIndex = cmds.IndexOf(cmdDIstance)

                            ' Strictly less: a dimension at the same index as the anchor is not
                            ' listed.
                            If DimensionIndex < AnchorIndex Then ' then change the status of VM_Feature_Operation to NONE
                                DimensionsAboveFeaturesListView.Add(VM_Feature_Operation)

                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return IsEnabled
    End Function

    ' Vergleicht zwei Feature-IDs ohne Rücksicht auf führende Unterstriche oder abschließende Leerzeichen
    Private Shared Function FeatureIDsMatch(id1 As String, id2 As String) As Boolean
        ' Blank IDs never match. Underscores are trimmed before spaces, so "__A12 " matches "a12",
        ' but " _A12" keeps its underscore and does not.
        If String.IsNullOrWhiteSpace(id1) OrElse String.IsNullOrWhiteSpace(id2) Then
            Return False
        End If
        Return String.Equals(id1.TrimStart("_"c).Trim(), id2.TrimStart("_"c).Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

End Class
