' Declares eight update states, numbered 0 to 7: six colour names and two presence states.
Imports CSVToPCDConverter_NS.FriendlyEnumValues
Imports Common.Localization.CSVKonverter


Namespace ViewModel

    Public Enum ENUM_UPDATECOLOR
        RED
        GREEN
        WHITE
        BLUE
        ORANGE
        DARKGRAY
        NORMTEIL_MISSING
        PARTIALLY_PRESENT
    End Enum

End Namespace
