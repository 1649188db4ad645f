' Declares the view-model enumerations for filters, grouping, mapping states, feature kinds and
' axes, file comparison and standard parts. Most members carry an attribute naming a
' ResourceCSVConverter key, so their display text comes from that resource, not the member name.
' Members without an explicit value are numbered from 0 in declared order, so reordering changes
' their numbers, and the first member is what an unassigned variable holds.
Option Strict On
Imports CSVToPCDConverter_NS.FriendlyEnumValues
Imports System.ComponentModel
Imports Common.Localization.CSVKonverter.Resources
Imports Common.Localization.CSVConverterView.Localize

Namespace ViewModel

    ''' <summary>
    ''' WAHR is 0 and FALSCH is 1, the reverse of how Visual Basic converts 0 and non-zero to False
    ''' and True, so map to Boolean by member, not by number.
    ''' </summary>
    Public Enum ENUM_TRUE_FALSE
        WAHR
        FALSCH
    End Enum

    ''' <summary>
    ''' AUS is 0, so a fresh value means no filter; the AUS, DATEI, BYCOLOR, PCDFEATURETYPE and
    ''' MESSPROGRAMM keys are shared with ENUM_FILTER_TELRILIN, so both show the same text for them.
    ''' </summary>
    Public Enum ENUM_FILTER_GM
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_AUS), GetType(ResourceCSVConverter))>
        AUS
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_DATEI), GetType(ResourceCSVConverter))>
        DATEI
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_FEATURE_TYPE), GetType(ResourceCSVConverter))>
        FEATURE_TYPE
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_MESSPROGRAMM), GetType(ResourceCSVConverter))>
        MESSPROGRAMM
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_BYCOLOR), GetType(ResourceCSVConverter))>
        BYCOLOR
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_PCDFEATURETYPE), GetType(ResourceCSVConverter))>
        PCDFEATURETYPE
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_ANTASTRICHTUNG), GetType(ResourceCSVConverter))>
        ANTASTRICHTUNG
        CAR_SIDE
        TYPE_OF_CHECK
    End Enum

    ''' <summary>
    ''' Names overlap with ENUM_FILTER_GM but positions differ: DATEI is 1 there and 4 here, so
    ''' converting between the two by number selects a different member.
    ''' </summary>
    Public Enum ENUM_FILTER_TELRILIN
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_AUS), GetType(ResourceCSVConverter))>
        AUS
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_SET), GetType(ResourceCSVConverter))>
        SETS
        LAYER
        MP
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_DATEI), GetType(ResourceCSVConverter))>
        DATEI
        RMEAS
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_AUSRICHTUNG), GetType(ResourceCSVConverter))>
        AUSRICHTUNG
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_BYCOLOR), GetType(ResourceCSVConverter))>
        BYCOLOR
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_PCDFEATURETYPE), GetType(ResourceCSVConverter))>
        PCDFEATURETYPE
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_MESSPROGRAMM), GetType(ResourceCSVConverter))>
        MESSPROGRAMM
    End Enum

    Public Enum ENUM_LEVEL_FILTER_LANROMEX
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_AUS), GetType(ResourceCSVConverter))>
        AUS
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_VIER), GetType(ResourceCSVConverter))>
        Vier
    End Enum

    ''' <summary>
    ''' Reuses the AUS and DATEI keys, so its two choices read like the first two entries of
    ''' ENUM_FILTER_GM and share their values 0 and 1.
    ''' </summary>
    Public Enum ENUM_GROUP_ERROR_WARNING_MESSAGES
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_AUS), GetType(ResourceCSVConverter))>
        AUS
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_DATEI), GetType(ResourceCSVConverter))>
        DATEI
    End Enum

    Public Enum ENUM_GROUPING_SECTIONCUTPLANES
        OFF
        SETS
        FILE
    End Enum

    ''' <summary>
    ''' UNIQUE_POINTID is 0, so an unassigned mapping state reads as a unique point-ID match rather
    ''' than NOT_MAPPED (4); assign NOT_MAPPED explicitly when nothing was mapped.
    ''' </summary>
    Public Enum ENUM_MAPPEN
        UNIQUE_POINTID
        MULTIPLE_POINTID
        UNIQUE_COORDINATE
        MULTIPLE_COORDINATE
        NOT_MAPPED
        ''' <summary>Point-ID modes of a single feature that MultiConverter_IsResetButtonVisible treats like MULTIPLE_POINTID.</summary>
        SingleMULTIPLE_POINTID
        SingleDOUBLEORMOREPOINTIDS
    End Enum

    ''' <summary>
    ''' LAGE is 0 and UNKNOWN is 5, so an uninitialised kind reads as LAGE; POSITION (1) has no
    ''' resource key here, unlike in ENUM_MERKMALART_MTA.
    ''' </summary>
    Public Enum ENUM_MERKMALART
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_LAGE), GetType(ResourceCSVConverter))>
        LAGE
        POSITION
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_DISTANZ), GetType(ResourceCSVConverter))>
        DISTANZ
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_SYMMETRIE), GetType(ResourceCSVConverter))>
        SYMMETRIE
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_TMAX), GetType(ResourceCSVConverter))>
        TMAX
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_UNKNOWN), GetType(ResourceCSVConverter))>
        UNKNOWN
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_DISTANZMAX), GetType(ResourceCSVConverter))>
        DISTANZMAX
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_DISTANZMIN), GetType(ResourceCSVConverter))>
        DISTANZMIN
    End Enum

    ''' <summary>
    ''' The first eight members match ENUM_MERKMALART in name and value 0 to 7, so casting keeps
    ''' them; PUNKT_EBENE (8) and PUNKT_GERADE (9) have no counterpart when casting back.
    ''' </summary>
    Public Enum ENUM_MERKMALART_MTA
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_LAGE), GetType(ResourceCSVConverter))>
        LAGE
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_POSITION), GetType(ResourceCSVConverter))>
        POSITION
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_DISTANZ), GetType(ResourceCSVConverter))>
        DISTANZ
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_SYMMETRIE), GetType(ResourceCSVConverter))>
        SYMMETRIE
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_TMAX), GetType(ResourceCSVConverter))>
        TMAX
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_UNKNOWN), GetType(ResourceCSVConverter))>
        UNKNOWN
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_DISTANZMAX), GetType(ResourceCSVConverter))>
        DISTANZMAX
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_DISTANZMIN), GetType(ResourceCSVConverter))>
        DISTANZMIN
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_PUNKT_EBENE), GetType(ResourceCSVConverter))>
        PUNKT_EBENE
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALART_PUNKT_GERADE), GetType(ResourceCSVConverter))>
        PUNKT_GERADE
    End Enum


    ''' <summary>
    ''' X is 0 and NONE is 5, so an unset axis reads as X; [T] is the identifier T written in
    ''' brackets, with value 4.
    ''' </summary>
    Public Enum ENUM_MERKMALACHSE
        X
        Y
        Z
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_MERKMALACHSE_D3), GetType(ResourceCSVConverter))>
        D3
        [T]
        NONE
    End Enum

    ''' <summary>
    ''' DISTANZ, SYMMETRIE and POSITION also appear in ENUM_MERKMALART but with other numbers (3
    ''' here, 2 there for DISTANZ), so match them by name.
    ''' </summary>
    Public Enum ENUM_FUMDATEI_TYP
        EBENE
        LINIE
        BEZUG
        DISTANZ
        VERSATZ
        SYMMETRIE
        POSITION
    End Enum


    ''' <summary>
    ''' IS_UNKNOWN is 0, so a status stays unknown until set to one of the two findings.
    ''' </summary>
    Public Enum ENUM_STATUS_COMPARE_INSPECTIONFILES
        IS_UNKNOWN
        IS_MISSING_IN_OTHER_LIST
        IS_PRESENT_BUT_DIFFERENCE_DETECTED
    End Enum

    ''' <summary>
    ''' ALL uses the ENUM_FILTER_AUS key, so it shows the same text as the AUS members of the filter
    ''' enums.
    ''' </summary>
    Public Enum ENUM_INSPECTIONFEATURES_FILTER
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_FILTER_AUS), GetType(ResourceCSVConverter))>
        ALL
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_INSPECTIONFEATURES_FILTER_CHANGES), GetType(ResourceCSVConverter))>
        CHANGES
    End Enum

    Public Enum ENUM_INSPECTIONFEATURES_SORTBY
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_INSPECTIONFEATURES_SORTBY_INDEX_IN_FILE), GetType(ResourceCSVConverter))>
        INDEX_IN_FILE
        <LocalizableDescription(NameOf(ResourceCSVConverter.ENUM_INSPECTIONFEATURES_SORTBY_FEATURE_ID), GetType(ResourceCSVConverter))>
        FEATURE_ID
    End Enum

    ''' <summary>
    ''' Uses LocDescription, which names only the resource key, together with a Helper_EnumConverter
    ''' type converter, instead of LocalizableDescription with an explicit resource type.
    ''' </summary>
    <TypeConverter(GetType(Helper_EnumConverter))>
    Public Enum ENUM_NORMTEIL
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_SHPERE))>
        KUGEL
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_CONE))>
        KEGEL
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_CYLINDER))>
        ZYLINDER
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_THREADEDHOLE))>
        GEWINDE
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_THREADEDPIN))>
        GEWINDESTIFT
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_UNKOWN))>
        UNBEKANNT
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_TBOLT))>
        TBOLT
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_HUTMUTTER))>
        HUTMUTTER
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_MST_PARAMETER))>
        MST_PARAMETER
    End Enum

    ''' <summary>
    ''' Holds ENUM_NORMTEIL minus UNBEKANNT and MST_PARAMETER; every shared member keeps its
    ''' ENUM_NORMTEIL number.
    ''' </summary>
    <TypeConverter(GetType(Helper_EnumConverter))>
    Public Enum ENUM_NORMTEIL_TO_ADD
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_SHPERE))>
        KUGEL
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_CONE))>
        KEGEL
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_CYLINDER))>
        ZYLINDER
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_THREADEDHOLE))>
        GEWINDE
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_THREADEDPIN))>
        GEWINDESTIFT
        ''' <summary>
        ''' Without = 6, TBOLT would become 5, which is UNBEKANNT in ENUM_NORMTEIL; with it,
        ''' HUTMUTTER follows as 7 in both enums.
        ''' </summary>
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_TBOLT))>
        TBOLT = 6
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_HUTMUTTER))>
        HUTMUTTER
    End Enum

End Namespace
