' Filter choices for the Evlelix CSV file: AUS is 0 and each later member counts up by one.
' BYCOLOR is therefore 5 here, while ENUM_FILTER_GENERIC gives BYCOLOR 1 under the same
' description key.
Imports Common.Localization.CSVKonverter.Resources
Imports System.Resources

Namespace ViewModel

  ''' <summary>
  ''' Filters for the Evlelix CSV file.
  ''' </summary>
  Public Enum ENUM_FILTER_EVLELIX

#Region "Enumerations"

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_AUS", GetType(ResourceCSVConverter))>
    AUS = 0

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_DATEI", GetType(ResourceCSVConverter))>
    DATEI

    ''' <summary>
    ''' SETS has no description attribute, but it still takes the value 2 and shifts every member
    ''' below it.
    ''' </summary>
    SETS

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_FEATURE_TYPE", GetType(ResourceCSVConverter))>
    FEATURE_TYPE

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_MESSPROGRAMM", GetType(ResourceCSVConverter))>
    MESSPROGRAMM

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_BYCOLOR", GetType(ResourceCSVConverter))>
    BYCOLOR

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_PCDFEATURETYPE", GetType(ResourceCSVConverter))>
    PCDFEATURETYPE

#End Region ' Enumerations

  End Enum ' ENUM_FILTER_EVLELIX

End Namespace ' ViewModel
