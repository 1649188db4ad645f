Namespace ViewModel

    ' The arguments of FeatCmd.PutData as the IPE presenters name them. Each member carries the value
    ' of the host's (PCDLRN) argument it stands for, so the host stores and returns the data under
    ' that kind and data set.

    ''' <summary>What PutData writes.</summary>
    Public Enum EnFeatCmd_DataTyp
        ''' <summary>The point (X, Y, Z).</summary>
        XYZLabels = PCDLRN.FDATA_TYPES.FDATA_XYZ
        ''' <summary>Point and vector of one point data object, stored as the point data.</summary>
        XYZIJKLabels = PCDLRN.FDATA_TYPES.FDATA_XYZ
        ''' <summary>The vector (I, J, K).</summary>
        IJKLabels = PCDLRN.FDATA_TYPES.FDATA_VECTOR
        ''' <summary>The main axis of a hole, its vector.</summary>
        MAIN_AXIS = PCDLRN.FDATA_TYPES.FDATA_VECTOR
    End Enum

    ''' <summary>The data set PutData writes to.</summary>
    Public Enum EnFeatCmd_DataSet
        ''' <summary>The actual (measured) values.</summary>
        ACTL = PCDLRN.FDATA_DATASET.FDATA_ACTUAL
        ''' <summary>The nominal values.</summary>
        NOM = PCDLRN.FDATA_DATASET.FDATA_NOMINAL
    End Enum

    ''' <summary>The coordinate system of the data.</summary>
    Public Enum EnFeatCmd_CoordSys
        ''' <summary>The system currently active in the program.</summary>
        AUTO = PCDLRN.FDATA_COORDSYS.FD_CURRENT_SYSTEM
    End Enum

    ''' <summary>The plane the data refer to.</summary>
    Public Enum EnFeatCmd_PlaneType
        ''' <summary>The feature's own construction plane; no work plane is named.</summary>
        CONSTR_PLANE = PCDLRN.ENUM_PLANE_TYPE.PLANE_UNDEF
    End Enum

End Namespace
