Imports LambdaExpressionBuilder.Common
Imports LambdaExpressionBuilder.Generics
Imports LambdaExpressionBuilder.Helpers
Imports LambdaExpressionBuilder.Interfaces

Public Class FilterTests

    ''' <summary>
    ''' Layer sits under Item so that dotted property paths can be tested.
    ''' </summary>
    Public Class Layer
        Public Property Bit0 As Boolean
        Public Property Bit1 As Boolean
        Public Property Value As Integer
    End Class

    Public Class Item
        Public Property Name As String
        Public Property VM_BitOnLayer As Layer
        Public Property Triggers As List(Of Integer)
    End Class

    ''' <summary>
    ''' An empty triggers argument gives an empty list, as for item c, not Nothing.
    ''' </summary>
    Private Shared Function Make(name As String, b0 As Boolean, b1 As Boolean, v As Integer, ParamArray triggers As Integer()) As Item
        Return New Item With {.Name = name, .VM_BitOnLayer = New Layer With {.Bit0 = b0, .Bit1 = b1, .Value = v}, .Triggers = triggers.ToList()}
    End Function

    ''' <summary>
    ''' Item a has Bit0, value 1 and triggers {1, 2}. Item b has Bit1, value 5 and {2}. Item c has
    ''' both bits, value 9 and an empty list. Item d has neither a layer nor a list. Expected
    ''' strings list the passing names in this order.
    ''' </summary>
    Private Shared ReadOnly Items As Item() = {
        Make("a", True, False, 1, 1, 2),
        Make("b", False, True, 5, 2),
        Make("c", True, True, 9),
        New Item With {.Name = "d"}}

    ''' <summary>
    ''' The filter is converted to a predicate, and the names of passing items are joined, so "ac"
    ''' means a and c matched.
    ''' </summary>
    Private Shared Function Pass(f As Filter(Of Item)) As String
        Return String.Concat(Items.Where(CType(f, Func(Of Item, Boolean))).Select(Function(i) i.Name))
    End Function

    <Fact>
    Public Sub EmptyFilter_LetsEveryItemPass()
        Dim f As New Filter(Of Item)
        Assert.Equal("abcd", Pass(f))
        Assert.Equal(String.Empty, f.ToString())
    End Sub

    <Fact>
    Public Sub NestedProperty_IsRead_AndAMissingStepDoesNotMatch()
        Dim f As New Filter(Of Item)
        ' Item d has no layer, so the path cannot be followed; the test expects no match rather
        ' than an exception.
        f.By(Of Boolean)("VM_BitOnLayer.Bit0", Operation.Equals, True)
        Assert.Equal("ac", Pass(f))
        Assert.Equal("VM_BitOnLayer.Bit0 Equals True", f.ToString())
    End Sub

    <Fact>
    Public Sub AndBindsTighterThanOr_AndGroupsChangeTheOrder()
        ' Bit0 AND Bit1 OR Value = 5  ->  (a∧b) ∨ c : items c (both bits) and b (value 5)
        Dim f As New Filter(Of Item)
        ' A statement's connector joins it to the next one. Bit0 AND Bit1 groups first, so c
        ' passes on its bits and b on value 5, while a has only Bit0.
        f.By(Of Boolean)("VM_BitOnLayer.Bit0", Operation.Equals, True, Connector.And)
        f.By(Of Boolean)("VM_BitOnLayer.Bit1", Operation.Equals, True, Connector.Or)
        f.By(Of Integer)("VM_BitOnLayer.Value", Operation.Equals, 5)
        Assert.Equal("bc", Pass(f))
        Assert.Equal("VM_BitOnLayer.Bit0 Equals True AND VM_BitOnLayer.Bit1 Equals True OR VM_BitOnLayer.Value Equals 5", f.ToString())

        ' Bit0 AND (Bit1 OR Value = 1) : a (value 1) and c (bit1)
        Dim g As New Filter(Of Item)
        ' With no connector given, the statement joins the group with AND, as ToString shows.
        ' Inside the group the OR is evaluated first: a has Bit0 and value 1, c has Bit0 and Bit1,
        ' and b lacks Bit0.
        g.By(Of Boolean)("VM_BitOnLayer.Bit0", Operation.Equals, True)
        g.StartGroup()
        g.By(Of Boolean)("VM_BitOnLayer.Bit1", Operation.Equals, True, Connector.Or)
        g.By(Of Integer)("VM_BitOnLayer.Value", Operation.Equals, 1)
        g.EndGroup()
        Assert.Equal("ac", Pass(g))
        Assert.Equal("VM_BitOnLayer.Bit0 Equals True AND (VM_BitOnLayer.Bit1 Equals True OR VM_BitOnLayer.Value Equals 1)", g.ToString())
        ' The whole group counts as one statement, the second in the list.
        Assert.IsAssignableFrom(Of IFilterGroup)(g.Statements(1))
    End Sub

    <Fact>
    Public Sub ValueOperations_BetweenInAndStrings()
        ' Between includes both ends, so values 1 and 5 match and 9 does not. NotIn also matches
        ' d, which has no layer at all.
        Assert.Equal("ab", Pass(New Filter(Of Item)().By("VM_BitOnLayer.Value", Operation.Between, New List(Of Integer) From {1, 5})))
        Assert.Equal("ac", Pass(New Filter(Of Item)().By("VM_BitOnLayer.Value", Operation.In, New List(Of Integer) From {1, 9})))
        Assert.Equal("bd", Pass(New Filter(Of Item)().By("VM_BitOnLayer.Value", Operation.NotIn, New List(Of Integer) From {1, 9})))
        Assert.Equal("c", Pass(New Filter(Of Item)().By("VM_BitOnLayer.Value", Operation.GreaterThan, 5)))
        ' IsNull tests the layer itself, and only d lacks one.
        Assert.Equal("d", Pass(New Filter(Of Item)().By(Of Object)("VM_BitOnLayer", Operation.IsNull, Nothing)))
        Assert.Equal("b", Pass(New Filter(Of Item)().By("Name", Operation.StartsWith, "b")))
    End Sub

    <Fact>
    Public Sub MatchType_DecidesForCollectionProperties()
        ' Any matches when some element equals 2: a with {1, 2} and b with {2}.
        Assert.Equal("ab", Pass(New Filter(Of Item)().By("Triggers", Operation.Equals, 2, Connector.And, MatchType.Any)))
        ' All holds for the empty list of c as well; d has no list at all and does not match.
        Assert.Equal("bc", Pass(New Filter(Of Item)().By("Triggers", Operation.Equals, 2, Connector.And, MatchType.All)))
    End Sub

    <Fact>
    Public Sub OperationHelper_OffersOperationsAndValueCountsByType()
        ' Boolean offers only Equals and NotEquals, in that order. IsNull is offered for Integer?
        ' but not for Integer. Between takes 2 values, IsNull takes 0, and In returns -1.
        Dim h As New OperationHelper
        Assert.Equal(New Operation() {Operation.Equals, Operation.NotEquals}, h.SupportedOperations(GetType(Boolean)).ToArray())
        Assert.Contains(Operation.Between, h.SupportedOperations(GetType(Integer)))
        Assert.DoesNotContain(Operation.IsNull, h.SupportedOperations(GetType(Integer)))
        Assert.Contains(Operation.IsNull, h.SupportedOperations(GetType(Integer?)))
        Assert.Equal(2, h.NumberOfValuesAcceptable(Operation.Between, MatchType.Undefined))
        Assert.Equal(-1, h.NumberOfValuesAcceptable(Operation.In, MatchType.Undefined))
        Assert.Equal(0, h.NumberOfValuesAcceptable(Operation.IsNull, MatchType.Undefined))
        Assert.Equal(MatchType.Undefined, h.AllowedMatchTypes(Operation.Equals)(0))
    End Sub

End Class
