Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' The arm of a two-arm machine that measures a feature. The callers name the same arm in
    ''' several ways, so the names of one arm share its value: arm 1 is the master or right arm,
    ''' arm 2 the slave or left arm.
    ''' </summary>
    Public Enum ENUM_ARMASSIGNMENT
        ''' <summary>The arm could not be read.</summary>
        [Error] = -1
        UNDEFINED = 0
        None = 0
        NOTDEFINED = 0
        Unspecified = 0
        UseAny = 0
        PO0 = 0
        MASTER = 1
        ARM1 = 1
        ENUM_ARM1 = 1
        MASTER_ARM = 1
        UseArm1 = 1
        RA = 1
        PO1 = 1
        SLAVE = 2
        ENUM_ARM2 = 2
        SLAVE_ARM = 2
        UseArm2 = 2
        LA = 2
        PO2 = 2
        BOTH = 3
        BOTH_ARMS = 3
        TWO_ARMS = 3
        ''' <summary>Free to be written on arm 1.</summary>
        ENUM_FREI_ARM1 = 4
    End Enum

    ''' <summary>Where a feature was read from; the names of one source share its value.</summary>
    Public Enum ENUM_IMPORT_FROM
        CSV = 0
        BMWCSV = 1
        BMWIPP = 2
        eBMWIpp = 2
        FROM_BMWIPP = 2
        BMW_IPP_FILE = 2
        INSPECT_FILE = 3
        SPC_IPP = 4
    End Enum

    ''' <summary>Severity of a message; the short and long names of one severity share its value.</summary>
    Public Enum ENUM_STATUS
        NONE = 0
        Succeeded = 1
        Message = 2
        INF = 2
        Warning_ = 3
        WAR = 3
        [Error] = 4
        ERR = 4
        Error_ = 4
        Nacharbeit = 5
    End Enum

    ''' <summary>What a message of the import, the check or the analysis of a program is about.</summary>
    Public Enum ENUM_STATUS_TYPE
        SelectedFileDoesNotMatchGenericSpecifications
        CSVMessageFirstSetup
        Function_Exists_More_Than_Once
        DifferentFeaturesWithSameName
        Duplicate
        Unsupported
        FeatureNodeHeaderExistsAlready
        FeatureTypeNotYetSupported
        FeaturesFoundInTheLeftCarButOperationIsRightSide
        FeaturesFoundInTheRightCarButOperationIsLeftSide
        MessPrinzipMustBeWrittenAsESF
        MirroredFeatureExistsAlready
        MissingMandantoryRoleName
        MissingParameter
        MissingReferenceFeature
        NotSupportedAsFeature
        NotSupportedERule
        Standardpart
        StandardpartDefinedByParameter
        CADNetDistanceOutOfTolerance
        CADNetNoIntersection
        CADNetZeroDistance
        ENUM_ERROR
        ENUM_WARNING
        ENUM_DUPLICATE_CLASSIFICATION
        ENUM_FEATURE_CREATION_FAILED
        ENUM_FEATURE_POSTPROCESSING_FAILED
        ENUM_MANDATORY_VALUE_NOT_CORRECT
        ENUM_MESSAGE_LENGTH_EXCEEDED
        ENUM_NOT_ALL_MANDATORY_HEADERS_VALUES_PRESENT
        ENUM_NUMBER_OF_MANDATORY_KEYWORDS_NOT_MATCHED
        ENUM_REQUIRED_HEADER_VALUES_MISSING
        Error_ACAM_BATCH_IS_NOT_ACTIVE
        Error_Alignment_needs_to_exist
        Error_Alignment_type_is_unknown
        Error_Not_known_in_CADNominals
        Error_Operation_is_not_defined_with_IPP_Command
        Error_Operation_length_exceeds_available_lines_in_IPP_file
        Error_Syntax_Error_in_NTE_Field_Uncommented
        Error_only_RPM_based_alignment_commands_are_allowed
        Warning_CSV_Feature_not_found_in_INS
        Warning_Feature_is_using_the_same_PP_Command_Text_more_than_one_time
        Warning_Feature_is_using_the_same_PP_Command_number_more_than_one_time
        Warning_Feature_not_found_in_CSV
    End Enum

    ''' <summary>How a feature of the list is brought up to date with the program, and what kind of command it is.</summary>
    Public Enum ENUM_UPDATE_CASE
        Unknown = 0
        UNDEFINED = 0
        Undefiniert = 0
        None
        eUpdate_None
        NoUpdate
        NOP_CASE
        eChange
        IgnoreFeature
        Manual
        ESFeature
        DistanceDimension
        AutoFeature
        DCCCircle
        DCCPoint
        LaserFeature
        LaserFeatureConstructed
        PiercePoint
        AlignPlane
        AlignLine
        AlignCircle
        AlignPoint
        ConstPlane
        ConstLine
        ConstPoint
        ConstSet
        ConstCircle
        ConstSlot
        ConstMidPoint
        ConstExternal
        ConstructedFeature
        ConstructedFeatureIpp
        ConstructedSymmetryIpp
        DMISContourPoint
        DMISPoint
        IsRMEAS
        PPModify
        NewFeatureFromPPInRMeasList
        CSVParamsModify_And_PPModify
        CSVParamsModify_And_NewFeatureFromPPInRMeasList
        CaseO
        CaseT
        CaseZ
        CommentAdded
        CommentDeleted
        Create_NewControlPointCoordinates
        IppDms_NameChanged
        BMW_PROFILE_NOT_IN_PPT
        CASE19_FILL_CELL
        DECIDED_IGNORE_OUTSIDE_AND_INSIDE_TOLERANCE
        DECIDED_USE_ONLY_FOR_Vx_POSTOBJECTS
        DOWN_CASE_NOT_IN_DECIDED
        eUpdate_LASER_EDGE_DIM
        FEAT_FEATURE_OPTIONS_CONSTRUCTED
        FEAT_FEATURE_OPTIONS_NO_FEATURE_TYPE_CHANGE
        FEAT_FEATURE_OPTIONS_PCDNOMINAL_CONSTRUCTED_ONLY
        OPR_ONE_ATTACHED_PP
        OPR_ONE_ATTACHED_PP_MISSING_INTOLERATESCANDIDATES
        PROFILE_PROBING_POINTS
        Projection_Common
        Projection_NICHTCommon
        SLOT_WITH_TRANSFER_VECTOR_FROM_SLOT_CANONICAL
        SLOT_WITH_TRANSFER_VECTOR_FROM_SLOT_FEAT_AXIS
        VWfeature_ÄndernIJK
    End Enum

    ''' <summary>
    ''' The workplane a feature lies in, named by the two axes that span it. The values are the
    ''' toggle values of the host's workplane command (Z plus 0, X plus 2), which the callers
    ''' cast to this enum.
    ''' </summary>
    Public Enum ENUM_WORKPLANE
        XY_WORKPLANE = 0
        YZ_WORKPLANE = 2
    End Enum

    ''' <summary>
    ''' The kind of a clsErrorWarningMessage made by the checks; the value is the status type whose
    ''' icon the message list shows.
    ''' </summary>
    Public Enum ENUM_ERROR_WARNING_TYPE
        Warning = ENUM_STATUS_TYPE.ENUM_WARNING
    End Enum

    ''' <summary>
    ''' The measuring principles (the last two letters of a feature name, see ClsCSVFeature.VWMP) by
    ''' their strategy names; NONE for a name without one of them.
    ''' </summary>
    Public Enum ENUM_VWMP
        NONE
        TELRILIN_AA
        TELRILIN_AC
        TELRILIN_BA
        TELRILIN_BD
        TELRILIN_BF
        TELRILIN_BH
        TELRILIN_BK
        TELRILIN_BM
        TELRILIN_BN
        TELRILIN_BP
        TELRILIN_CA
        TELRILIN_CB
        TELRILIN_CD
        TELRILIN_CF
        TELRILIN_DG
        TELRILIN_DH
        TELRILIN_DI
        TELRILIN_EG
        TELRILIN_EH
        TELRILIN_EI
        TELRILIN_GA
        TELRILIN_GB
        TELRILIN_GC
        TELRILIN_GD
        TELRILIN_GK
        TELRILIN_HA
        TELRILIN_HB
        TELRILIN_HD
        TELRILIN_HM
        TELRILIN_IG
        TELRILIN_IH
        TELRILIN_II
        TELRILIN_LA
        TELRILIN_LB
        TELRILIN_LC
        TELRILIN_LD
        TELRILIN_LE
        TELRILIN_LF
        TELRILIN_LG
        TELRILIN_VB
        TELRILIN_VE
        TELRILIN_VP
        TELRILIN_XA
        TELRILIN_XB
        TELRILIN_XC
        TELRILIN_XD
        TELRILIN_ZZ
    End Enum

End Namespace

Namespace Common.ProcessINSFile

    ''' <summary>The kind of feature an available ESF (measuring principle) stands for.</summary>
    Public Enum ENUM_AVAILABLE_ESFTYPE
        UNKOWN
        HOLE
        CONTOURPOINT
        POINT
        STANDARDPART
    End Enum

End Namespace
