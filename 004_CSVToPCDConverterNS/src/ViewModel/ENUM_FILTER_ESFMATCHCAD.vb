' Filter choices for the CSV file created by ESF, with AUS fixed at 0 and the rest counting on
' from it, so ESFTYPE is 1, BYCOLOR 2 and BYSET 3. The description keys for AUS, BYCOLOR and BYSET
' are shared with other filter enums.
Imports Common.Localization.CSVKonverter.Resources
Imports System.Resources

Namespace ViewModel

  ''' <summary>
  ''' Filters for the CSV file created by ESF
  ''' </summary>
  Public Enum ENUM_FILTER_ESFMATCHCAD

#Region "Enumerations"

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_AUS", GetType(ResourceCSVConverter))>
    AUS = 0

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_ESFFEATURETYPE", GetType(ResourceCSVConverter))>
    ESFTYPE

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_BYCOLOR", GetType(ResourceCSVConverter))>
    BYCOLOR

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_SET", GetType(ResourceCSVConverter))>
    BYSET

#End Region ' Enumerations

  End Enum ' ENUM_FILTER_ESFMATCHCAD

End Namespace ' ViewModel
