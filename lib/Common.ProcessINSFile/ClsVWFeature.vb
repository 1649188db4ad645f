Imports System.Collections.ObjectModel
Imports Common.BasisKlassen.MeasurePreformance
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>A feature found in a part program, by its ID.</summary>
    Public Interface IVWFeature
        ReadOnly Property ID As String
        ''' <summary>The feature is measured as symmetrical pair.</summary>
        Property IsSymmetrical As Boolean
    End Interface

    ''' <summary>The features found in a part program, in the order they were found.</summary>
    Public Class VWFeatures
        Inherits System.Collections.ObjectModel.Collection(Of IVWFeature)

        Public Sub New()
        End Sub

        ''' <summary>A list of the features given, in their order.</summary>
        Public Sub New(_Features As IEnumerable(Of IVWFeature))
            For Each F In _Features
                Add(F)
            Next
        End Sub

        ''' <summary>The first feature with the ID (ordinal), or Nothing.</summary>
        Public Function FindByFeatureID(_ID As String) As IVWFeature
            If _ID Is Nothing Then Return Nothing
            Return Me.FirstOrDefault(Function(x) x IsNot Nothing AndAlso String.Equals(x.ID, _ID))
        End Function

        Public Function FindByID(_ID As String) As IVWFeature
            Return FindByFeatureID(_ID)
        End Function

        ''' <summary>
        ''' The feature with the ID, or the feature that holds a sub-feature of that ID (the
        ''' feature of a point, the contour point of one of its points).
        ''' </summary>
        Public Function FindParentFeatureByID(_ID As String) As IVWFeature
            Dim Found As IVWFeature = FindByFeatureID(_ID)
            If Found IsNot Nothing Then Return Found
            For Each Candidate In Me
                Dim CP = TryCast(Candidate, VWContourPoint)
                If CP IsNot Nothing AndAlso CP.SubFeatures.Any(Function(x) String.Equals(x.ID, _ID)) Then Return CP
                Dim ES = TryCast(Candidate, ClsVWESFeatureBase)
                If ES IsNot Nothing AndAlso ES.Feature IsNot Nothing AndAlso String.Equals(ES.Feature.ID, _ID) Then Return ES
            Next
            Return Nothing
        End Function

        ''' <summary>The list without the vector points written for alignments (IDs with "_PO").</summary>
        Public Function GetListWithoutPOPointFeatures() As VWFeatures
            Return New VWFeatures(Me.Where(Function(x) x Is Nothing OrElse x.ID Is Nothing OrElse Not x.ID.Contains("_PO")))
        End Function
    End Class

    ''' <summary>
    ''' A feature of a part program as the change manager compares it with the CSV list: its
    ''' command, its nominal data and the commands (dimensions, alignments, comments) that belong
    ''' to it. An ES feature (a toolkit command of a measuring principle) keeps its data in the
    ''' toolkit data of its command (see ToolkitKeys).
    ''' </summary>
    Public Class ClsVWFeature
        Implements IVWFeature

#Region "Enumerations"
        ''' <summary>The role of a feature in an operation (the names of the CSV role column).</summary>
        Public Enum ENUM_ROLE
            [nothing] = 0
            PPP1
            PPP2
            PPP3
            PPP4
            DP1
            DP2
            DP2_PlusPoint
            DP3
            DP3_PlusPoint
            DP4
            SP1
            SP2
            SP3
            SP4
            MP1
            MP2
            BF_Bohrung
            BF_UserDefinedBohrung
            AF_Anfahrpunkt
            AF_UserDefinedAnfahrpunkt
        End Enum

        ''' <summary>How the feature is written to a CSV file.</summary>
        Public Enum ENUM_CSVEXPORTCASE
            FEATURE
            MIDDLE
            DIMENSION
            DISTANCE
            DMISFeatureWithStartAndEndLabel
        End Enum

        ''' <summary>What an update writes into the command: everything, or the tolerances only.</summary>
        Public Enum ENUM_WRITECASE
            ALL
            TOLERANCE
        End Enum
#End Region

        ''' <summary>
        ''' The settings of the CSV features the features were last linked to (see CSVFeature);
        ''' read where no view model is at hand.
        ''' </summary>
        Public Shared Property CSVSettings As New oCSVSettings

#Region "Identity and command"
        Public Property ID As String = String.Empty Implements IVWFeature.ID
        ''' <summary>The measuring principle (VWMP code, e.g. "VWAA") of an ES feature.</summary>
        Public Property MP As String = String.Empty
        Public Property Layer As String = String.Empty
        Public Property IndexInPP As Integer
        Public Property RoleName As ENUM_ROLE = ENUM_ROLE.nothing
        Public Property Skip As Boolean
        Public Property IsSymmetrical As Boolean Implements IVWFeature.IsSymmetrical
        Public Property UpdateCase As ENUM_UPDATE_CASE = ENUM_UPDATE_CASE.Unknown
        Public Property CSVExportCase As ENUM_CSVEXPORTCASE = ENUM_CSVEXPORTCASE.FEATURE

        Public Property PCDCmd As Command
        Public Property WPCDCmd As ClsCommandWrapper
        Public Property wCommandToFindAlignment As ClsCommandWrapper
        Public Property PCDFeatCmd As FeatCmd
        Public Property PCDAutoFeatCmd As FeatCmd
        Public Property PCDConstAlignPlane As FeatCmd
        Public Property PCDConstPiercePoint As FeatCmd

        Public ReadOnly Property WPCDFeatCmd As ClsVWFeatureCommandWrapper
            Get
                If WPCDCmd Is Nothing OrElse Not WPCDCmd.IsFeature Then Return Nothing
                Return New ClsVWFeatureCommandWrapper(WPCDCmd)
            End Get
        End Property

        Private _CSVFeature As ClsCSVFeature

        Public Property CSVFeature As ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set(value As ClsCSVFeature)
                _CSVFeature = value
                If value?.CSVSettings IsNot Nothing Then CSVSettings = value.CSVSettings
            End Set
        End Property

        Public Property CSVFidesFeature As ClsCSVFeature
#End Region

#Region "Kind"
        Public Property IsCmdIsDCCFeature As Boolean
        Public Property IsPCDAutoElementByUser As Boolean
        Public Property IsToolkitCommand As Boolean
        Public Property IsDMISElement As Boolean
        Public Property IsFidesFeature As Boolean
        Public Property IsDistanceDimension As Boolean
        Public Property IsDimensionX As Boolean
        Public Property IsDimensionY As Boolean
        Public Property IsDimensionZ As Boolean
        Public Property IsDimensionD As Boolean
        Public Property IsDimensionRT As Boolean
#End Region

#Region "Nominal data"
        Public Property THEO As New oPoint
        Public Property TARG As New oPoint
        Public Property Var1 As Double
        Public Property Var2 As Double
        Public Property ReportVector As New Vektor3
        Public Property SurfaceVector As New Vektor3
        Public Property SurfaceVectorTheo As New Vektor3
        Public Property SurfaceVectorTarg As New Vektor3
        Public Property SurfaceReportVector As New Vektor3
        Public Property SlotVectorTheo As New Vektor3
        Public Property SlotVectorTarg As New Vektor3
        Public Property PlaneVector As New Vektor3
        Public Property ActlThickness As Double
        ''' <summary>0: the thickness is applied to the nominal, 1: to the measured values.</summary>
        Public Property ThicknessToggle As Integer
        Public Property DistanceFromCorner As Double
        Public Property T1 As String
        Public Property T2 As String
        Public Property T3 As String
        Public Property RMeas As New oRMEAS
        Public Property DimAxis_X As New ClsDimensionAxisTolerances
        Public Property DimAxis_Y As New ClsDimensionAxisTolerances
        Public Property DimAxis_Z As New ClsDimensionAxisTolerances
        Public Property DimAxis_D As New ClsDimensionAxisTolerances
        Public Property DimAxis_RT As New ClsDimensionAxisTolerances
        Public Property DimAxis_L As New ClsDimensionAxisTolerances
#End Region

#Region "Strategy parameters of an ES feature"
        Public Property TELRILIN_OFFSET_PROBING_PT As Double
        Public Property TELRILIN_DIST_PRE_PROBING_PT1 As Double
        Public Property TELRILIN_DIST_PRE_PROBING_PT2 As Double
        Public Property TELRILIN_DIST_PRE_PROBING_PT_BK As Double
        Public Property TELRILIN_DIST_FORM_PT1 As Double
        Public Property TELRILIN_DIST_FORM_PT2 As Double
        Public Property TELRILIN_DIST_FORM_PT_BK As Double
        Public Property TELRILIN_DIST_PLANE_PT As Double
        ''' <summary>The standard part the feature is measured with (toolkit data "Artifact").</summary>
        Public Property TELRILIN_STANDARDPART As String = String.Empty
#End Region

#Region "Commands that belong to the feature"
        Public Property DMISFeature As New DMISFeature
        Public Property CM_VWFeatureInPCD As ChangeManager_VWFeatureInPCD
        Public Property ChangeManagerAlignmentCommand As ChangeManager_AlignmentCommand
        Public Property ChangeManager_ThicknessAlignmentCommand As New List(Of ChangeManager_ThicknessAlignmentCommand)
        Public Property ChangeManagerLocationDimensionCommand As ChangeManager_LocationDimensionCommand
        Public Property ChangeManagerLocationDimensionCommands As New ChangeManager_LocationDimensionCommands
        Public Property ChangeManagerDistanceDimensions As ChangeManager_DistanceDimensions
        Public Property ChangeManagerProfileDimensions As New List(Of ChangeManager_ProfileDimensionCommand)
        Public Property ChangeManager_KonturPunktMoves As List(Of Command)
        Public Property ChangeManager_KonturPunktMovesBehindFeatureAndBeforeELabel As List(Of Command)
        ''' <summary>Commands whose fields name this feature.</summary>
        Public Property PCDCommandsWithReferences As New List(Of oRefID)
        ''' <summary>The IDs of the features a constructed feature is made of, for the CSV export.</summary>
        Public Property FeatureListForCSVExport As New List(Of String)
        Public Property VWFeatureFromPPInRMeasList As VWFeatures
        Public Property VWFeaturesForCSVExportToMTA As VWFeatures
        Public Property WCommandsFeature As List(Of ClsCommandWrapper)
        Public Property WMissingReferencePlaneList As List(Of ClsCommandWrapper)
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

        Public Sub New(_WCmd As ClsCommandWrapper)
            Me.New(If(_WCmd Is Nothing, Nothing, _WCmd.Cmd))
            If _WCmd IsNot Nothing Then WPCDCmd = _WCmd
        End Sub

        ''' <summary>The feature of the command: its ID, kind and, for an ES feature, its toolkit data.</summary>
        Public Sub New(_Cmd As Command)
            If _Cmd Is Nothing Then Return
            PCDCmd = _Cmd
            WPCDCmd = New ClsCommandWrapper(_Cmd)
            ID = _Cmd.ID
            IsCmdIsDCCFeature = _Cmd.IsDCCFeature
            If _Cmd.IsFeature Then PCDFeatCmd = _Cmd.FeatureCommand
            IsToolkitCommand = VerifyIf.IsESFeatureForVW(_Cmd)
            If IsToolkitCommand Then ReadFromToolkitData(_Cmd, String.Empty)
        End Sub

        ''' <summary>A feature with the nominal data of a CSV feature, not yet in a program.</summary>
        Public Shared Function CreateFromCSVFeature(_CSVFeature As ClsCSVFeature, _Prefix As String) As ClsVWFeature
            Dim F As New ClsVWFeature
            If _CSVFeature Is Nothing Then Return F
            With _CSVFeature
                F.CSVFeature = _CSVFeature
                F.ID = _Prefix & .CSVFeatureName
                F.MP = "VW" & .VWMP
                F.Layer = .Layer
                F.THEO = New oPoint(ToDouble(.X), ToDouble(.Y), ToDouble(.Z), ToDouble(.I), ToDouble(.J), ToDouble(.K))
                F.SlotVectorTheo = New Vektor3(ToDouble(.I1), ToDouble(.J1), ToDouble(.K1))
                F.PlaneVector = New Vektor3(ToDouble(.I2), ToDouble(.J2), ToDouble(.K2))
                F.Var1 = ToDouble(.Var1)
                F.Var2 = ToDouble(.Var2)
                F.ActlThickness = ToDouble(.Thick)
                Dim Role As ENUM_ROLE
                If Not String.IsNullOrEmpty(.RoleName) AndAlso [Enum].TryParse(.RoleName, Role) Then F.RoleName = Role
                If .TXT IsNot Nothing Then
                    If .TXT.Items.Count > 0 Then F.T1 = .TXT.Items(0)
                    If .TXT.Items.Count > 1 Then F.T2 = .TXT.Items(1)
                    If .TXT.Items.Count > 2 Then F.T3 = .TXT.Items(2)
                End If
                If .TG IsNot Nothing Then
                    For Each Tol In .TG.TolItems
                        Dim Axis As ClsDimensionAxisTolerances = F.DimAxisOfTolType(Tol.Type)
                        If Axis Is Nothing Then Continue For
                        Axis.UpTol = ToDouble(Tol.Upper)
                        Axis.LoTol = ToDouble(Tol.Lower)
                    Next
                End If
            End With
            Return F
        End Function
#End Region

#Region "Toolkit data"
        ''' <summary>Reads the data of an ES feature kept under keys with the prefix (a slot name or "").</summary>
        Friend Sub ReadFromToolkitData(_Cmd As Command, _Prefix As String)
            Dim P As String = _Prefix
            If P.Length > 0 Then
                ID = GetString(_Cmd, P & ToolkitKeys.ID)
            End If
            MP = GetString(_Cmd, ToolkitKeys.VWMP)
            T1 = GetString(_Cmd, P & ToolkitKeys.T1)
            T2 = GetString(_Cmd, P & ToolkitKeys.T2)
            T3 = GetString(_Cmd, P & ToolkitKeys.T3)
            Skip = String.Equals(GetString(_Cmd, P & ToolkitKeys.Skip), "1")
            Dim sLayer As String = GetString(_Cmd, P & ToolkitKeys.Layer)
            If sLayer.Length > 0 Then Layer = sLayer
            TELRILIN_STANDARDPART = GetString(_Cmd, P & ToolkitKeys.Artifact)
            If P.Length = 0 AndAlso GetString(_Cmd, ToolkitKeys.TheoCenter & ".X").Length = 0 AndAlso _Cmd.IsFeature Then
                ' Without toolkit data the nominal is the one of the feature command.
                Dim W As ClsFeatureCommandWrapper = New ClsCommandWrapper(_Cmd).WFeature
                THEO = New oPoint(W.TheoCenter, W.TheoVector)
            Else
                Dim C As Vektor3 = GetVector(_Cmd, P & ToolkitKeys.TheoCenter)
                Dim V As Vektor3 = GetVector(_Cmd, P & ToolkitKeys.TheoVector)
                THEO = New oPoint(C.I, C.J, C.K, V.I, V.J, V.K)
            End If
            SurfaceVector = GetVector(_Cmd, P & ToolkitKeys.SurfaceVector)
            SlotVectorTheo = GetVector(_Cmd, P & ToolkitKeys.SlotVector)
            Var1 = GetDouble(_Cmd, P & ToolkitKeys.Var1)
            Var2 = GetDouble(_Cmd, P & ToolkitKeys.Var2)
            ActlThickness = GetDouble(_Cmd, P & ToolkitKeys.Thickness)
            Dim sRMeas As String = GetString(_Cmd, P & ToolkitKeys.RMeas)
            RMeas.ID = sRMeas
            RMeas.IDX = GetString(_Cmd, P & ToolkitKeys.RMeas & ".X")
            RMeas.IDY = GetString(_Cmd, P & ToolkitKeys.RMeas & ".Y")
            RMeas.IDZ = GetString(_Cmd, P & ToolkitKeys.RMeas & ".Z")
            For Each Axis In {"X", "Y", "Z", "D"}
                Dim A As ClsDimensionAxisTolerances = DimAxisOfLetter(Axis)
                A.UpTol = GetDouble(_Cmd, P & ToolkitKeys.UpTol & "." & Axis)
                A.LoTol = GetDouble(_Cmd, P & ToolkitKeys.LoTol & "." & Axis)
            Next
            TELRILIN_OFFSET_PROBING_PT = GetDouble(_Cmd, P & NameOf(TELRILIN_OFFSET_PROBING_PT))
            TELRILIN_DIST_PRE_PROBING_PT1 = GetDouble(_Cmd, P & NameOf(TELRILIN_DIST_PRE_PROBING_PT1))
            TELRILIN_DIST_PRE_PROBING_PT2 = GetDouble(_Cmd, P & NameOf(TELRILIN_DIST_PRE_PROBING_PT2))
            TELRILIN_DIST_PRE_PROBING_PT_BK = GetDouble(_Cmd, P & NameOf(TELRILIN_DIST_PRE_PROBING_PT_BK))
            TELRILIN_DIST_FORM_PT1 = GetDouble(_Cmd, P & NameOf(TELRILIN_DIST_FORM_PT1))
            TELRILIN_DIST_FORM_PT2 = GetDouble(_Cmd, P & NameOf(TELRILIN_DIST_FORM_PT2))
            TELRILIN_DIST_FORM_PT_BK = GetDouble(_Cmd, P & NameOf(TELRILIN_DIST_FORM_PT_BK))
            TELRILIN_DIST_PLANE_PT = GetDouble(_Cmd, P & NameOf(TELRILIN_DIST_PLANE_PT))
        End Sub

        ''' <summary>
        ''' Writes the data of the feature under keys with the prefix: all of it, or with
        ''' ENUM_WRITECASE.TOLERANCE the tolerances and texts only.
        ''' </summary>
        Friend Sub WriteToToolkitData(_Cmd As Command, _Prefix As String, _WriteCase As ENUM_WRITECASE)
            Dim P As String = _Prefix
            If P.Length > 0 Then _Cmd.PutToolkitData(ID, P & ToolkitKeys.ID)
            _Cmd.PutToolkitData(If(T1, String.Empty), P & ToolkitKeys.T1)
            _Cmd.PutToolkitData(If(T2, String.Empty), P & ToolkitKeys.T2)
            _Cmd.PutToolkitData(If(T3, String.Empty), P & ToolkitKeys.T3)
            For Each Axis In {"X", "Y", "Z", "D"}
                Dim A As ClsDimensionAxisTolerances = DimAxisOfLetter(Axis)
                PutDouble(_Cmd, P & ToolkitKeys.UpTol & "." & Axis, A.UpTol)
                PutDouble(_Cmd, P & ToolkitKeys.LoTol & "." & Axis, A.LoTol)
            Next
            If _WriteCase = ENUM_WRITECASE.TOLERANCE Then Return
            _Cmd.PutToolkitData(If(Layer, String.Empty), P & ToolkitKeys.Layer)
            PutXYZ(_Cmd, P & ToolkitKeys.TheoCenter, THEO.X, THEO.Y, THEO.Z)
            PutXYZ(_Cmd, P & ToolkitKeys.TheoVector, THEO.I, THEO.J, THEO.K)
            PutXYZ(_Cmd, P & ToolkitKeys.SurfaceVector, SurfaceVector.I, SurfaceVector.J, SurfaceVector.K)
            PutXYZ(_Cmd, P & ToolkitKeys.SlotVector, SlotVectorTheo.I, SlotVectorTheo.J, SlotVectorTheo.K)
            PutDouble(_Cmd, P & ToolkitKeys.Var1, Var1)
            PutDouble(_Cmd, P & ToolkitKeys.Var2, Var2)
            PutDouble(_Cmd, P & ToolkitKeys.Thickness, ActlThickness)
        End Sub

        Friend Function DimAxisOfLetter(_Axis As String) As ClsDimensionAxisTolerances
            Select Case _Axis
                Case "X" : Return DimAxis_X
                Case "Y" : Return DimAxis_Y
                Case "Z" : Return DimAxis_Z
                Case "D" : Return DimAxis_D
                Case "T" : Return DimAxis_RT
                Case "L" : Return DimAxis_L
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>The axis of a CSV tolerance type: 10, 11, 12 X, Y, Z; 4 diameter; 13 length; 3 the vector (RT).</summary>
        Friend Function DimAxisOfTolType(_Type As String) As ClsDimensionAxisTolerances
            Select Case _Type
                Case "10" : Return DimAxis_X
                Case "11" : Return DimAxis_Y
                Case "12" : Return DimAxis_Z
                Case "4" : Return DimAxis_D
                Case "13" : Return DimAxis_L
                Case "3" : Return DimAxis_RT
                Case Else : Return Nothing
            End Select
        End Function
#End Region

#Region "Reading the nominal data from the program"
        ''' <summary>
        ''' Reads the nominal data of the feature from its command: the toolkit data of an ES
        ''' feature, or else the nominal point, vector, sizes and thickness of the feature command.
        ''' The point data objects receive the values as they were read: the program's feature,
        ''' and the CSV feature with flipped and unflipped vector and its slot vector.
        ''' </summary>
        Public Shared Sub Read_VWFeatureFromIsFeatureCmd(_CSVFeature As ClsCSVFeature,
                                                         _VWFeature As ClsVWFeature,
                                                         _CAD_ESFeature_2_Flipped As ClsPCDPointDataWrapper,
                                                         _PCDFeature_Flipped As ClsPCDPointDataWrapper,
                                                         _CAD_ESFeature_1_Flipped As ClsPCDPointDataWrapper,
                                                         _CAD_ESFeature_1_Unflipped As ClsPCDPointDataWrapper,
                                                         _Cmd As Command,
                                                         _UpdateCase As ENUM_UPDATE_CASE,
                                                         _MeasurePreformance As ClsMeasurePreformance)
            If _VWFeature Is Nothing OrElse _Cmd Is Nothing Then Return
            Dim SW As Stopwatch = Stopwatch.StartNew()
            If _CSVFeature IsNot Nothing Then
                With _CSVFeature
                    _CAD_ESFeature_1_Flipped?.XYZ(ToDouble(.X), ToDouble(.Y), ToDouble(.Z))
                    _CAD_ESFeature_1_Flipped?.IJK(ToDouble(.I), ToDouble(.J), ToDouble(.K))
                    _CAD_ESFeature_1_Unflipped?.XYZ(ToDouble(.X), ToDouble(.Y), ToDouble(.Z))
                    _CAD_ESFeature_1_Unflipped?.IJK(ToDouble(.IUnflipped), ToDouble(.JUnflipped), ToDouble(.KUnflipped))
                    _CAD_ESFeature_2_Flipped?.XYZ(ToDouble(.X), ToDouble(.Y), ToDouble(.Z))
                    _CAD_ESFeature_2_Flipped?.IJK(ToDouble(.I1), ToDouble(.J1), ToDouble(.K1))
                End With
            End If
            If VerifyIf.IsESFeatureForVW(_Cmd) Then
                _VWFeature.IsToolkitCommand = True
                _VWFeature.ReadFromToolkitData(_Cmd, String.Empty)
            ElseIf _Cmd.IsFeature Then
                Dim Feat As FeatCmd = _Cmd.FeatureCommand
                Dim PD As ClsPCDPointDataWrapper = If(_PCDFeature_Flipped, New ClsPCDPointDataWrapper)
                Feat.GetData(PD, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
                Dim X As Double = PD.X, Y As Double = PD.Y, Z As Double = PD.Z
                Feat.GetData(PD, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
                _VWFeature.THEO = New oPoint(X, Y, Z, PD.I, PD.J, PD.K)
                PD.XYZ(X, Y, Z)
                Dim I, J, K As Double
                If Feat.GetVector(FVECTOR_TYPES.FVECTOR_REPORT, FDATA_DATASET.FDATA_THEO, I, J, K) Then
                    _VWFeature.ReportVector = New Vektor3(I, J, K)
                Else
                    _VWFeature.ReportVector = New Vektor3(PD.I, PD.J, PD.K)
                End If
                Dim Slot As New ClsPCDPointDataWrapper
                Feat.GetData(Slot, FDATA_TYPES.FDATA_THEO_SLOT_VECTOR, FDATA_DATASET.FDATA_THEO)
                _VWFeature.SlotVectorTheo = New Vektor3(Slot.I, Slot.J, Slot.K)
                Dim Size As New ClsPCDPointDataWrapper
                Feat.GetData(Size, FDATA_TYPES.FD_DIA, FDATA_DATASET.FD_NOMINAL)
                _VWFeature.Var1 = Size.X
                Feat.GetData(Size, FDATA_TYPES.FDATA_LENGTH, FDATA_DATASET.FD_NOMINAL)
                If Not _UpdateCase = ENUM_UPDATE_CASE.ConstMidPoint Then _VWFeature.Var2 = Size.X
                _VWFeature.ActlThickness = Feat.Thickness
            End If
            SW.Stop()
            _MeasurePreformance?.AddTiming($"{NameOf(ClsVWFeature)}.{NameOf(Read_VWFeatureFromIsFeatureCmd)}", SW.ElapsedMilliseconds)
        End Sub
#End Region

#Region "Conversion to CSV items"
        ''' <summary>The CSV feature type of the command (PT for points and anything not listed).</summary>
        Friend Function CSVFeatureTypeOfCommand() As String
            If PCDCmd Is Nothing Then Return "PT"
            Select Case PCDCmd.Type
                Case OBTYPE.CIRCLE, OBTYPE.OBJ_AUTO_CIRCLE, OBTYPE.OBJ_CONST_CIRCLE, OBTYPE.MEAS_CIRCLE, OBTYPE.obCIRCLE, OBTYPE.eFeatAutoCircle, OBTYPE.OBJ_MEAS_CIRCLE_3D
                    Return "CIR"
                Case OBTYPE.RDSLOT, OBTYPE.SQSLOT, OBTYPE.OBJ_CONST_SLOT, OBTYPE.OBJ_CONST_ROUNDSLOT, OBTYPE.OBJ_MEAS_ROUNDSLOT
                    Return "SLT"
                Case OBTYPE.PLANE, OBTYPE.OBJ_CONST_PLANE, OBTYPE.OBJ_MEAS_PLANE
                    Return "PLN"
                Case OBTYPE.SPHERE, OBTYPE.OBJ_MEAS_RADIUS_SPHERE
                    Return "SPH"
                Case OBTYPE.CYLINDER
                    Return "CYL"
                Case OBTYPE.CONE
                    Return "CON"
                Case Else
                    Return "PT"
            End Select
        End Function

        ''' <summary>
        ''' A CSV feature with the data of the feature: type, name, nominal point and vector,
        ''' sizes, thickness, layer, role, its T1 to T3 as comment lines and its axis
        ''' tolerances as tolerance group.
        ''' </summary>
        Public Function Convert_ToCSVFeature(_VWFeature As ClsVWFeature) As ClsCSVFeature
            Dim F As ClsVWFeature = If(_VWFeature, Me)
            Return F.ToCSVFeature(F.CSVFeatureTypeOfCommand())
        End Function

        Friend Function ToCSVFeature(_CSVFeatureType As String) As ClsCSVFeature
            Dim C As New ClsCSVFeature With {
                .CSVFeatureType = _CSVFeatureType, .CSVFeatureName = ID,
                .X = ToText(THEO.X), .Y = ToText(THEO.Y), .Z = ToText(THEO.Z),
                .I = ToText(THEO.I), .J = ToText(THEO.J), .K = ToText(THEO.K),
                .IUnflipped = ToText(THEO.I), .JUnflipped = ToText(THEO.J), .KUnflipped = ToText(THEO.K),
                .Var1 = ToText(Var1), .Var2 = ToText(Var2), .Thick = ToText(ActlThickness),
                .Layer = Layer,
                .RoleName = If(RoleName = ENUM_ROLE.nothing, String.Empty, RoleName.ToString())}
            If SlotVectorTheo.Lenght > 0 Then
                C.I1 = ToText(SlotVectorTheo.I) : C.J1 = ToText(SlotVectorTheo.J) : C.K1 = ToText(SlotVectorTheo.K)
            End If
            If PlaneVector.Lenght > 0 Then
                C.I2 = ToText(PlaneVector.I) : C.J2 = ToText(PlaneVector.J) : C.K2 = ToText(PlaneVector.K)
            End If
            C.TXT = New CSV_TXT With {.Name = ID}
            For Each T In {T1, T2, T3}
                If Not String.IsNullOrEmpty(T) Then C.TXT.Items.Add(T)
            Next
            Dim TG As New CSV_TG With {.Name = ID}
            For Each Entry In {({"10", "X"}), ({"11", "Y"}), ({"12", "Z"}), ({"4", "D"})}
                Dim A As ClsDimensionAxisTolerances = DimAxisOfLetter(Entry(1))
                If A.UpTol = 0 AndAlso A.LoTol = 0 Then Continue For
                TG.TolItems.Add(New CSV_TOL With {.Name = ID & "_" & Entry(1), .Type = Entry(0), .Lower = ToText(A.LoTol), .Upper = ToText(A.UpTol), .AxisLetter = Entry(1)})
            Next
            If TG.TolItems.Count > 0 Then C.TG = TG
            Return C
        End Function

        ''' <summary>
        ''' The operation a constructed feature stands for: a symmetry (SYM) of the two features
        ''' of FeatureListForCSVExport for a VC feature, a distance (DIST) for a VA feature.
        ''' Its features are taken from the list given, else made from the features found in
        ''' the program. Nothing for other features.
        ''' </summary>
        Public Function Convert_ToCSV_OPR(_CSVFeatures As ICSVFeatures) As CSV_OPR
            Dim sType As String
            If VerifyIf.IsVC(ID) Then
                sType = "SYM"
            ElseIf VerifyIf.IsVA(ID) Then
                sType = "DIST"
            Else
                Return Nothing
            End If
            If FeatureListForCSVExport.Count < 2 Then Return Nothing
            Dim OPR As New CSV_OPR With {.Name = ID, .OperationType = sType, .CSVFeature = ToCSVFeature(CSVFeatureTypeOfCommand())}
            For Each sID In FeatureListForCSVExport
                Dim Found As ClsCSVFeature = Nothing
                If _CSVFeatures IsNot Nothing Then Found = _CSVFeatures.OfType(Of ClsCSVFeature).FirstOrDefault(Function(x) String.Equals(x.CSVFeatureName, sID))
                If Found Is Nothing AndAlso VWFeaturesForCSVExportToMTA IsNot Nothing Then
                    Dim VW = TryCast(VWFeaturesForCSVExportToMTA.FindByFeatureID(sID), ClsVWFeature)
                    If VW IsNot Nothing Then Found = VW.ToCSVFeature(VW.CSVFeatureTypeOfCommand())
                End If
                If Found Is Nothing Then Return Nothing
                OPR.FeatureInExecutionOrder.Add(Found)
            Next
            Return OPR
        End Function
#End Region

#Region "CSV file"
        ''' <summary>
        ''' Writes the feature as CSV rows (see CSVRows), preceded by the additional line when one
        ''' is given and T1 is to be written with it.
        ''' </summary>
        Public Shared Function Write_ToCSVFile(_SW As IO.StreamWriter, _VWFeature As ClsVWFeature, _Defaults As oAllDefaults_TELRILIN,
                                               ByRef _LineNumber As Integer, _CSVSettings As oCSVSettings,
                                               _Errors As List(Of String), _AdditionalLine As String) As Boolean
            If _SW Is Nothing OrElse _VWFeature Is Nothing Then Return False
            Dim C As ClsCSVFeature = _VWFeature.ToCSVFeature(_VWFeature.CSVFeatureTypeOfCommand())
            If _Defaults IsNot Nothing AndAlso Not _Defaults.IsT1WrittenToTheCSVFile Then C.TXT = Nothing
            CSVRows.Write(_SW, C, _LineNumber)
            If Not String.IsNullOrEmpty(_AdditionalLine) Then
                _SW.WriteLine(_AdditionalLine)
                _LineNumber += 1
            End If
            Return True
        End Function

        ''' <summary>
        ''' Records in the feature the location dimension that starts at the given command, with
        ''' the axis commands that follow it in the program (their tolerances become the
        ''' feature's) and the comments in front of it (T1 to T3). The wrapped lists of the
        ''' program are not needed for this: the program of the command is walked.
        ''' </summary>
        Public Function GetLoctionDimensionAndComments(_WDimStart As ClsCommandWrapper, _WCommands As ClsCommandsWrapper,
                                                       _WDimensions As List(Of ClsCommandWrapper)) As Boolean
            If _WDimStart Is Nothing OrElse _WDimStart.Cmd Is Nothing Then Return False
            Dim Start As Command = _WDimStart.Cmd
            Dim Cmds As Commands = Start.Parent
            If Cmds Is Nothing Then Return False
            Dim CM As New ChangeManager_LocationDimensionCommand(New ClsUID(Start, Cmds), Nothing) With {.DIMENSION_START_LOCATION = Start.DimensionCommand}
            Dim iStart As Integer = Cmds.IndexOf(Start)
            For n As Integer = iStart + 1 To Cmds.Count
                Dim C As Command = Cmds.Item(n)
                If Not C.IsDimension OrElse C.Type = OBTYPE.OB_DIM_1D_POS_LOCATION Then Exit For
                CM.SetAxis(C.Type, C.DimensionCommand)
            Next
            For n As Integer = iStart - 1 To 1 Step -1
                Dim C As Command = Cmds.Item(n)
                If Not C.IsComment Then Exit For
                CM.Comments.Insert(0, C.CommentCommand)
            Next
            CM.ReadTFromComments()
            ChangeManagerLocationDimensionCommands.Add(CM)
            T1 = CM.T1 : T2 = CM.T2 : T3 = CM.T3
            For Each Axis In {"X", "Y", "Z", "D", "T", "L"}
                Dim A As ClsDimensionAxisTolerances = DimAxisOfLetter(Axis)
                A.UpTol = CM.UpTolOfAxis(Axis)
                A.LoTol = CM.LoTolOfAxis(Axis)
            Next
            Return True
        End Function
#End Region

    End Class

    ''' <summary>The feature view of a wrapped command, which stands for its feature command where one is expected.</summary>
    Public Class ClsVWFeatureCommandWrapper
        Inherits ClsFeatureCommandWrapper

        Public Sub New(_Wrapper As ClsCommandWrapper)
            MyBase.New(_Wrapper)
        End Sub

        Public Shared Widening Operator CType(_Wrapper As ClsVWFeatureCommandWrapper) As FeatCmd
            Return _Wrapper?.FeatCmd
        End Operator

        ''' <summary>The command has no feature view.</summary>
        Public ReadOnly Property IsNothing As Boolean
            Get
                Return FeatCmd Is Nothing
            End Get
        End Property

        ''' <summary>Puts the data into the feature command (see FeatCmd.PutData).</summary>
        Public Function PutData(_Data As ClsPCDPointDataWrapper, _DataType As FDATA_TYPES, _DataSet As FDATA_DATASET) As Boolean
            Return FeatCmd.PutData(_Data, _DataType, _DataSet)
        End Function
    End Class

    ''' <summary>Writes CSV items as rows of a CSV feature file (the format ClsCSVFeatures reads).</summary>
    Friend Module CSVRows

        ''' <summary>
        ''' The feature row (type,name,X,Y,Z,I,J,K,I1,J1,K1,I2,J2,K2,Var1,Var2,Layer,Thick,Attr1,
        ''' Orient,RoleName,MST,TXT,TG) followed by the MST, TXT, TOL and TG lines it names.
        ''' </summary>
        Public Sub Write(_SW As IO.StreamWriter, _F As ClsCSVFeature, ByRef _LineNumber As Integer)
            With _F
                Dim sMST As String = If(.MST Is Nothing, String.Empty, .MST.MSTName)
                Dim sTXT As String = If(.TXT Is Nothing OrElse .TXT.Items.Count = 0, String.Empty, .TXT.Name)
                Dim sTG As String = If(.TG Is Nothing OrElse .TG.TolItems.Count = 0, String.Empty, .TG.Name)
                _SW.WriteLine(String.Join(",", { .CSVFeatureType, .CSVFeatureName, .X, .Y, .Z, .I, .J, .K, .I1, .J1, .K1, .I2, .J2, .K2,
                                               .Var1, .Var2, .Layer, .Thick, .Attr1, .Orient, .RoleName, sMST, sTXT, sTG}.Select(Function(x) If(x, String.Empty))))
                _LineNumber += 1
                If sMST.Length > 0 Then
                    _SW.WriteLine(String.Join(",", {"MST", sMST}.Concat(.MST.ParamPairs.SelectMany(Function(p) {p.ParamName, p.ParamValue}))))
                    _LineNumber += 1
                End If
                If sTXT.Length > 0 Then
                    _SW.WriteLine(String.Join(",", {"TXT", sTXT}.Concat(.TXT.Items)))
                    _LineNumber += 1
                End If
                If sTG.Length > 0 Then
                    For Each Tol In .TG.TolItems
                        _SW.WriteLine(String.Join(",", "TOL", Tol.Name, Tol.Type, Tol.Lower, Tol.Upper, Tol.OutputFlag))
                        _LineNumber += 1
                    Next
                    _SW.WriteLine(String.Join(",", {"TG", sTG}.Concat(.TG.TolItems.Select(Function(t) t.Name))))
                    _LineNumber += 1
                End If
            End With
        End Sub

        ''' <summary>An OPR line: OPR,name,type,n,role 1,feature 1,…</summary>
        Public Sub WriteOPR(_SW As IO.StreamWriter, _OPR As CSV_OPR, ByRef _LineNumber As Integer)
            For Each F In _OPR.FeatureInExecutionOrder
                Write(_SW, F, _LineNumber)
            Next
            If _OPR.CSVFeature IsNot Nothing Then Write(_SW, _OPR.CSVFeature, _LineNumber)
            _SW.WriteLine(String.Join(",", {"OPR", _OPR.Name, _OPR.OperationType, _OPR.FeatureInExecutionOrder.Count.ToString()}.Concat(
                          _OPR.FeatureInExecutionOrder.SelectMany(Function(f) {If(f.RoleName, String.Empty), f.CSVFeatureName}))))
            _LineNumber += 1
        End Sub
    End Module

End Namespace
