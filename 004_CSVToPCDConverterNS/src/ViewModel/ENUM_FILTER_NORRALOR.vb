' Filter choices for the Norralor CSV file: AUS 0, FEATURE_TYPE 1, BYCOLOR 2, PCDFEATURETYPE 3.
' All four keys are shared with other filter enums, so only this member list sets the Norralor
' filters apart.
Imports Common.Localization.CSVKonverter.Resources
Imports System.Resources

Namespace ViewModel

  ''' <summary>
  ''' Filters for the Norralor CSV file.
  ''' </summary>
  Public Enum ENUM_FILTER_NORRALOR

#Region "Enumerations"

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_AUS", GetType(ResourceCSVConverter))>
    AUS = 0

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_FEATURE_TYPE", GetType(ResourceCSVConverter))>
    FEATURE_TYPE

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_BYCOLOR", GetType(ResourceCSVConverter))>
    BYCOLOR

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_PCDFEATURETYPE", GetType(ResourceCSVConverter))>
    PCDFEATURETYPE

#End Region ' Enumerations

  End Enum ' ENUM_FILTER_NORRALOR

End Namespace ' ViewModel
