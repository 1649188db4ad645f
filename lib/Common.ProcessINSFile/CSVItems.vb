Imports Common.CommonEnumerations

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' An item of a CSV feature file that takes part in the execution order: a feature or an
    ''' operation. ID is its name.
    ''' </summary>
    Public Interface ICSVFeature
        ReadOnly Property ID As String
    End Interface

    ''' <summary>Features and operations in list order.</summary>
    Public Class ICSVFeatures
        Inherits List(Of ICSVFeature)
    End Class

    ''' <summary>Settings the import reads with the file.</summary>
    Public Class oCSVSettings
        Public Property Firma As ENUM_COMPANIES = ENUM_COMPANIES.NoCompanySelected
    End Class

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
    End Class

    ''' <summary>An MST line: the strategy parameters of a feature.</summary>
    Public Class oCSV_MST
        Public Property MSTName As String
        Public Property ParamPairs As New List(Of oParamPair)
    End Class

    Public Class oParamPair
        Public Property ParamName As String
        Public Property ParamValue As String

        Public Sub New()
        End Sub
        Public Sub New(_ParamName As String, _ParamValue As String)
            ParamName = _ParamName
            ParamValue = _ParamValue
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

    Public Enum ENUM_STATUS
        [Error]
    End Enum

    Public Enum ENUM_STATUS_TYPE
        SelectedFileDoesNotMatchGenericSpecifications
    End Enum

    ''' <summary>
    ''' A message of the import. CSVFeature carries the file, line number and text of the line it
    ''' is about.
    ''' </summary>
    Public Class ClsStatusFeature
        Public Property CSVFeature As ClsCSVFeature
        Public Property Status As ENUM_STATUS
        Public Property Type As ENUM_STATUS_TYPE
        Public Property Description As String

        Public Sub New(_CSVFeature As ClsCSVFeature, _Status As ENUM_STATUS, _Type As ENUM_STATUS_TYPE, _Description As String)
            CSVFeature = _CSVFeature
            Status = _Status
            Type = _Type
            Description = _Description
        End Sub
    End Class

End Namespace
