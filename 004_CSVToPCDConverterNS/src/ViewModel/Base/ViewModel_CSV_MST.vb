Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel

    ''' <summary>Tree item of a feature's measuring strategy (MST) with its parameter pairs as children.</summary>
    Public Class ViewModel_CSV_MST
        Inherits ViewModelBase_TreeView

        ''' <summary>The strategy parameters whose changes the change manager compares and flags.</summary>
        Public Shared ReadOnly Property CM_SupportedParameters As String() = {
            "TELRILIN_MEASURE_REF", "TELRILIN_STANDARDPART", "TELRILIN_OFFSET_PROBING_PT",
            "TELRILIN_DIST_PRE_PROBING_PT1", "TELRILIN_DIST_PRE_PROBING_PT2", "TELRILIN_DIST_PRE_PROBING_PT_BK",
            "TELRILIN_DIST_FORM_PT1", "TELRILIN_DIST_FORM_PT2", "TELRILIN_DIST_FORM_PT_BK", "TELRILIN_DIST_PLANE_PT"}

        Private ReadOnly _MST As oCSV_MST

        Public Sub New()
        End Sub

        Public Sub New(MST As oCSV_MST, VM_CSVFeature As ViewModel_CSVFeature)
            MyBase.New(VM_CSVFeature, False)
            _MST = MST
            If MST Is Nothing Then Return
            For Each pair As oParamPair In MST.ParamPairs
                Dim pairView As New ViewModel_CSV_MSTParamPair(pair, Me, VM_CSVFeature)
                VM_MSTParamPairs.Add(pairView)
                _children.Add(pairView)
            Next
        End Sub

        Public ReadOnly Property MST As oCSV_MST
            Get
                Return _MST
            End Get
        End Property

        Public ReadOnly Property StrategyName As String
            Get
                Return _MST?.StrategyName
            End Get
        End Property

        Public ReadOnly Property VM_MSTParamPairs As New ViewModel_CSV_MSTParamPairs

        ''' <summary>The first parameter pair of this name; Nothing when there is none.</summary>
        Public Function FindParamPairByParamName(ParamName As String) As ViewModel_CSV_MSTParamPair
            Return VM_MSTParamPairs.FindByRoleName(ParamName)
        End Function

        ''' <summary>The value of the parameter of this name; Nothing when there is none.</summary>
        Public Function GetParmValueByParamName(ParamName As String) As String
            Return FindParamPairByParamName(ParamName)?.ParamValue
        End Function

    End Class

    ''' <summary>Tree item of a feature's tolerance group (TG).</summary>
    Public Class ViewModel_CSV_TG
        Inherits ViewModelBase_TreeView

        Public Sub New(TG As CSV_TG, VM_CSVFeature As ViewModel_CSVFeature)
            MyBase.New(VM_CSVFeature, False)
            Me.TG = TG
        End Sub

        Public ReadOnly Property TG As CSV_TG

    End Class

End Namespace
