' Enumerations shared by the converter programs (company profiles, operations, insert positions, read modes).
Namespace Common.CommonEnumerations

    ''' <summary>
    ''' UNBEKANNT has the value 0, so it is the value of any ENUM_COMPANIES field that was never
    ''' set. Values follow the order of declaration, so inserting a name shifts every value after
    ''' it. Names that read alike, such as NoCompanySelected, None, Not_Set, notset, Keine_Auswahl,
    ''' UNDEFINED, Invalid and GROUP_NONE, each have their own value. A test against one of them
    ''' does not match the others.
    ''' </summary>
    Public Enum ENUM_COMPANIES
        UNBEKANNT
        NoCompanySelected
        ATLAS
        AUDI
        AUDI_HC_CSV_SORTING
        AutoDetect
        BAIC
        BMW
        BMW2010
        BMW2012
        BMW_GROUP
        BMW_IPC_Comet
        BMW_IPP
        BMW_IPP4Doors
        BMW_IPPExtended
        BMW_IPPSublotList
        BMW_LANROMEX
        BMWCused
        BMWDECZ
        BMWDEDM
        BMWFupa
        BMWGroup
        BMWIpp
        BMWVagIpp
        Bradeto
        BRC
        BRP_HC_CSV_SORTING
        BYD_CN
        CADCOM
        Chery
        CHRYS
        Chrysler
        CMMLib
        Continental
        CONTINENTAL_TALDENIA
        CoreView
        CustomerExportIPDImportIPP
        CYDEVEX
        DAIM
        DCX_BRACKET_CSV_SORTING
        DCX_SHIFTED_CSV_SORTING
        DEA
        ''' <summary>
        ''' The brackets are needed because Default is a Visual Basic keyword. Code refers to this
        ''' member as ENUM_COMPANIES.DEFAULT.
        ''' </summary>
        [DEFAULT]
        DRAVANIX
        eIPE
        eLanromex
        ELNOTEC
        ELTAVEL
        ENUM_MELMEMEX
        EVLELIX
        EVLELIX4000
        EVLELIX_AG
        FCA
        FIAT
        FiatCrisler
        Fides
        Filtration
        Filtration_ChangPointInfoFromNumbering
        FiltrationVorn
        Firma_Evratro
        FORDR06
        Generic
        GKN
        GM
        GROUP_NONE
        Hexagon
        Hexagon_AICON
        Hexagon_BavAx
        Honda
        IAT
        INSP
        INSPLASER
        Invalid
        IPLAN
        IPP
        IPP_DMS
        IPPInternalTest
        IXDALIN
        Ixdalor
        IXVIVAN
        Jaguar_IPP
        JLR_HC_CSV_SORTING
        Keine_Auswahl
        LANROMEX
        MBG
        MBGIpp
        MERCEDES
        MERCEDES_HEAD_COVER_CSV_SORTING
        None
        NORRALOR
        Not_Set
        notset
        Opel
        OTHERS
        PIAGGIO
        PORSCHE
        PRIRALOR
        Prisarex
        PSA
        Quality_Press
        RENAULT_CUV
        RENAULT_IAI
        Renishaw
        Seat
        SelroTia
        SELROZO
        Solmenix
        STELLANTIS
        Teldaria_IPP
        Tellerix
        TELRILIN
        TELRILIN_BRA
        TELRILIN_MEX
        TELRILIN_PTA
        Test
        TorlaRia
        Toyota
        UNDEFINED
        VAG
        ValroNo
        Valvivia_Ingo
        VDA
        Vetter_Rennera
        VOLKSWAGEN
        VolkswagenAutoeuropa
        VW
        VW50129
        VW_BWM
        VW_FAW
        VW_IPP
        VW_MEX
        VW_Wob
        VWA
        VWBBPrueftechnik
        VWGK
        VWGtorvirix
        WELRIREN_AT1
        Zallevia
        ZALRERIA
        Zalvimex
        ZALVIRIO
        Zeiss_Standard
        ZF
    End Enum

    ''' <summary>Whether an import builds its panes; YES (0) is the default of a fresh ViewModel_CSVFeatures.</summary>
    Public Enum ENUM_CREATE_PRESENTERS
        ''' <summary>
        ''' YES is 0, so a field of this type that was never assigned means the panes are built.
        ''' </summary>
        YES
        NO
    End Enum

    ''' <summary>The same values under the names the importers compare ViewModel_CSVFeatures.CreatePresentersMode with.</summary>
    Public Enum ENUM_CREATE_PRESENTERS_MODE
        ''' <summary>
        ''' The values are 0 and 1, the same as YES and NO. Converting between the two enums with
        ''' CType therefore keeps the meaning: DO_NOT_CREATE becomes NO.
        ''' </summary>
        FeaturesAndOperationList_ExecutionOrder = ENUM_CREATE_PRESENTERS.YES
        DO_NOT_CREATE = ENUM_CREATE_PRESENTERS.NO
    End Enum

    Public Enum ENUM_CSVFILE_TYPE
        Renishaw_ModuScan
        Renishaw_ModuSpec
    End Enum

    ''' <summary>
    ''' The values run from Feature = 0 to ÖffneAlleAttachPPsImmer = 4 in the order of declaration.
    ''' </summary>
    Public Enum ENUM_EINLESEMODUSVWMP
        Feature
        NACHARBEITEN
        UpDate
        VWMP_DAYMODE_AnalyseCaptures
        ÖffneAlleAttachPPsImmer
    End Enum

    Public Enum ENUM_ERRORWARNING
        ''' <summary>
        ''' The values rise with severity (NONE 0, WARNING 1, ERROR 2), so a numeric comparison such
        ''' as greater than or equal to ErrorWarnMsg_WARNING keeps warnings and errors.
        ''' </summary>
        ErrorWarnMsg_NONE
        ErrorWarnMsg_WARNING
        ErrorWarnMsg_ERROR
    End Enum

    Public Enum ENUM_INSERT_COMMAND_AT
        ''' <summary>
        ''' NOT_DEFINED is 0 and is therefore what an unset insert position holds.
        ''' </summary>
        NOT_DEFINED
        AfterCurrentCmd
        AfterX_RPS_PosMeas
        BEGIN
        INSERT_AT_BEGIN_OF_CMDS
        INSERT_AT_END_OF_CMDS
        INSERT_AT_LABEL
        InsertionPointAsActive
    End Enum

    Public Enum ENUM_LANGUAGE
        ENGLISH
        GERMAN
    End Enum

    Public Enum ENUM_OPERATION
        ''' <summary>
        ''' The members up to OPERATION_WRITE_ALIGNMENT count up from NONE = 0, which makes
        ''' VerifyAll 4, SelectCSVDIALOGIPPFile 38 and WRITE_ALIGNMEMT 46. Inserting a name in this
        ''' run changes those numbers. The aliases below name their targets and so follow them.
        ''' </summary>
        NONE
        Unknown
        Initial
        CNC_FEATURES_AND_ALIGNMENT
        VerifyAll
        AdjustAxisAtRPS
        ALIGNMENT
        AnalyzeToleranceComments
        BMWExportIPPInspectionFile
        Change
        CreateFeaturePPFromImportFile
        FeaturesNeedsCOPModus
        Find_Next_Operation
        GewindeTexte_FILE
        HAUPT_CSV_EINLESEN
        Import_InspectionFiles
        IMPORT_IPP_DMS
        ImportBMWCvsWithMeasurementResults
        ImportDistancesToPlanesForALGCmd
        ImportINS_AND_CVS_File_AND_CompareWithIpp
        ImportIPP
        INS_File_Changed
        INS_FromFusion
        INS_FromFusion_ShowVWMP
        IPPFIRSTFEATURES2IPD
        IPPLASTFEATURES2IPD
        IsRemoveAlignmentFromCSVFile
        IsReplaceAlignmentFromCSVFile
        MEASUREMENT_ROUTINE
        MergeTwoIppFormattedFiles_WithGPN
        MLPSHBestFit
        PCDVersion
        PreCompleted
        printout_Best_Fit_Alignment
        ReadCSVAndComparePCDAuto
        REPLACE_FE_BY_PO_FOR_REPLACEFEATURE_IN_ALG
        REPLACE_FE_BY_PO_FOR_REPLACEFEATURE_IN_INS
        Replace_Popunkt_By_Feature_At_EINSTELLPUNKT
        SelectCSVDIALOGIPPFile
        SelectCSVDIALOGIPPFileONLYCALYPSO
        ShowDifferenceOfTwoIppFormattedFiles
        UPDATE_FROM_IPP_DMS
        UPDATE_FROM_LOADED_OPR_ORDER
        VEC
        VERIFY_ALIGNMENT_FROMCSVFILE
        VERIFY_NEWALIGNMENT_FROMCSVFILE
        WRITE_ALIGNMEMT
        WRITE_TO_PCD
        WriteCSVFeaturesToPartProgram
        PNIMPORT
        Write_NominalValues
        ''' <summary>
        ''' OPERATION_WRITE_ALIGNMENT is 51, its own value, separate from WRITE_ALIGNMEMT (46), so a
        ''' branch on one does not handle the other.
        ''' </summary>
        OPERATION_WRITE_ALIGNMENT
        ' Further names the callers use for the operations above, each with the value of the operation
        ' whose branches in ClsImportCSV, ClsImportIppDms and the compare view handle it.
        IMPORT = SelectCSVDIALOGIPPFile
        ''' <summary>
        ''' Import_Num, IMPORT and ImportToIppDMS are all 38, so Select Case or = cannot tell them
        ''' apart. ToString on such a value returns one of the names that share it, and which one is
        ''' not defined.
        ''' </summary>
        Import_Num = SelectCSVDIALOGIPPFile
        ImportToIppDMS = SelectCSVDIALOGIPPFile
        ResumeFromComment = SelectCSVDIALOGIPPFileONLYCALYPSO
        IPP_COMMENTLINE = CreateFeaturePPFromImportFile
        MERGE_CSV_FILE_TO_AKTIV_PP_WITH_IPPDMSPRGNAME = ImportDistancesToPlanesForALGCmd
        COMPARE_CSVDATA = ShowDifferenceOfTwoIppFormattedFiles
        CompareTwoExternalInspectionFiles = ShowDifferenceOfTwoIppFormattedFiles
        S_COMPAREIPPTWOFILES = ShowDifferenceOfTwoIppFormattedFiles
        Optimization_Translation_Rotation = ImportINS_AND_CVS_File_AND_CompareWithIpp
        S_COMPAREIPPEXTINT = ImportINS_AND_CVS_File_AND_CompareWithIpp
        OPEN_CSV_FILES_AT_START = ImportINS_AND_CVS_File_AND_CompareWithIpp
        ExportToBMWIpp = BMWExportIPPInspectionFile
        ''' <summary>
        ''' An alias may name another member and take its value. This one is 16, the value of
        ''' IMPORT_IPP_DMS.
        ''' </summary>
        colFeatures_For_EachOF_ColOperation = IMPORT_IPP_DMS
        eCompareInworkPlan = IMPORT_IPP_DMS
        ImportToIppDMSwithSelectedTemplate = IMPORT_IPP_DMS
        ResumeIppDmsFromComment = UPDATE_FROM_IPP_DMS
        OPEN_FILE_IN_AKTIVE_PP = Import_InspectionFiles
        ' The names the replace, write and verify-all callers use, with the value of the operation whose
        ' branches in ClsReplacePOVectorPoints, ClsExaminePOVectorPoints, the workspace and ClsVerifyAll
        ' (value 4) handle it.
        MoveTo = MEASUREMENT_ROUTINE
        ''' <summary>
        ''' Updating is 3. Since Ready equals NONE (0), an ENUM_OPERATION that was never assigned
        ''' compares equal to Ready.
        ''' </summary>
        Updating = CNC_FEATURES_AND_ALIGNMENT
        HAUPT_FEATURE_REPLACE_BESTFIT = WRITE_ALIGNMEMT
        Add2IsFictius = Replace_Popunkt_By_Feature_At_EINSTELLPUNKT
        Analyze = Replace_Popunkt_By_Feature_At_EINSTELLPUNKT
        SKB_FILE = WRITE_TO_PCD
        Ready = NONE
        ''' <summary>
        ''' Verify_All is 4, the same as VerifyAll. The two names differ only by the underscore and
        ''' are interchangeable in comparisons.
        ''' </summary>
        Verify_All = VerifyAll
    End Enum

    ''' <summary>
    ''' The single member has the value 0, which is also the default of this type.
    ''' </summary>
    Public Enum ENUM_SPECIAL_FOLDER
        ENUM_CSIDL_COMMON_DOCUMENTS
    End Enum

End Namespace
