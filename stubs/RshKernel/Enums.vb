' Stand-in for the RshKernel metrology SDK (CsvRsh.dll): the catalogue enumerations of the VW
' feature kernel that ConvertToBFC uses.
Namespace RshKernel.Feature.VWMM

    Public Enum MSettingKey
        VWMM_SKeyVWGeneric_FileName
        VWMM_SKeyVWGeneric_MComputationSetID
        VWMM_SKeyVWGeneric_NormalKeyDir
        VWMM_SKeyVWGeneric_Thickness
        VWMM_SKeyVWGeneric_TolItem1
        VWMM_SKeyVWGeneric_TolItem2
        VWMM_SKeyVWGeneric_TolItem3
        VWMM_SKeyVWGeneric_TolItem4
        VWMM_SKeyVWGeneric_TolItem5
        VWMM_SKeyVWGeneric_TolItem9
        VWMM_SKeyVWGeneric_TolItem10
    End Enum

    Public Enum MComputationMethod
        VWMM_CMIdVWDimensions = 1
    End Enum

    Public Enum MProcessingName
        VWMM_PNameVWGeneric_Aa = 1
        VWMM_PNameVWGeneric_Ac
        VWMM_PNameVWGeneric_Bx
        VWMM_PNameVWGeneric_Bb
        VWMM_PNameVWGeneric_Bc
        VWMM_PNameVWGeneric_Bd
        VWMM_PNameVWGeneric_Bf
        VWMM_PNameVWGeneric_Bg
        VWMM_PNameVWGeneric_Bh
        VWMM_PNameVWGeneric_Bk
        VWMM_PNameVWGeneric_Bm
        VWMM_PNameVWGeneric_Bn
        VWMM_PNameVWGeneric_Bo
        VWMM_PNameVWGeneric_Bp
        VWMM_PNameVWGeneric_SlotOpen_Bx
        VWMM_PNameVWGeneric_CIRCLE_PIN
        VWMM_PNameVWGeneric_CIRCLE_CAD_PIN
        VWMM_PNameVWGeneric_CIRCLE_UseBy3p_PIN
        VWMM_PNameVWGeneric_HOLE_USE_CAD
        VWMM_PNameVWGeneric_HOLE_USE_BY_3P
        VWMM_PNameVWGeneric_HOLE_USE_DIAMETER_TOLBE
        VWMM_PNameVWGeneric_SLOT_PIN
        VWMM_PNameVWGeneric_SLOT_CAD_PIN
        VWMM_PNameVWGeneric_SLOT_CAD_PIN_Ia
        VWMM_PNameVWGeneric_SlotCl_PLUG_Ia_DIMENSION
        VWMM_PNameVWGeneric_SlotCl_CAD_PLUG_Ia_DIMENSION
        VWMM_PNameVWGeneric_SlotCl_PIN_Ia_DIMENSION
        VWMM_PNameVWGeneric_OPEN_SLOT_PIN
        VWMM_PNameVWGeneric_OPEN_SLOT_PIN_Ia
        VWGeneric_SLOT_Ia_CONSTRUCT_PLUG
        VWMM_PNameVWGeneric_HEX_PLUG
        VWMM_PNameVWGeneric_HEX_Mi_PLUG
        VWMM_PNameVWGeneric_HEX_CAD_PUT
        VWMM_PNameVWGeneric_CONE_USE_CAD
        VWMM_PNameVWGeneric_CONE_USE_BY_3P
        VWMM_PNameVWGeneric_CYLINDER_USE_CAD
        VWMM_PNameVWGeneric_CYLINDER_GAGING_SPHERE_DIAMETER
        VWMM_PNameVWGeneric_CYLINDER_GAGING_PLUG_DIAMETER
        VWMM_PNameVWGeneric_CYLINDER_GAGING_CYLINDER_PLUG_DIAMETER
        VWMM_PNameVWGeneric_SPHERE_DIAMETER_Lc
    End Enum

    ''' <summary>Input slots of an extended surface point (P4 is not used by the callers).</summary>
    Public Enum MSurfacePointTypeId
        VWMM_SPTIdVWGeneric_P1_C = 1
        VWMM_SPTIdVWGeneric_P2_C
        VWMM_SPTIdVWGeneric_P3_C
        VWMM_SPTIdVWGeneric_P5_C = 5
        VWMM_SPTIdVWGeneric_P6_C
        VWMM_SPTIdVWGeneric_P7_C
        VWMM_SPTIdVWGeneric_P8_C
        VWMM_SPTIdVWGeneric_P9_C
        VWMM_SPTIdVWGeneric_P10_C
        VWMM_SPTIdVWGeneric_P11_C
        VWMM_SPTIdVWGeneric_P12_C
        VWMM_SPTIdVWGeneric_P13_C
        VWMM_SPTIdVWGeneric_P14_C
        VWMM_SPTIdVWGeneric_P15_C
        VWMM_SPTIdVWGeneric_P16_C
        VWMM_SPTIdVWGeneric_P17_C
        VWMM_SPTIdVWGeneric_P18_C
        VWMM_SPTIdVWGeneric_SCP_C = 100
    End Enum

    ''' <summary>
    ''' Tolerance element types. The values are the CSV tolerance type codes the callers convert
    ''' from (10, 11, 12 letters, 2 angle, 4 diameter or width, 13 slot length), so a type read back
    ''' with GetToleranceSetting gives the code again.
    ''' </summary>
    Public Enum MTolElementType
        VWMM_TETypeVWGeneric_Tol1Letter = 10
        VWMM_TETypeVWGeneric_Tol2Letter = 11
        VWMM_TETypeVWGeneric_Tol3Letter = 12
        VWMM_TETypeVWGeneric_Tol4Angle = 2
        VWMM_TETypeVWGeneric_Tol5Diam = 4
        VWMM_TETypeVWGeneric_Tol5Slot = 4
        VWMM_TETypeVWGeneric_Tol5SlotLength = 13
    End Enum

End Namespace
