Imports Common.PCDWrapper
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' An ES feature of one measuring principle read from its toolkit command: the feature with
    ''' its data (Feature) and the command it was read from. It is written back to the command by
    ''' the Update methods, and to CSV files as feature row with its strategy (MST), texts and
    ''' tolerances.
    ''' </summary>
    Public MustInherit Class ClsVWESFeatureBase
        Implements IVWFeature

        Public Property Feature As New ClsVWFeature
        Public Property CSVSettings As oCSVSettings
        Public Property WrappedCmd As ClsCommandWrapper
        Public Property WriteCase As ClsVWFeature.ENUM_WRITECASE = ClsVWFeature.ENUM_WRITECASE.ALL
        Public Property wCommandToFindAlignment As ClsCommandWrapper

        ''' <summary>The CSV feature type the principle is written as.</summary>
        Protected MustOverride ReadOnly Property CSVFeatureType As String

        Protected Sub New()
        End Sub

        Protected Sub New(_CSVSettings As oCSVSettings)
            CSVSettings = _CSVSettings
        End Sub

        Public ReadOnly Property ID As String Implements IVWFeature.ID
            Get
                Return Feature?.ID
            End Get
        End Property

        Public Property IsSymmetrical As Boolean Implements IVWFeature.IsSymmetrical
            Get
                Return Feature.IsSymmetrical
            End Get
            Set(value As Boolean)
                Feature.IsSymmetrical = value
            End Set
        End Property

        Public Property IndexInPP As Integer
            Get
                Return Feature.IndexInPP
            End Get
            Set(value As Integer)
                Feature.IndexInPP = value
            End Set
        End Property

        Public Property Layer As String
            Get
                Return Feature.Layer
            End Get
            Set(value As String)
                Feature.Layer = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the feature from an ES command, keeping the position and layer it had. False,
        ''' with the reason added to the errors given, for any other command.
        ''' </summary>
        Protected Function ReadFromCommand(_Cmd As Command, _Errors As List(Of String)) As Boolean
            If Not VerifyIf.IsESFeatureForVW(_Cmd) Then
                _Errors?.Add($"{_Cmd?.ID}: no ES feature")
                Return False
            End If
            Dim iIndex As Integer = IndexInPP
            Dim sLayer As String = Layer
            Feature = New ClsVWFeature(_Cmd)
            Feature.IndexInPP = iIndex
            If String.IsNullOrEmpty(Feature.Layer) Then Feature.Layer = sLayer
            WrappedCmd = New ClsCommandWrapper(_Cmd)
            Return True
        End Function

        ''' <summary>The feature with the nominal data, texts and tolerances of the CSV feature.</summary>
        Public Sub Create_FromCSVFeature(_CSVFeature As ClsCSVFeature)
            Dim iIndex As Integer = IndexInPP
            Feature = ClsVWFeature.CreateFromCSVFeature(_CSVFeature, String.Empty)
            Feature.IndexInPP = iIndex
        End Sub

        ''' <summary>
        ''' Writes the feature into the ES command (everything, or with WriteCase TOLERANCE the
        ''' tolerances and texts only), taking the data of the CSV feature when one is given.
        ''' False for a command that is no ES feature.
        ''' </summary>
        Public Function Update_VWHoleFeature(_Cmd As Command, _CSVFeature As ClsCSVFeature) As Boolean
            If Not VerifyIf.IsESFeatureForVW(_Cmd) Then Return False
            If _CSVFeature IsNot Nothing Then Create_FromCSVFeature(_CSVFeature)
            Feature.PCDCmd = _Cmd
            Feature.WPCDCmd = New ClsCommandWrapper(_Cmd)
            Feature.WriteToToolkitData(_Cmd, String.Empty, WriteCase)
            _Cmd.ReDraw()
            WrappedCmd = Feature.WPCDCmd
            Return True
        End Function

        ''' <summary>The feature as CSV feature, with the strategy of its principle as MST.</summary>
        Public Overridable Function Convert_ToCSVFeature() As ClsCSVFeature
            Dim C As ClsCSVFeature = Feature.ToCSVFeature(CSVFeatureType)
            Dim sStrategy As String = "TELRILIN_" & VerifyIf.PrincipleCode(Feature.MP)
            C.MST = New oCSV_MST With {.MSTName = sStrategy, .StrategyName = sStrategy}
            If Not String.IsNullOrEmpty(Feature.TELRILIN_STANDARDPART) Then
                C.MST.ParamPairs.Add(New oParamPair("TELRILIN_STANDARDPART", Feature.TELRILIN_STANDARDPART))
            End If
            If Not String.IsNullOrEmpty(Feature.RMeas.ID) Then C.MST.ParamPairs.Add(New oParamPair("TELRILIN_MEASURE_REF", Feature.RMeas.ID))
            C.CSVSettings = CSVSettings
            Return C
        End Function

        ''' <summary>Writes the item as CSV rows; the line number counts the lines written.</summary>
        Public Shared Function Write_ToCSVFile(_SW As IO.StreamWriter, _Item As ClsVWESFeatureBase, ByRef _RunningNumber As Integer,
                                               ByRef _LineNumber As Integer, _CSVSettings As oCSVSettings) As Boolean
            If _SW Is Nothing OrElse _Item Is Nothing Then Return False
            If _CSVSettings IsNot Nothing Then _Item.CSVSettings = _CSVSettings
            CSVRows.Write(_SW, _Item.Convert_ToCSVFeature(), _LineNumber)
            _RunningNumber += 1
            Return True
        End Function
    End Class

    ''' <summary>A point (principles AA, AC).</summary>
    Public Class VW_Point
        Inherits ClsVWESFeatureBase

        Protected Overrides ReadOnly Property CSVFeatureType As String = "PT"

        Public Sub New()
        End Sub

        Public Sub New(_CSVSettings As oCSVSettings)
            MyBase.New(_CSVSettings)
        End Sub

        Public Sub New(_Feature As ClsVWFeature, _CSVSettings As oCSVSettings)
            MyBase.New(_CSVSettings)
            If _Feature IsNot Nothing Then Feature = _Feature
        End Sub

        Public Function Read_FromCommand_VWPointFeature(_Cmd As Command, Optional _Errors As List(Of String) = Nothing) As Boolean
            Return ReadFromCommand(_Cmd, _Errors)
        End Function

        ''' <summary>Writes the point into the ES command of the principle; False when the command has another one.</summary>
        Public Function Update_VWPointFeature(_Cmd As Command, _VWMP As String, _CSVFeature As ClsCSVFeature) As Boolean
            If Not VerifyIf.IsESFeatureForVW(_Cmd) OrElse Not String.Equals(ToolkitKeys.GetString(_Cmd, ToolkitKeys.VWMP), _VWMP) Then Return False
            Return Update_VWHoleFeature(_Cmd, _CSVFeature)
        End Function

        ''' <summary>The text line of the point that holds its RPS comment, else its T1.</summary>
        Public Function ReadTheRPSComment(_Cmd As Command) As String
            Dim Lines As String() = {ToolkitKeys.GetString(_Cmd, ToolkitKeys.T1), ToolkitKeys.GetString(_Cmd, ToolkitKeys.T2), ToolkitKeys.GetString(_Cmd, ToolkitKeys.T3)}
            Return If(Lines.FirstOrDefault(Function(x) x.Contains("RPS")), Lines(0))
        End Function

        ''' <summary>The point given (or this one) as CSV feature; the index is its row in the list shown.</summary>
        Public Overloads Function Convert_ToCSVFeature(_Point As Object, Optional _Index As Integer = 0) As ClsCSVFeature
            Dim P As VW_Point = If(TryCast(_Point, VW_Point), Me)
            Dim C As ClsCSVFeature = P.Convert_ToCSVFeature()
            C.RowIndexInGrid = _Index
            Return C
        End Function
    End Class

    ''' <summary>A hole measured in its plane (principles CA, CD, HA, HD, LE).</summary>
    Public Class VW_CA
        Inherits ClsVWESFeatureBase

        Protected Overrides ReadOnly Property CSVFeatureType As String = "CIR"

        Public Sub New()
        End Sub

        Public Sub New(_CSVSettings As oCSVSettings)
            MyBase.New(_CSVSettings)
        End Sub

        Public Function Read_FromCommand_VWHoleFeature(_Cmd As Command, _Target As VW_CA, Optional _Errors As List(Of String) = Nothing) As Boolean
            Return If(_Target, Me).ReadFromCommand(_Cmd, _Errors)
        End Function
    End Class

    ''' <summary>A hole measured along its axis (principles CB, HB).</summary>
    Public Class VW_CB
        Inherits ClsVWESFeatureBase

        Protected Overrides ReadOnly Property CSVFeatureType As String = "CIR"

        Public Sub New()
        End Sub

        Public Sub New(_CSVSettings As oCSVSettings)
            MyBase.New(_CSVSettings)
        End Sub

        Public Function Read_FromCommand_VWHoleFeature(_Cmd As Command, _Target As VW_CB, Optional _Errors As List(Of String) = Nothing) As Boolean
            Return If(_Target, Me).ReadFromCommand(_Cmd, _Errors)
        End Function
    End Class

    ''' <summary>A diameter measured with a gauge, a plane or an inner form (principles DG…II).</summary>
    Public Class VW_DG
        Inherits ClsVWESFeatureBase

        Protected Overrides ReadOnly Property CSVFeatureType As String = "CIR"

        Public Sub New()
        End Sub

        Public Sub New(_CSVSettings As oCSVSettings)
            MyBase.New(_CSVSettings)
        End Sub

        Public Function Read_VWDGFeature(_Cmd As Command, Optional _Errors As List(Of String) = Nothing) As Boolean
            Return ReadFromCommand(_Cmd, _Errors)
        End Function
    End Class

    ''' <summary>A slot or thread (principles GA, GB, GD).</summary>
    Public Class VW_GA
        Inherits ClsVWESFeatureBase

        Protected Overrides ReadOnly Property CSVFeatureType As String = "SLT"

        Public Sub New()
        End Sub

        Public Sub New(_CSVSettings As oCSVSettings)
            MyBase.New(_CSVSettings)
        End Sub

        Public Function Read_VWGAFeature(_Cmd As Command, Optional _Errors As List(Of String) = Nothing) As Boolean
            Return ReadFromCommand(_Cmd, _Errors)
        End Function
    End Class

    ''' <summary>A standard part (principles LA…LG); the part is TELRILIN_STANDARDPART of its feature.</summary>
    Public Class ClsVWStandardPart
        Inherits ClsVWESFeatureBase

        Protected Overrides ReadOnly Property CSVFeatureType As String = "CIR"

        Public Sub New()
        End Sub

        Public Sub New(_CSVSettings As oCSVSettings)
            MyBase.New(_CSVSettings)
        End Sub

        Public Function Read_VWStandardPartFeature(_Cmd As Command, Optional _Errors As List(Of String) = Nothing) As Boolean
            Return ReadFromCommand(_Cmd, _Errors)
        End Function
    End Class

    ''' <summary>
    ''' A contour point (principles BA…BP): one ES command that measures several points, kept in
    ''' slots PPP1, PPP2 (probing points) and DP1 to DP5 (points of the contour). In the toolkit
    ''' data each slot keeps its keys behind the slot name. The CSV operation of a contour point
    ''' names its features by role; which slot a role takes depends on the principle.
    ''' </summary>
    Public Class VWContourPoint
        Implements IVWFeature

        Private Shared ReadOnly SlotNames As String() = {"PPP1", "PPP2", "DP1", "DP2", "DP3", "DP4", "DP5"}

        ''' <summary>Per principle the roles that take another slot than the one of their name ("role=slot").</summary>
        Private Shared ReadOnly RoleSlots As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"VWBA", "DP3=,DP4=,DP5="},
            {"VWBD", "SP1=DP3,DP3=,DP4=,DP5="},
            {"VWBF", "PPP3=PPP1,PPP4=PPP2,DP3=DP1,DP1=DP2,PPP1=,PPP2=,DP2=,DP4=,DP5="},
            {"VWBH", "DP2_PlusPoint=PPP2,DP3_PlusPoint=DP2,PPP2=,DP2=,DP5="},
            {"VWBK", "SP3=PPP2,SP4=DP2,PPP2=,DP2=,DP3=,DP4=,DP5="},
            {"VWBN", "MP1=DP4,DP4=,DP5="},
            {"VWBM", "DP4=,DP5="},
            {"VWBP", "DP2_PlusPoint=PPP2,DP3_PlusPoint=DP2,SP1=DP5,MP2=DP5,DP5="}}

        Private _ID As String

        Public Property MP As String = String.Empty
        Public Property IsSymmetrical As Boolean Implements IVWFeature.IsSymmetrical
        Public Property OPR As CSV_OPR
        Public Property IndexInPP As Integer
        Public Property Layer As String = String.Empty
        Public Property WrappedCmd As ClsCommandWrapper
        Public Property WriteCase As ClsVWFeature.ENUM_WRITECASE = ClsVWFeature.ENUM_WRITECASE.ALL

        Public Property PPP1 As New ClsVWFeature
        Public Property PPP2 As New ClsVWFeature
        Public Property DP1 As New ClsVWFeature
        Public Property DP2 As New ClsVWFeature
        Public Property DP3 As New ClsVWFeature
        Public Property DP4 As New ClsVWFeature
        Public Property DP5 As New ClsVWFeature

        Public Sub New()
        End Sub

        Public Sub New(_VWMP As String, _OPR As CSV_OPR)
            MP = If(_VWMP, String.Empty)
            OPR = _OPR
            If _OPR IsNot Nothing Then _ID = _OPR.Name
        End Sub

        ''' <summary>A contour point with the features given, put into the slots of their roles.</summary>
        Public Sub New(_Features As VWFeatures, _VWMP As String, _OPR As CSV_OPR)
            Me.New(_VWMP, _OPR)
            If _Features Is Nothing Then Return
            For Each F In _Features.OfType(Of ClsVWFeature)
                Dim sSlot As String = SlotOfRole(F.RoleName.ToString())
                If sSlot.Length > 0 Then SetSlot(sSlot, F)
            Next
        End Sub

        ''' <summary>The ID of the command read, else the name of the operation.</summary>
        Public ReadOnly Property ID As String Implements IVWFeature.ID
            Get
                Return _ID
            End Get
        End Property

        Friend ReadOnly Property SubFeatures As IEnumerable(Of ClsVWFeature)
            Get
                Return SlotNames.Select(Function(s) Slot(s)).Where(Function(x) x IsNot Nothing)
            End Get
        End Property

        ''' <summary>The slot a role takes under the principle of this contour point; "" when it takes none.</summary>
        Public Function SlotOfRole(_Role As String) As String
            Dim sMap As String = Nothing
            If RoleSlots.TryGetValue(MP, sMap) Then
                For Each Entry In sMap.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim Parts As String() = Entry.Split("="c)
                    If String.Equals(Parts(0), _Role) Then Return Parts(1)
                Next
            End If
            Return If(SlotNames.Contains(_Role), _Role, String.Empty)
        End Function

        Private Function Slot(_Name As String) As ClsVWFeature
            Select Case _Name
                Case "PPP1" : Return PPP1
                Case "PPP2" : Return PPP2
                Case "DP1" : Return DP1
                Case "DP2" : Return DP2
                Case "DP3" : Return DP3
                Case "DP4" : Return DP4
                Case "DP5" : Return DP5
                Case Else : Return Nothing
            End Select
        End Function

        Private Sub SetSlot(_Name As String, _F As ClsVWFeature)
            Select Case _Name
                Case "PPP1" : PPP1 = _F
                Case "PPP2" : PPP2 = _F
                Case "DP1" : DP1 = _F
                Case "DP2" : DP2 = _F
                Case "DP3" : DP3 = _F
                Case "DP4" : DP4 = _F
                Case "DP5" : DP5 = _F
            End Select
        End Sub

        ''' <summary>
        ''' Reads the contour point from its ES command: its ID, principle and the data of each
        ''' slot. With _IsLinkedToOPR the slot features get the CSV features of the operation
        ''' whose roles take them. False for a command that is no ES feature.
        ''' </summary>
        Public Function Read_VWContourPoint_FromCommand(_Cmd As Command, _IsLinkedToOPR As Boolean) As Boolean
            If Not VerifyIf.IsESFeatureForVW(_Cmd) Then Return False
            _ID = _Cmd.ID
            MP = ToolkitKeys.GetString(_Cmd, ToolkitKeys.VWMP)
            WrappedCmd = New ClsCommandWrapper(_Cmd)
            For Each sSlot In SlotNames
                Dim F As New ClsVWFeature With {.PCDCmd = _Cmd, .WPCDCmd = WrappedCmd, .IsToolkitCommand = True, .IndexInPP = IndexInPP, .Layer = Layer}
                F.ReadFromToolkitData(_Cmd, sSlot)
                SetSlot(sSlot, F)
            Next
            If _IsLinkedToOPR AndAlso OPR IsNot Nothing Then
                For Each C In OPR.FeatureInExecutionOrder
                    Dim F As ClsVWFeature = Slot(SlotOfRole(C.RoleName))
                    If F IsNot Nothing Then F.CSVFeature = C
                Next
            End If
            Return True
        End Function

        ''' <summary>
        ''' Writes the slots into the ES command of the principle (everything, or with WriteCase
        ''' TOLERANCE the tolerances and texts only). False for a command that is no ES feature.
        ''' </summary>
        Public Function Update_VWContourPoint(_Cmd As Command, _OPR As CSV_OPR) As Boolean
            If Not VerifyIf.IsESFeatureForVW(_Cmd) Then Return False
            If _OPR IsNot Nothing Then OPR = _OPR
            For Each sSlot In SlotNames
                Dim F As ClsVWFeature = Slot(sSlot)
                If F IsNot Nothing AndAlso Not String.IsNullOrEmpty(F.ID) Then F.WriteToToolkitData(_Cmd, sSlot, WriteCase)
            Next
            _Cmd.ReDraw()
            _ID = _Cmd.ID
            WrappedCmd = New ClsCommandWrapper(_Cmd)
            Return True
        End Function

        ''' <summary>The RPS comment of the contour point: the T1 of its first contour point (DP1).</summary>
        Public Function ReadTheRPSComment(_Cmd As Command) As String
            Return ToolkitKeys.GetString(_Cmd, "DP1" & ToolkitKeys.T1)
        End Function

        ''' <summary>
        ''' The contour point as CSV operation: its slot features as CSV features with the role of
        ''' their slot, under the strategy of the principle; the index is its row in the list shown.
        ''' </summary>
        Public Function Convert_ToCSV_OPR(Optional _Index As Integer = 0) As CSV_OPR
            Dim sStrategy As String = "TELRILIN_" & VerifyIf.PrincipleCode(MP)
            Dim Own As New ClsCSVFeature With {.CSVFeatureType = "PT", .CSVFeatureName = ID, .Layer = Layer, .RowIndexInGrid = _Index}
            Own.MST = New oCSV_MST With {.MSTName = sStrategy, .StrategyName = sStrategy}
            Dim Result As New CSV_OPR With {.Name = ID, .OperationType = sStrategy, .CSVFeature = Own, .WrappedCmd = WrappedCmd}
            For Each sSlot In SlotNames
                Dim F As ClsVWFeature = Slot(sSlot)
                If F Is Nothing OrElse String.IsNullOrEmpty(F.ID) Then Continue For
                Dim C As ClsCSVFeature = F.ToCSVFeature("PT")
                C.RoleName = RoleOfSlot(sSlot)
                Result.FeatureInExecutionOrder.Add(C)
            Next
            Return Result
        End Function

        ''' <summary>The role that takes the slot under the principle (the slot name when no other role takes it).</summary>
        Private Function RoleOfSlot(_Slot As String) As String
            If String.Equals(SlotOfRole(_Slot), _Slot) Then Return _Slot
            Dim sMap As String = Nothing
            If RoleSlots.TryGetValue(MP, sMap) Then
                For Each Entry In sMap.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim Parts As String() = Entry.Split("="c)
                    If String.Equals(Parts(1), _Slot) Then Return Parts(0)
                Next
            End If
            Return _Slot
        End Function

        ''' <summary>Writes the contour point as CSV rows (its features, then its operation line).</summary>
        Public Shared Function Write_ToCSVFile(_SW As IO.StreamWriter, _Item As VWContourPoint, ByRef _RunningNumber As Integer,
                                               ByRef _LineNumber As Integer, _CSVSettings As oCSVSettings) As Boolean
            If _SW Is Nothing OrElse _Item Is Nothing Then Return False
            CSVRows.WriteOPR(_SW, _Item.Convert_ToCSV_OPR(), _LineNumber)
            _RunningNumber += 1
            Return True
        End Function
    End Class

End Namespace
