Imports System.Collections
Imports System.Globalization
Imports System.Linq.Expressions
Imports LambdaExpressionBuilder.Common
Imports LambdaExpressionBuilder.Interfaces

Namespace LambdaExpressionBuilder.Generics

    ''' <summary>
    ''' A filter for items of type TClass, put together from statements (By) and groups (StartGroup ... EndGroup).
    ''' It converts to a predicate, Func(Of TClass, Boolean) or its expression; an empty filter lets every item pass.
    ''' ToString gives the readable form, e.g. "A.B Equals True AND (C GreaterThan 3 OR D IsNull)".
    ''' </summary>
    Public Class Filter(Of TClass)

        ''' <summary>
        ''' Groups opened by StartGroup and not yet closed by EndGroup. The top of the stack
        ''' receives new entries, so nested groups build a tree under Statements.
        ''' </summary>
        Private ReadOnly _OpenGroups As New Stack(Of FilterGroup)

        ''' <summary>
        ''' Top-level entries in the order they were added. Combine and Describe walk this tree, and
        ''' the XML serializer reads and fills this list by reflection through its name.
        ''' </summary>
        Public ReadOnly Property Statements As New List(Of IFilterStatementOrGroup)

        Private ReadOnly Property CurrentList As List(Of IFilterStatementOrGroup)
            Get
                ' With no open group, entries go to the top level; otherwise they go to the
                ' innermost open group. For example, StartGroup, StartGroup, By puts the statement
                ' into the second group, which sits inside the first.
                Return If(_OpenGroups.Count > 0, _OpenGroups.Peek().Group, Statements)
            End Get
        End Property

        ''' <summary>Adds a statement to the open group (or the top level).</summary>
        Public Function By(Of TPropertyType)(propertyId As String, operation As Operation, value As TPropertyType,
                                             Optional connector As Connector = Connector.And,
                                             Optional matchType As MatchType = MatchType.Undefined) As Filter(Of TClass)
            ' A statement's connector joins it to the entry after it, not the one before. Combine
            ' and Describe read the connector of entry i-1 when they reach entry i, so the
            ' connector of the last entry in a list is never read.
            CurrentList.Add(New FilterStatement(propertyId, operation, value, connector, matchType))
            ' Returning Me lets calls chain, e.g. By(...).StartGroup().By(...).EndGroup().
            Return Me
        End Function

        ''' <summary>Opens a group; the statements until EndGroup go into it.</summary>
        Public Function StartGroup(Optional connector As Connector = Connector.And) As Filter(Of TClass)
            Dim group As New FilterGroup(connector)
            ' The group is added to the current list before it is pushed. That makes it a child of
            ' the enclosing group (or the top level), and then the target for the entries that
            ' follow.
            CurrentList.Add(group)
            _OpenGroups.Push(group)
            Return Me
        End Function

        Public Function EndGroup() As Filter(Of TClass)
            ' Popping only changes where later entries go. BuildExpression does not check for
            ' groups left open; they are already in the tree and get evaluated.
            If _OpenGroups.Count = 0 Then Throw New InvalidOperationException("EndGroup without StartGroup.")
            _OpenGroups.Pop()
            Return Me
        End Function

        Public Function BuildExpression() As Expression(Of Func(Of TClass, Boolean))
            Dim item = Expression.Parameter(GetType(TClass), "item")
            ' The parameter is converted to Object because IFilterStatement.Matches takes Object.
            Return Expression.Lambda(Of Func(Of TClass, Boolean))(Combine(Statements, Expression.Convert(item, GetType(Object))), item)
        End Function

        ''' <summary>AND chains, joined by OR: a AND b OR c is (a AND b) OR c.</summary>
        Private Shared Function Combine(entries As List(Of IFilterStatementOrGroup), item As Expression) As Expression
            ' An empty filter or empty group becomes the constant True. Inside "a AND ()" that
            ' reduces the whole expression to a.
            If entries.Count = 0 Then Return Expression.Constant(True)
            Dim orTerms As New List(Of Expression)
            Dim chain As Expression = Nothing
            For i = 0 To entries.Count - 1
                Dim part As Expression
                Dim group = TryCast(entries(i), IFilterGroup)
                If group IsNot Nothing Then
                    part = Combine(group.Group, item)
                Else
                    ' The statement object itself is captured as a constant, and its Matches
                    ' method is called when the predicate runs. The expression holds a reference
                    ' to that object, so changing the statement's properties later changes what an
                    ' already built predicate returns.
                    part = Expression.Call(Expression.Constant(entries(i), GetType(IFilterStatement)), GetType(IFilterStatement).GetMethod(NameOf(IFilterStatement.Matches)), item)
                End If
                ' With entries a(And) b(Or) c(And) d, the loop runs as follows. At i=0, chain=a.
                ' At i=1, a's connector is And, so chain becomes a AndAlso b. At i=2, b's
                ' connector is Or, so a∧b moves to orTerms and chain=c. At i=3, chain becomes c
                ' AndAlso d.
                If chain Is Nothing Then
                    chain = part
                ElseIf entries(i - 1).Connector = Connector.Or Then
                    orTerms.Add(chain)
                    chain = part
                Else
                    chain = Expression.AndAlso(chain, part)
                End If
            Next
            ' The last open chain is always added, so orTerms is never empty here. Aggregate
            ' therefore does not throw, and a single term is returned unchanged.
            orTerms.Add(chain)
            Return orTerms.Aggregate(Function(a, b) Expression.OrElse(a, b))
        End Function

        Public Shared Widening Operator CType(filter As Filter(Of TClass)) As Func(Of TClass, Boolean)
            ' Each conversion builds and compiles a new expression.
            Return filter.BuildExpression().Compile()
        End Operator

        Public Shared Widening Operator CType(filter As Filter(Of TClass)) As Expression(Of Func(Of TClass, Boolean))
            Return filter.BuildExpression()
        End Operator

        Public Overrides Function ToString() As String
            Return Describe(Statements)
        End Function

        Private Shared Function Describe(entries As List(Of IFilterStatementOrGroup)) As String
            Dim parts As New Text.StringBuilder
            For i = 0 To entries.Count - 1
                ' Each connector is printed in upper case between two entries, with the same
                ' precedence Combine uses. Only groups get parentheses, so "a AND b OR c" means (a
                ' AND b) OR c.
                If i > 0 Then parts.Append(" " & entries(i - 1).Connector.ToString().ToUpperInvariant() & " ")
                Dim group = TryCast(entries(i), IFilterGroup)
                parts.Append(If(group IsNot Nothing, "(" & Describe(group.Group) & ")", entries(i).ToString()))
            Next
            Return parts.ToString()
        End Function

    End Class

    ''' <summary>
    ''' A node of the filter tree. Its Connector joins the whole group to the entry that follows it;
    ''' Group holds its children in order.
    ''' </summary>
    Public Class FilterGroup
        Implements IFilterGroup

        Public Sub New(Optional connector As Connector = Connector.And)
            Me.Connector = connector
        End Sub

        Public Property Connector As Connector Implements IFilterStatementOrGroup.Connector
        Public ReadOnly Property Group As New List(Of IFilterStatementOrGroup) Implements IFilterGroup.Group
    End Class

    ''' <summary>One condition on the value found at PropertyId (a property path; Nothing when a step on it is Nothing).</summary>
    Public Class FilterStatement
        Implements IFilterStatement

        ''' <summary>
        ''' Value is stored as Object. Between reads it as a collection of two values, and In/NotIn
        ''' read it as a collection. Any other value counts as a one-element list (see Values).
        ''' </summary>
        Public Sub New(propertyId As String, operation As Operation, value As Object, Optional connector As Connector = Connector.And, Optional matchType As MatchType = MatchType.Undefined)
            Me.PropertyId = propertyId
            Me.Operation = operation
            Me.Value = value
            Me.Connector = connector
            Me.MatchType = matchType
        End Sub

        Public Property PropertyId As String Implements IFilterStatement.PropertyId
        Public Property Operation As Operation Implements IFilterStatement.Operation
        Public Property Value As Object Implements IFilterStatement.Value
        Public Property Connector As Connector Implements IFilterStatementOrGroup.Connector
        Public Property MatchType As MatchType Implements IFilterStatement.MatchType

        Public Function Matches(item As Object) As Boolean Implements IFilterStatement.Matches
            Dim actual = GetPropertyValue(item)
            ' Strings are IEnumerable of Char but are excluded, so they are compared as a whole.
            ' All over an empty collection is True and Any is False, following LINQ.
            If MatchType <> MatchType.Undefined AndAlso TypeOf actual Is IEnumerable AndAlso TypeOf actual IsNot String Then
                Dim elements = DirectCast(actual, IEnumerable).Cast(Of Object)()
                Return If(MatchType = MatchType.All, elements.All(AddressOf Test), elements.Any(AddressOf Test))
            End If
            Return Test(actual)
        End Function

        Private Function GetPropertyValue(item As Object) As Object
            Dim current = item
            ' The path is followed one property at a time on the runtime type of each step, so
            ' properties of derived types are found. For "A.B" with A set to Nothing, the result
            ' is Nothing, so IsNull passes. A name that does not exist on a non-Nothing step
            ' throws.
            For Each name In PropertyId.Split("."c)
                If current Is Nothing Then Return Nothing
                Dim info = current.GetType().GetProperty(name)
                If info Is Nothing Then Throw New ArgumentException($"'{current.GetType().Name}' has no property '{name}' ({PropertyId}).")
                current = info.GetValue(current)
            Next
            Return current
        End Function

        Private Function Test(actual As Object) As Boolean
            Select Case Operation
                Case Operation.IsNull : Return actual Is Nothing
                Case Operation.IsNotNull : Return actual IsNot Nothing
                Case Operation.Equals : Return AreEqual(actual, Value)
                Case Operation.NotEquals : Return Not AreEqual(actual, Value)
                Case Operation.In : Return Values().Any(Function(v) AreEqual(actual, v))
                Case Operation.NotIn : Return Not Values().Any(Function(v) AreEqual(actual, v))
            End Select
            ' Ordering and text operations fail on Nothing instead of throwing.
            If actual Is Nothing Then Return False
            Select Case Operation
                Case Operation.GreaterThan : Return Compare(actual, Value) > 0
                Case Operation.GreaterThanOrEqualTo : Return Compare(actual, Value) >= 0
                Case Operation.LessThan : Return Compare(actual, Value) < 0
                Case Operation.LessThanOrEqualTo : Return Compare(actual, Value) <= 0
                Case Operation.Between
                    Dim bounds = Values()
                    If bounds.Count <> 2 Then Throw New ArgumentException($"Between needs two values ({PropertyId}).")
                    ' Both bounds are inclusive: with bounds 1 and 5, the values 1 and 5 pass and
                    ' 6 fails.
                    Return Compare(actual, bounds(0)) >= 0 AndAlso Compare(actual, bounds(1)) <= 0
                ' The actual value is compared through its ToString text, so a number 123 Contains
                ' "2" is True. String.Contains(String) is ordinal and case-sensitive, like the two
                ' cases below it.
                Case Operation.Contains : Return actual.ToString().Contains(CStr(Value))
                Case Operation.StartsWith : Return actual.ToString().StartsWith(CStr(Value), StringComparison.Ordinal)
                Case Operation.EndsWith : Return actual.ToString().EndsWith(CStr(Value), StringComparison.Ordinal)
            End Select
            Throw New NotSupportedException(Operation.ToString())
        End Function

        Private Function Values() As List(Of Object)
            ' A collection Value is copied into a list of its items; anything else, Nothing
            ' included, is wrapped as a single item.
            If TypeOf Value Is IEnumerable AndAlso TypeOf Value IsNot String Then Return DirectCast(Value, IEnumerable).Cast(Of Object)().ToList()
            Return New List(Of Object) From {Value}
        End Function

        Private Shared Function AreEqual(actual As Object, expected As Object) As Boolean
            ' Two Nothings are equal; Nothing and a value are not.
            If actual Is Nothing OrElse expected Is Nothing Then Return actual Is expected
            ' The expected value is converted to the runtime type of the actual value. Actual
            ' Integer 5 against expected Long 5 becomes Int32 5, so they are equal. A value that
            ' cannot be converted makes Convert.ChangeType throw.
            Return actual.Equals(ConvertTo(expected, actual.GetType()))
        End Function

        Private Shared Function Compare(actual As Object, expected As Object) As Integer
            ' The actual value must implement IComparable, or DirectCast throws.
            Return DirectCast(actual, IComparable).CompareTo(ConvertTo(expected, actual.GetType()))
        End Function

        Private Shared Function ConvertTo(value As Object, type As Type) As Object
            If type.IsInstanceOfType(value) Then Return value
            ' Enum.ToObject turns an integral value into the enum member with that number.
            If type.IsEnum Then Return [Enum].ToObject(type, value)
            Return Convert.ChangeType(value, type, CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function ToString() As String
            Select Case Operation
                Case Operation.IsNull, Operation.IsNotNull : Return $"{PropertyId} {Operation}"
                Case Operation.Between
                    Dim bounds = Values()
                    ' Between prints the first and last item of the value list.
                    Return $"{PropertyId} {Operation} {Format(bounds.FirstOrDefault())} and {Format(bounds.LastOrDefault())}"
                Case Operation.In, Operation.NotIn : Return $"{PropertyId} {Operation} ({String.Join(", ", Values().Select(AddressOf Format))})"
                Case Else : Return $"{PropertyId} {Operation} {Format(Value)}"
            End Select
        End Function

        Private Shared Function Format(value As Object) As String
            ' Strings are quoted, Nothing is written as a word, and other values use invariant
            ' formatting.
            If TypeOf value Is String Then Return $"'{value}'"
            Return If(value Is Nothing, "Nothing", Convert.ToString(value, CultureInfo.InvariantCulture))
        End Function

    End Class

End Namespace
