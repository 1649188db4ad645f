Imports System.IO
Imports LambdaExpressionBuilder
Imports LambdaExpressionBuilder.Common
Imports LambdaExpressionBuilder.Generics

''' <summary>Saving and loading a BitOnLayer filter (ViewModel_FilterBitOnLayerPane).</summary>
Public Class FilterFileTests

    ''' <summary>
    ''' The three properties give the filter an integer, a list-valued and a boolean comparison to
    ''' serialize.
    ''' </summary>
    Public Class Item
        Public Property Bits As Integer
        Public Property Name As String
        Public Property Active As Boolean
    End Class

    <Fact>
    Public Sub SavedFilter_LoadsAsAnEqualFilter()
        Dim Filter As New Filter(Of Item)
        ' The filter reads as Bits > 3 OR (Name In {A, B} AND Active = True). It passes the first
        ' item through the group and the third through Bits 5; the second fails on the name and
        ' the fourth on Active.
        Filter.By(Of Integer)("Bits", Operation.GreaterThan, 3, Connector.Or) _
              .StartGroup() _
              .By(Of List(Of String))("Name", Operation.In, New List(Of String) From {"A", "B"}) _
              .By(Of Boolean)("Active", Operation.Equals, True) _
              .EndGroup()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")

        ' Saving and loading use separate serializer instances, so the loaded filter can come only
        ' from the file.
        Call New FilterXmlSerializerTests With {._filter = Filter}.SerializeFilterIntoXmlIntoFile(sFile)
        Dim Loaded = TryCast(New FilterXmlSerializerTests().DeserializeXmlIntoFilterObjectFromFile(sFile), Filter(Of Item))

        Assert.NotNull(Loaded)
        ' An equal text form shows that the structure and values survived. The matching items
        ' below show that the loaded filter also evaluates the same way.
        Assert.Equal(Filter.ToString(), Loaded.ToString())
        Dim Items = {New Item With {.Bits = 1, .Name = "A", .Active = True}, New Item With {.Bits = 1, .Name = "C", .Active = True},
                     New Item With {.Bits = 5, .Name = "C", .Active = False}, New Item With {.Bits = 1, .Name = "B", .Active = False}}
        Dim Expected = Items.Where(CType(Filter, Func(Of Item, Boolean))).ToList()
        Assert.Equal(2, Expected.Count)
        Assert.Equal(Expected, Items.Where(CType(Loaded, Func(Of Item, Boolean))).ToList())
    End Sub

End Class
