Imports Common.CommonEnumerations

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>A SET line: the features after it, up to the next SET line, belong to this set.</summary>
    Public Class CSV_SET
        Public Property Name As String
    End Class

    ''' <summary>
    ''' A TOL line: one tolerance with its type code (10, 11, 12 for X, Y, Z; 2 angle; 4 diameter or
    ''' width; 13 length), its limits and the output flag ("1" marks a key dimension).
    ''' </summary>
    Public Class CSV_TOL
        Public Property Name As String
        Public Property Type As String
        Public Property Lower As String
        Public Property Upper As String
        Public Property OutputFlag As String = "0"
        Public Property AxisLetter As String
        ''' <summary>The nominal value of the toleranced axis, where the program gives one.</summary>
        Public Property Nominal As String
        ''' <summary>True when the limit was taken from the company's default tolerance.</summary>
        Public Property IsLowerFromDefaultTolerance As Boolean
        Public Property IsUpperFromDefaultTolerance As Boolean
        ''' <summary>True when X, Y and Z are output whatever the output flag says (setting of the same name).</summary>
        Public Property IsXYZOutputUnconditioned As Boolean

        ''' <summary>The axis letters a dimension of the tolerance may carry: its own letter.</summary>
        Public ReadOnly Property PossibleAxisLetters As List(Of String)
            Get
                Dim Letters As New List(Of String)
                If Not String.IsNullOrEmpty(AxisLetter) Then Letters.Add(AxisLetter)
                Return Letters
            End Get
        End Property
    End Class

    Public Class CSV_TOLS
        Inherits List(Of CSV_TOL)

        ''' <summary>The first tolerance of the type code, or Nothing.</summary>
        Public Function FindByType(sType As String) As CSV_TOL
            Return Me.FirstOrDefault(Function(x) String.Equals(x.Type, sType))
        End Function
    End Class

    ''' <summary>A TG line: the tolerance group a feature refers to.</summary>
    Public Class CSV_TG
        Public Property Name As String
        Public Property TolItems As New CSV_TOLS
    End Class

    ''' <summary>A TXT line: comment lines of a feature.</summary>
    Public Class CSV_TXT
        Public Property Name As String
        Public Property Items As New List(Of String)

        Public ReadOnly Property AllItems As List(Of String)
            Get
                Return Items
            End Get
        End Property

        ''' <summary>The first comment line that contains the text; Nothing when none does.</summary>
        Public Function FindItemByString(sText As String) As String
            Return Items.FirstOrDefault(Function(x) x IsNot Nothing AndAlso x.Contains(sText))
        End Function
    End Class

    ''' <summary>An MST line: the strategy parameters of a feature.</summary>
    Public Class oCSV_MST
        Public Property MSTName As String
        Public Property ParamPairs As New List(Of oParamPair)
        ''' <summary>The measuring principle the parameters are for, e.g. "TELRILIN_BK"; the reader gives the one of the feature.</summary>
        Public Property StrategyName As String
        ''' <summary>Line number of the MST line in its file.</summary>
        Public Property IndexOfLineInCSVFile As Integer

        ''' <summary>The value of the first parameter of the name; Nothing when there is none.</summary>
        Public Function FindParamValueByRolename(strRolename As String) As String
            Return ParamPairs.FirstOrDefault(Function(x) String.Equals(x.ParamName, strRolename))?.ParamValue
        End Function

#Region "Change flags of the comparison with the program"
        Public Property IsChangeOn_TELRILIN_MEASURE_REF As Boolean
        Public Property IsChangeOn_TELRILIN_OFFSET_PROBING_PT As Boolean
        Public Property IsChangeOn_TELRILIN_STANDARDPART As Boolean
        Public Property IsChangeOn_TELRILIN_DIST_PLANE_PT As Boolean
        Public Property IsChangeOn_TELRILIN_DIST_FORM_PT1 As Boolean
        Public Property IsChangeOn_TELRILIN_DIST_FORM_PT2 As Boolean
        Public Property IsChangeOn_TELRILIN_DIST_FORM_PT_BK As Boolean
        Public Property IsChangeOn_TELRILIN_DIST_PRE_PROBING_PT1 As Boolean
        Public Property IsChangeOn_TELRILIN_DIST_PRE_PROBING_PT2 As Boolean
        Public Property IsChangeOn_TELRILIN_DIST_PRE_PROBING_PT_BK As Boolean
#End Region
    End Class

    Public Class oParamPair
        Public Property ParamName As String
        Public Property ParamValue As String
        ''' <summary>The value as read, before a flip of the feature changed it.</summary>
        Public Property ParamValueUnflipped As String
        Public Property IsChangeOn_ParamValue As Boolean
        Public Property IsChangeOn_ParamValue_Reason As New List(Of String)

        Public Sub New()
        End Sub
        Public Sub New(_ParamName As String, _ParamValue As String)
            ParamName = _ParamName
            ParamValue = _ParamValue
            ParamValueUnflipped = _ParamValue
        End Sub
    End Class

    ''' <summary>Which tolerance items of a feature are key dimensions (E-rule dimensions).</summary>
    Public Class ClsOutputFlags
        Public Property Is_TolItem_1_ERuleDimension As Boolean
        Public Property Is_TolItem_2_ERuleDimension As Boolean
        Public Property Is_TolItem_3_ERuleDimension As Boolean
        Public Property Is_TolItem_4_ERuleDimension As Boolean
        Public Property Is_TolItem_5_ERuleDimension As Boolean
    End Class

    ''' <summary>
    ''' A message of the import. CSVFeature carries the file, line number and text of the line it
    ''' is about.
    ''' </summary>
    Public Class ClsStatusFeature
        Public Property CSVFeature As ClsCSVFeature
        ''' <summary>The operation the message is about, if any.</summary>
        Public Property OPR As CSV_OPR
        Public Property Status As ENUM_STATUS
        Public Property Type As ENUM_STATUS_TYPE
        Public Property Description As String
        Public Property AdditionalInformation As String

        Public Sub New(_CSVFeature As ClsCSVFeature, _Status As ENUM_STATUS, _Type As ENUM_STATUS_TYPE, _Description As String, Optional _AdditionalInformation As String = "")
            CSVFeature = _CSVFeature
            OPR = _CSVFeature?.OPR
            Status = _Status
            Type = _Type
            Description = _Description
            AdditionalInformation = _AdditionalInformation
        End Sub
    End Class

    ''' <summary>The messages of an import or a check.</summary>
    Public Class StatusFeatures
        Inherits List(Of ClsStatusFeature)
    End Class

    ''' <summary>
    ''' An ALG line: an iterative alignment over reference features, with the RFT lines naming
    ''' them (RFTFeatureCommandList).
    ''' </summary>
    Public Class CSV_ALG
        Public Property Name As String
        Public Property Type As String
        Public Property ReferenceSystenName As String
        Public Property NumberOfReferenceFeatures As String
        Public Property NumberOfIterations As String
        Public Property TerminatingConditions As String
        Public Property CSVInputLine As String
        Public Property LineNumberInCSVFile As Integer
        Public Property RFTFeatureCommandList As New List(Of CSV_RFT)
    End Class

    ''' <summary>An RFT line: a reference feature of an ALG line, with its parameters (first the direction it aligns, X, Y or Z).</summary>
    Public Class CSV_RFT
        Public Property ReferenceFeature As String
        Public Property Parameters As New List(Of String)
        Public Property CSVInputLine As String
    End Class

    ''' <summary>A feature of an operation with the role it has there.</summary>
    Public Class oPair
        Public Property RoleName As String
        Public Property FeatureName As String
        Public Property CSVFeature As ClsCSVFeature
    End Class

    Public Class oPairs
        Inherits List(Of oPair)

        ''' <summary>The first pair of the role; Nothing when there is none.</summary>
        Public Function FindPairByRoleName(sRoleName As String) As oPair
            Return Me.FirstOrDefault(Function(x) String.Equals(x.RoleName, sRoleName))
        End Function
    End Class

End Namespace
