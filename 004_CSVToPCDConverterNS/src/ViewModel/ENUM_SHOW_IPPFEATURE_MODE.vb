' Declares four display modes for IPP features, numbered FEATURES (0) through BOTH (3).
Option Strict On
Imports Common.Localization.CSVConverterView
Imports CSVToPCDConverter_NS.FriendlyEnumValues
Imports Common.Localization.CSVKonverter

Namespace ViewModel

    Public Enum ENUM_SHOW_IPPFEATURE_MODE
        FEATURES
        ALL_FEATURES
        GROUPS
        BOTH
    End Enum


End Namespace
