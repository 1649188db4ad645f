' Filter choices for the IXVIVAN CSV file, nine members numbered from AUS = 0 up to PCDFEATURETYPE
' = 8. Each member carries a LocalizableDescription key in ResourceCSVConverter. Apart from
' ANTASTRICHTUNG, AUSRICHTUNG and BEREICH, these keys also appear in other filter enums.
Imports Common.Localization.CSVKonverter.Resources
Imports System.Resources

Namespace ViewModel

  ''' <summary>
  ''' Filters for the IXVIVAN CSV file.
  ''' </summary>
  Public Enum ENUM_FILTER_IXVIVAN

#Region "Enumerations"

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_AUS", GetType(ResourceCSVConverter))>
    AUS = 0

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_DATEI", GetType(ResourceCSVConverter))>
    DATEI

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_FEATURE_TYPE", GetType(ResourceCSVConverter))>
    FEATURE_TYPE

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_MESSPROGRAMM", GetType(ResourceCSVConverter))>
    MESSPROGRAMM

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_ANTASTRICHTUNG", GetType(ResourceCSVConverter))>
    ANTASTRICHTUNG

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_AUSRICHTUNG", GetType(ResourceCSVConverter))>
    AUSRICHTUNG

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_BEREICH", GetType(ResourceCSVConverter))>
    BEREICH

    ''' <summary>
    ''' BYCOLOR is 7 here, so an integer cast from one filter enum to another would not keep the
    ''' same member.
    ''' </summary>
    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_BYCOLOR", GetType(ResourceCSVConverter))>
    BYCOLOR

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_PCDFEATURETYPE", GetType(ResourceCSVConverter))>
    PCDFEATURETYPE

#End Region ' Enumerations

  End Enum ' ENUM_FILTER_IXVIVAN

End Namespace ' ViewModel
