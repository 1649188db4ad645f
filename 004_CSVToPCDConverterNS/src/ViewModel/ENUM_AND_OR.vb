Imports System.ComponentModel

Namespace ViewModel

  ''' <summary>
  ''' Filter function of a filter.
  ''' </summary>
  Public Enum ENUM_AND_OR

#Region "Enumerations"

    ''' <summary>
    ''' The Description text is the plain label; these two values are not localized, unlike the
    ''' other filter enums.
    ''' </summary>
    <Description("And")>
    ENUM_AND

    <Description("Or")>
    ENUM_OR

#End Region ' Enumerations

  End Enum ' ENUM_AND_OR

End Namespace ' ViewModel
