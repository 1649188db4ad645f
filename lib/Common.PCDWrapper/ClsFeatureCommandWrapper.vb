Imports PCDLRN

Namespace Common.PCDWrapper

    ''' <summary>A feature command: its data, its comment, its inputs and the moves around it.</summary>
    Partial Public Class ClsFeatureCommandWrapper

        Private ReadOnly _W As ClsCommandWrapper

        Public Sub New(_Wrapper As ClsCommandWrapper)
            _W = _Wrapper
        End Sub

        Public ReadOnly Property Command As Command
            Get
                Return _W.Cmd
            End Get
        End Property

        ''' <summary>The command the feature view belongs to.</summary>
        Public ReadOnly Property Parent As Command
            Get
                Return _W.Cmd
            End Get
        End Property

        Public ReadOnly Property FeatCmd As FeatCmd
            Get
                Return _W.Cmd.FeatureCommand
            End Get
        End Property

        Public ReadOnly Property ID As String
            Get
                Return _W.ID
            End Get
        End Property

        Public ReadOnly Property Uid As ClsUID
            Get
                Return _W.Uid
            End Get
        End Property

        Public Property FeatureComment As String
            Get
                Return FeatCmd.FeatureComment
            End Get
            Set(value As String)
                FeatCmd.FeatureComment = value
                _W.ReDraw()
            End Set
        End Property

        ''' <summary>Reads feature data of the given kind into the point data wrapper.</summary>
        Public Function GetData(_Data As ClsPCDPointDataWrapper, _DataType As FDATA_TYPES, _DataSet As FDATA_DATASET,
                                _CoordSys As FDATA_COORDSYS, _AlignID As String, _WorkPlane As ENUM_PLANE_TYPE) As Boolean
            Return FeatCmd.GetData(_Data, _DataType, _DataSet, _CoordSys, _AlignID, _WorkPlane)
        End Function

        Public Function PutPoint(_PointType As FPOINT_TYPES, _DataSet As FDATA_DATASET, _X As Double, _Y As Double, _Z As Double) As Boolean
            Return FeatCmd.PutPoint(_PointType, _DataSet, _X, _Y, _Z)
        End Function

        Public Function PutVector(_VectorType As FVECTOR_TYPES, _DataSet As FDATA_DATASET, _I As Double, _J As Double, _K As Double) As Boolean
            Return FeatCmd.PutVector(_VectorType, _DataSet, _I, _J, _K)
        End Function

        ''' <summary>Adds a feature to the inputs of the (constructed) feature, behind the inputs it has.</summary>
        Public Function AddInputFeat(_FeatureID As String) As Boolean
            Dim n As Integer = WConstructedFeature.ReferencedFeatures.Length + 1
            Dim ok = _W.PutText(_FeatureID, ENUM_FIELD_TYPES.REF_ID, n)
            _W.ReDraw()
            Return ok
        End Function

        ''' <summary>The inputs of a constructed feature.</summary>
        Public ReadOnly Property WConstructedFeature As ClsConstructedFeatureWrapper
            Get
                Return New ClsConstructedFeatureWrapper(FeatCmd)
            End Get
        End Property

        ''' <summary>
        ''' The last line of the location dimension that follows the feature and refers to it (its
        ''' start and axis lines); Nothing when none follows.
        ''' </summary>
        Public Function FindFeatureLocationEndDimensionCommand() As Command
            Dim walker = _W.Uid.FindCommandFromUid()
            If walker Is Nothing OrElse Not walker.Next() Then Return Nothing
            If walker.Type <> OBTYPE.DIMENSION_START_LOCATION OrElse
               Not String.Equals(walker.DimensionCommand.Feat1, ID, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Dim lastUid As New ClsUID(walker, _W.Uid.Cmds)
            While walker.Next() AndAlso IsLocationAxis(walker.Type)
                lastUid = New ClsUID(walker, _W.Uid.Cmds)
            End While
            Return lastUid.FindCommandFromUid()
        End Function

        Private Shared Function IsLocationAxis(_Type As OBTYPE) As Boolean
            Select Case _Type
                Case OBTYPE.DIMENSION_X_LOCATION, OBTYPE.DIMENSION_Y_LOCATION, OBTYPE.DIMENSION_Z_LOCATION,
                     OBTYPE.DIMENSION_D_LOCATION, OBTYPE.DIMENSION_T_LOCATION, OBTYPE.DIMENSION_L_LOCATION,
                     OBTYPE.DIMENSION_RT_LOCATION
                    Return True
            End Select
            Return False
        End Function

    End Class

    ''' <summary>The input features of a constructed feature (its reference IDs 1, 2, … up to the first empty one).</summary>
    Public Class ClsConstructedFeatureWrapper

        Private ReadOnly _FeatCmd As FeatCmd

        Public Sub New(_Feat As FeatCmd)
            _FeatCmd = _Feat
        End Sub

        Public ReadOnly Property ReferencedFeatures As String()
            Get
                Dim ids As New List(Of String)
                Dim n As Integer = 1
                Do
                    Dim id = _FeatCmd.GetInputID(n)
                    If String.IsNullOrEmpty(id) Then Exit Do
                    ids.Add(id)
                    n += 1
                Loop
                Return ids.ToArray()
            End Get
        End Property

    End Class

End Namespace
