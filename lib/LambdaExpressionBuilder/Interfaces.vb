Imports LambdaExpressionBuilder.Common

Namespace LambdaExpressionBuilder.Interfaces

    ''' <summary>An entry of a filter: a statement or a group of entries.</summary>
    Public Interface IFilterStatementOrGroup
        ''' <summary>Joins this entry with the next entry of the same list.</summary>
        ReadOnly Property Connector As Connector
    End Interface

    ''' <summary>One condition: property (a path such as "A.B"), operation and value(s).</summary>
    Public Interface IFilterStatement
        Inherits IFilterStatementOrGroup
        ReadOnly Property PropertyId As String
        ReadOnly Property Operation As Operation
        ReadOnly Property Value As Object
        ReadOnly Property MatchType As MatchType
        Function Matches(item As Object) As Boolean
    End Interface

    ''' <summary>Entries in parentheses.</summary>
    Public Interface IFilterGroup
        Inherits IFilterStatementOrGroup
        ReadOnly Property Group As List(Of IFilterStatementOrGroup)
    End Interface

    ''' <summary>The properties of a type that filter statements may name, by Id.</summary>
    Public Interface IPropertyCollection
        Inherits IEnumerable(Of Resources.Property)
        Default ReadOnly Property Item(id As String) As Resources.Property
        Function ToList() As List(Of Resources.Property)
    End Interface

End Namespace
