Imports System.ComponentModel
Imports System.Reflection
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>The filter list shows each member by the text of its description.</summary>
Public Class ENUM_FILTER_ESFMATCHCADTests

    Private Shared Function LabelOf(_Value As [Enum]) As String
        Return _Value.GetType().GetField(_Value.ToString()).GetCustomAttribute(Of DescriptionAttribute)().Description
    End Function

    <Fact>
    Public Sub AUS_IsLabelledAsTheFilterOffOfTheOtherFilterLists()
        Assert.Equal(LabelOf(ENUM_FILTER_GENERIC.AUS), LabelOf(ENUM_FILTER_ESFMATCHCAD.AUS))
    End Sub

End Class
