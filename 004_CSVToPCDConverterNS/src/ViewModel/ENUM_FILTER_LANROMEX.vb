' Filter choices for the Lanromex CSV file, again starting at AUS = 0 and counting up to
' PCDFEATURETYPE = 8. Five members share description keys with other filter enums. SECTION,
' MEASURING_TASK, DIRECTION_OF_CHECK and TEILENUMMER use keys that appear only here.
Imports Common.Localization.CSVKonverter.Resources
Imports System.Resources

Namespace ViewModel

  ''' <summary>
  ''' Filters for the Lanromex CSV file.
  ''' </summary>
  Public Enum ENUM_FILTER_LANROMEX

#Region "Enumerations"

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_AUS", GetType(ResourceCSVConverter))>
    AUS = 0

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_DATEI", GetType(ResourceCSVConverter))>
    DATEI

    ''' <summary>
    ''' The member is named SECTION, but its description key is ENUM_FILTER_SEKTION.
    ''' </summary>
    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_SEKTION", GetType(ResourceCSVConverter))>
    SECTION

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_MEASURING_TASK", GetType(ResourceCSVConverter))>
    MEASURING_TASK

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_DIRECTION_OF_CHECK", GetType(ResourceCSVConverter))>
    DIRECTION_OF_CHECK

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_TEILENUMMER", GetType(ResourceCSVConverter))>
    TEILENUMMER

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_MESSPROGRAMM", GetType(ResourceCSVConverter))>
    MESSPROGRAMM

    ''' <summary>
    ''' BYCOLOR is 7 here, the same number as in ENUM_FILTER_IXVIVAN but different from the other
    ''' filter enums.
    ''' </summary>
    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_BYCOLOR", GetType(ResourceCSVConverter))>
    BYCOLOR

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_PCDFEATURETYPE", GetType(ResourceCSVConverter))>
    PCDFEATURETYPE

#End Region ' Enumerations

  End Enum ' ENUM_FILTER_LANROMEX

End Namespace ' ViewModel
