Imports PCDLRN
Imports Common.Math.WAI

Namespace Common.PCDWrapper

    Partial Public Class ClsFeatureCommandWrapper

        ''' <summary>The theoretical centre (centroid) of the feature in the coordinates of the alignment in force.</summary>
        Public ReadOnly Property TheoCenter As Point
            Get
                Return ReadTheo(FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO).ToPoint
            End Get
        End Property

        ''' <summary>The theoretical vector of the feature.</summary>
        Public ReadOnly Property TheoVector As Vektor3
            Get
                Dim d = ReadTheo(FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
                Return New Vektor3(d.I, d.J, d.K)
            End Get
        End Property

        ''' <summary>The nominal diameter of the feature.</summary>
        Public ReadOnly Property TheoDiam As Double
            Get
                Return ReadTheo(FDATA_TYPES.FD_DIA, FDATA_DATASET.FD_NOMINAL).X
            End Get
        End Property

        ''' <summary>The nominal length of the feature.</summary>
        Public ReadOnly Property TheoLength As Double
            Get
                Return ReadTheo(FDATA_TYPES.FDATA_LENGTH, FDATA_DATASET.FD_NOMINAL).X
            End Get
        End Property

        ''' <summary>The move point before the feature is measured (set by the caller, e.g. from ComputePrehitMove).</summary>
        Public Property PrehitMove As Point
        ''' <summary>The move point after the feature was measured (set by the caller, e.g. from ComputeRetractMove).</summary>
        Public Property RetractMove As Point

        ''' <summary>
        ''' The probe centre at the prehit distance above the feature: the theoretical centre moved
        ''' along the theoretical vector by the prehit distance plus the tip radius.
        ''' </summary>
        Public Function ComputePrehitMove(_Prehit As Double, _TipDiameter As Double) As Point
            Return TheoCenter + (_Prehit + _TipDiameter / 2.0) * TheoVector
        End Function

        ''' <summary>As ComputePrehitMove, with the retract distance.</summary>
        Public Function ComputeRetractMove(_Retract As Double, _TipDiameter As Double) As Point
            Return TheoCenter + (_Retract + _TipDiameter / 2.0) * TheoVector
        End Function

        Private Function ReadTheo(_DataType As FDATA_TYPES, _DataSet As FDATA_DATASET) As ClsPCDPointDataWrapper
            Dim d As New ClsPCDPointDataWrapper()
            Dim cmds = _W.Uid?.Cmds
            Dim alignID As String = String.Empty
            If cmds IsNot Nothing AndAlso cmds.CurrentAlignment IsNot Nothing Then alignID = cmds.CurrentAlignment.ID
            GetData(d, _DataType, _DataSet, FDATA_COORDSYS.FDATA_PART, alignID, ENUM_PLANE_TYPE.E_None)
            Return d
        End Function

    End Class

End Namespace
