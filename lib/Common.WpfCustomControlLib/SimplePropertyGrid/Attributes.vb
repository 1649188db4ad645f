Namespace SimplePropertyGrid

    ''' <summary>
    ''' Position of a property in the grid: lower numbers first; properties without it follow in
    ''' their declared order.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class PropertyOrderAttribute
        Inherits Attribute

        Public Sub New(order As Integer)
            Me.Order = order
        End Sub

        Public ReadOnly Property Order As Integer
    End Class

    ''' <summary>
    ''' Gives a property a drop-down whose entries come from a class implementing IItemsSource.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class ItemsSourceAttribute
        Inherits Attribute

        Public Sub New(type As Type)
            Me.Type = type
        End Sub

        Public ReadOnly Property Type As Type
    End Class

    ''' <summary>
    ''' The entries of a drop-down in the grid.
    ''' </summary>
    Public Interface IItemsSource
        Function GetValues() As IEnumerable(Of ItemDescriptor)
    End Interface

    ''' <summary>
    ''' One entry of a drop-down: the value written to the property and the text shown for it.
    ''' </summary>
    Public Class ItemDescriptor
        Public Sub New(value As Object, displayName As String)
            Me.Value = value
            Me.DisplayName = displayName
        End Sub

        Public ReadOnly Property Value As Object
        Public ReadOnly Property DisplayName As String

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    ''' <summary>
    ''' How VisibleWhen tests the other property: IsEqual to the given value; IsTrue when it is the
    ''' Boolean True; Truthy when it is set at all (not Nothing, False, zero or an empty text).
    ''' </summary>
    Public Enum VisibleWhenMatch
        IsEqual
        IsTrue
        Truthy
    End Enum

    ''' <summary>
    ''' Shows a property in the grid only while another property of the same object matches.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class VisibleWhenAttribute
        Inherits Attribute

        ''' <summary>
        ''' Visible while the named property is Truthy.
        ''' </summary>
        Public Sub New(propertyName As String)
            Me.New(propertyName, Nothing, VisibleWhenMatch.Truthy)
        End Sub

        Public Sub New(propertyName As String, value As Object, Optional match As VisibleWhenMatch = VisibleWhenMatch.IsEqual)
            Me.PropertyName = propertyName
            Me.Value = value
            Me.MatchMode = match
        End Sub

        Public ReadOnly Property PropertyName As String
        Public ReadOnly Property Value As Object
        Public ReadOnly Property MatchMode As VisibleWhenMatch

        ''' <summary>
        ''' Whether the property carrying this attribute is shown for component. A component
        ''' without the named property shows it.
        ''' </summary>
        Public Function IsVisibleFor(component As Object) As Boolean
            Dim other As PropertyDescriptor = TypeDescriptor.GetProperties(component)(PropertyName)
            If other Is Nothing Then Return True
            Dim current As Object = other.GetValue(component)
            Select Case MatchMode
                Case VisibleWhenMatch.IsTrue
                    Return TypeOf current Is Boolean AndAlso CBool(current)
                Case VisibleWhenMatch.Truthy
                    If current Is Nothing Then Return False
                    If TypeOf current Is String Then Return CStr(current) <> String.Empty
                    If TypeOf current Is Boolean OrElse TypeOf current Is [Enum] OrElse current.GetType().IsPrimitive OrElse TypeOf current Is Decimal Then
                        Return Convert.ToDecimal(current) <> 0D
                    End If
                    Return True
                Case Else
                    Return Object.Equals(current, Value)
            End Select
        End Function
    End Class

End Namespace
