' Grouping options for the ESF export: SETS 0, SYMMETRICAL 1, SECTIONCUTPLANE 2. SYMMETRICAL is
' the only one without a description key.
Imports Common.Localization.CSVKonverter.Resources
Imports System.Resources

Namespace ViewModel

  Public Enum ENUM_FILTER_EXPORT_ESF

#Region "Enumerations"

    <FriendlyEnumValues.LocalizableDescription("ENUM_FILTER_SET", GetType(ResourceCSVConverter))>
    SETS

    SYMMETRICAL

    <FriendlyEnumValues.LocalizableDescription("ENUM_GROUPINGOPTION_SECTIONCUTPLANE", GetType(ResourceCSVConverter))>
    SECTIONCUTPLANE

#End Region ' Enumerations

  End Enum ' ENUM_FILTER_EXPORT_ESF

End Namespace ' ViewModel
