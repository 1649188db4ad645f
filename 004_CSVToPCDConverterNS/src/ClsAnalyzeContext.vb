' Holds the shared working state for matching a PCD part program's commands against CSV features:
' references to the presenter and the PCD application, status flags, counters and the lists that
' collect commands as they are processed. The constructor that takes a presenter stores it, then
' calls Initialize, which clears the presenter's per-run collections and gives every list a fresh
' empty instance. If Initialize does not complete, an error dialog is shown and the constructor
' throws InvalidOperationException, so that constructor never hands back a half-initialized
' context. The parameterless constructor skips all of this, leaving most lists Nothing.
Imports Common.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.Math.Convert
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services

Public Class ClsAnalyzeContext

    ''' <summary>
    ''' Prefix for the messages passed to the error dialog and to the constructor's exception.
    ''' </summary>
    Private Const ConstClassName = "ClsAnalyzeContext"


    Private _WCmd As Common.PCDWrapper.ClsCommandWrapper
    ''' <summary>
    '''   wrapper functions for Creating and Editing Commands
    ''' </summary>
    Public Property WCmd As Common.PCDWrapper.ClsCommandWrapper
        Get
            Return _WCmd
        End Get
        Set(Value As Common.PCDWrapper.ClsCommandWrapper)
            _WCmd = Value
        End Set
    End Property

    Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
    Public Property CSVFeaturesPresenter As ViewModel_CSVFeatures
        Get
            Return _CSVFeaturesPresenter
        End Get
        Set(ByVal value As ViewModel_CSVFeatures)
            _CSVFeaturesPresenter = value
        End Set
    End Property

    Private _FeaturesInPP As ViewModel_CSVFeatures.ClsFeaturesInPP

    ''' <summary>
    ''' Initialize never assigns this, so it stays Nothing until a caller sets it.
    ''' </summary>
    Public Property FeaturesInPP As ViewModel_CSVFeatures.ClsFeaturesInPP
        Get
            Return _FeaturesInPP
        End Get

        Set(ByVal value As ViewModel_CSVFeatures.ClsFeaturesInPP)
            _FeaturesInPP = value
        End Set
    End Property

    Public Property TimingAction As Action(Of String, Long) = Nothing

#Region " CSV Features Variables "

    ''' <summary>
    ''' indicator where the PP Command File comes from
    ''' </summary>
    ''' <remarks></remarks>
    Public iIndexStartLocation As Int32 = 0




    ''' <summary>
    ''' Taken from the presenter's workspace PCD view model during Initialize; Nothing when the
    ''' parameterless constructor is used.
    ''' </summary>
    Public i_PCD As PCDLRN.Application

    Public Cmds As PCDLRN.Commands
    Public Cmd As PCDLRN.Command
    Public ProcessCmd As ClsProcessCmd
#End Region


    ''' <summary>
    ''' Copied from the presenter during Initialize, so it refers to the presenter's own view model
    ''' object.
    ''' </summary>
    Public i_VM_FeatAndOPRs As ViewModel_FeaturesAndOperationsInExecutionOrder

    Public PCDCommand As ProcessThePPCommands.PCDCommandClass


    ''' <summary>
    ''' Initialize replaces this with an empty list at the start of each context.
    ''' </summary>
    Public BMWIppFeatureLabelList As List(Of String)


    ''' <summary>
    ''' counts the features in the PP file - used for icon index 
    ''' </summary>
    ''' <remarks></remarks>
    Public i_CounterFeatureAndOPRInPP As Int32 = 0


    ''' <summary>
    ''' Initialize resets this counter to 0.
    ''' </summary>
    Public cntTRANS_ALGN As Int32


    ''' <summary>
    ''' used to find the element in the PCD list
    ''' </summary>
    ''' <remarks></remarks>
    Public IndexInPP As Int32 = 0


    Public ReadPoint As PCDLRN.Command = Nothing
    Public cmdAutoConeCylinderSphere As PCDLRN.Command = Nothing
    Public cmdAutoAlignPlane As PCDLRN.Command = Nothing

    Public CurrentWorkplane As ProcessINSFile.ENUM_WORKPLANE

    Public PositiveReporting As oPositiveReporting = Nothing
    ''' <summary>
    '''   Flag that is set if the actual feature is a DMIS Feature line
    '''  DL or DE command after a COLLECTION APPLY forces true
    '''  RE_BEGIN command resets to false
    ''' </summary>
    Public IsDmisFeature As Boolean = False

    ''' <summary>
    '''   True  ==> Point Collection cmds are assigned to Feature
    ''' </summary>
    Public IsCommandBehindStartLabelAndBeforeFeature As Boolean = False

    ''' <summary>
    ''' False  ==> point not found or not an alignment
    ''' </summary>
    Public IsDMISFeatureELabelNotYetFound As Boolean = False

    ''' <summary>
    ''' False  ==> not an alignment
    ''' </summary>
    Public IsFirstAlignmentAfterStartLabelForDMISFeature As Boolean = False

    Public IsWKSAlignmentInProcess As Boolean
    Public IsLocationDimensionInProcess As Boolean = False
    Public IsThicknessAlignmentInProcess As Boolean = False
    Public IsHitsCollectionInProgress As Boolean = False

    Public LocCM_Moves As List(Of PCDLRN.Command)

    Public ListOfTransOffsetAlignmentCmd As List(Of PCDLRN.AlignCmnd)
    Public ListOfRotateOffsetAlignmentCmd As List(Of PCDLRN.AlignCmnd)

    ''' <summary>
    ''' The report text comments that are not assigned to CSV features
    ''' </summary>
    ''' <remarks></remarks>
    Public ListOfReportCommentCommands As List(Of PCDLRN.Comment)

    Public LocAlignment As PCDLRN.AlignCmnd
    Public PCDTraceFields As ProcessThePPCommands.PCDCommandClass

    ''' <summary>
    ''' alignment chain after 4nd alignment is entered
    ''' </summary>
    ''' <remarks></remarks>
    Public ListOfAlignmentChain As List(Of ProcessThePPCommands.PCDCommandClass)

    ''' <summary>
    ''' collecting all commands that belongs to one alignment
    ''' </summary>
    ''' <remarks></remarks>
    Public ListOfCommandsThatBelongsToOnePCDAlignment As ProcessThePPCommands.PCDCommandClass

    Public ListOfVWFeatureCommands As ProcessThePPCommands.PCDCommandsClass
    Public ListOfCommandsForDMISFeature As ProcessThePPCommands.PCDCommandClass = Nothing

    Public PCDFeature As ProcessThePPCommands.PCDCommandClass = Nothing
    Public MeasuredFeatureCmds As ProcessThePPCommands.PCDCommandClass = Nothing

    Public LocCM_AlgnCmd As ProcessINSFile.ChangeManager_AlignmentCommand
    Public LocCM_AlgnCmd_DMISFeature As ProcessINSFile.ChangeManager_AlignmentCommand
    Public LocCM_DimCmd As ProcessINSFile.ChangeManager_LocationDimensionCommand = Nothing
    Public LocCM_DistanceDimCmd As ProcessINSFile.ChangeManager_DistanceDimensionCommand = Nothing
    Public i_DimensionCommands As ProcessINSFile.ChangeManager_LocationDimensionCommands
    ''' <summary>
    ''' These two lists are created here and again in Initialize, so they are non-Nothing even after
    ''' the parameterless constructor.
    ''' </summary>
    Public LocCM_ThicknessAlgnCmd As List(Of ProcessINSFile.ChangeManager_ThicknessAlignmentCommand) = New List(Of ProcessINSFile.ChangeManager_ThicknessAlignmentCommand)
    Public LocCM_ThicknessTransOffset As List(Of ProcessINSFile.ChangeManager_ThicknessAlignmentCommand) = New List(Of ProcessINSFile.ChangeManager_ThicknessAlignmentCommand)
    Public VerifyIfIsFipped As ClsVerifyIfIsFlipped

    Public LastProcessedVWFeature As ProcessINSFile.ClsVWFeature = Nothing

#Region " Constructors "
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The parameter shadows the field of the same name, so inside this constructor the name refers
    ''' to the argument.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim msg = String.Format("{0}.Sub New()", ConstClassName)
        ' Stays False if an exception escapes before Initialize returns, which makes the check
        ' below throw.
        Dim isInitialized As Boolean = False

        Try
            ' Must be stored before Initialize runs, because Initialize reads the presenter
            ' through the field.
            Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
            isInitialized = Me.Initialize()
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, msg)
        End Try

        ' Initialize catches its own exceptions and returns False, so this check, not the Catch
        ' above, is what turns a failed initialization into an exception.
        If Not isInitialized Then
            Throw New InvalidOperationException(msg)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' initialize all lists
    ''' </summary>
    ''' <remarks></remarks>
    Private Function Initialize() As Boolean
        Dim returnValue As Boolean = False
        Dim msg = String.Format("{0} - {1}", ConstClassName, "Initialize")
        Try
            ' Built first, from the presenter field assigned by the constructor.
            Me.ProcessCmd = New ClsProcessCmd(Me._CSVFeaturesPresenter)
            ' Replacing the presenter's collections and clearing the others discards results from
            ' any earlier run on the same presenter.
            Me.CSVFeaturesPresenter.FeaturesFoundMoreThanOnce = New ProcessThePPCommands.PCDCommandClass
            ' If any of these presenter collections is Nothing, the NullReferenceException is
            ' caught below and Initialize returns False.
            Me.CSVFeaturesPresenter.VM_PCDCommands.Clear()
            Me.CSVFeaturesPresenter.UpdateCandidates.Clear()
            ' Each object in this chain must be non-Nothing; a missing workspace or PCD view model
            ' ends initialization through the Catch.
            Me.i_PCD = _CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD.PCD
            Me.i_VM_FeatAndOPRs = _CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            _CSVFeaturesPresenter.DictionaryListOfFeatures.Clear()
            ' A fresh part program info object replaces any earlier one on the presenter.
            _CSVFeaturesPresenter.PPInfo = New ProcessINSFile.oPPInfo
            Me.PCDCommand = New ProcessThePPCommands.PCDCommandClass
            BMWIppFeatureLabelList = New List(Of String)

            LocCM_Moves = New List(Of PCDLRN.Command)
            IsWKSAlignmentInProcess = False
            ' Both alignment references are reset so that no alignment from an earlier context
            ' carries over.
            LocCM_AlgnCmd = Nothing
            LocCM_AlgnCmd_DMISFeature = Nothing

            cntTRANS_ALGN = 0

            ' Starts empty; commands belonging to one PCD alignment are collected here.
            Me.ListOfCommandsThatBelongsToOnePCDAlignment = New ProcessThePPCommands.PCDCommandClass

            Me.ListOfTransOffsetAlignmentCmd = New List(Of PCDLRN.AlignCmnd)
            Me.ListOfRotateOffsetAlignmentCmd = New List(Of PCDLRN.AlignCmnd)
            Me.ListOfAlignmentChain = New List(Of ProcessThePPCommands.PCDCommandClass)
            Me.ListOfVWFeatureCommands = New ProcessThePPCommands.PCDCommandsClass
            Me.ListOfReportCommentCommands = New List(Of PCDLRN.Comment)
            Me.i_DimensionCommands = New ProcessINSFile.ChangeManager_LocationDimensionCommands
            ' Reassigned even though the declarations already create these lists, so each call to
            ' Initialize starts from empty lists.
            Me.LocCM_ThicknessAlgnCmd = New List(Of ProcessINSFile.ChangeManager_ThicknessAlignmentCommand)
            Me.LocCM_ThicknessTransOffset = New List(Of ProcessINSFile.ChangeManager_ThicknessAlignmentCommand)
            ' Reached only when every step above completed; any exception skips it and the result
            ' stays False.
            returnValue = True
        Catch ex As Exception
            PresenterServices.DialogService.ShowError(ex.Message, msg)
        End Try

        Return returnValue
    End Function

End Class
