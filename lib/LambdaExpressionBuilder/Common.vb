Imports System.Resources
Imports System.Runtime.CompilerServices

Namespace LambdaExpressionBuilder.Common

    ''' <summary>Joins a statement or group with the one that follows it. And binds tighter than Or.</summary>
    Public Enum Connector
        [And]
        [Or]
    End Enum

    ''' <summary>
    ''' How a statement treats a property that holds a collection: Undefined compares the property as a whole,
    ''' All needs every element to meet the condition, Any at least one. For other properties all three are equal.
    ''' </summary>
    Public Enum MatchType
        Undefined
        All
        Any
    End Enum

    ''' <summary>Comparison of a statement. Between takes two values, In/NotIn a list, IsNull/IsNotNull none.</summary>
    Public Enum Operation
        Equals
        NotEquals
        GreaterThan
        GreaterThanOrEqualTo
        LessThan
        LessThanOrEqualTo
        Between
        Contains
        StartsWith
        EndsWith
        [In]
        NotIn
        IsNull
        IsNotNull
    End Enum

    Public Module EnumDescription
        ''' <summary>Text for an enum value from the resources (key = value name); the name itself when there is none.</summary>
        <Extension>
        Public Function GetDescription(value As [Enum], Optional resourceManager As ResourceManager = Nothing) As String
            Dim name As String = value.ToString()
            Return If(resourceManager?.GetString(name), name)
        End Function
    End Module

End Namespace
