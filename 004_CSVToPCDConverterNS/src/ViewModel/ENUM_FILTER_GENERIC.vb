' Filter choices for a generic CSV file, the shortest set: AUS 0, BYCOLOR 1, PCDFEATURETYPE 2.
' Their keys match those in the other filter enums, but their numbers do not.
Imports Common.Localization.CSVKonverter.Resources
Imports System.Resources

Namespace ViewModel

  ''' <summary>
  ''' Filters for a generic CSV file.
  ''' </summary>
  Public Enum ENUM_FILTER_GENERIC

#Region "Enumerations"

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_AUS", GetType(ResourceCSVConverter))>
    AUS = 0

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_BYCOLOR", GetType(ResourceCSVConverter))>
    BYCOLOR

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_PCDFEATURETYPE", GetType(ResourceCSVConverter))>
    PCDFEATURETYPE

#End Region ' Enumerations

  End Enum ' ENUM_FILTER_GENERIC

End Namespace ' ViewModel
