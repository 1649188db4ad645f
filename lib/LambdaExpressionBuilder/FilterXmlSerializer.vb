Imports System.Collections
Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq
Imports LambdaExpressionBuilder.Common
Imports LambdaExpressionBuilder.Generics
Imports LambdaExpressionBuilder.Interfaces

Namespace LambdaExpressionBuilder

    ''' <summary>
    ''' Writes a filter (a Filter(Of T)) to an XML file and reads it back, statements and groups in
    ''' their order:
    '''   &lt;Filter Type="type of T"&gt;
    '''     &lt;Statement PropertyId=".." Operation=".." Connector=".." MatchType=".."&gt;
    '''       &lt;Value Type="System.Int32"&gt;5&lt;/Value&gt;               a single value (none for Nothing)
    '''       &lt;Values ItemType=".."&gt;&lt;Value&gt;..&lt;/Value&gt;...&lt;/Values&gt;   a list of values (In, Between)
    '''     &lt;/Statement&gt;
    '''     &lt;Group Connector=".."&gt; statements and groups &lt;/Group&gt;
    '''   &lt;/Filter&gt;
    ''' Values are written culture-invariant; enum values by name.
    ''' </summary>
    Public Class FilterXmlSerializerTests

        ''' <summary>The filter (a Filter(Of T)) that SerializeFilterIntoXmlIntoFile writes; set by DeserializeXmlIntoFilterObjectFromFile too.</summary>
        Public _filter As Object

        ''' <summary>Writes _filter to the file, replacing it.</summary>
        Public Sub SerializeFilterIntoXmlIntoFile(fileName As String)
            ' A filter must exist and be a constructed Filter(Of T); the T is stored so the reader
            ' can rebuild the same type.
            If _filter Is Nothing Then Throw New InvalidOperationException("There is no filter to write.")
            Dim filterType As Type = _filter.GetType()
            If Not filterType.IsGenericType OrElse filterType.GetGenericTypeDefinition() IsNot GetType(Filter(Of )) Then
                Throw New InvalidOperationException($"{filterType.Name} is no Filter(Of T).")
            End If
            ' The item type name comes from TypeName, so framework types are stored without their
            ' assembly.
            Dim root As New XElement("Filter", New XAttribute("Type", TypeName(filterType.GetGenericArguments()(0))))
            WriteEntries(root, StatementsOf(_filter))
            ' XDocument.Save overwrites an existing file.
            Call New XDocument(root).Save(fileName)
        End Sub

        ''' <summary>Reads a filter written by SerializeFilterIntoXmlIntoFile; the result is a Filter(Of T) of the T named in the file.</summary>
        Public Function DeserializeXmlIntoFilterObjectFromFile(fileName As String) As Object
            Dim root As XElement = XDocument.Load(fileName).Root
            If root Is Nothing OrElse root.Name.LocalName <> "Filter" Then Throw New InvalidDataException($"{fileName} holds no filter.")
            ' With throwOnError True, a type name that cannot be resolved throws instead of
            ' returning Nothing.
            Dim itemType As Type = Type.GetType(CStr(root.Attribute("Type")), True)
            ' An empty Filter(Of T) is created with its parameterless constructor, then filled
            ' directly.
            Dim filter As Object = Activator.CreateInstance(GetType(Filter(Of )).MakeGenericType(itemType))
            ' Entries are added straight to Statements, not through By/StartGroup, so the new
            ' filter has no open groups.
            ReadEntries(root, StatementsOf(filter))
            _filter = filter
            Return filter
        End Function

        Private Shared Function StatementsOf(filter As Object) As List(Of IFilterStatementOrGroup)
            ' Reflection is needed because T is known only at run time.
            Return DirectCast(filter.GetType().GetProperty("Statements").GetValue(filter), List(Of IFilterStatementOrGroup))
        End Function

        ''' <summary>
        ''' Recursion follows the tree, and elements are written in list order, so reading them back
        ''' keeps each connector joining the same neighbours.
        ''' </summary>
        Private Shared Sub WriteEntries(parent As XElement, entries As List(Of IFilterStatementOrGroup))
            For Each entry In entries
                Dim group = TryCast(entry, IFilterGroup)
                If group IsNot Nothing Then
                    Dim element As New XElement("Group", New XAttribute("Connector", entry.Connector.ToString()))
                    WriteEntries(element, group.Group)
                    parent.Add(element)
                    Continue For
                End If
                Dim statement = DirectCast(entry, IFilterStatement)
                Dim e As New XElement("Statement",
                                      New XAttribute("PropertyId", statement.PropertyId),
                                      New XAttribute("Operation", statement.Operation.ToString()),
                                      New XAttribute("Connector", statement.Connector.ToString()),
                                      New XAttribute("MatchType", statement.MatchType.ToString()))
                Dim value As Object = statement.Value
                ' A collection value becomes <Values> with one ItemType for all items. A List(Of
                ' Integer) holding 1 and 2 gives ItemType System.Int32 and two Value elements, "1"
                ' and "2". Strings are excluded because they are single values.
                If TypeOf value Is IEnumerable AndAlso TypeOf value IsNot String Then
                    Dim itemType As Type = ItemTypeOf(value.GetType())
                    Dim values As New XElement("Values", New XAttribute("ItemType", TypeName(itemType)))
                    For Each item In DirectCast(value, IEnumerable)
                        values.Add(New XElement("Value", ToText(item)))
                    Next
                    e.Add(values)
                ElseIf value IsNot Nothing Then
                    e.Add(New XElement("Value", New XAttribute("Type", TypeName(value.GetType())), ToText(value)))
                End If
                parent.Add(e)
            Next
        End Sub

        Private Shared Sub ReadEntries(parent As XElement, entries As List(Of IFilterStatementOrGroup))
            For Each e In parent.Elements()
                ' Every child element must carry a Connector attribute; it is parsed before the
                ' element name is checked.
                Dim connector = DirectCast([Enum].Parse(GetType(Connector), CStr(e.Attribute("Connector"))), Connector)
                Select Case e.Name.LocalName
                    Case "Group"
                        Dim group As New FilterGroup(connector)
                        ReadEntries(e, group.Group)
                        entries.Add(group)
                    Case "Statement"
                        Dim value As Object = Nothing
                        Dim one As XElement = e.Element("Value")
                        Dim list As XElement = e.Element("Values")
                        If one IsNot Nothing Then
                            value = FromText(one.Value, Type.GetType(CStr(one.Attribute("Type")), True))
                        ElseIf list IsNot Nothing Then
                            Dim itemType As Type = Type.GetType(CStr(list.Attribute("ItemType")), True)
                            ' Whatever collection was written comes back as a List(Of ItemType).
                            ' An Integer array, for example, is read back as a List(Of Integer).
                            Dim items = DirectCast(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(itemType)), IList)
                            For Each v In list.Elements("Value")
                                items.Add(FromText(v.Value, itemType))
                            Next
                            value = items
                        End If
                        entries.Add(New FilterStatement(CStr(e.Attribute("PropertyId")),
                                                        DirectCast([Enum].Parse(GetType(Operation), CStr(e.Attribute("Operation"))), Operation),
                                                        value, connector,
                                                        DirectCast([Enum].Parse(GetType(MatchType), CStr(e.Attribute("MatchType"))), MatchType)))
                    Case Else
                        Throw New InvalidDataException($"Unknown filter entry <{e.Name.LocalName}>.")
                End Select
            Next
        End Sub

        ''' <summary>T of the IEnumerable(Of T) the collection type implements; Object when it implements none.</summary>
        Private Shared Function ItemTypeOf(collectionType As Type) As Type
            ' The type itself is used if it is IEnumerable(Of T); otherwise the first generic
            ' IEnumerable interface it implements. Integer() gives Int32; ArrayList implements
            ' only the non-generic interface and gives Object.
            Dim enumerable As Type = If(collectionType.IsGenericType AndAlso collectionType.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )), collectionType,
                                        collectionType.GetInterfaces().FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is GetType(IEnumerable(Of ))))
            Return If(enumerable Is Nothing, GetType(Object), enumerable.GetGenericArguments()(0))
        End Function

        ''' <summary>Framework types by full name, others with their assembly.</summary>
        Private Shared Function TypeName(t As Type) As String
            ' Types from the core library resolve with Type.GetType by full name alone; others
            ' need the assembly-qualified name to be found when reading.
            Return If(t.Assembly Is GetType(Object).Assembly, t.FullName, t.AssemblyQualifiedName)
        End Function

        Private Shared Function ToText(value As Object) As String
            If value Is Nothing Then Return String.Empty
            ' Enums are written by name so FromText can Enum.Parse them. IFormattable values use
            ' the invariant culture, so 1.5 is always written as "1.5".
            If TypeOf value Is [Enum] Then Return value.ToString()
            Dim formattable = TryCast(value, IFormattable)
            Return If(formattable IsNot Nothing, formattable.ToString(Nothing, CultureInfo.InvariantCulture), value.ToString())
        End Function

        Private Shared Function FromText(text As String, t As Type) As Object
            If t.IsEnum Then Return [Enum].Parse(t, text)
            ' With item type Object (an untyped collection), the items come back as their text,
            ' not their original types.
            If t Is GetType(String) OrElse t Is GetType(Object) Then Return text
            Return Convert.ChangeType(text, t, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
