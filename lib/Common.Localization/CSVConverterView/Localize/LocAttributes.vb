Imports System.Reflection
Imports Common.Localization.CSVKonverter.Resources

Namespace CSVConverterView.Localize

    ''' <summary>
    ''' Category of a property in the property grid, given as a key of ResourceCSVConverter.
    ''' CategoryAttribute keeps the text once it has been read, so a grid that must follow a
    ''' culture change reads the key from the field _key and looks the text up again.
    ''' </summary>
    Public Class LocCategory
        Inherits CategoryAttribute

        Private ReadOnly _key As String

        Public Sub New(key As String)
            MyBase.New(key)
            _key = key
        End Sub

        ''' <summary>
        ''' A key without a text stays as it is (the base class then shows the key).
        ''' </summary>
        Protected Overrides Function GetLocalizedString(value As String) As String
            Return ResourceCSVConverter.GetText(_key)
        End Function

    End Class

    ''' <summary>
    ''' Display name of a property or class, given as a key of ResourceCSVConverter. Read anew on
    ''' every access, so it follows ResourceCSVConverter.Culture.
    ''' </summary>
    Public Class LocDisplayname
        Inherits DisplayNameAttribute

        Private ReadOnly _key As String

        Public Sub New(key As String)
            MyBase.New(key)
            _key = key
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return If(ResourceCSVConverter.GetText(_key), _key)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Description of a property or enum member, given as a key of ResourceCSVConverter. Read anew
    ''' on every access, so it follows ResourceCSVConverter.Culture.
    ''' </summary>
    Public Class LocDescription
        Inherits DescriptionAttribute

        Private ReadOnly _key As String

        Public Sub New(key As String)
            MyBase.New(key)
            _key = key
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                Return If(ResourceCSVConverter.GetText(_key), _key)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Shows the members of an enum by the text of their LocDescription and reads such a text back
    ''' into the member. Members without LocDescription keep their name.
    ''' </summary>
    Public Class Helper_EnumConverter
        Inherits EnumConverter

        Public Sub New(type As Type)
            MyBase.New(type)
        End Sub

        Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
            If destinationType Is GetType(String) AndAlso value IsNot Nothing AndAlso value.GetType() Is EnumType Then
                Dim field As FieldInfo = EnumType.GetField(value.ToString())
                If field IsNot Nothing Then
                    Dim attr = TryCast(Attribute.GetCustomAttribute(field, GetType(LocDescription)), LocDescription)
                    Return If(attr IsNot Nothing, attr.Description, field.Name)
                End If
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

        Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
            Dim text = TryCast(value, String)
            If text IsNot Nothing Then
                For Each field As FieldInfo In EnumType.GetFields(BindingFlags.Public Or BindingFlags.Static)
                    Dim attr = TryCast(Attribute.GetCustomAttribute(field, GetType(LocDescription)), LocDescription)
                    If attr IsNot Nothing AndAlso attr.Description = text Then Return field.GetValue(Nothing)
                Next
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

    End Class

End Namespace
