' Declares two view-model contracts: a standard-part item exposing its ViewModel_StandardPart
' parent and a read-only flag, and a CSV feature carrying change and presence flags, source-file
' and part-program references, and methods to write itself to CSV and refresh its status against a
' part program.
Option Strict On
Option Explicit On
Imports System.IO
Imports Common.SerializableCommentClasses

Namespace ViewModel

    Public Interface IViewModel_StandardPart
        ReadOnly Property Parent As ViewModel_StandardPart
        ReadOnly Property IsReadOnly As Boolean
    End Interface

    Public Interface IViewModel_CSVFeature

        ''' <summary>
        ''' Handlers receive IsChangeCSVFeaturePresenterEventArgs when an implementer reports a
        ''' change-status update.
        ''' </summary>
        Event IsChangeOnICSVFeaturePresenterEvent As EventHandler(Of IsChangeCSVFeaturePresenterEventArgs)

        ReadOnly Property VM_CSVFeatures() As ViewModel_CSVFeatures
        Property StatusAlignmentFeatureView As ViewModel_StatusAlignmentFeature

        Property IsSymmetrical As Boolean
        Property IsAlreadyPresentInPP As Boolean
        Property IsAlreadyPresentPartially As Boolean
        Property IsIncompletlyDefined As Boolean
        Property IsMarkedToReplaceWithATKFeature As Boolean
        Property IsFoundInPPButNotPresentInCSVList As Boolean
        Property IsChangeFeature As Boolean
        ReadOnly Property IsCADUpdateSupported As Boolean
        Property IsChangeOn_XYZFeature As Boolean
        Property IsChangeOn_IJKFeature As Boolean
        Property IsChangeOn_FidesLines_MissingFidesLines As Boolean
        Property IsChangeOn_BMWIpp_MissingFeatureLabel As Boolean
        Property IsChangeOn_Tolerance As Boolean
        Property IsChangeOn_KField As Boolean
        Property IsDeletionCandidate As Boolean
        Property IsMeasuredAsLaserFeature As Boolean
        Property SetID As String
        Property VM_SectionCutPlane As ViewModel_CSVFeature
        ReadOnly Property ID_TELRILIN_MEASURE_REF As String
        ReadOnly Property FeatureType As String
        ReadOnly Property Alignment_ID As String
        ReadOnly Property CSVFileName As String
        ReadOnly Property CSVFullFilename As String
        Property CSVInputLine As String
        ReadOnly Property Layer As String


        ''' <summary>
        ''' Writes through a StreamWriter supplied by the caller and returns a Boolean success flag.
        ''' </summary>
        Function Write_ToCSVFile(ByVal SW As StreamWriter) As Boolean

        Function ResetChangeStatus() As Boolean
        ''' <summary>
        ''' VM_FeatOrOPR is ByRef, so an implementation may replace the caller's variable, not only
        ''' change the object it refers to.
        ''' </summary>
        Function UpdateChangeStatus(ByRef VM_FeatOrOPR As ViewModel_FeatureAndOperation) As Boolean
        Function UpdateLayerInViewModel() As Boolean
        Function UpdateViewWithFeatureStatusInPartProgram(ByVal Cmds As PCDLRN.Commands) As Boolean

        Property FileInfoPP As IO.FileInfo
        Property IDInAttachPP As String

        Property IPEUidMappen() As IPP_DMS.ClsIPEMappenItem

    End Interface

End Namespace
