Imports System.ComponentModel
Imports System.Reflection

Namespace FriendlyEnumValues

    ''' <summary>
    ''' Description of an enum member that is read from a resource class in the current UI culture,
    ''' e.g. &lt;LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_AUS), GetType(ResourceCSVConverter))&gt;.
    ''' The resource class exposes each text as a Shared String property named like the key.
    ''' Converter_EnumToFriendlyName shows the text and falls back to the member name when it is empty.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property Or AttributeTargets.Class, AllowMultiple:=False)>
    Public Class LocalizableDescriptionAttribute
        Inherits DescriptionAttribute

        Private ReadOnly _ResourceKey As String
        Private ReadOnly _ResourceType As Type

        Public Sub New(resourceKey As String, resourceType As Type)
            MyBase.New(resourceKey)
            _ResourceKey = resourceKey
            _ResourceType = resourceType
        End Sub

        Public ReadOnly Property ResourceKey As String
            Get
                Return _ResourceKey
            End Get
        End Property

        Public ReadOnly Property ResourceType As Type
            Get
                Return _ResourceType
            End Get
        End Property

        ''' <summary>
        ''' The text is looked up on every read, so a change of the UI culture shows at once. A key
        ''' the resource class does not know gives an empty text.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                If _ResourceType Is Nothing OrElse String.IsNullOrEmpty(_ResourceKey) Then Return String.Empty
                Dim prop As PropertyInfo = _ResourceType.GetProperty(_ResourceKey, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                If prop Is Nothing OrElse prop.PropertyType IsNot GetType(String) Then Return String.Empty
                Return If(TryCast(prop.GetValue(Nothing, Nothing), String), String.Empty)
            End Get
        End Property

    End Class

End Namespace
