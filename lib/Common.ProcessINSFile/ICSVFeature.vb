Imports Common.CommonEnumerations
Imports Common.PCDWrapper

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' An item of a CSV feature file that takes part in the execution order: a feature or an
    ''' operation. ID is its name. An operation answers for its own feature row (GetCSVFeature)
    ''' where a feature's data is asked for.
    ''' </summary>
    Public Interface ICSVFeature
        Property ID As String
        ReadOnly Property CSVFileName As String
        ReadOnly Property VWMP As String
        ReadOnly Property TXT As CSV_TXT
        ReadOnly Property AlnAxis As ClsAlnAxis
        Property Layer As String
        Property ArmAssignment As ENUM_ARMASSIGNMENT
        Property Operation As ENUM_OPERATION
        Property PCDFeatureBitmapSourceUri As Uri
        ''' <summary>The feature row of the item: the feature itself, or the row of the operation's own name.</summary>
        Function GetCSVFeature() As ClsCSVFeature
        Function GetMessStrategyName() As String
        ReadOnly Property IsHole As Boolean
        ReadOnly Property IsMeasuredFeature As Boolean
        ReadOnly Property IsReferencedByZZ As Boolean
        Property IsAlreadyPresentInPP As Boolean
        Property IsMarkedForWriteIt As Boolean
        Property IsWrittenAlready As Boolean
        Property IsEinstellpunkt As Boolean
        Property IsNebenRPS As Boolean
        Property IsNebenRPSInWKSAlignmentLoop As Boolean
        Property IsPOVectorPointInsideAlignmentLoop As Boolean
        Property IsSelectedAsAlignmentOrEinstellpunkt As Boolean
        Property IndexInMarkedItems As Integer
        Property WrappedPOPunkt As ClsCommandWrapper
    End Interface

    ''' <summary>Features and operations in list order.</summary>
    Public Class ICSVFeatures
        Inherits List(Of ICSVFeature)

        Public Sub New()
        End Sub

        Public Sub New(Items As IEnumerable(Of ICSVFeature))
            MyBase.New(Items)
        End Sub

        ''' <summary>The worker of the background job that works on the list, if any.</summary>
        Public Property AsyncWorker As ComponentModel.BackgroundWorker
    End Class

    ''' <summary>
    ''' The alignment axes of a feature (RPS point): main axes X, Y, Z, secondary axes fx, fy, fz,
    ''' the horizontal and vertical marks H and V, and the RPS number of its alignment comment
    ''' (e.g. "RPS_23_FXZ fY").
    ''' </summary>
    Public Class ClsAlnAxis
        Public Property X As Boolean
        Public Property Y As Boolean
        Public Property Z As Boolean
        Public Property fx As Boolean
        Public Property fy As Boolean
        Public Property fz As Boolean
        Public Property fxInRPSFeature As Boolean
        Public Property fyInRPSFeature As Boolean
        Public Property fzInRPSFeature As Boolean
        Public Property H As Boolean
        Public Property V As Boolean
        Public Property IsNebenRPSFeatureInSymmetriepunkt As Boolean
        ''' <summary>The alignment comment the axes were read from.</summary>
        Public Property RPSAlignmentComment As String
        Public Property sRPSFeatureNummer As String

        ''' <summary>sRPSFeatureNummer as number; 0 when it is none.</summary>
        Public ReadOnly Property iRPSFeatureNummer As Integer
            Get
                Dim i As Integer
                Return If(Integer.TryParse(sRPSFeatureNummer, i), i, 0)
            End Get
        End Property

        ''' <summary>
        ''' The RPS alignment comment of the axes: "RPS_", the RPS number (0 when none), "_", then
        ''' "F" with the main axes and, if any, " f" with the secondary axes, e.g. "RPS_23_FXZ fY".
        ''' </summary>
        Public Function CreateFeatureRPSAlignmentComment(Feature As ClsCSVFeature) As String
            Dim sMain As String = If(X, "X", "") & If(Y, "Y", "") & If(Z, "Z", "")
            Dim sSecondary As String = If(fx, "X", "") & If(fy, "Y", "") & If(fz, "Z", "")
            Dim sComment As String = $"RPS_{iRPSFeatureNummer}_"
            If sMain.Length > 0 Then sComment &= "F" & sMain
            If sSecondary.Length > 0 Then sComment &= If(sMain.Length > 0, " ", "") & "f" & sSecondary
            Return sComment
        End Function
    End Class

End Namespace
