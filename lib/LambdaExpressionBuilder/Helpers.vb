Imports LambdaExpressionBuilder.Common

Namespace LambdaExpressionBuilder.Helpers

    ''' <summary>Which operations fit a property type, and how many values an operation takes.</summary>
    Public Class OperationHelper

        ''' <summary>
        ''' Includes Date, so dates get the same ordering operations as numbers.
        ''' </summary>
        Private Shared ReadOnly NumericTypes As Type() = {GetType(Byte), GetType(Short), GetType(Integer), GetType(Long), GetType(Single), GetType(Double), GetType(Decimal), GetType(Date)}

        Public Function SupportedOperations(type As Type) As List(Of Operation)
            ' A Nullable type is judged by its underlying type, e.g. Integer? by Integer.
            Dim underlying = Nullable.GetUnderlyingType(type)
            Dim t = If(underlying, type)
            Dim ops As New List(Of Operation) From {Operation.Equals, Operation.NotEquals}
            If t Is GetType(String) Then
                ops.AddRange({Operation.Contains, Operation.StartsWith, Operation.EndsWith, Operation.In, Operation.NotIn})
            ElseIf NumericTypes.Contains(t) Then
                ops.AddRange({Operation.GreaterThan, Operation.GreaterThanOrEqualTo, Operation.LessThan, Operation.LessThanOrEqualTo, Operation.Between, Operation.In, Operation.NotIn})
            ElseIf t.IsEnum Then
                ops.AddRange({Operation.In, Operation.NotIn})
            ElseIf t IsNot GetType(Boolean) AndAlso GetType(Collections.IEnumerable).IsAssignableFrom(t) Then
                ' Collection types other than String, which the first branch catches, get only
                ' In/NotIn in place of Equals/NotEquals.
                ops = New List(Of Operation) From {Operation.In, Operation.NotIn}
            End If
            ' Nullable and reference types also get IsNull/IsNotNull. String gets 9 operations,
            ' Integer 9, and Integer? 11.
            If underlying IsNot Nothing OrElse Not t.IsValueType Then ops.AddRange({Operation.IsNull, Operation.IsNotNull})
            Return ops
        End Function

        ''' <summary>0 for IsNull/IsNotNull, 2 for Between, -1 (a list of any length) for In/NotIn, else 1.</summary>
        Public Function NumberOfValuesAcceptable(operation As Operation, matchType As MatchType) As Integer
            ' The result depends only on the operation; matchType is not read.
            Select Case operation
                Case Operation.IsNull, Operation.IsNotNull : Return 0
                Case Operation.Between : Return 2
                Case Operation.In, Operation.NotIn : Return -1
                Case Else : Return 1
            End Select
        End Function

        ''' <summary>Undefined first (the default), then All and Any for operations that compare values.</summary>
        Public Function AllowedMatchTypes(operation As Operation) As List(Of MatchType)
            ' Operations that take no value get only Undefined.
            If NumberOfValuesAcceptable(operation, MatchType.Undefined) = 0 Then Return New List(Of MatchType) From {MatchType.Undefined}
            Return New List(Of MatchType) From {MatchType.Undefined, MatchType.All, MatchType.Any}
        End Function

    End Class

End Namespace
