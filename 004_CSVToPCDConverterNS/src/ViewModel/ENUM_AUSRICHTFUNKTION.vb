' Lists the alignment functions offered for PC-DMIS, and each member's LocalizableDescription
' attribute names a resource key of the same name in ResourceCSVConverter. The values are
' implicit, so ENUM_NONE is 0 and is also the default of an unset variable, while ENUM_KLEIN_FZ is
' 6. Inserting a member renumbers every member after it.
Imports Common.Localization.CSVKonverter.Resources
Imports System.Resources

Namespace ViewModel

  ''' <summary>
  ''' Methods to calculate an alignment in PC-DMIS.
  ''' </summary>
  Public Enum ENUM_AUSRICHTFUNKTION

#Region "Enumerations"

    <FriendlyEnumValues.LocalizableDescription("ENUM_NONE", GetType(ResourceCSVConverter))>
    ENUM_NONE

    <FriendlyEnumValues.LocalizableDescription("ENUM_FX", GetType(ResourceCSVConverter))>
    ENUM_FX

    <FriendlyEnumValues.LocalizableDescription("ENUM_FY", GetType(ResourceCSVConverter))>
    ENUM_FY

    <FriendlyEnumValues.LocalizableDescription("ENUM_FZ", GetType(ResourceCSVConverter))>
    ENUM_FZ

    <FriendlyEnumValues.LocalizableDescription("ENUM_KLEIN_FX", GetType(ResourceCSVConverter))>
    ENUM_KLEIN_FX

    <FriendlyEnumValues.LocalizableDescription("ENUM_KLEIN_FY", GetType(ResourceCSVConverter))>
    ENUM_KLEIN_FY

    <FriendlyEnumValues.LocalizableDescription("ENUM_KLEIN_FZ", GetType(ResourceCSVConverter))>
    ENUM_KLEIN_FZ

#End Region ' Enumerations

  End Enum ' ENUM_AUSRICHTFUNKTION

End Namespace ' ViewModel
