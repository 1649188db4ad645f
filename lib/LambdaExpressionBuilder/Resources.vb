Imports System.Reflection
Imports System.Resources
Imports LambdaExpressionBuilder.Interfaces

Namespace LambdaExpressionBuilder.Resources

    ''' <summary>A property that can be filtered: Id (its name), display Name and reflection Info.</summary>
    Public Class [Property]
        Public Sub New(id As String, name As String, info As PropertyInfo)
            Me.Id = id
            Me.Name = name
            Me.Info = info
        End Sub
        Public ReadOnly Property Id As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property Info As PropertyInfo
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>The public readable properties of a type; names come from the resources (key = property name).</summary>
    Public Class PropertyCollection
        Implements IPropertyCollection

        ''' <summary>
        ''' Filled once by the constructor and never changed after that; Item, ToList and both
        ''' enumerators all read this one list.
        ''' </summary>
        Private ReadOnly _Properties As List(Of [Property])

        Public Sub New(type As Type, Optional resourceManager As ResourceManager = Nothing)
            ' Keeps only public instance properties that can be read and take no index arguments,
            ' so an indexer is left out. The display Name is the resource string stored under the
            ' property's name, or the name itself when there is no resource manager or the key
            ' gives Nothing.
            _Properties = type.GetProperties(BindingFlags.Public Or BindingFlags.Instance).
                Where(Function(p) p.CanRead AndAlso p.GetIndexParameters().Length = 0).
                Select(Function(p) New [Property](p.Name, If(resourceManager?.GetString(p.Name), p.Name), p)).ToList()
        End Sub

        Default Public ReadOnly Property Item(id As String) As [Property] Implements IPropertyCollection.Item
            Get
                Dim found = _Properties.FirstOrDefault(Function(p) p.Id = id)
                ' A missing Id throws rather than returning Nothing, so callers of the indexer
                ' need no null check.
                If found Is Nothing Then Throw New KeyNotFoundException($"Property '{id}' not found.")
                Return found
            End Get
        End Property

        Public Function ToList() As List(Of [Property]) Implements IPropertyCollection.ToList
            ' Returns a copy, so callers can sort or change it without altering the collection.
            Return New List(Of [Property])(_Properties)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of [Property]) Implements IEnumerable(Of [Property]).GetEnumerator
            Return _Properties.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return _Properties.GetEnumerator()
        End Function
    End Class

End Namespace
