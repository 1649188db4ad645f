' Chooses which car side is shown: BOTH_SIDES is 0 and so the default, LEFT_SIDE_ONLY is 1 and
' RIGHT_SIDE_ONLY is 2. Each description key reuses the tooltip key of a combo box item.
Imports Common.Localization.CSVKonverter.Resources
Imports System.Resources

Namespace ViewModel

  ''' <summary>
  ''' Enum to show the car side.
  ''' </summary>
  Public Enum ENUM_CARSIDE

#Region "Enumerations"

    <FriendlyEnumValues.LocalizableDescription("ComboBoxItem_ShowBothCarSides_ToolTip", GetType(ResourceCSVConverter))>
    BOTH_SIDES

    <FriendlyEnumValues.LocalizableDescription("ComboBoxItem_ShowLeftCarSide_ToolTip", GetType(ResourceCSVConverter))>
    LEFT_SIDE_ONLY

    <FriendlyEnumValues.LocalizableDescription("ComboBoxItem_ShowRightCarSide_ToolTip", GetType(ResourceCSVConverter))>
    RIGHT_SIDE_ONLY

#End Region ' Enumerations

  End Enum ' ENUM_CARSIDE

End Namespace ' ViewModel
