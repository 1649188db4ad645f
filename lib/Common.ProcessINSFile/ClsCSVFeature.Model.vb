Imports System.ComponentModel
Imports System.Globalization
Imports Common.CommonEnumerations
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' The state of a feature around its fields: its parameters, where it stands in the program,
    ''' what the program analysis and the comparison with the program found, and the geometry of
    ''' its fields as numbers.
    ''' </summary>
    Partial Public Class ClsCSVFeature

        ''' <summary>Why the feature is written as a vector point (PO point).</summary>
        Public Enum ENUM_WRITEPOPOINTCASE
            INALIGNMENT
            AlignmentRelevant
        End Enum

        ''' <summary>Raised when IsAlreadyPresentInPP changes.</summary>
        Public Event EventTrackIsAlreadyPresent(sender As ICSVFeature, e As EventArgs)

#Region "Further fields of the row and of other file formats"
        Public Property Layer As String Implements ICSVFeature.Layer
        Public Property I1Unflipped As String
        Public Property J1Unflipped As String
        Public Property K1Unflipped As String
        Public Property I2Unflipped As String
        Public Property J2Unflipped As String
        Public Property K2Unflipped As String
        ''' <summary>Further fields of the file formats that name them (flange, radius, zero point system).</summary>
        Public Property FlangeRadius As String
        Public Property FlangeHeight As String
        Public Property Rad As String
        Public Property ZGS As String
        Public Property CSVInputLines As New List(Of String)
        ''' <summary>The fields of the row by column name (and the values of other formats by their keys).</summary>
        Public Property ImportDictionary As New Dictionary(Of String, String)
        Public Property ImportType As ENUM_IMPORT_FROM = ENUM_IMPORT_FROM.CSV
        Public Property CSVSettings As oCSVSettings
        Public Property Operation As ENUM_OPERATION Implements ICSVFeature.Operation
        Public Property AsyncBackgroundWorker As BackgroundWorker
        Public Property RowIndexInGrid As Integer
#End Region

#Region "Attributes of the companies' feature IDs and of other formats"
        Public Property LanromexIDAttributes As New ClsLanromexIDAttributes
        Public Property TorlaRiaIDAttributes As New oTorlaRiaIDAttributes
        Public Property NorralorAttributes As New oNORRALORAttributes
        ''' <summary>Attributes of IXVIVAN, BMW and MTA inspection plans; Nothing for a feature of a CSV file.</summary>
        Public Property IXVIVANAttributes As Object
        Public Property BMWAttributes As Object
        ''' <summary>The hole geometry of the feature, computed from its current values.</summary>
        Public ReadOnly Property MathAttibutesMTA As VWLochmessung.ClsMathAttibutesMTA
            Get
                Return New VWLochmessung.ClsMathAttibutesMTA(Me)
            End Get
        End Property
        Public Property FeatureData As Object
        ''' <summary>The hit pattern of a VW hole measurement, set by the program.</summary>
        Public Property Hitpattern As VWLochmessung.ClsHitPattern
        Public Property IppDmsFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature
        Public Property IppDmsPlan As IppDMSServiceLibraryNS.IppDMSwh.IPlan
        Public Property AvailableESFOptical As Global.Common.ProcessINSFile.AvailableESF
        Public Property IsWrittenAs As ClsWriteMode
        Public Property PCDFeatureTypePicture As System.Drawing.Bitmap
        Public Property PCDFeatureType As OBTYPE
        ''' <summary>The bits of Layer as the Valvivia extension reads them.</summary>
        Public ReadOnly Property LayerValviviaExtensions As ClsLayerValviviaExtensions
            Get
                Return New ClsLayerValviviaExtensions(Layer)
            End Get
        End Property
        Public ReadOnly Property MeasuringTask As String
            Get
                Return LanromexIDAttributes.MeasuringTask
            End Get
        End Property
        Public ReadOnly Property DirectionOfCheck As String
            Get
                Return LanromexIDAttributes.DirectionOfCheck
            End Get
        End Property
#End Region

#Region "Links"
        ''' <summary>The operation the feature belongs to (also for the operation's own row).</summary>
        Public Property OPR As CSV_OPR
        Public Property TOL As CSV_TOL
        Public Property AlnAxis As New ClsAlnAxis Implements ICSVFeature.AlnAxis
        Public Property ArmAssignment As ENUM_ARMASSIGNMENT Implements ICSVFeature.ArmAssignment
        ''' <summary>The features of measuring principle ZZ that refer to this feature (TELRILIN_ZZ).</summary>
        Public Property ReferencedZZCSVFeatures As New List(Of ClsCSVFeature)
        ''' <summary>The features of the MST references (e.g. TELRILIN_MEASURE_REF) that are not in the list.</summary>
        Public Property MissingReferenceFeatures As New ClsMissingReferenceFeatures
        Public Property Schreibe As ClsSchreibeNachPCD
        Public Property RecallAlignmentID As String
        Public Property IDOfOPRForPOPunktInAlignment As String
        Public Property WritePOPointCase As ENUM_WRITEPOPOINTCASE = ENUM_WRITEPOPOINTCASE.INALIGNMENT
        Public Property IDInAttachPP As String

        Public Function GetCSVFeature() As ClsCSVFeature Implements ICSVFeature.GetCSVFeature
            Return Me
        End Function

        ''' <summary>The measuring principle of the name of the feature's operation, or its own.</summary>
        Public Function GetMessStrategyNameFromCSVFeatureOrOPR() As String
            If OPR IsNot Nothing AndAlso OPR.CSVFeature IsNot Nothing Then Return OPR.CSVFeature.GetMessStrategyName()
            Return GetMessStrategyName()
        End Function

        ''' <summary>The TELRILIN measuring principle of the feature; Nothing for a feature without one (e.g. a plane).</summary>
        Public ReadOnly Property TELRILIN_Messprinzip As String
            Get
                If String.IsNullOrEmpty(VWMP) OrElse VWMP = "__" Then Return Nothing
                Return GetMessStrategyName()
            End Get
        End Property
#End Region

#Region "Names"
        Public Property MSTName As String
            Get
                Return MST?.MSTName
            End Get
            Set(value As String)
                If MST Is Nothing Then MST = New oCSV_MST
                MST.MSTName = value
            End Set
        End Property
        Public ReadOnly Property TOLName As String
            Get
                Return TOL?.Name
            End Get
        End Property
        Public Property TXTName As String
            Get
                Return TXT?.Name
            End Get
            Set(value As String)
                If TXT Is Nothing Then TXT = New CSV_TXT
                TXT.Name = value
            End Set
        End Property
        ''' <summary>
        ''' The ID the feature has in the program. With the program's commands it is the ID as the
        ''' program spells it when the program holds the feature; otherwise the feature's name.
        ''' </summary>
        Public ReadOnly Property IDFullNameInPP(Optional _Cmds As Commands = Nothing) As String
            Get
                Dim Cmd = _Cmds?.Item(CSVFeatureName)
                Return If(Cmd Is Nothing, CSVFeatureName, Cmd.ID)
            End Get
        End Property
        Public ReadOnly Property Alignment_ID As String
            Get
                Return RecallAlignmentID
            End Get
        End Property
        ''' <summary>The labels written around the feature: name_S, name_E and the group of its set.</summary>
        Public ReadOnly Property FeatureLabel As ClsFeatureLabel
            Get
                Return New ClsFeatureLabel(String.Empty, CSVFeatureName, ParentCSV_SET?.Name)
            End Get
        End Property
#End Region

#Region "Parameters of the MST"
        ''' <summary>The ID of the feature the feature is measured relative to (TELRILIN_MEASURE_REF); Nothing when none.</summary>
        Public Function GetTELRILIN_MEASURE_REF() As String
            Return MST?.FindParamValueByRolename("TELRILIN_MEASURE_REF")
        End Function

        ''' <summary>The ID of the standard part the feature is measured with (TELRILIN_STANDARDPART); Nothing when none.</summary>
        Public Function GetTELRILIN_STANDARDPART() As String
            Return MST?.FindParamValueByRolename("TELRILIN_STANDARDPART")
        End Function

        ''' <summary>Sets the TELRILIN_STANDARDPART parameter, adding it (and an MST) when missing.</summary>
        Public Sub SetTELRILIN_STANDARDPART(sID As String)
            If MST Is Nothing Then MST = New oCSV_MST With {.StrategyName = GetOriginalMessStrategyName()}
            Dim Pair = MST.ParamPairs.FirstOrDefault(Function(x) String.Equals(x.ParamName, "TELRILIN_STANDARDPART"))
            If Pair Is Nothing Then
                MST.ParamPairs.Add(New oParamPair("TELRILIN_STANDARDPART", sID))
            Else
                Pair.ParamValue = sID
            End If
        End Sub

        ''' <summary>The feature the ZZ feature refers to (TELRILIN_ZZ); Nothing when none.</summary>
        Public ReadOnly Property TELRILIN_ZZ As String
            Get
                Return MST?.FindParamValueByRolename("TELRILIN_ZZ")
            End Get
        End Property

        ''' <summary>True when the strategy parameters tell how to measure the feature (a standard part by its parameters).</summary>
        Public ReadOnly Property IsMeasureableFromMSTParameters As Boolean
            Get
                Return MST IsNot Nothing AndAlso MST.ParamPairs.Any(Function(x) x.ParamName IsNot Nothing AndAlso x.ParamName.StartsWith("TELRILIN_STANDARDPART_", StringComparison.Ordinal))
            End Get
        End Property

        ''' <summary>True when a standard part is named for the feature.</summary>
        Public ReadOnly Property IsMeasureableWithNormteil As Boolean
            Get
                Return Not String.IsNullOrEmpty(GetTELRILIN_STANDARDPART())
            End Get
        End Property

        ''' <summary>The value of the key in ImportDictionary; an empty string when it is missing.</summary>
        Public Function Get_ValueFromDictionaryIfKeyExist(sKey As String) As String
            Dim sValue As String = Nothing
            If sKey IsNot Nothing AndAlso ImportDictionary.TryGetValue(sKey, sValue) Then Return sValue
            Return String.Empty
        End Function

        ''' <summary>A number with iDecimals decimals (culture of the machine); text that is no number stays as it is.</summary>
        Public Function ConvertToFormattedString(sValue As String, iDecimals As Integer) As String
            Dim d As Double
            If Double.TryParse(sValue, NumberStyles.Float, CultureInfo.CurrentCulture, d) Then Return d.ToString("F" & iDecimals, CultureInfo.CurrentCulture)
            Return sValue
        End Function
#End Region

#Region "Kind of feature"
        ''' <summary>A hole (circle, slot, hexagon): type CIR, SLT or HEX.</summary>
        Public ReadOnly Property IsHole As Boolean Implements ICSVFeature.IsHole
            Get
                Select Case CSVFeatureType
                    Case "CIR", "SLT", "HEX" : Return True
                    Case Else : Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' A feature read with measurement results (the import switches to the measured results when
        ''' every feature of a BMW file is one, and the feature lists leave them out). The feature
        ''' rows and IPP lines read here carry nominal values only, so no feature read is one.
        ''' </summary>
        Public ReadOnly Property IsMeasuredFeature As Boolean Implements ICSVFeature.IsMeasuredFeature
            Get
                Return False
            End Get
        End Property

        ''' <summary>Auxiliary geometry, not measured: planes and sections.</summary>
        Public ReadOnly Property IsHilfspunkt As Boolean
            Get
                Return String.Equals(CSVFeatureType, "PLN") OrElse String.Equals(CSVFeatureType, "SEC")
            End Get
        End Property

        ''' <summary>A feature of a type the program writes.</summary>
        Public ReadOnly Property IsFeatureSupported As Boolean
            Get
                Select Case CSVFeatureType
                    Case "PT", "PLN", "CIR", "SLT", "HEX", "SPH", "CYL", "CON" : Return True
                    Case Else : Return False
                End Select
            End Get
        End Property

        ''' <summary>A point of a contour-point operation (measuring principle of the operation B..).</summary>
        Public Function IsMeasuredAsFeatureInsideAContourPoint() As Boolean
            If OPR Is Nothing OrElse OPR.CSVFeature Is Nothing OrElse OPR.CSVFeature Is Me Then Return False
            Return OPR.CSVFeature.VWMP.StartsWith("B", StringComparison.Ordinal)
        End Function

        ''' <summary>A plunged hole of VW: a hole with a flange height.</summary>
        Public ReadOnly Property IsVWPlungedHole As Boolean
            Get
                Return IsHole AndAlso Not String.IsNullOrEmpty(FlangeHeight)
            End Get
        End Property

        ''' <summary>The rule for RT dimensions of point labels applies to points (type PT).</summary>
        Public ReadOnly Property IsNewRTRuleForPointLabelActive As Boolean
            Get
                Return String.Equals(CSVFeatureType, "PT")
            End Get
        End Property

        ''' <summary>True when features of measuring principle ZZ refer to this feature.</summary>
        Public ReadOnly Property IsReferencedByZZ As Boolean Implements ICSVFeature.IsReferencedByZZ
            Get
                Return ReferencedZZCSVFeatures.Count > 0
            End Get
        End Property
#End Region

#Region "State of the feature"
        Private _IsAlreadyPresentInPP As Boolean
        Public Property IsAlreadyPresentInPP As Boolean Implements ICSVFeature.IsAlreadyPresentInPP
            Get
                Return _IsAlreadyPresentInPP
            End Get
            Set(value As Boolean)
                If _IsAlreadyPresentInPP = value Then Return
                _IsAlreadyPresentInPP = value
                RaiseEvent EventTrackIsAlreadyPresent(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property IsAlreadyPresentPartially As Boolean
        Public Property IsMarkedForWriteIt As Boolean Implements ICSVFeature.IsMarkedForWriteIt
        Public Property IsWrittenAlready As Boolean Implements ICSVFeature.IsWrittenAlready
        Public Property IsEinstellpunkt As Boolean Implements ICSVFeature.IsEinstellpunkt
        Public Property IsNebenRPS As Boolean Implements ICSVFeature.IsNebenRPS
        Public Property IsNebenRPSInWKSAlignmentLoop As Boolean Implements ICSVFeature.IsNebenRPSInWKSAlignmentLoop
        Public Property IsPOVectorPointInsideAlignmentLoop As Boolean Implements ICSVFeature.IsPOVectorPointInsideAlignmentLoop
        Public Property IsSelectedAsAlignmentOrEinstellpunkt As Boolean Implements ICSVFeature.IsSelectedAsAlignmentOrEinstellpunkt
        Public Property IndexInMarkedItems As Integer Implements ICSVFeature.IndexInMarkedItems
        Public Property WrappedPOPunkt As ClsCommandWrapper Implements ICSVFeature.WrappedPOPunkt
        Public Property WrappedCmd As ClsCommandWrapper
        Public Property Cmds As Commands
        Public Property IsRPS As Boolean
        Public Property RPSAlignmentFeature As o321AlignmentFeature
        Public Property Iterat321Alignment As Cls321Alignment
        Public Property IsInReplaceByFeatureMode As Boolean
        Public Property IsVectorPointAlreadyPresentInPP As Boolean
        Public Property IsDeletionCandidate As Boolean
        Public Property IsFoundInPPButNotPresentInCSVList As Boolean
        Public Property IsIncompletelyDefined As Boolean
        Public Property IsMarkedToReplaceWithATKFeature As Boolean
        Public Property IsMeasuredAsLaserFeature As Boolean
        Public Property IsNormteilMissing As Boolean
        Public Property IsSymmetrical As Boolean
        Public Property IsUpdateInCADCoordinates As Boolean
        Public Property IsFlipped As Boolean
        Public Property Normteil As Normteil

        ''' <summary>Keeps the vector point written for the feature.</summary>
        Public Sub AssignWrappedPOPointCommand(Cmd As Command)
            WrappedPOPunkt = If(Cmd Is Nothing, Nothing, New ClsCommandWrapper(Cmd))
        End Sub
#End Region

#Region "Change flags of the comparison with the program"
        Public Property IsChangeFeature As Boolean
        Public Property IsChangeOn_ID As Boolean
        Public Property IsChangeOn_ID_Reason As New List(Of String)
        Public Property IsChangeOn_DimensionID As Boolean
        Public Property IsChangeOn_InternalRMEASFeatureID As Boolean
        Public Property IsChangeOn_InternalRMEASFeatureID_Reason As String
        Public Property IsChangeOn_ReferencedPlane As Boolean
        Public Property IsChangeOn_Normteil As Boolean
        Public Property IsChangeOn_Skip As Boolean
        Public Property IsChangeOn_FidesLines As Boolean
        Public Property IsChangeOn_FidesLines_Reason As New List(Of String)
        Public Property IsChangeOn_X As Boolean
        Public Property IsChangeOn_X_Reason As New List(Of String)
        Public Property IsChangeOn_Y As Boolean
        Public Property IsChangeOn_Y_Reason As New List(Of String)
        Public Property IsChangeOn_Z As Boolean
        Public Property IsChangeOn_Z_Reason As New List(Of String)
        Public Property IsChangeOn_I As Boolean
        Public Property IsChangeOn_I_Reason As New List(Of String)
        Public Property IsChangeOn_J As Boolean
        Public Property IsChangeOn_J_Reason As New List(Of String)
        Public Property IsChangeOn_K As Boolean
        Public Property IsChangeOn_K_Reason As New List(Of String)
        Public Property IsChangeOn_I1 As Boolean
        Public Property IsChangeOn_I1_Reason As New List(Of String)
        Public Property IsChangeOn_J1 As Boolean
        Public Property IsChangeOn_J1_Reason As New List(Of String)
        Public Property IsChangeOn_K1 As Boolean
        Public Property IsChangeOn_K1_Reason As New List(Of String)
        Public Property IsChangeOn_I2 As Boolean
        Public Property IsChangeOn_I2_Reason As New List(Of String)
        Public Property IsChangeOn_J2 As Boolean
        Public Property IsChangeOn_J2_Reason As New List(Of String)
        Public Property IsChangeOn_K2 As Boolean
        Public Property IsChangeOn_K2_Reason As New List(Of String)
        Public Property IsChangeOn_T1 As Boolean
        Public Property IsChangeOn_T1_Reason As New List(Of String)
        Public Property IsChangeOn_T2 As Boolean
        Public Property IsChangeOn_T2_Reason As New List(Of String)
        Public Property IsChangeOn_T3 As Boolean
        Public Property IsChangeOn_T3_Reason As New List(Of String)
        Public Property IsChangeOn_Thick As Boolean
        Public Property IsChangeOn_Thick_Reason As New List(Of String)
        Public Property IsChangeOn_VAR1 As Boolean
        Public Property IsChangeOn_VAR1_Reason As New List(Of String)
        Public Property IsChangeOn_VAR2 As Boolean
        Public Property IsChangeOn_VAR2_Reason As New List(Of String)
        Public Property IsChangeOn_Rad As Boolean
        Public Property IsChangeOn_Rad_Reason As New List(Of String)
        Public Property IsChangeOn_UpTolItem_1 As Boolean
        Public Property IsChangeOn_UpTolItem_1_Reason As New List(Of String)
        Public Property IsChangeOn_UpTolItem_2 As Boolean
        Public Property IsChangeOn_UpTolItem_2_Reason As New List(Of String)
        Public Property IsChangeOn_UpTolItem_3 As Boolean
        Public Property IsChangeOn_UpTolItem_3_Reason As New List(Of String)
        Public Property IsChangeOn_UpTolItem_4 As Boolean
        Public Property IsChangeOn_UpTolItem_4_Reason As New List(Of String)
        Public Property IsChangeOn_UpTolItem_5 As Boolean
        Public Property IsChangeOn_UpTolItem_5_Reason As New List(Of String)
        Public Property IsChangeOn_LoTolItem_1 As Boolean
        Public Property IsChangeOn_LoTolItem_1_Reason As New List(Of String)
        Public Property IsChangeOn_LoTolItem_2 As Boolean
        Public Property IsChangeOn_LoTolItem_2_Reason As New List(Of String)
        Public Property IsChangeOn_LoTolItem_3 As Boolean
        Public Property IsChangeOn_LoTolItem_3_Reason As New List(Of String)
        Public Property IsChangeOn_LoTolItem_4 As Boolean
        Public Property IsChangeOn_LoTolItem_4_Reason As New List(Of String)
        Public Property IsChangeOn_LoTolItem_5 As Boolean
        Public Property IsChangeOn_LoTolItem_5_Reason As New List(Of String)
#End Region

#Region "Geometry"
        Private Shared Function ToDouble(sValue As String) As Double
            Dim d As Double
            Double.TryParse(sValue, NumberStyles.Float, CultureInfo.CurrentCulture, d)
            Return d
        End Function

        ''' <summary>Y as number (0 when empty); a feature with Y of 0 or less lies on the left side of the car.</summary>
        Public ReadOnly Property DY As Double
            Get
                Return ToDouble(Y)
            End Get
        End Property
        ''' <summary>Thick as number; 0 when empty.</summary>
        Public ReadOnly Property DThick As Double
            Get
                Return ToDouble(Thick)
            End Get
        End Property
        ''' <summary>The material thickness the nominal point is offset by.</summary>
        Public ReadOnly Property ThicknessOffset As Double
            Get
                Return DThick
            End Get
        End Property
        Public ReadOnly Property Center As Point
            Get
                Return New Point(ToDouble(X), ToDouble(Y), ToDouble(Z))
            End Get
        End Property
        Public ReadOnly Property Point As Point
            Get
                Return Center
            End Get
        End Property
        ''' <summary>The vector I, J, K.</summary>
        Public ReadOnly Property Vector As Vektor3
            Get
                Return New Vektor3(ToDouble(I), ToDouble(J), ToDouble(K))
            End Get
        End Property
        Public ReadOnly Property IJK As Vektor3
            Get
                Return Vector
            End Get
        End Property
        Public ReadOnly Property IJKUnflipped As Vektor3
            Get
                Return New Vektor3(ToDouble(IUnflipped), ToDouble(JUnflipped), ToDouble(KUnflipped))
            End Get
        End Property
        Public ReadOnly Property UnflippedSurfaceVector As Vektor3
            Get
                Return IJKUnflipped
            End Get
        End Property
        Public ReadOnly Property ToWAIVectorPoint As VectorPoint
            Get
                Return New VectorPoint(Center, Vector)
            End Get
        End Property

        Private _ReportVectorSoll As Vektor3
        ''' <summary>The nominal report vector; until it is set, the unflipped vector of the file.</summary>
        Public Property ReportVectorSoll As Vektor3
            Get
                If _ReportVectorSoll Is Nothing Then _ReportVectorSoll = IJKUnflipped
                Return _ReportVectorSoll
            End Get
            Set(value As Vektor3)
                _ReportVectorSoll = value
            End Set
        End Property

        Private _TargetPoint As Point
        ''' <summary>The target point of the measurement; until it is set, the center.</summary>
        Public Property TargetPoint As Point
            Get
                Return If(_TargetPoint, Center)
            End Get
            Set(value As Point)
                _TargetPoint = value
            End Set
        End Property

        ''' <summary>The nominal report vector written in the feature command; Nothing when there is none.</summary>
        Public Function GetReportVectorFromCommandForLanromex(Cmd As Command) As Vektor3
            If Cmd Is Nothing OrElse Cmd.FeatureCommand Is Nothing Then Return Nothing
            Dim dI, dJ, dK As Double
            If Not Cmd.FeatureCommand.GetVector(FVECTOR_TYPES.FVECTOR_REPORT, FDATA_DATASET.FD_NOMINAL, dI, dJ, dK) Then Return Nothing
            Return New Vektor3(dI, dJ, dK)
        End Function

        ''' <summary>Theoretical edge point of a BK cut point: its point on the edge, the center.</summary>
        Public Function Compute_EdgePointForBK_THEO() As Point
            If String.IsNullOrEmpty(X) Then Return Nothing
            Return Center
        End Function

        ''' <summary>Target edge point of a BK cut point: the center moved against the report vector by the material thickness.</summary>
        Public Function Compute_EdgePointForBK_TARG() As Point
            If String.IsNullOrEmpty(X) Then Return Nothing
            Return Center - ReportVectorSoll * ThicknessOffset
        End Function

        ''' <summary>The axis (with sign) of the largest component of the vector: PLUSX … MINUSZ.</summary>
        Public Function Get_FeaturePCDLevelAxis() As ENUM_AXIS_TYPE
            Dim V = Vector
            If System.Math.Abs(V.I) >= System.Math.Abs(V.J) AndAlso System.Math.Abs(V.I) >= System.Math.Abs(V.K) Then Return If(V.I < 0, ENUM_AXIS_TYPE.MINUSX, ENUM_AXIS_TYPE.PLUSX)
            If System.Math.Abs(V.J) >= System.Math.Abs(V.K) Then Return If(V.J < 0, ENUM_AXIS_TYPE.MINUSY, ENUM_AXIS_TYPE.PLUSY)
            Return If(V.K < 0, ENUM_AXIS_TYPE.MINUSZ, ENUM_AXIS_TYPE.PLUSZ)
        End Function

        ''' <summary>The level axis as the alignment view names it: ENUM_XPLUS … ENUM_ZMINUS.</summary>
        Public ReadOnly Property PCDLevelAxis As ENUM_AXIS_TYPE
            Get
                Select Case Get_FeaturePCDLevelAxis()
                    Case ENUM_AXIS_TYPE.PLUSX : Return ENUM_AXIS_TYPE.ENUM_XPLUS
                    Case ENUM_AXIS_TYPE.MINUSX : Return ENUM_AXIS_TYPE.ENUM_XMINUS
                    Case ENUM_AXIS_TYPE.PLUSY : Return ENUM_AXIS_TYPE.ENUM_YPLUS
                    Case ENUM_AXIS_TYPE.MINUSY : Return ENUM_AXIS_TYPE.ENUM_YMINUS
                    Case ENUM_AXIS_TYPE.PLUSZ : Return ENUM_AXIS_TYPE.ENUM_ZPLUS
                    Case Else : Return ENUM_AXIS_TYPE.ENUM_ZMINUS
                End Select
            End Get
        End Property

        ''' <summary>True when the vector of the program points against the unflipped vector of the file.</summary>
        Public Function Verify_IfVectorIsFlipped(dI As Double, dJ As Double, dK As Double, WrappedCmd As ClsCommandWrapper) As Boolean
            Dim U = IJKUnflipped
            Return dI * U.I + dJ * U.J + dK * U.K < 0
        End Function

        ''' <summary>Turns the vector I, J, K against the unflipped vector of the file.</summary>
        Public Sub FlipVector()
            I = Negated(IUnflipped)
            J = Negated(JUnflipped)
            K = Negated(KUnflipped)
            IsFlipped = True
        End Sub

        ''' <summary>Gives I, J, K the unflipped vector of the file again.</summary>
        Public Sub ResetToUnflippedVector()
            I = IUnflipped
            J = JUnflipped
            K = KUnflipped
            IsFlipped = False
        End Sub

        Private Shared Function Negated(sValue As String) As String
            If String.IsNullOrEmpty(sValue) Then Return sValue
            Dim s As String = sValue.Trim()
            If s.StartsWith("-", StringComparison.Ordinal) Then Return s.Substring(1)
            If s.StartsWith("+", StringComparison.Ordinal) Then s = s.Substring(1)
            Return If(ToDouble(s) = 0, s, "-" & s)
        End Function
#End Region

#Region "The feature in the program"
        ''' <summary>The command range of the feature in the program: its start label (name_S) and end label (name_E); a missing label is Nothing.</summary>
        Public Function GetCommandRange(_Cmds As Commands) As ClsCommandWrapper()
            Dim Label = FeatureLabel
            Dim CmdStart = _Cmds?.Item(Label.Label_S)
            Dim CmdEnd = _Cmds?.Item(Label.Label_E)
            Return {If(CmdStart Is Nothing, Nothing, New ClsCommandWrapper(CmdStart, _Cmds)), If(CmdEnd Is Nothing, Nothing, New ClsCommandWrapper(CmdEnd, _Cmds))}
        End Function

        ''' <summary>The ID of the feature's command in the program; an empty string when there is none.</summary>
        Public Function Get_IDFromPartProgram(_Cmds As Commands) As String
            Dim Cmd = _Cmds?.Item(IDFullNameInPP)
            Return If(Cmd Is Nothing, String.Empty, Cmd.ID)
        End Function

        ''' <summary>
        ''' The ID of the command the feature is measured relative to (its TELRILIN_MEASURE_REF)
        ''' when the program has it, otherwise "&lt;Current Alignment&gt;".
        ''' </summary>
        Public Function Get_RMEASIDFromPartProgram(_Cmds As Commands) As String
            Dim sRef As String = GetTELRILIN_MEASURE_REF()
            If Not String.IsNullOrEmpty(sRef) Then
                Dim Cmd = _Cmds?.Item(sRef)
                If Cmd IsNot Nothing Then Return Cmd.ID
            End If
            Return "<Current Alignment>"
        End Function
#End Region

    End Class

    ''' <summary>The IDs of the references of a feature or operation that are not in the list.</summary>
    Public Class ClsMissingReferenceFeatures
        Inherits List(Of String)

        ''' <summary>The IDs, separated by ", ".</summary>
        Public ReadOnly Property IDs As String
            Get
                Return String.Join(", ", Me)
            End Get
        End Property
    End Class

End Namespace
