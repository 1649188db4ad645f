' Stand-in for the automation API of the CMM measurement host program (namespace PCDLRN): its enumerations.
' Where the callers show a number (CType(n, …), a hex comment, or parallel writers that use a number and a
' name for the same command or field), the names keep that number, so names that stand for the same host
' value share it. The other values are distinct numbers of the stand-in.

Namespace PCDLRN

    Public Enum ENUM_AXIS_TYPE
        ACTIVE_X_AXIS = 1
        ACTIVE_Z_AXIS = 2
        AXIS_GEOSYS = 3
        AXIS_GEOSYS2 = 4
        AXIS_TRAFO = 5
        AXIS_X = 6
        AXIS_Y = 7
        AXIS_Z = 8
        CENTER = 9
        Down = 10
        ENUM_XMINUS = 11
        ENUM_XPLUS = 12
        ENUM_YMINUS = 13
        ENUM_YPLUS = 14
        ENUM_ZMINUS = 15
        ENUM_ZPLUS = 16
        Forward = 17
        MINUSX = 18
        MINUSY = 19
        MINUSZ = 20
        PCD_AXIS_TYPE_X = 21
        PCD_AXIS_TYPE_Y = 22
        PCD_AXIS_TYPE_Z = 23
        PLANE_XY = 24
        PLANE_XZ = 25
        PLANE_ZY = 26
        PLUSX = 27
        PLUSY = 28
        PLUSZ = 29
        Rear = 30
        RIGHT = 31
        Up = 32
        VXX = 33
        VYY = 34
        VZZ = 35
        X = 36
        XAXIS = 37
        Xm = 38
        XMINUS = 39
        XPLUS = 40
        Y = 41
        YAXIS = 42
        Ym = 43
        YMINUS = 44
        YPLUS = 45
        Z = 46
        ZAXIS = 47
        Zm = 48
        ZMINUS = 49
        ZPLUS = 50
    End Enum

    Public Enum ENUM_CAD_GEOMETRY_FILTER_FLAGS
        cadGeomFltLine = 1
        FilterMesh = 2
        Visible = 3
    End Enum

    Public Enum ENUM_CAD_LINE_INTERSECT_FLAGS
        cadIntersectBoth = 1
        FirstHit = 2
    End Enum

    Public Enum ENUM_CAD_RESULT
        cadHit = 1
        cadNearestPointReturned = 2
        cadNoGeometry = 0
        CADRESULT_OK = 3
    End Enum

    Public Enum ENUM_CAD_SURFACE_BOUNDARY_OPTION
        annEnclosedByEntities = 1
        None = 2
    End Enum

    Public Enum ENUM_CAD_VECTOR_OPTION
        annMiddle = 1
        NoChange = 2
    End Enum

    Public Enum ENUM_CMD_TYPE
        ENUM_CMD_TYPE_CATIACALL = 1
    End Enum

    Public Enum ENUM_DIM_AXISTYPE
        D2_D3 = 1
        D2_X = 2
        D2_Y = 3
        D2_Z = 4
    End Enum

    Public Enum ENUM_DIM_OUTPUTTYPE
        DIAX_LOCKEDWITHINAXIS = 1
        DIM_BOTH = 2
        KEINE_VEKTOREN = 3
        PCD_DIMCOMMAND_ALL = 4
    End Enum

    Public Enum ENUM_FIELD_TYPES
        CONSTRUCTION_VEC_IJK_VALUES = 2001
        eFT_Dimension4 = 2002
        eFT_Feature1 = 2003
        eFT_Row1 = 2004
        efValue = 2005
        [Enum] = 2006
        ENUM_FIELD_ARRAYDEVMASTER = 2007
        ENUM_FIELD_ASSIGN_LEFT = 133
        ENUM_FIELD_ASSIGN_RIGHT = 134
        ENUM_FIELD_CREATE_GX_POINT_1 = 2008
        ENUM_FIELD_DIM_OUTPUT = 2009
        ENUM_FIELD_FEAT0 = 2010
        ENUM_FIELD_FORMAT_DIM_WP = 2011
        ENUM_FIELD_IF_BRANCH = 2012
        ENUM_FIELD_MEAS_CMD_VALUE_3 = 2013
        ENUM_FIELD_SPECIFIED_RIGHT_TEXT = 2014
        ENUM_FIELD_TOGGLESTRING = 2015
        ENUM_FIELD_TYPE_CATIA_OPTION = 2016
        FI_CONSTRUCT_METHOD = 2017
        FIELD_CON_REF_ANGLE_NEW_WP = 2018
        FIELD_EVN_STARTLABEL = 3
        FIELD_ID = 2019
        FIELD_RCD_COMMENT_COMMENTTYPE = 2000
        FIELD_WP_NAME = 2020
        FIELD_X_VECTOR = 2021
        FIELD_Y_VECTOR = 2022
        FIELD_Z_VECTOR = 2023
        FLD_ALN_BEST_ADV_TOL_1 = 74
        FLD_ALN_BEST_ADV_TOL_2 = 149
        FLD_ALN_BEST_ADV_TOL_LOC_CMPST = 142
        FLD_ALN_BEST_METHOD = 51
        FLD_ALN_BEST_OVERRIDE = 795
        FLD_ALN_BEST_REF_PTS_1 = 52
        FLD_ALN_BEST_REF_PTS_3 = 433
        FLD_ALN_BEST_REF_PTS_PLN_ORIGIN = 796
        FLD_ALN_CHK_PT_BEGIN = 135
        FLD_ALN_CHK_PT_CNT = 356
        FLD_ALN_CHK_PT_DLG2 = 136
        FLD_ALN_CHK_PT_TOL2 = 83
        FLD_ASSIGNMENTNOM = 134
        FLD_ASSIGNMENTVAR = 133
        FLD_ISEQ_LABEL = 2024
        FLD_NAME_T = 3
        FLD_NOMTYPE = 465
        FLD_RUNOFF_LABEL = 2025
        FLDTYP_ActPrevAlignment = 51
        FLDTYP_BestFitOn = 796
        FLDTYP_BoxOnOff = 135
        FLDTYP_BoxType = 136
        FLDTYP_CheckBestFit = 52
        FLDTYP_Expr1 = 133
        FLDTYP_Expr2 = 134
        FLDTYP_FeatureName = 3
        FLDTYP_InOutTol = 946
        FLDTYP_Language = 142
        FLDTYP_Modifier = 149
        FLDTYP_ModifierA = 74
        FLDTYP_NumberPts = 795
        FLDTYP_Scale = 356
        FLDTYP_Slider = 83
        FLDTYP_UseExternal = 433
        FT_HIDE_NOT = 2026
        FT_NAME = 2027
        FT_P = 2028
        FT_PLANE = 2029
        FT_TEXT_4 = 4
        FT_TEXT_5 = 5
        FT_TEXT_6 = 6
        FT_V = 2033
        FT_W = 2034
        FT_X = 2035
        FTYPE_POINT_NAME_1 = 2036
        FTYPE_TARGET = 2037
        LFT_NONE = 2038
        [Match] = 2000
        MC_ARRAY = 2039
        [Name] = 2040
        PCD_FT_COMBO_BOX = 3
        PCD_FT_ERROR_LABEL = 467
        PCD_FT_FIXTURE_TOL = 465
        PCD_FT_SMALL_INTEGER = 356
        PCD_FT_START_LABEL = 466
        ' Spellings of one writer (FieldTypes.PCDCMD_…): the toggle it sets to 2 for a flipped point and 3
        ' otherwise is field 41, the RMEAS expressions are those of pcdRMeasX..Z, and index 1 of the
        ' operation text holds the "<ID>_PO" reference as REF_ID does in the parallel writer.
        PCDCMD_TOGGLE_SENSIT_SHIFT = 41
        PCDCMD_TEXT_CENTERPOINTRECTANGULARCOORDINATEMODE_X_SPIDER = 2044
        PCDCMD_TEXT_CENTERPOINTRECTANGULARCOORDINATEMODE_Y_SPIDER = 2045
        PCDCMD_TEXT_CENTERPOINTRECTANGULARCOORDINATEMODE_Z_SPIDER = 2046
        PCDCMD_TEXT_OPERATION_SHORT = 2048
        PCDCMD_TEXT_UNIT_WITH_LOWER_DEVIATION = 2053
        PCDCMD_TEXT_ROTARY_ELEMENT_HEIGHT_X = 2054
        PCDCMD_TEXT_ROTARY_ELEMENT_RADIUS = 2055
        PCDCMD_TEXT_ROTARY_ELEMENT_CIRCUMFERENCE_ANGLE = 2056
        PCDCMD_TOGGLE_SENSIT_PLANE = 2057
        PCDCMD_TOGGLE_CALCULATION_MODE = 2058
        PCDCMD_TOGGLE_MODE = 2059
        PCDCMD_TEXT_ONTHEFLYOUTPUTOFSURFACESURFACEDEVIATION = 2060
        PCDCMD_TOGGLE_WITHDRAWAL_MODE = 2061
        PCDCMD_TEXT_MESS_STRATEGY = 2062
        PCDCMD_TEXT_RETRACTION_DISTANCE_MULTIPLICATOR = 2063
        PCDCMD_TEXT_CORRECTION_FACTOR = 2064
        PCDCMD_TEXT_SPEED_WITHDRAWAL = 2065
        PCDCMD_TEXT_RETRACTION_FACTOR = 2066
        PCDCMD_TOGGLE_FILTER = 2067
        pcdHeadingComment = 2041
        pcdReference = 2042
        pcdReferencedPlane = 2043
        pcdRMeasX = 2044
        pcdRMeasY = 2045
        pcdRMeasZ = 2046
        PP_CPP_FLAG_1_DIR = 2047
        REF_ID = 2048
        REFID = 2049
        RRX = 2050
        RRY = 2051
        RRZ = 2052
    End Enum

    Public Enum ENUM_PCD_COMMENT_TYPES
        PCD_CMNT_TYPE_Text = 0
        PCD_COMMENT_IN_LINE = 0
        R_C = 1
        REPORT_COMMENT = 1
        Unknown = -1
    End Enum

    Public Enum ENUM_PLANE_TYPE
        E_None = 0
        pcdPlaneNone = 0
        PLANE_TYPE_WORKPLANE = 1
        PLANE_UNDEF = 0
        PT_NONE = 0
    End Enum

    Public Enum ENUM_TRANSFORMATION_TYPES
        TRANSFORM_POINT = 0
        TRANSFORM_VECTOR = 1
    End Enum

    Public Enum EVALUATION_TYPES
        EVALUATE_ALL_COMMANDS = 10
        EVALUATE_REPORT_COMMAND = 11
        IDEAL = 12
        MEASURE_AND_GEOM_RECALC = 13
        PP = 14
        RMS_NOM = 15
    End Enum

    Public Enum EnCmdToggleString_DSNO
        ACTL = 1
        JOIN = 2
        NOMI = 3
    End Enum

    Public Enum FDATA_COORDSYS
        CS_WORK = 100
        CSER_PART = 13
        ePartCoordSys = 13
        FCS_PART = 13
        FD_CS_ROT_TRANS = 101
        FD_CURRENT_SYSTEM = 102
        FDATA_ACTUAL = 103
        FDATA_PART = 13
        FDATA_WORKPLANE = 104
        pcdCoordsysCurrentSystem = 105
        pcdCoordsysRelative = 106
    End Enum

    Public Enum FDATA_DATASET
        eCenterLocDataset = 100
        eDataset = 101
        FD_DATASET_RESULT = 102
        FD_NOM_ACT = 103
        FD_NOMINAL = 2
        FD_ORIG = 2
        FD_ORIGINAL = 104
        FDATA_ACTUAL = 105
        FDATA_ADJUST_AA = 106
        FDATA_DCS = 107
        FDATA_FLAT = 108
        FDATA_NOMINAL = 2
        FDATA_THEO = 2
        PCDDATA_PACKED = 109
        pcdDatasetCurrent = 110
        pcdDatasetNominal = 2
        SP_PROG_VALS_RESMODE = 111
    End Enum

    Public Enum FDATA_TYPES
        eLengthData = 100
        eNominal = 101
        eVectorData = 1
        FD_CURVE = 102
        FD_DIA = 103
        FD_IJK = 104
        FD_RADIUS = 105
        FD_VECTOR = 106
        FDATA_CENTER = 0
        FDATA_CENTROID = 0
        FDATA_DISTANCE = 107
        FDATA_LENGTH = 108
        FDATA_LOCATION = 109
        FDATA_THEO_CAD_SLOT_VECTOR = 110
        FDATA_THEO_SLOT_VECTOR = 111
        FDATA_VECTOR = 1
        FDATA_XYZ = 0
        FT_THEO = 0
        pcdNomPoint = 0
    End Enum

    Public Enum FPOINT_TYPES
        PCDFEAT_POINT_A = 1
        PCDFEAT_POINT_N = 2
        PCDFEAT_POINT_PROJHLS = 3
    End Enum

    Public Enum FVECTOR_TYPES
        FVECTOR_ACTUAL = 1
        FVECTOR_REPORT = 2
        PCDFEAT_VECT_BEST_FIT = 3
        PCDFEAT_VECT_RMEAS_TIP_CENTER = 4
        PCDFEAT_VECT_TIP_CENTER = 5
    End Enum

    Public Enum OBTYPE
        ACTIVE_TIP = 60
        ALIGN_FEAT = 2000
        ALIGN_TRANSOFF = 2001
        ALIGNMENT_G_321 = 2002
        CIRCLE = 2003
        CMD_ALN_BEGIN = 1
        CMD_ALN_DIM_X = 2004
        CMD_ALN_DIM_Y = 2005
        CMD_ALN_DIM_Z = 2006
        CMD_ALN_END = 19
        CMD_ALN_GX_AXIS_CONTROL_POINTS = 2007
        CMD_ASSIGN_BEGIN = 195
        CMD_CREATE_GX = 2008
        CMD_DIM = 2009
        CMD_DIM_FORMULA_MIN = 2010
        CMD_DIM_SINGLE_FEATURE = 2011
        CMD_DIM_TRFM_WORKPLANE = 2012
        CMD_EDIT_BEGIN_GROUP = 752
        CMD_EDIT_COMMENT = 170
        CMD_EDIT_END_GROUP = 753
        CMD_ENDIF = 82
        CMD_FEATURES_COINCIDE_LINE = 2013
        CMD_IF = 89
        CONE = 2014
        CYLINDER = 2015
        DIM_2D_DISTANCE = 2016
        DIM_DISTANCE = 2017
        DIM_PROFILE_REL = 2018
        DIMENSION_D_LOCATION = 1006
        DIMENSION_L_LOCATION = 1007
        DIMENSION_RT_LOCATION = 1014
        DIMENSION_START_LOCATION = 1000
        DIMENSION_T_LOCATION = 1005
        DIMENSION_X_LOCATION = 1002
        DIMENSION_Y_LOCATION = 1003
        DIMENSION_Z_LOCATION = 1004
        EDGEPT = 2019
        eDimCmd = 2020
        eFeatAutoCircle = 2021
        eFeatAutoVector = 2022
        ELIPSE = 2023
        ENDMES_1 = 2024
        eRadCmd = 2025
        FEAT_CIRCLE_POLAR = 2026
        FEAT_FEATURE = 2027
        FEATURE_BY_POINT_AND_VECTOR = 2028
        FRAME_CLOSE = 2029
        FRAME_OPEN = 2030
        GENERIC_NORMTEIL = 2031
        LABEL = 72
        LINE = 2032
        MEAS_CIRCLE = 2033
        MOVE_POINT = 150
        NORMTEIL_BOGEN = 2034
        NORMTEIL_NUT_EBEN = 2035
        NORMTEIL_NUT_RUND = 2036
        OB_ALIGNMENT = 1
        OB_ALIGNMENT_END = 19
        OB_DIM_1D_ARC_LOCATION = 2037
        OB_DIM_1D_BOHR_ROUND_LOCATION = 2038
        OB_DIM_1D_CYLINDRICITY_LOCATION = 2039
        OB_DIM_1D_GROOVE_LOCATION = 2040
        OB_DIM_1D_ILEDG_LOCATION = 2041
        OB_DIM_1D_LOCATION = 2042
        OB_DIM_1D_POS_LOCATION = 1000
        OB_DIM_1D_PROFILE_FORMLOCATION = 2043
        OB_DIM_1D_PROFILE_LINELOCATION = 2044
        OB_DIM_1D_PROFILE_STARTLOCATION = 2045
        OB_DIM_1D_SLOT_LOCATION = 2046
        OB_DIM_1D_VECTOR_LOCATION = 2047
        OB_DIM_D_LOCATION = 1006
        OB_DIM_DISTANCE_LINE_LINE = 2048
        OB_DIM_DISTANCE_LINE_PLANE = 2049
        OB_DIM_DISTANCE_LINE_PT = 2050
        OB_DIM_DISTANCE_PLANE_LINE = 2051
        OB_DIM_DISTANCE_PLANE_PLANE = 2052
        OB_DIM_DISTANCE_POINTALINE = 2053
        OB_DIM_DISTANCE_POINTCLINE = 2054
        OB_DIM_DISTANCE_PT_CYLINDER_SPHERE = 2055
        OB_DIM_DISTANCE_PT_LINE = 2056
        OB_DIM_DISTANCE_PT_MULTIPOINT = 2057
        OB_DIM_DISTANCE_PT_PLANE = 2058
        OB_DIM_DISTANCE_PT_PT = 2059
        OB_DIM_L_LOCATION = 1007
        OB_DIM_PROFILE_CONTOURLINE = 2060
        OB_DIM_RN_LOCATION = 2061
        OB_DIM_RT_LOCATION = 1014
        OB_DIM_T_LOCATION = 1005
        OB_DIM_X_LOCATION = 1002
        OB_DIM_Y_LOCATION = 1003
        OB_DIM_Z_LOCATION = 1004
        OB_DIMENSION_CONTOURLINERST = 2062
        OB_ENDMEAS = 213
        OB_FEATURE = 2063
        OB_GEOSYS = 2064
        OB_GEOSYS2 = 2065
        OB_LABEL = 72
        OB_LOCAL_TRAFO = 2066
        OB_MIRROR = 2067
        OB_MULTIPOINT = 214
        OB_OPTIONS = 2068
        OB_PROFILE = 192
        OB_PROFILE_DIMENSION_CONTOURLINE = 2069
        OB_PTVALUE = 2070
        OB_ROT_ALGN = 2071
        OB_ROT_ALGN_SWING = 2072
        OB_ROT_OFFSET = 2073
        OB_SCALAR_VAL = 2074
        OB_SCALING = 2075
        OB_TARGET = 2076
        OB_TRAFO = 2077
        OB_TRANS_ALGN = 2078
        OB_TRANS_OFFSET = 2079
        OB_WORKPLANE = 21
        obCIRCLE = 2080
        obDIMENSION = 2081
        obGDT = 2082
        obICFLOWCONTROL_SKIP = 2083
        OBJ_ALIGN_COMMAND = 12
        OBJ_AUTO_CIRCLE = 2084
        OBJ_CONST_CIRCLE = 2085
        OBJ_CONST_LINE = 2086
        OBJ_CONST_MIDPOINT = 2087
        OBJ_CONST_PLANE = 2088
        OBJ_CONST_POINT = 2089
        OBJ_CONST_ROUNDSLOT = 2090
        OBJ_CONST_SET = 2091
        OBJ_CONST_SLOT = 2092
        OBJ_CONST_SYMMETRY = 2093
        OBJ_DIMENSION = 2094
        OBJ_END_ALIGN = 19
        OBJ_EXTERNAL_CONSTRUCT = 2095
        OBJ_FEATURE_NEBENKONTUR = 2096
        OBJ_FEATURE_NEBENRPS = 2097
        OBJ_MEAS_CIRCLE_3D = 2098
        OBJ_MEAS_LINE = 2099
        OBJ_MEAS_PIERCEPOINT = 2100
        OBJ_MEAS_PLANE = 2101
        OBJ_MEAS_POINT = 2102
        OBJ_MEAS_RADIUS_SPHERE = 2103
        OBJ_MEAS_ROUNDSLOT = 2104
        OBJ_START_ALIGN = 1
        OBJ_STRING = 72
        obLINE = 2105
        obPOINT = 2106
        OBTYPE_ACTIVETIP = 60
        OBTYPE_ActiveTipCmnd = 60
        OBTYPE_AlignCmnd = 1
        OBTYPE_ALIGNMENT = 1
        OBTYPE_AssignCmnd = 195
        OBTYPE_ASSIGNMENT = 195
        OBTYPE_BESTFIT = 15
        OBTYPE_BOUNDARY = 2107
        OBTYPE_BRANCH = 2108
        OBTYPE_BREAKOUT = 2109
        OBTYPE_COMMENT = 170
        OBTYPE_ENDIF = 82
        OBTYPE_ENDLOC = 9
        OBTYPE_GOTO = 73
        OBTYPE_GoToCmnd = 82
        OBTYPE_IF = 89
        OBTYPE_IfCmnd = 89
        OBTYPE_LOCPLN = 19
        OBTYPE_MarkCmnd = 73
        OBTYPE_ModParamCmnd = 15
        OBTYPE_MoveCmnd = 150
        OBTYPE_SaveAlignCmnd = 9
        PCD_OB_ALIGN = 1
        PCD_OB_BLOCKEND = 2110
        PCD_OB_COM = 170
        PCD_OB_ITER_ALIGN = 12
        PCD_OB_REF_FEAT = 19
        PCD_OB_SAVE_ALIGN = 9
        pcdANGRA = 2111
        PCDLRN_OB_LSRMEAS = 2112
        PCDLRN_OB_PUNKT = 2113
        PCDLRN_OB_RTorMEAS = 2114
        pcdLRNALIGN = 2115
        pcdTRANSOFF = 2116
        PLANE = 2117
        POLYGON = 2118
        POSITION_NEUTRAL = 2119
        PT = 2120
        RDSLOT = 2121
        REPORT = 2122
        SCAN = 2123
        SECTION = 2124
        SET_ACTIVE_TIP = 60
        SPHERE = 2125
        SQSLOT = 2126
        SURFPT = 2127
        TOLERANCE_DIMENSIONAL_POSITION = 2128
        values = 2129
        VC_ROUNDNESS = 2130
        VECPT = 2131
        WPL_NEW = 2132
        WPL_ROT = 2133
        WPL_SHIFTZ = 2134
        REFERENCE_PLANE = 2135
    End Enum

    Public Enum PAXISTYPE
        ENUM_XPLUS = 1
        ENUM_YPLUS = 2
        ENUM_ZPLUS = 0
        PAXIS_X = 1
        PAXIS_Y = 2
        PAXIS_Z = 0
        PCD_AXIS_X = 1
        PCD_AXIS_Y = 2
        PCD_AXIS_Z = 0
        PX = 1
        PY = 2
        PZ = 0
    End Enum

    Public Enum UNITTYPE
        INCH = 1
        MM = 2
    End Enum

    ''' <summary>Command types under the names one caller uses (PCDmis.CommandConstants.pcdOBType…); the values are those of OBTYPE.</summary>
    Public Enum CommandConstants
        pcdOBTypeComment = OBTYPE.OBTYPE_COMMENT
        pcdOBTypeFlow = OBTYPE.LABEL
        pcdOBTypeReferencePlane = OBTYPE.REFERENCE_PLANE
    End Enum

    ''' <summary>Feature data kinds under the names one caller uses; the values are those of FDATA_TYPES.</summary>
    Public Enum ENUM_FDATA_TYPES
        X_COORDINATE = FDATA_TYPES.FDATA_XYZ
        VECTOR = FDATA_TYPES.FDATA_VECTOR
    End Enum

    ''' <summary>Feature data sets under the names one caller uses: the construction and the auxiliary data of a constructed feature.</summary>
    Public Enum ENUM_FDATA_DATASETS
        DATASETCONSTRUCT = 112
        DATASETAUXILIARY = 113
    End Enum

    ''' <summary>Coordinate systems under the names one caller uses; the values are those of FDATA_COORDSYS.</summary>
    Public Enum ENUM_FDATA_COORDSYS
        WORKPART = FDATA_COORDSYS.FDATA_PART
    End Enum

    ''' <summary>Values of the measurement-type toggle (field 41) that a caller compares with.</summary>
    Public Enum ENUM_MT
        MT_PLANE = 100
    End Enum

End Namespace
