' Converts measurement features in both directions between a CSV-based model (ICSVFeatures holding
' ClsCSVFeature and CSV_OPR items) and RshKernel feature objects, and writes and reads those
' objects as BFC files. On export, ConvertICSVFeatureList walks the input and sends simple
' features through ConvertCSVFeatureToBFC to per-type builders. Those builders derive nominal
' geometry with Fill_NominalPointXYZAndNominalPointXYZ and copy settings, tolerances and
' strategies with Fill_MMFeature. Contour operations go through Bx. On import,
' ConvertBFCToCSVFeatures casts each loaded feature and hands it to a *_ConvertToCSVFeature
' method, which rebuilds a ClsCSVFeature through Fill_CSVFeatureFromMMFeature and Fill_CSVFeature.
' Each method catches its own exceptions, shows them in a message box and mostly returns its
' initial default.
Imports System.IO
Imports System.Windows

Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports RshKernel
Imports RshKernel.Feature
Imports RshKernel.Feature.VWMM
Imports RshKernel.Math
Imports RshKernel.Point
Imports RshKernel.Security
Imports RshKernel.SysUtil

''' <summary>
''' Per-instance results (SupportedFeaturesList, NotSupportedTolItems, BFCFileName) sit beside
''' Shared members (the license, PlaneDictionary, UnsupportedFeatureTypeList), so every instance and
''' every conversion run reads and resets the same shared lists. The BFC file methods are Shared and
''' touch only the license and UnsupportedFeatureTypeList.
''' </summary>
Public Class ConvertToSDK
    ''' <summary>
    ''' Only SupportedFeaturesList is created here, and nothing clears it later, so it collects
    ''' strategy names across every export run on the same instance. UnsupportedFeatureTypeList and
    ''' PlaneDictionary stay Nothing until ConvertICSVFeatureList runs.
    ''' </summary>
    Public Sub New()
        Try
            SupportedFeaturesList = New List(Of String)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub
#Region " Members"
    ''' <summary>
    ''' Fixed-point format with seven decimals, used for every direction component written back to
    ''' CSV; 0.70710678 becomes "0.7071068". Positions, sizes and tolerance bounds use "F3" instead.
    ''' </summary>
    Const VECTORFORMAT As String = "F7"
    ''' <summary>
    ''' Created on the first WriteBFCFile or LoadBFCFile call and kept for the life of the process.
    ''' Both methods call ActiveLastLicense on it before touching the BFC file.
    ''' </summary>
    Private Shared SDKLicense As MLicense

    ''' <summary>
    ''' Filled by Fill_MMFeature with tolerance items whose Type code has no mapping, one entry per
    ''' code because of the FindByType check. Nothing in this class empties it.
    ''' </summary>
    Public Property NotSupportedTolItems As New CSV_TOLS
    ''' <summary>
    ''' Distinct strategy names that were converted, in first-seen order; every branch checks
    ''' IndexOf before adding, so each name appears once.
    ''' </summary>
    Public Property SupportedFeaturesList As List(Of String)
    ''' <summary>
    ''' Replaced with a new list at the start of each ConvertICSVFeatureList run and read by
    ''' WriteBFCFile for its trace line. Each skipped strategy name appears once.
    ''' </summary>
    Public Shared Property UnsupportedFeatureTypeList As List(Of String)

    ''' <summary>
    ''' Filled with "TELRILIN___" plane points during ConvertICSVFeatureList and read by
    ''' Assign_SectionCutPlane. Lookups happen while the list is walked, so a plane must come before
    ''' every feature whose Orient names it.
    ''' </summary>
    Public Shared Property PlaneDictionary As Dictionary(Of String, MMF_SurfacePoint)
    ''' <summary>
    ''' Set by ConvertBFCToCSVFeatures and copied into CSVFullFileName of each feature rebuilt on
    ''' import. Rebuilt features therefore carry the BFC path rather than the file-name setting
    ''' stored inside the BFC.
    ''' </summary>
    Public Property BFCFileName As String
#End Region


#Region " Write BFC Method"
    ''' <summary>
    ''' Saves the features, then loads the same file back into a fresh list and traces both counts
    ''' and the loaded names, so the trace shows whether the round trip kept every feature. The
    ''' counts are only traced, never compared. Returns True once the reload succeeds; on any
    ''' exception it shows a message box and the result stays False.
    ''' </summary>
    Public Shared Function WriteBFCFile(ByVal sBFCFilename As String, ByVal IMMFeatures As List(Of IMMFeature)) As Boolean
        WriteBFCFile = False
        Try
            If SDKLicense Is Nothing Then
                SDKLicense = New MLicense()
            End If

            ' The license is activated again on every call, not only when it is first created.
            SDKLicense.ActiveLastLicense()
            Trace.WriteLine("WriteBFCFile :  SDKLicense.ActiveLastLicense()")

            ' SaveBFC runs on a new MMFeatureStatic instance that is discarded after the call; the
            ' third argument is passed as Nothing.
            Call New RshKernel.Feature.MMFeatureStatic().SaveBFC(sBFCFilename, IMMFeatures, Nothing)
            Trace.WriteLine("WriteBFCFile : sBFCFilename = " & sBFCFilename)

            ' UnsupportedFeatureTypeList is created only by ConvertICSVFeatureList, so this method
            ' has to run after an export conversion. Called before one, the join raises an
            ' exception after the file is already saved, and the method returns False.
            Dim strUnsupportedList As String = String.Join(", ", UnsupportedFeatureTypeList.ToArray())
            Trace.WriteLine("WriteBFCFile : Unsupported Types = " & strUnsupportedList)
            Trace.WriteLine("WriteBFCFile : SaveBFC Count = " & IMMFeatures.Count)

            Dim LoadBFCIMMFeatures As New List(Of IMMFeature)
            ' Reads back the file just written; the loaded list is used only for the trace lines
            ' below.
            Call New RshKernel.Feature.MMFeatureStatic().LoadBFC(sBFCFilename, LoadBFCIMMFeatures, Nothing)
            Trace.WriteLine("WriteBFCFile : LoadBFC Count = " & LoadBFCIMMFeatures.Count)
            For Each feat In LoadBFCIMMFeatures
                Trace.WriteLine(feat.GetName())
            Next
            Trace.WriteLine("WriteBFCFile : Done")
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  WriteBFCFile()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Loads a BFC file into a new list and returns it, or Nothing when licensing or loading raises
    ''' an exception. Its trace lines and message-box caption carry the WriteBFCFile label, so log
    ''' searches for loads must use that text.
    ''' </summary>
    Public Shared Function LoadBFCFile(ByVal sBFCFilename As String) As List(Of IMMFeature)
        LoadBFCFile = Nothing
        Try
            If SDKLicense Is Nothing Then
                SDKLicense = New MLicense()
            End If
            SDKLicense.ActiveLastLicense()
            Dim LoadBFCIMMFeatures As New List(Of IMMFeature)
            Call New RshKernel.Feature.MMFeatureStatic().LoadBFC(sBFCFilename, LoadBFCIMMFeatures, Nothing)
            Trace.WriteLine("WriteBFCFile : LoadBFC - Count=" & LoadBFCIMMFeatures.Count)
            For Each feat In LoadBFCIMMFeatures
                Trace.WriteLine(feat.GetName())
            Next
            Trace.WriteLine("WriteBFCFile : Done")
            Return LoadBFCIMMFeatures
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  WriteBFCFile()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
#End Region

#Region " Iif Conversion Methods"
    ''' <summary>
    ''' Walks the input once, turning simple features into kernel features through
    ''' ConvertCSVFeatureToBFC and contour operations through Bx, all appended to one list in input
    ''' order. Plane features stay out of the list and go only into PlaneDictionary. The optional
    ''' BackgroundWorker gets each item's 1-based position as progress, so it must have
    ''' WorkerReportsProgress enabled. Returns the list, or Nothing if an exception escapes the
    ''' loop.
    ''' </summary>
    Public Function ConvertICSVFeatureList(ByVal _ICSVFeatures As ICSVFeatures, Optional ByVal Loc_AsyncWorker As System.ComponentModel.BackgroundWorker = Nothing) As List(Of IMMFeature)
        ConvertICSVFeatureList = Nothing
        Try

            ' Create List of all MMF Features
            Dim _IMMFeatureList As New List(Of IMMFeature)
            ' Both shared collections start empty on every run. A plane name from an earlier run
            ' cannot be matched, and the unsupported list describes only this input.
            UnsupportedFeatureTypeList = New List(Of String)
            PlaneDictionary = New Dictionary(Of String, MMF_SurfacePoint)
            For Each ICSVFeature As ICSVFeature In _ICSVFeatures
                ' IndexOf searches from the start for each item, so the value is the position of
                ' the first equal item; the third item reports 3. Because of this search, the
                ' loop's cost grows with the square of the item count.
                Dim CurrentIndexOfProgress As Integer = _ICSVFeatures.IndexOf(ICSVFeature) + 1
                If Loc_AsyncWorker IsNot Nothing Then
                    Loc_AsyncWorker.ReportProgress(CurrentIndexOfProgress)
                End If
                ' TryCast gives Nothing instead of throwing, so an item of neither type is skipped
                ' without any record.
                Dim CSVFeature As ClsCSVFeature = TryCast(ICSVFeature, ClsCSVFeature)
                Dim OPR As CSV_OPR = TryCast(ICSVFeature, CSV_OPR)
                ' is Simple Feature : Circle, Slot, ...
                If CSVFeature IsNot Nothing Then
                    ' ConvertCSVFeatureToBFC appends its feature to the list itself; its True
                    ' result only controls this trace line. Planes and features whose strategy
                    ' name is Nothing also return True but add nothing to the list.
                    If ConvertCSVFeatureToBFC(CSVFeature, _IMMFeatureList) Then
                        Trace.WriteLine("ConvertICSVFeatureList - " + CSVFeature.CSVFeatureName)
                    End If
                End If
                ' is Complex Feature : TELRILIN_EDGE
                If OPR IsNot Nothing Then
                    ' The operation is classified by the strategy name of its main point,
                    ' OPR.CSVFeature, not by the operation itself.
                    Dim FeatureName As String = OPR.CSVFeature.GetMessStrategyName()
                    ' Only operations whose main point has a strategy name starting with "TELRILIN_B"
                    ' are converted. Every other operation type is recorded once as unsupported.
                    If FeatureName.StartsWith("TELRILIN_B") Then
                        Dim curMMF_ExtendedSurfacePoint As MMF_ExtendedSurfacePoint = Nothing
                        curMMF_ExtendedSurfacePoint = New MMF_ExtendedSurfacePoint
                        If SupportedFeaturesList.IndexOf(FeatureName) = -1 Then
                            SupportedFeaturesList.Add(FeatureName)
                        End If
                        ' Bx receives the list built so far so its contour points can reuse
                        ' already converted features by name. A point that comes after the
                        ' operation in the input is not found and is built again. The object
                        ' created just above is replaced by Bx's return value.
                        curMMF_ExtendedSurfacePoint = Bx(OPR, _IMMFeatureList)
                        _IMMFeatureList.Add(curMMF_ExtendedSurfacePoint)
                    Else
                        If UnsupportedFeatureTypeList.IndexOf(FeatureName) = -1 Then
                            UnsupportedFeatureTypeList.Add(FeatureName)
                        End If
                    End If
                End If
            Next
            ' The result is set only after the whole loop finishes. An exception midway makes the
            ' function return Nothing, and the partial list is dropped.
            ConvertICSVFeatureList = _IMMFeatureList
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  ConvertICSVFeatureList()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds CSV features from loaded kernel features, testing each one against every supported
    ''' concrete type. It recreates a log file in the user's local application data folder on each
    ''' call, since FileMode.Create truncates it. Its writer goes to the section-plane check of
    ''' contour operations. The collection is returned on both the normal and the error path, so
    ''' after an exception the caller gets whatever was added so far.
    ''' </summary>
    Public Function ConvertBFCToCSVFeatures(ByVal _IMMFeatureList As List(Of IMMFeature), ByVal sBFCFilename As String, Optional ByVal Loc_AsyncWorker As System.ComponentModel.BackgroundWorker = Nothing) As ICSVFeatures
        Dim _ICSVFeatures As New ICSVFeatures
        Dim streamOutput As FileStream = Nothing
        Dim writer As StreamWriter = Nothing
        Try


            Dim CSVFeature As ClsCSVFeature = Nothing
            Dim OPR As CSV_OPR = Nothing
            ' Stored before the loop because Fill_CSVFeatureFromMMFeature and Fill_CSVFeature
            ' stamp it onto each rebuilt feature.
            BFCFileName = sBFCFilename
            Dim CSVFolder As New IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\ExampleVendor\CSV-Converter")
            ' Create also makes any missing parent folders.
            If CSVFolder.Exists = False Then CSVFolder.Create()
            Dim LogFilename As String = CSVFolder.FullName + "\" + "VerifyDistances_BFCImport_Logfile.txt"
            ' Collapses a doubled backslash that the concatenation can produce.
            LogFilename = LogFilename.Replace("\\", "\")
            Dim fileI As New System.IO.FileInfo(LogFilename)
            streamOutput = New FileStream(LogFilename, FileMode.Create)
            writer = New StreamWriter(streamOutput)


            ' The type checks below are separate If blocks, not an Else chain. An object that
            ' passes more than one TryCast is converted once per match and added that many times.
            For Each IMMF As IMMFeature In _IMMFeatureList
                Dim CurrentIndexOfProgress As Integer = _IMMFeatureList.IndexOf(IMMF) + 1
                If Loc_AsyncWorker IsNot Nothing Then
                    Loc_AsyncWorker.ReportProgress(CurrentIndexOfProgress)
                End If
                ' Is Simple Feature
                Dim MMF_Circle As MMF_Circle = TryCast(IMMF, MMF_Circle)
                ' is Simple Feature : Circle, Slot, ...
                If MMF_Circle IsNot Nothing Then
                    CSVFeature = CA_ConvertToCSVFeature(MMF_Circle)
                    _ICSVFeatures.Add(CSVFeature)
                End If
                Dim MMF_HEX As MMF_RegularPolygon = TryCast(IMMF, MMF_RegularPolygon)
                If MMF_HEX IsNot Nothing Then
                    CSVFeature = GA_ConvertToCSVFeature(MMF_HEX)
                    _ICSVFeatures.Add(CSVFeature)
                End If
                Dim MMF_SquareSlot As MMF_SquareSlot = TryCast(IMMF, MMF_SquareSlot)
                If MMF_SquareSlot IsNot Nothing Then
                    CSVFeature = EG_ConvertToCSVFeature(MMF_SquareSlot)
                    _ICSVFeatures.Add(CSVFeature)
                End If
                Dim MMF_RoundSlot As MMF_RoundSlot = TryCast(IMMF, MMF_RoundSlot)
                If MMF_RoundSlot IsNot Nothing Then
                    CSVFeature = Dx_ConvertToCSVFeature(MMF_RoundSlot)
                    _ICSVFeatures.Add(CSVFeature)
                End If
                Dim MMF_SurfacePoint As MMF_SurfacePoint = TryCast(IMMF, MMF_SurfacePoint)
                If MMF_SurfacePoint IsNot Nothing Then
                    CSVFeature = AA_ConvertToCSVFeature(MMF_SurfacePoint)
                    _ICSVFeatures.Add(CSVFeature)
                End If
                Dim loc_MMF_Sphere As MMF_Sphere = TryCast(IMMF, MMF_Sphere)
                If loc_MMF_Sphere IsNot Nothing Then
                    CSVFeature = LC_ConvertToCSVFeature(loc_MMF_Sphere)
                    _ICSVFeatures.Add(CSVFeature)
                End If
                Dim loc_MMF_Cone As MMF_Cone = TryCast(IMMF, MMF_Cone)
                If loc_MMF_Cone IsNot Nothing Then
                    CSVFeature = LA_ConvertToCSVFeature(loc_MMF_Cone)
                    _ICSVFeatures.Add(CSVFeature)
                End If
                Dim loc_MMF_Cylinder As MMF_Cylinder = TryCast(IMMF, MMF_Cylinder)
                If loc_MMF_Cylinder IsNot Nothing Then
                    CSVFeature = LD_ConvertToCSVFeature(loc_MMF_Cylinder)
                    _ICSVFeatures.Add(CSVFeature)
                End If


                ' Extended surface points carry either a single Ac point with an optional plane or
                ' a contour operation. The processing name stored on export decides which path is
                ' taken.
                Dim MMF_ExtendedSurfacePoint As MMF_ExtendedSurfacePoint = TryCast(IMMF, MMF_ExtendedSurfacePoint)
                If MMF_ExtendedSurfacePoint IsNot Nothing Then
                    Dim MMFType As MProcessingName = CType(MMF_ExtendedSurfacePoint.GetFeatureType(), MProcessingName)
                    If MMFType = MProcessingName.VWMM_PNameVWGeneric_Ac Then
                        Dim MMF_P1 As New MMF_SurfacePoint
                        Dim MMF_P2 As New MMF_SurfacePoint

                        ' P18_C is the slot where AC stored its point, so this reads back the same
                        ' point AC built with AA, including the settings and tolerances
                        ' Fill_MMFeature put on it.
                        MMF_P1 = MMF_ExtendedSurfacePoint.GetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P18_C)
                        ' CSVFeature is passed ByRef, and Fill_CSVFeatureFromMMFeature assigns it
                        ' a new ClsCSVFeature. A feature added in an earlier iteration through the
                        ' same variable is therefore not overwritten.
                        Fill_CSVFeatureFromMMFeature(CSVFeature, MMF_P1)
                        _ICSVFeatures.Add(CSVFeature)
                        ' The plane comes back only as a SectionCutPlane attached to the point,
                        ' with Orient set to the plane's name. It is not added to the collection
                        ' as a feature of its own. A later export finds it in PlaneDictionary only
                        ' if the input also lists that plane as a separate "TELRILIN___" feature.
                        MMF_P2 = MMF_ExtendedSurfacePoint.GetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_SCP_C)
                        If MMF_P2 IsNot Nothing Then
                            Dim MMD_MCSV_P2 As New ClsCSVFeature
                            Fill_CSVFeatureFromMMFeature(MMD_MCSV_P2, MMF_P2)
                            CSVFeature.Orient = MMF_P2.GetName()
                            CSVFeature.SectionCutPlane = MMD_MCSV_P2
                        End If
                    Else
                        ' Bx_ConvertToCSVFeature returns Nothing for every processing name except
                        ' Bx and Bk, so other extended points are dropped here without a message.
                        OPR = Bx_ConvertToCSVFeature(MMF_ExtendedSurfacePoint)
                        If OPR IsNot Nothing Then
                            Dim P1SectionCutMMF As New MMF_SurfacePoint
                            ' Orient is reset to the plane's name so that a later export can look
                            ' the plane up again through Assign_SectionCutPlane.
                            P1SectionCutMMF = MMF_ExtendedSurfacePoint.GetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_SCP_C)
                            If P1SectionCutMMF IsNot Nothing AndAlso OPR.CSVFeature IsNot Nothing Then
                                OPR.CSVFeature.Orient = P1SectionCutMMF.GetName()
                            End If
                            ' In this path, SectionCutPlane is assigned only by AddPointToOPR for
                            ' an SCP_C point. Bx_ConvertToCSVFeature requests that slot only for
                            ' the Bx type, so Bk operations do not get it here and write nothing
                            ' to the log.
                            If OPR.CSVFeature IsNot Nothing AndAlso OPR.CSVFeature.SectionCutPlane IsNot Nothing Then
                                OPR.CSVFeature.Parent.Verify_ThatAllPointsLayInSectionCutPlane(OPR.CSVFeature.SectionCutPlane, OPR.FeatureInExecutionOrder, writer)
                            End If
                            _ICSVFeatures.Add(OPR)
                        End If
                    End If
                End If
            Next
            ' The writer buffers text, so it is flushed before the underlying stream is closed;
            ' closing only the FileStream would not write the writer's buffered lines.
            writer.Flush()
            streamOutput.Close()
            Return _ICSVFeatures
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  ConvertBFCToCSVFeatures()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Finally
            If streamOutput IsNot Nothing Then
                streamOutput.Close()
            End If
        End Try
        Return _ICSVFeatures
    End Function

    ''' <summary>
    ''' Dispatches one simple feature on its strategy name to the matching builder, appends the
    ''' result to MMFeatureList and records the name in SupportedFeaturesList. Returns True for
    ''' every recognized name, and False for unknown names or when an exception is caught. It relies
    ''' on ConvertICSVFeatureList having created PlaneDictionary and UnsupportedFeatureTypeList;
    ''' called before that, the plane and unsupported branches raise an exception.
    ''' </summary>
    Public Function ConvertCSVFeatureToBFC(ByVal CSVFeature As ClsCSVFeature, ByRef MMFeatureList As List(Of IMMFeature)) As Boolean
        ConvertCSVFeatureToBFC = False
        Try
            Dim CSVFeatureName As String = CSVFeature.GetMessStrategyName()
            Select Case CSVFeatureName
                ' Plane features become surface points that go only into PlaneDictionary, keyed by
                ' feature name, for AC and Bx to attach later. Add raises an exception on a
                ' repeated name; the catch turns it into a message box and False, and the first
                ' plane is kept.
                Case "TELRILIN___"
                    Dim curMMF_SurfacePoint As MMF_SurfacePoint = AA(CSVFeature)
                    If SupportedFeaturesList.IndexOf(CSVFeatureName) = -1 Then
                        SupportedFeaturesList.Add(CSVFeatureName)
                    End If
                    PlaneDictionary.Add(CSVFeature.CSVFeatureName, curMMF_SurfacePoint)
                ' A single surface point carrying the Aa processing name, built by the same AA
                ' helper that planes and contour points use.
                Case "TELRILIN_AA"
                    Dim curMMF_SurfacePoint As MMF_SurfacePoint = AA(CSVFeature)
                    MMFeatureList.Add(curMMF_SurfacePoint)
                    If SupportedFeaturesList.IndexOf(CSVFeatureName) = -1 Then
                        SupportedFeaturesList.Add(CSVFeatureName)
                    End If
                ' All six names share one circle builder; CA then picks the processing name from
                ' the same strategy name.
                Case "TELRILIN_CA", "TELRILIN_CB", "TELRILIN_CD", "TELRILIN_HA", "TELRILIN_HB", "TELRILIN_HD"
                    Dim curMMF_Circle As MMF_Circle = CA(CSVFeature)
                    MMFeatureList.Add(curMMF_Circle)
                    If SupportedFeaturesList.IndexOf(CSVFeatureName) = -1 Then
                        SupportedFeaturesList.Add(CSVFeatureName)
                    End If
                ' Round slots for six names; DG maps each name to its own processing name.
                Case "TELRILIN_DG", "TELRILIN_DH", "TELRILIN_DI", "TELRILIN_IG", "TELRILIN_IH", "TELRILIN_II"
                    Dim curMMF_RoundSlot As MMF_RoundSlot = DG(CSVFeature)
                    MMFeatureList.Add(curMMF_RoundSlot)
                    If SupportedFeaturesList.IndexOf(CSVFeatureName) = -1 Then
                        SupportedFeaturesList.Add(CSVFeatureName)
                    End If
                ' Square slots for three names; EG maps each name to its own processing name.
                Case "TELRILIN_EG", "TELRILIN_EH", "TELRILIN_EI"
                    Dim curMMF_SquareSlot As MMF_SquareSlot = EG(CSVFeature)
                    MMFeatureList.Add(curMMF_SquareSlot)
                    If SupportedFeaturesList.IndexOf(CSVFeatureName) = -1 Then
                        SupportedFeaturesList.Add(CSVFeatureName)
                    End If
                ' Spheres go through LC, which also sets their normal direction explicitly.
                Case "TELRILIN_LC"
                    Dim curMMF_LC As MMF_Sphere = LC(CSVFeature)
                    Dim loc_MFSphere As New MFSphere
                    loc_MFSphere = curMMF_LC.getNominal
                    Dim Loc_VectorIJK As MGVectorT(Of Double) = loc_MFSphere.GetNormalDir()
                    MMFeatureList.Add(curMMF_LC)
                    If SupportedFeaturesList.IndexOf(CSVFeatureName) = -1 Then
                        SupportedFeaturesList.Add(CSVFeatureName)
                    End If
                    ' Scans the whole list after each sphere only to trace names, and for one
                    ' fixed feature name that is a sphere, its normal direction. The list is not
                    ' changed.
                    For Each IMMF As IMMFeature In MMFeatureList
                        Dim FeatureName = IMMF.GetName()
                        Trace.WriteLine(FeatureName)
                        If String.Equals(FeatureName, "MLREF1001_ODLC") Then
                            Dim IMMF_LC = TryCast(IMMF, MMF_Sphere)
                            If IMMF_LC IsNot Nothing Then
                                Dim IMMF_MFSphere As New MFSphere()
                                IMMF_MFSphere = IMMF_LC.getNominal()
                                Dim loc_NormalDIR As MGVectorT(Of Double)? = IMMF_MFSphere.GetNormalDir()
                                Trace.WriteLine(loc_NormalDIR.Value.ToString())
                            End If
                        End If

                    Next
                ' Four cylinder variants handled by LD, which chooses the processing name.
                Case "TELRILIN_LB", "TELRILIN_LD", "TELRILIN_LE", "TELRILIN_LG"
                    Dim curMMF_Cylinder As MMF_Cylinder = LD(CSVFeature)
                    MMFeatureList.Add(curMMF_Cylinder)
                    If SupportedFeaturesList.IndexOf(CSVFeatureName) = -1 Then
                        SupportedFeaturesList.Add(CSVFeatureName)
                    End If

                ' Cones for two names; LA sets the matching processing name.
                Case "TELRILIN_LA", "TELRILIN_LF"
                    Dim curMMF_Cone As MMF_Cone = LA(CSVFeature)
                    MMFeatureList.Add(curMMF_Cone)
                    If SupportedFeaturesList.IndexOf(CSVFeatureName) = -1 Then
                        SupportedFeaturesList.Add(CSVFeatureName)
                    End If

                ' Regular polygons for three names; GA builds them with six sides.
                Case "TELRILIN_GA", "TELRILIN_GB", "TELRILIN_GD"
                    Dim curMMF_RegularPolygon As MMF_RegularPolygon = GA(CSVFeature)
                    MMFeatureList.Add(curMMF_RegularPolygon)
                    If SupportedFeaturesList.IndexOf(CSVFeatureName) = -1 Then
                        SupportedFeaturesList.Add(CSVFeatureName)
                    End If
                ' AC wraps a point with the file name and, when Orient names a known plane, the
                ' section-cut plane from PlaneDictionary.
                Case "TELRILIN_AC"
                    Dim curMMF_ExtendedSurfacePoint As MMF_ExtendedSurfacePoint = AC(CSVFeature)
                    MMFeatureList.Add(curMMF_ExtendedSurfacePoint)
                    If SupportedFeaturesList.IndexOf(CSVFeatureName) = -1 Then
                        SupportedFeaturesList.Add(CSVFeatureName)
                    End If
                ' A Nothing strategy name matches this case and falls through to Return True,
                ' without producing a feature or being listed as unsupported.
                Case Nothing
                Case Else
                    ' Unknown names are recorded once each and reported as False, so
                    ' ConvertICSVFeatureList skips its trace line for them.
                    If UnsupportedFeatureTypeList.IndexOf(CSVFeatureName) = -1 Then
                        UnsupportedFeatureTypeList.Add(CSVFeatureName)
                    End If
                    Return False
            End Select
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  ConvertCSVFeatureToBFC()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Builds a surface point at the nominal position and direction from
    ''' Fill_NominalPointXYZAndNominalPointXYZ, names it after the CSV feature, gives it the Aa
    ''' processing name and copies settings, tolerances and strategies through Fill_MMFeature. It is
    ''' used directly for Aa features and planes, and by AC and Bx for the points they wrap. Returns
    ''' Nothing on error.
    ''' </summary>
    Private Function AA(ByVal CSVFeature As ClsCSVFeature) As MMF_SurfacePoint
        AA = Nothing
        Try
            Dim NominalPointXYZ As MGPointT(Of Double) = Nothing
            Dim NominalVectorIJK As MGVectorT(Of Double) = Nothing
            Dim NominalPlaneIJK As MGVectorT(Of Double) = Nothing
            Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, NominalPlaneIJK)
            Dim curMFSurfacePoint As New MFSurfacePoint
            ' Position and direction already include any flip and thickness offset applied by the
            ' helper.
            curMFSurfacePoint.Init(NominalPointXYZ, NominalVectorIJK, 0)
            Dim curMMF_SurfacePoint As New MMF_SurfacePoint
            curMMF_SurfacePoint.SetNominal(curMFSurfacePoint)
            curMMF_SurfacePoint.SetName(CSVFeature.CSVFeatureName)
            curMMF_SurfacePoint.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Aa)
            Fill_MMFeature(curMMF_SurfacePoint, CSVFeature)
            Return curMMF_SurfacePoint
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  AA()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' The wrapper gets only the file name and the processing name. Settings, tolerances and
    ''' strategies go to the inner point built by AA and stored in the P18_C slot, which is where
    ''' ConvertBFCToCSVFeatures reads them back. Returns Nothing on error.
    ''' </summary>
    Private Function AC(ByVal CSVFeature As ClsCSVFeature) As MMF_ExtendedSurfacePoint
        AC = Nothing
        Try
            Dim curMMF_ExtendedSurfacePoint As New MMF_ExtendedSurfacePoint
            curMMF_ExtendedSurfacePoint.SetName(CSVFeature.CSVFeatureName)
            curMMF_ExtendedSurfacePoint.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_FileName, CSVFeature.CSVFullFileName)
            curMMF_ExtendedSurfacePoint.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Ac)
            Dim curMMF_SurfacePoint As MMF_SurfacePoint = AA(CSVFeature)
            curMMF_ExtendedSurfacePoint.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P18_C, curMMF_SurfacePoint)
            ' Uses the CSV feature's Orient as the plane key; an empty or unknown name leaves the
            ' SCP_C slot unset.
            Assign_SectionCutPlane(CSVFeature.Orient, curMMF_ExtendedSurfacePoint)
            Return curMMF_ExtendedSurfacePoint
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  AC()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

#Region " bx : TELRILIN_EDGE, SLOT, ..."
    ''' <summary>
    ''' Builds one extended surface point for a contour operation. Name and file name come from the
    ''' main point, the processing name from its strategy name, the section-cut plane from its
    ''' Orient, and one input slot per contour point from RoleName. An unknown strategy name shows a
    ''' message and leaves the feature type unset, but the points are still attached and the object
    ''' returned. Returns Nothing when an exception is caught.
    ''' </summary>
    Private Function Bx(ByVal OPR As CSV_OPR, ByVal _IMMFeatureList As List(Of IMMFeature)) As MMF_ExtendedSurfacePoint
        Bx = Nothing
        ' Declared outside the Try so that the catch caption can include the strategy name reached
        ' before the failure.
        Dim FeatureName As String = String.Empty
        Try
            Dim TopLevelFeature As New MMF_ExtendedSurfacePoint
            FeatureName = OPR.CSVFeature.GetMessStrategyName()
            TopLevelFeature.SetName(OPR.CSVFeature.CSVFeatureName)
            TopLevelFeature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_FileName, OPR.CSVFeature.CSVFullFileName)
            Dim curMMF_SurfacePoint As MMF_SurfacePoint
            ' VALIDATE THAT THE TYPE OF EDGE Is SUPPORTED
            Select Case FeatureName
                Case "TELRILIN_BA"
                    ' "TELRILIN_BA" is stored under the Bx processing name, which is the name
                    ' Bx_ConvertToCSVFeature keys on.
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bx)
                Case "TELRILIN_BB"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bb)
                Case "TELRILIN_BC"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bc)
                Case "TELRILIN_BD"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bd)
                Case "TELRILIN_BF"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bf)
                Case "TELRILIN_BG"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bg)
                Case "TELRILIN_BH"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bh)
                Case "TELRILIN_BK"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bk)
                Case "TELRILIN_BM"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bm)
                Case "TELRILIN_BN"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bn)
                Case "TELRILIN_BO"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bo)
                Case "TELRILIN_BP"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_Bp)
                Case "TELRILIN_VA"
                    TopLevelFeature.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_SlotOpen_Bx)
                Case Else
                    MessageBox.Show(FeatureName + "- Not yet supported contour point type")
            End Select
            ' The plane is attached before the points, and its lookup uses only the main point's
            ' Orient.
            Assign_SectionCutPlane(OPR.CSVFeature.Orient, TopLevelFeature)
            ' Points are taken in execution order; a later point with a role already seen calls
            ' SetInputData on the same slot again.
            For Each OPRCSVFeature As ClsCSVFeature In OPR.FeatureInExecutionOrder
                ' A point converted earlier in the input is reused by name. The name must match
                ' exactly and the first hit in list order wins. A point not found is built afresh
                ' by AA below and is not added to the list.
                curMMF_SurfacePoint = TryCast(_IMMFeatureList.Find(Function(x As IMMFeature) String.Equals(x.GetName(), OPRCSVFeature.CSVFeatureName)), MMF_SurfacePoint)
                If curMMF_SurfacePoint Is Nothing Then
                    curMMF_SurfacePoint = AA(OPRCSVFeature)
                End If
                ' Role names map to fixed slots whose numbers do not follow the role order;
                ' TELRILIN_FORM_PT1 goes to P8_C and TELRILIN_CORNER_PLN to P11_C. On import,
                ' Bx_ConvertToCSVFeature reads back P1, P2, P8, P9 and SCP_C for the Bx type, and
                ' P1, P7, P8 and P17 for Bk. Points in other slots are written but not restored.
                Select Case OPRCSVFeature.RoleName
                    Case "TELRILIN_PRE_PROBING_PT1"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P1_C, curMMF_SurfacePoint)
                    Case "TELRILIN_PRE_PROBING_PT2"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P2_C, curMMF_SurfacePoint)
                    Case "TELRILIN_PRE_PROBING_MID_PT"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P5_C, curMMF_SurfacePoint)
                    Case "TELRILIN_PRE_PROBING_TNG_PT"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P6_C, curMMF_SurfacePoint)
                    Case "TELRILIN_PRE_PROBING_FORM_PT1"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P3_C, curMMF_SurfacePoint)
                    Case "TELRILIN_PRE_PROBING_CUT_PT"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P7_C, curMMF_SurfacePoint)
                    Case "TELRILIN_FORM_PT1"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P8_C, curMMF_SurfacePoint)
                    Case "TELRILIN_FORM_PT2"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P9_C, curMMF_SurfacePoint)
                    Case "TELRILIN_CORNER_PT"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P10_C, curMMF_SurfacePoint)
                    Case "TELRILIN_CORNER_TNG_PT"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P12_C, curMMF_SurfacePoint)
                    Case "TELRILIN_CORNER_PLN"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P11_C, curMMF_SurfacePoint)
                    Case "TELRILIN_CUT_PT"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P17_C, curMMF_SurfacePoint)
                    Case "TELRILIN_MID_PT"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P13_C, curMMF_SurfacePoint)
                    Case "TELRILIN_TNG_PT"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P15_C, curMMF_SurfacePoint)
                    Case "TELRILIN_MID_TNG_PT"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P16_C, curMMF_SurfacePoint)
                    Case "TELRILIN_EDGE_MID_PT"
                        TopLevelFeature.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P14_C, curMMF_SurfacePoint)
                    ' An unknown role shows a message for that point only; the point is not stored
                    ' and the loop goes on.
                    Case Else
                        MessageBox.Show(FeatureName + "- Not yet supported Rolename: " + OPRCSVFeature.RoleName)
                End Select
            Next
            Return TopLevelFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  Bx() - " + FeatureName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
#End Region ' bx : TELRILIN_EDGE, SLOT, ..."

#Region " Fill points and Fill Feature  "
    ''' <summary>
    ''' Derives the nominal position, direction and optional plane direction of a CSV feature for
    ''' the builders. Returns True on success. The ByRef outputs are cleared first, so after an
    ''' exception they hold whatever was set before it. The input itself can change: the flip flag
    ''' is cleared for the cut-point roles of a BK feature.
    ''' </summary>
    Private Function Fill_NominalPointXYZAndNominalPointXYZ(ByVal CSVFeature As ClsCSVFeature, ByRef NominalPointXYZ As MGPointT(Of Double), ByRef NominalVectorIJK As MGVectorT(Of Double), ByRef NominalPlaneIJK As MGVectorT(Of Double)) As Boolean
        Fill_NominalPointXYZAndNominalPointXYZ = False
        Try
            NominalVectorIJK = Nothing
            NominalPointXYZ = Nothing
            NominalPlaneIJK = Nothing
            ' An empty Thick becomes 0, so a zero-thickness feature keeps its CSV position even
            ' when it is flipped.
            Dim dThickness As Double = GetDoubleFromString(CSVFeature.Thick)
            ' The direction comes from the unflipped components; flipping is applied below only
            ' when the feature is marked.
            NominalVectorIJK = New MGVectorT(Of Double)(CSVFeature.IUnflipped, CSVFeature.JUnflipped, CSVFeature.KUnflipped)
            NominalPointXYZ = New MGPointT(Of Double)(CSVFeature.X, CSVFeature.Y, CSVFeature.Z)
            ' The plane direction is built only when I2, J2 and K2 all have text; otherwise it
            ' stays as cleared above.
            If Not String.IsNullOrEmpty(CSVFeature.I2) AndAlso Not String.IsNullOrEmpty(CSVFeature.J2) AndAlso Not String.IsNullOrEmpty(CSVFeature.K2) Then
                NominalPlaneIJK = New MGPointT(Of Double)(CSVFeature.I2, CSVFeature.J2, CSVFeature.K2)
            End If

            ' For a BK feature, the two cut-point roles are never flipped. The flag is cleared on
            ' the CSV feature itself, so the change persists after this call.
            Select Case CSVFeature.VWMP
                Case "BK"
                    Select Case CSVFeature.RoleName
                        Case "TELRILIN_PRE_PROBING_CUT_PT", "TELRILIN_CUT_PT"
                            CSVFeature.IsMarkedForFlipVector = False
                    End Select
            End Select
            ' Worked example: X, Y, Z of 10, 0, 0, direction (0,0,1) and Thick "2" give direction
            ' (0,0,-1) and position (10,0,-2). The point moves along the already reversed
            ' direction by the thickness, and the plane direction is reversed as well.
            If CSVFeature.IsMarkedForFlipVector Then
                NominalVectorIJK = -NominalVectorIJK
                NominalPointXYZ = NominalPointXYZ + NominalVectorIJK * dThickness
                NominalPlaneIJK = -NominalPlaneIJK
            End If
            Fill_NominalPointXYZAndNominalPointXYZ = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  Fill_NominalPointXYZAndNominalPointXYZ()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Only "TELRILIN_LA" and "TELRILIN_LF" reach this builder, and only those two get a feature type.
    ''' </summary>
    Private Function LA(ByVal CSVFeature As ClsCSVFeature) As MMF_Cone
        LA = Nothing
        Try
            'Implementation of Cone Import : VSK-1600

            Dim NominalPointXYZ As MGPointT(Of Double) = Nothing
            Dim NominalVectorIJK As MGVectorT(Of Double) = Nothing
            Dim NominalPlaneIJK As MGVectorT(Of Double) = Nothing
            ' Geometry comes from the shared helper, so flip and thickness apply to cones as they
            ' do to the other features.
            Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, NominalPlaneIJK)
            Dim curMFCone As New MFCone

            Dim Loc_Degree As Double = GetDoubleFromString(CSVFeature.Var1)
            Dim Loc_Angle As Double = GetDoubleFromString(CSVFeature.Var2)
            curMFCone.Init(NominalPointXYZ, NominalVectorIJK, 0, 0, 0)
            curMFCone.GetAngle()
            curMFCone.GetBaseRadius()
            curMFCone.GetTopRadius()
            curMFCone.GetLength()
            Dim curMMF_Cone As New MMF_Cone
            curMMF_Cone.SetNominal(curMFCone)
            curMMF_Cone.SetName(CSVFeature.CSVFeatureName)
            Dim CSVFeatureName As String = CSVFeature.GetMessStrategyName()
            Select Case CSVFeatureName
                Case "TELRILIN_LA"
                    curMMF_Cone.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_CONE_USE_CAD)
                Case "TELRILIN_LF"
                    curMMF_Cone.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_CONE_USE_BY_3P)
            End Select
            Fill_MMFeature(curMMF_Cone, CSVFeature)
            Return curMMF_Cone
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  LA()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Builds a sphere at the nominal position with radius Var1/2; Var1 "12.5" gives radius 6.25.
    ''' Sphere Init takes no direction, so the nominal direction is set separately with
    ''' SetNormalDir, and import reads it back through GetNormalDir into I, J, K. Unlike the other
    ''' builders this one is Public. Returns Nothing on error.
    ''' </summary>
    Public Function LC(ByVal CSVFeature As ClsCSVFeature) As MMF_Sphere
        LC = Nothing
        Try
            Dim NominalPointXYZ As MGPointT(Of Double) = Nothing
            Dim NominalVectorIJK As MGVectorT(Of Double) = Nothing
            Dim NominalPlaneIJK As MGVectorT(Of Double) = Nothing

            Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, NominalPlaneIJK)

            Dim curMFSphere As New MFSphere
            Dim dDiameter As Double = GetDoubleFromString(CSVFeature.Var1)
            curMFSphere.Init(NominalPointXYZ, dDiameter / 2)
            curMFSphere.SetNormalDir(NominalVectorIJK)
            Dim loc_MFSphere As New MFSphere
            loc_MFSphere = curMFSphere
            Dim Loc_VectorIJK As MGVectorT(Of Double) = loc_MFSphere.GetNormalDir()
            Dim dRadius As Double = curMFSphere.GetRadius()
            Dim curMMF_Sphere As New MMF_Sphere
            curMMF_Sphere.SetNominal(curMFSphere)
            curMMF_Sphere.SetName(CSVFeature.CSVFeatureName)
            ' Every sphere gets the same processing name, since only "TELRILIN_LC" reaches this
            ' builder from ConvertCSVFeatureToBFC.
            curMMF_Sphere.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_SPHERE_DIAMETER_Lc)
            Dim loc_lc_MFSphere As MFSphere
            loc_lc_MFSphere = curMMF_Sphere.getNominal
            Dim Loc_lc_VectorIJK As MGVectorT(Of Double) = loc_lc_MFSphere.GetNormalDir()

            Fill_MMFeature(curMMF_Sphere, CSVFeature)
            Return curMMF_Sphere
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  LC()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Builds a cylinder with radius Var1/2 and length Var2; Var1 "10" and Var2 "30" give radius 5
    ''' and length 30. It then picks the processing name from the strategy name, and each of the
    ''' four names ConvertCSVFeatureToBFC sends here has a case. Returns Nothing on error.
    ''' </summary>
    Private Function LD(ByVal CSVFeature As ClsCSVFeature) As MMF_Cylinder
        LD = Nothing
        Try
            Dim NominalPointXYZ As MGPointT(Of Double) = Nothing
            Dim NominalVectorIJK As MGVectorT(Of Double) = Nothing
            Dim NominalPlaneIJK As MGVectorT(Of Double) = Nothing
            Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, NominalPlaneIJK)
            Dim curMFCylinder As New MFCylinder
            Dim dDiameter As Double = GetDoubleFromString(CSVFeature.Var1)
            Dim dLength As Double = GetDoubleFromString(CSVFeature.Var2)
            curMFCylinder.Init(NominalPointXYZ, NominalVectorIJK, dDiameter / 2, dLength)
            curMFCylinder.GetRadius()
            curMFCylinder.GetLength()
            Dim curMMF_Cylinder As New MMF_Cylinder
            curMMF_Cylinder.SetNominal(curMFCylinder)
            curMMF_Cylinder.SetName(CSVFeature.CSVFeatureName)
            Dim CSVFeatureName As String = CSVFeature.GetMessStrategyName()
            Select Case CSVFeatureName
                Case "TELRILIN_LB"
                    curMMF_Cylinder.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_CYLINDER_USE_CAD)
                Case "TELRILIN_LD"
                    curMMF_Cylinder.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_CYLINDER_GAGING_SPHERE_DIAMETER)
                Case "TELRILIN_LE"
                    curMMF_Cylinder.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_CYLINDER_GAGING_PLUG_DIAMETER)
                Case "TELRILIN_LG"
                    curMMF_Cylinder.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_CYLINDER_GAGING_CYLINDER_PLUG_DIAMETER)
            End Select
            Fill_MMFeature(curMMF_Cylinder, CSVFeature)
            Return curMMF_Cylinder
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  LD()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Builds a six-sided regular polygon from the nominal position and direction, a second
    ''' direction from I1, J1, K1, and Var1 passed as the size without halving. The second direction
    ''' is taken as written, so the helper's flip does not reverse it. The plane direction is stored
    ''' as the NormalKeyDir setting, which Fill_CSVFeature writes back to I2, J2, K2 on import.
    ''' Returns Nothing on error.
    ''' </summary>
    Private Function GA(ByVal CSVFeature As ClsCSVFeature) As MMF_RegularPolygon
        GA = Nothing
        Try
            Dim NominalPointXYZ As MGPointT(Of Double) = Nothing
            Dim NominalVectorIJK As MGVectorT(Of Double) = Nothing
            Dim NominalPlaneIJK As MGVectorT(Of Double) = Nothing
            Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, NominalPlaneIJK)

            Dim Loc_VectorIJK As New MGVectorT(Of Double)(CSVFeature.I1, CSVFeature.J1, CSVFeature.K1)
            Dim LOC_MFRegularPolygon As New MFRegularPolygon
            Dim dDiameter As Double = GetDoubleFromString(CSVFeature.Var1)
            ' The fifth argument is the Var1 value unchanged; on import GA_ConvertToCSVFeature
            ' restores Var1 from GetInnerDiameter.
            LOC_MFRegularPolygon.Init(NominalPointXYZ, NominalVectorIJK, Loc_VectorIJK, 6, dDiameter)
            LOC_MFRegularPolygon.GetMainDimension()
            Dim CSVFeatureName As String = CSVFeature.GetMessStrategyName()
            Dim curMMF_RegularPolygon As New MMF_RegularPolygon

            curMMF_RegularPolygon.SetNominal(LOC_MFRegularPolygon)
            curMMF_RegularPolygon.SetName(CSVFeature.CSVFeatureName)
            curMMF_RegularPolygon.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_NormalKeyDir, NominalPlaneIJK)
            Select Case CSVFeatureName
                Case "TELRILIN_GA"
                    curMMF_RegularPolygon.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_HEX_PLUG)
                Case "TELRILIN_GB"
                    curMMF_RegularPolygon.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_HEX_Mi_PLUG)
                Case "TELRILIN_GD"
                    curMMF_RegularPolygon.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_HEX_CAD_PUT)
            End Select

            Fill_MMFeature(curMMF_RegularPolygon, CSVFeature)
            Return curMMF_RegularPolygon
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  LC()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Builds a circle at the nominal position and direction with radius Var1/2 and stores the
    ''' plane direction as NormalKeyDir. Six strategy names each map to their own processing name.
    ''' CA_ConvertToCSVFeature turns the radius back into Var1 as radius times two. Returns Nothing
    ''' on error.
    ''' </summary>
    Private Function CA(ByVal CSVFeature As ClsCSVFeature) As MMF_Circle
        CA = Nothing
        Try
            Dim NominalPointXYZ As MGPointT(Of Double) = Nothing
            Dim NominalVectorIJK As MGVectorT(Of Double) = Nothing
            Dim NominalPlaneIJK As MGVectorT(Of Double) = Nothing
            Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, NominalPlaneIJK)

            Dim curMFCircle As New MFCircle
            Dim dDiameter As Double = GetDoubleFromString(CSVFeature.Var1)
            curMFCircle.Init(NominalPointXYZ, NominalVectorIJK, dDiameter / 2)
            Dim a As Double = curMFCircle.GetRadius()

            Dim curMMF_Circle As New MMF_Circle
            curMMF_Circle.SetNominal(curMFCircle)
            curMMF_Circle.SetName(CSVFeature.CSVFeatureName)
            curMMF_Circle.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_NormalKeyDir, NominalPlaneIJK)
            Dim CSVFeatureName As String = CSVFeature.GetMessStrategyName()
            Select Case CSVFeatureName
                Case "TELRILIN_CA"
                    curMMF_Circle.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_CIRCLE_PIN)
                Case "TELRILIN_CB"
                    curMMF_Circle.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_CIRCLE_CAD_PIN)
                Case "TELRILIN_CD"
                    curMMF_Circle.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_CIRCLE_UseBy3p_PIN)
                Case "TELRILIN_HA"
                    curMMF_Circle.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_HOLE_USE_CAD)
                Case "TELRILIN_HB"
                    curMMF_Circle.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_HOLE_USE_BY_3P)
                Case "TELRILIN_HD"
                    curMMF_Circle.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_HOLE_USE_DIAMETER_TOLBE)

            End Select
            Fill_MMFeature(curMMF_Circle, CSVFeature)
            Return curMMF_Circle
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  CA()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Builds a round slot where Var1 is the width and Var2 the length, but Init receives length
    ''' before width; Var1 "8" and Var2 "20" reach it as 20, then 8. The second direction from I1,
    ''' J1, K1 is not flipped. Dx_ConvertToCSVFeature writes GetWidth back to Var1 and GetLength to
    ''' Var2. Returns Nothing on error.
    ''' </summary>
    Private Function DG(ByVal CSVFeature As ClsCSVFeature) As MMF_RoundSlot

        Dim FeatureName As String = String.Empty
        DG = Nothing
        Try

            Dim NominalPointXYZ As MGPointT(Of Double) = Nothing
            Dim NominalVectorIJK As MGVectorT(Of Double) = Nothing
            Dim NominalPlaneIJK As MGVectorT(Of Double) = Nothing
            Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, NominalPlaneIJK)

            Dim Loc_VectorIJK As New MGVectorT(Of Double)(CSVFeature.I1, CSVFeature.J1, CSVFeature.K1)
            Dim dWidth As Double = GetDoubleFromString(CSVFeature.Var1)
            Dim dLength As Double = GetDoubleFromString(CSVFeature.Var2)
            Dim MYSlot_MFRoundSlot As New MFRoundSlot
            MYSlot_MFRoundSlot.Init(NominalPointXYZ, NominalVectorIJK, Loc_VectorIJK, dLength, dWidth)

            FeatureName = CSVFeature.GetMessStrategyName()
            Dim MMF_RoundSlot_SDK As New MMF_RoundSlot
            MMF_RoundSlot_SDK.SetNominal(MYSlot_MFRoundSlot)
            MMF_RoundSlot_SDK.SetName(CSVFeature.CSVFeatureName)
            MMF_RoundSlot_SDK.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_NormalKeyDir, NominalPlaneIJK)
            Select Case FeatureName
                Case "TELRILIN_DG"
                    MMF_RoundSlot_SDK.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_SLOT_PIN)
                Case "TELRILIN_DH"
                    MMF_RoundSlot_SDK.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_SLOT_CAD_PIN)
                Case "TELRILIN_DI"
                    MMF_RoundSlot_SDK.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_SLOT_CAD_PIN_Ia)

                Case "TELRILIN_IG"
                    MMF_RoundSlot_SDK.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_SlotCl_PLUG_Ia_DIMENSION)
                Case "TELRILIN_IH"
                    MMF_RoundSlot_SDK.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_SlotCl_CAD_PLUG_Ia_DIMENSION)
                Case "TELRILIN_II"
                    MMF_RoundSlot_SDK.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_SlotCl_PIN_Ia_DIMENSION)
            End Select
            Fill_MMFeature(MMF_RoundSlot_SDK, CSVFeature)
            Return MMF_RoundSlot_SDK

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  DG()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Builds a square slot the same way as DG, with Init taking length before width, and maps
    ''' three strategy names to their own processing names. EG_ConvertToCSVFeature restores the
    ''' width to Var1 and the length to Var2. Returns Nothing on error.
    ''' </summary>
    Private Function EG(ByVal CSVFeature As ClsCSVFeature) As MMF_SquareSlot

        Dim FeatureName As String = String.Empty
        EG = Nothing
        Try
            Dim NominalPointXYZ As MGPointT(Of Double) = Nothing
            Dim NominalVectorIJK As MGVectorT(Of Double) = Nothing
            Dim NominalPlaneIJK As MGVectorT(Of Double) = Nothing
            Fill_NominalPointXYZAndNominalPointXYZ(CSVFeature, NominalPointXYZ, NominalVectorIJK, NominalPlaneIJK)
            Dim Loc_VectorIJK As New MGVectorT(Of Double)(CSVFeature.I1, CSVFeature.J1, CSVFeature.K1)
            Dim dWidth As Double = CSVFeature.Var1
            Dim dLength As Double = CSVFeature.Var2
            Dim MYSlot_MFRoundSlot As New MFSquareSlot
            MYSlot_MFRoundSlot.Init(NominalPointXYZ, NominalVectorIJK, Loc_VectorIJK, dLength, dWidth)

            FeatureName = CSVFeature.GetMessStrategyName()
            Dim MMF_SquareSlot_SDK As New MMF_SquareSlot
            MMF_SquareSlot_SDK.SetNominal(MYSlot_MFRoundSlot)
            MMF_SquareSlot_SDK.SetName(CSVFeature.CSVFeatureName)
            MMF_SquareSlot_SDK.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_NormalKeyDir, NominalPlaneIJK)
            Select Case FeatureName
                Case "TELRILIN_EG"
                    MMF_SquareSlot_SDK.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_OPEN_SLOT_PIN)
                Case "TELRILIN_EH"
                    MMF_SquareSlot_SDK.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWGeneric_SLOT_Ia_CONSTRUCT_PLUG)
                Case "TELRILIN_EI"
                    MMF_SquareSlot_SDK.SetFeatureType(MComputationMethod.VWMM_CMIdVWDimensions, MProcessingName.VWMM_PNameVWGeneric_OPEN_SLOT_PIN_Ia)
            End Select

            Fill_MMFeature(MMF_SquareSlot_SDK, CSVFeature)
            Return MMF_SquareSlot_SDK

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  EG()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Copies everything except geometry from the CSV feature to the kernel feature, in this order:
    ''' set ID, file name, comment lines, thickness, tolerances by type code, then strategy
    ''' parameter pairs. Returns True when all are copied. An exception stops the copy where it
    ''' happened, shows the feature name and returns False. No caller checks the result, so the
    ''' feature is still used with only the earlier settings.
    ''' </summary>
    Private Function Fill_MMFeature(ByVal MM_Feature As MMFeature, ByVal CSVFeature As ClsCSVFeature) As Boolean
        Fill_MMFeature = False
        Try
            Trace.WriteLine("Fill_MMFeature : " + MM_Feature.GetName())
            ' The set ID is written only when a parent set exists and has a name; Fill_CSVFeature
            ' reads it back inside its own Try for that reason.
            If CSVFeature.ParentCSV_SET IsNot Nothing Then
                If Not String.IsNullOrEmpty(CSVFeature.ParentCSV_SET.Name) Then
                    MM_Feature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_MComputationSetID, CSVFeature.ParentCSV_SET.Name)
                End If
            End If

            ' The CSV file path is stored for every feature, but import uses BFCFileName in its
            ' place.
            MM_Feature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_FileName, CSVFeature.CSVFullFileName)

            If CSVFeature.TXT IsNot Nothing Then
                For Each str As String In CSVFeature.TXT.Items
                    MM_Feature.AddComments(str)
                Next
            End If
            ' Thickness is stored even when it is zero; GetDoubleFromString turns an empty Thick
            ' into 0.
            Dim dThickness As Double = GetDoubleFromString(CSVFeature.Thick)
            MM_Feature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_Thickness, dThickness)
            If CSVFeature.TG IsNot Nothing Then
                ' Codes "10", "11" and "12" become tolerance items 1 to 3 for any feature type,
                ' and import reads them back as the X, Y and Z axes. Lower and Upper convert to
                ' Double and OutputFlag to Boolean by VB conversion, so "1" is True and "0" is
                ' False.
                For Each TolItem As CSV_TOL In CSVFeature.TG.TolItems
                    Select Case TolItem.Type
                        Case "10"
                            MM_Feature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_TolItem1, TolItem.Name, MTolElementType.VWMM_TETypeVWGeneric_Tol1Letter, CType(TolItem.Lower, Double), CType(TolItem.Upper, Double), CType(TolItem.OutputFlag, Boolean))
                        Case "11"
                            MM_Feature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_TolItem2, TolItem.Name, MTolElementType.VWMM_TETypeVWGeneric_Tol2Letter, CType(TolItem.Lower, Double), CType(TolItem.Upper, Double), CType(TolItem.OutputFlag, Boolean))
                        Case "12"
                            MM_Feature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_TolItem3, TolItem.Name, MTolElementType.VWMM_TETypeVWGeneric_Tol3Letter, CType(TolItem.Lower, Double), CType(TolItem.Upper, Double), CType(TolItem.OutputFlag, Boolean))
                        ' Code "2" becomes the angle item 4 and is accepted only on surface
                        ' points, circles, cylinders and cones. Any other feature type raises an
                        ' exception, which ends the copy before the remaining tolerances and
                        ' strategies.
                        Case "2"
                            Dim curMMF_SurfacePoint As MMF_SurfacePoint = TryCast(MM_Feature, MMF_SurfacePoint)
                            Dim curMMF_Circle As MMF_Circle = TryCast(MM_Feature, MMF_Circle)
                            Dim curMMF_Cylinder As MMF_Cylinder = TryCast(MM_Feature, MMF_Cylinder)
                            Dim curMMF_Cone As MMF_Cone = TryCast(MM_Feature, MMF_Cone)
                            If curMMF_SurfacePoint Is Nothing AndAlso curMMF_Circle Is Nothing AndAlso curMMF_Cylinder Is Nothing AndAlso curMMF_Cone Is Nothing Then
                                Throw New Exception("Unsupported feature type on axis type : " + TolItem.Type)
                            End If
                            MM_Feature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_TolItem4, TolItem.Name, MTolElementType.VWMM_TETypeVWGeneric_Tol4Angle, CType(TolItem.Lower, Double), CType(TolItem.Upper, Double), CType(TolItem.OutputFlag, Boolean))
                        ' Code "4" becomes item 5 for slots and item 9 for circles, spheres,
                        ' polygons and cylinders. Import reads item 9 as D and item 5 as W.
                        ' Surface points and cones raise an exception here.
                        Case "4"
                            Dim curMMF_Circle As MMF_Circle = TryCast(MM_Feature, MMF_Circle)
                            Dim curMMF_Sphere As MMF_Sphere = TryCast(MM_Feature, MMF_Sphere)
                            Dim curMMF_RegularPolygon As MMF_RegularPolygon = TryCast(MM_Feature, MMF_RegularPolygon)
                            Dim curMMF_Cylinder As MMF_Cylinder = TryCast(MM_Feature, MMF_Cylinder)
                            Dim curMMF_RoundSlot As MMF_RoundSlot = TryCast(MM_Feature, MMF_RoundSlot)
                            Dim curMMF_SquareSlot As MMF_SquareSlot = TryCast(MM_Feature, MMF_SquareSlot)
                            If curMMF_RoundSlot IsNot Nothing OrElse curMMF_SquareSlot IsNot Nothing Then
                                MM_Feature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_TolItem5, TolItem.Name, MTolElementType.VWMM_TETypeVWGeneric_Tol5Slot, CType(TolItem.Lower, Double), CType(TolItem.Upper, Double), CType(TolItem.OutputFlag, Boolean))
                            End If
                            If curMMF_Circle IsNot Nothing OrElse curMMF_Sphere IsNot Nothing OrElse curMMF_RegularPolygon IsNot Nothing OrElse curMMF_Cylinder IsNot Nothing Then
                                MM_Feature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_TolItem9, TolItem.Name, MTolElementType.VWMM_TETypeVWGeneric_Tol5Diam, CType(TolItem.Lower, Double), CType(TolItem.Upper, Double), CType(TolItem.OutputFlag, Boolean))
                            End If
                            If curMMF_Circle Is Nothing AndAlso curMMF_Sphere Is Nothing AndAlso curMMF_RegularPolygon Is Nothing AndAlso curMMF_Cylinder Is Nothing AndAlso curMMF_RoundSlot Is Nothing AndAlso curMMF_SquareSlot Is Nothing Then
                                Throw New Exception("Unsupported feature type on axis type : " + TolItem.Type)
                            End If
                        ' Code "13" becomes the slot-length item 10 and is accepted only on round
                        ' or square slots.
                        Case "13"
                            Dim curMMF_RoundSlot As MMF_RoundSlot = TryCast(MM_Feature, MMF_RoundSlot)
                            Dim curMMF_SquareSlot As MMF_SquareSlot = TryCast(MM_Feature, MMF_SquareSlot)
                            If curMMF_RoundSlot IsNot Nothing OrElse curMMF_SquareSlot IsNot Nothing Then
                                MM_Feature.AddSetting(MSettingKey.VWMM_SKeyVWGeneric_TolItem10, TolItem.Name, MTolElementType.VWMM_TETypeVWGeneric_Tol5SlotLength, CType(TolItem.Lower, Double), CType(TolItem.Upper, Double), CType(TolItem.OutputFlag, Boolean))
                            Else
                                Throw New Exception("Unsupported feature type on axis type : " + TolItem.Type)
                            End If

                        ' Any other code is kept once per code in NotSupportedTolItems and is not
                        ' written to the feature.
                        Case Else
                            If NotSupportedTolItems.FindByType(TolItem.Type) Is Nothing Then
                                NotSupportedTolItems.Add(TolItem)
                            End If
                    End Select
                Next
            End If
            ' Parameter pairs are added in the order MST holds them; import copies back only the
            ' names in Fill_CSVFeature's fixed list.
            If CSVFeature.MST IsNot Nothing Then
                For Each ParamPair As oParamPair In CSVFeature.MST.ParamPairs
                    MM_Feature.AddStrategy(ParamPair.ParamName, ParamPair.ParamValue)
                Next

            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message + vbCrLf + vbCrLf + CSVFeature.CSVFeatureName, "ConvertToSDK -  Fill_MMFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Copies non-geometric data from a kernel feature onto a rebuilt CSV feature: set ID, file
    ''' name, comments, thickness, the optional plane direction, selected strategy parameters and
    ''' tolerances. Inner Try blocks tolerate a missing set ID and a missing plane direction; any
    ''' other exception shows a message box and returns False. CSVFeature.TXT has to exist, since
    ''' comments are appended to it.
    ''' </summary>
    Private Function Fill_CSVFeature(ByVal MM_Feature As MMFeature, ByVal CSVFeature As ClsCSVFeature) As Boolean
        Fill_CSVFeature = False
        Try
            Trace.WriteLine("Fill_CSVFeature : " + MM_Feature.GetName())
            Dim sSetID As String = Nothing
            ' If reading the set ID raises an exception, the empty catch leaves sSetID as Nothing,
            ' and the parent set's name stays unchanged.
            Try
                sSetID = MM_Feature.GetStringSetting(MSettingKey.VWMM_SKeyVWGeneric_MComputationSetID)
            Catch ex As Exception

            End Try

            Dim sFilePath As String = MM_Feature.GetStringSetting(MSettingKey.VWMM_SKeyVWGeneric_FileName)
            If CSVFeature.ParentCSV_SET IsNot Nothing AndAlso sSetID IsNot Nothing Then
                CSVFeature.ParentCSV_SET.Name = sSetID
            End If

            ' The path of the loaded BFC replaces the file-name setting read above.
            CSVFeature.CSVFullFileName = BFCFileName

            ' With zero comments the range is 0 To -1, and the loop does not run.
            For iIndexComment As Integer = 0 To CInt(MM_Feature.GetNumberOfComments()) - 1
                Dim sComment As String = MM_Feature.GetComments(CType(iIndexComment, UInteger))
                CSVFeature.TXT.Items.Add(sComment)
            Next

            Dim iNumSettings As Integer = CInt(MM_Feature.GetNumberOfSettings())

            ' Written with three decimals; a thickness of 2 becomes "2.000".
            CSVFeature.Thick = MM_Feature.GetDoubleSetting(MSettingKey.VWMM_SKeyVWGeneric_Thickness).ToString("F3")

            Try
                ' On export, NormalKeyDir is written only for circles, polygons and slots. If this
                ' read raises an exception, the empty catch leaves I2, J2 and K2 unchanged.
                Dim VectorIJK As MGVectorT(Of Double) = MM_Feature.GetVectorSetting(MSettingKey.VWMM_SKeyVWGeneric_NormalKeyDir)
                CSVFeature.I2 = VectorIJK.X.ToString(VECTORFORMAT)
                CSVFeature.J2 = VectorIJK.Y.ToString(VECTORFORMAT)
                CSVFeature.K2 = VectorIJK.Z.ToString(VECTORFORMAT)

            Catch ex As Exception
            End Try

            Dim iNumStrategies As Integer = CInt(MM_Feature.GetNumberOfStrategies())
            Dim Loc_dEngineeringParamPairs As New Dictionary(Of String, String)
            Dim sParameterNames As String() =
             {"TELRILIN_OFFSET_PROBING_PT", "TELRILIN_NUM_PROBING_PTS", "TELRILIN_DIST_PLANE_PT", "TELRILIN_NUM_PLANE_PTS", "TELRILIN_DIST_PRE_PROBING_PT1", "TELRILIN_DIST_PRE_PROBING_PT2", "TELRILIN_DIST_FORM_PT1", "TELRILIN_DIST_FORM_PT2",
                "TELRILIN_DIST_FORM_PT_BK", "TELRILIN_DIST_FLANGE_PT1", "TELRILIN_DIST_FLANGE_PT2", "TELRILIN_PROBE_BALL_RADIUS", "TELRILIN_COLLAR_RADIUS", "TELRILIN_STANDARDPART", "TELRILIN_MEASURE_REF", "TELRILIN_DIAMETER",
                "TELRILIN_OFFSET_PROBING_PT_AA", "TELRILIN_DIST_PRE_PROBING_PT_BK", "TELRILIN_DIST_FORM_PT_BK", "TELRILIN_ELEMENT2", "TELRILIN_NOMINAL", "TELRILIN_Thread_Pitch", "TELRILIN_Thread_Length", "TELRILIN_Thread_Type"}

            ' Indexing the dictionary throws for an absent key, and the catch then adds it, so
            ' each name is taken only once. This keeps TELRILIN_DIST_FORM_PT_BK, which the list names
            ' twice, from failing on a second Add.
            For Each sParameterName In sParameterNames
                If MM_Feature.IsStrategyExist(sParameterName) Then
                    Dim parameterValue As String = MM_Feature.GetStringStrategy(sParameterName)
                    Try
                        Dim a As String = Loc_dEngineeringParamPairs(sParameterName)
                    Catch ex As Exception
                        Loc_dEngineeringParamPairs.Add(sParameterName, parameterValue)
                    End Try
                End If
            Next

            ' MST is replaced only when at least one listed parameter was found; otherwise the
            ' feature keeps whatever MST it already had.
            If Loc_dEngineeringParamPairs.Count > 0 Then
                CSVFeature.MST = New oCSV_MST
                For Each item In Loc_dEngineeringParamPairs
                    CSVFeature.MST.ParamPairs.Add(New oParamPair(item.Key, item.Value))
                Next
            End If

            ' Read in the order X, Y, Z, D, W, L, then the angle, which is the order the found
            ' tolerances take in TG.
            Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, MSettingKey.VWMM_SKeyVWGeneric_TolItem1)
            Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, MSettingKey.VWMM_SKeyVWGeneric_TolItem2)
            Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, MSettingKey.VWMM_SKeyVWGeneric_TolItem3)
            Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, MSettingKey.VWMM_SKeyVWGeneric_TolItem9)
            Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, MSettingKey.VWMM_SKeyVWGeneric_TolItem5)
            Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, MSettingKey.VWMM_SKeyVWGeneric_TolItem10)
            Fill_TolerancesOfCSVFeatureFromMMFeature(CSVFeature, MM_Feature, MSettingKey.VWMM_SKeyVWGeneric_TolItem4)

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  Fill_CSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Converts text to Double with CDbl, which follows the current culture's number format. Empty
    ''' or Nothing text gives 0 without a message. Text CDbl cannot parse shows a message box and
    ''' also gives 0, so callers cannot tell a bad value from zero.
    ''' </summary>
    Private Function GetDoubleFromString(ByVal sValue As String) As Double
        GetDoubleFromString = 0
        Try
            If String.IsNullOrEmpty(sValue) Then
                Return 0
            End If
            GetDoubleFromString = CDbl(sValue)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK - GetDoubleFromString()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Attaches the plane stored under sPlaneID to the SCP_C slot of the given extended point. An
    ''' empty ID, an empty dictionary or an unknown ID leaves the slot untouched, and the result is
    ''' still True; False comes only from a caught exception. When an ID is given, PlaneDictionary
    ''' has to exist, which holds only after ConvertICSVFeatureList has started.
    ''' </summary>
    Private Function Assign_SectionCutPlane(ByVal sPlaneID As String, ByRef AcOrBxContourPoint As MMF_ExtendedSurfacePoint) As Boolean
        Assign_SectionCutPlane = False
        Try
            If Not String.IsNullOrEmpty(sPlaneID) AndAlso PlaneDictionary.Count > 0 AndAlso
                Not String.IsNullOrEmpty(sPlaneID) AndAlso PlaneDictionary.Count <> 0 AndAlso PlaneDictionary.ContainsKey(sPlaneID) Then
                Dim SectionCutPlaneSurfacePoint = PlaneDictionary.Item(sPlaneID)
                If SectionCutPlaneSurfacePoint IsNot Nothing Then
                    AcOrBxContourPoint.SetInputData(MSurfacePointTypeId.VWMM_SPTIdVWGeneric_SCP_C, SectionCutPlaneSurfacePoint)
                End If
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK - Assign_SectionCutPlane()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Reads one tolerance setting and appends it to CSVFeature.TG as a CSV_TOL, with the axis
    ''' letter chosen by setting key; TG is created on first use. If reading the setting raises an
    ''' exception, the empty inner catch skips that key, so only tolerances that can be read appear.
    ''' Returns True unless the outer Try fails.
    ''' </summary>
    Private Function Fill_TolerancesOfCSVFeatureFromMMFeature(ByVal CSVFeature As ClsCSVFeature, ByVal MM_Feature As MMFeature, ByVal curMSettingKey As MSettingKey) As Boolean
        Fill_TolerancesOfCSVFeatureFromMMFeature = False
        Try
            Dim sTolName As String = String.Empty
            Dim iTolType As Integer
            Dim dLowerTol As Double
            Dim dUpperTol As Double
            Dim bTolOutputFlag As Boolean
            Try
                MM_Feature.GetToleranceSetting(curMSettingKey, sTolName, iTolType, dLowerTol, dUpperTol, bTolOutputFlag)
                If CSVFeature.TG Is Nothing Then
                    CSVFeature.TG = New CSV_TG
                End If
                Dim CSVTol As New CSV_TOL
                CSVTol.OutputFlag = "0"                                             ' OutputFlag is used to represent when the tolerance is key dimension
                If bTolOutputFlag Then CSVTol.OutputFlag = "1"

                ' Type holds the numeric tolerance element type returned by the kernel, not the
                ' "10", "11" or other code that Fill_MMFeature matched on export.
                CSVTol.Type = iTolType.ToString()
                ' Bounds get three decimals; -0.25 becomes "-0.250".
                CSVTol.Lower = dLowerTol.ToString("F3")
                CSVTol.Upper = dUpperTol.ToString("F3")

                Select Case curMSettingKey              ' guess on which Axis is the tolerance X, Y, Z, D, W, L, A
                    Case MSettingKey.VWMM_SKeyVWGeneric_TolItem1
                        CSVTol.AxisLetter = "X"
                        If bTolOutputFlag Then
                            CSVFeature.OutputFlags.Is_TolItem_1_ERuleDimension = True
                        End If
                    Case MSettingKey.VWMM_SKeyVWGeneric_TolItem2
                        CSVTol.AxisLetter = "Y"
                        If bTolOutputFlag Then
                            CSVFeature.OutputFlags.Is_TolItem_2_ERuleDimension = True
                        End If
                    Case MSettingKey.VWMM_SKeyVWGeneric_TolItem3
                        CSVTol.AxisLetter = "Z"
                        If bTolOutputFlag Then
                            CSVFeature.OutputFlags.Is_TolItem_3_ERuleDimension = True
                        End If
                    ' D and W both set the item-4 flag, since on export both came from tolerance
                    ' code "4" and were split only by feature type.
                    Case MSettingKey.VWMM_SKeyVWGeneric_TolItem9
                        CSVTol.AxisLetter = "D"
                        If bTolOutputFlag Then
                            CSVFeature.OutputFlags.Is_TolItem_4_ERuleDimension = True
                        End If
                    Case MSettingKey.VWMM_SKeyVWGeneric_TolItem5
                        CSVTol.AxisLetter = "W"
                        If bTolOutputFlag Then
                            CSVFeature.OutputFlags.Is_TolItem_4_ERuleDimension = True
                        End If
                    Case MSettingKey.VWMM_SKeyVWGeneric_TolItem10
                        CSVTol.AxisLetter = "L"
                        If bTolOutputFlag Then
                            CSVFeature.OutputFlags.Is_TolItem_5_ERuleDimension = True
                        End If
                    ' The angle item sets no OutputFlags entry, only the CSV_TOL's own OutputFlag.
                    Case MSettingKey.VWMM_SKeyVWGeneric_TolItem4
                        CSVTol.AxisLetter = "A"
                End Select
                ' Items are appended in the order Fill_CSVFeature calls this method, so TG lists
                ' axes in that fixed order.
                CSVFeature.TG.TolItems.Add(CSVTol)
            Catch ex As Exception

            End Try
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK - Fill_CSVFeatureFromMMFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Creates a new ClsCSVFeature, assigns it to the ByRef argument and fills it from the kernel
    ''' feature. It writes the center with three decimals, the normal with seven, the X direction
    ''' into I1, J1, K1 for slots, and a type code. It then lets the parent assign an image and
    ''' copies settings through Fill_CSVFeature. Whatever the caller passed in is replaced, and the
    ''' Double result is never set, so it is always 0.
    ''' </summary>
    Private Function Fill_CSVFeatureFromMMFeature(ByRef CSVFeature As ClsCSVFeature, ByVal MM_Feature As MMFeature) As Double
        Fill_CSVFeatureFromMMFeature = 0.0#
        Try
            Dim curMMF_Circle As MMF_Circle = TryCast(MM_Feature, MMF_Circle)
            Dim curMMF_Sphere As MMF_Sphere = TryCast(MM_Feature, MMF_Sphere)
            Dim curMMF_RegularPolygon As MMF_RegularPolygon = TryCast(MM_Feature, MMF_RegularPolygon)
            Dim curMMF_Cylinder As MMF_Cylinder = TryCast(MM_Feature, MMF_Cylinder)
            Dim curMMF_RoundSlot As MMF_RoundSlot = TryCast(MM_Feature, MMF_RoundSlot)
            Dim curMMF_SquareSlot As MMF_SquareSlot = TryCast(MM_Feature, MMF_SquareSlot)
            Dim curMMF_SurfacePoint As MMF_SurfacePoint = TryCast(MM_Feature, MMF_SurfacePoint)
            Dim curMMF_Cone As MMF_Cone = TryCast(MM_Feature, MMF_Cone)
            Dim CenterPointXYZ As MGPointT(Of Double)
            Dim NominalVectorIJK As MGVectorT(Of Double)
            Dim NominalPlaneIJK As MGVectorT(Of Double)

            ' Geometry is read from the nominal object through IMGFeature, with .Value unwrapping
            ' the directions. Each later matching type overwrites the values read before it.
            If curMMF_Circle IsNot Nothing Then
                CenterPointXYZ = DirectCast(curMMF_Circle.getNominal(), IMGFeature).GetCenter()
                NominalVectorIJK = DirectCast(curMMF_Circle.getNominal(), IMGFeature).GetNormalDir().Value
                NominalPlaneIJK = DirectCast(curMMF_Circle.getNominal(), IMGFeature).GetXDir().Value
            End If
            If curMMF_Sphere IsNot Nothing Then
                CenterPointXYZ = DirectCast(curMMF_Sphere.getNominal(), IMGFeature).GetCenter()
                NominalVectorIJK = DirectCast(curMMF_Sphere.getNominal(), IMGFeature).GetNormalDir().Value
                NominalPlaneIJK = DirectCast(curMMF_Sphere.getNominal(), IMGFeature).GetXDir().Value
            End If
            If curMMF_RegularPolygon IsNot Nothing Then

                CenterPointXYZ = DirectCast(curMMF_RegularPolygon.getNominal(), IMGFeature).GetCenter()
                NominalVectorIJK = DirectCast(curMMF_RegularPolygon.getNominal(), IMGFeature).GetNormalDir().Value
                NominalPlaneIJK = DirectCast(curMMF_RegularPolygon.getNominal(), IMGFeature).GetXDir().Value
            End If
            If curMMF_Cylinder IsNot Nothing Then
                CenterPointXYZ = DirectCast(curMMF_Cylinder.getNominal(), IMGFeature).GetCenter()
                NominalVectorIJK = DirectCast(curMMF_Cylinder.getNominal(), IMGFeature).GetNormalDir().Value
                NominalPlaneIJK = DirectCast(curMMF_Cylinder.getNominal(), IMGFeature).GetXDir().Value
            End If
            If curMMF_Cone IsNot Nothing Then
                CenterPointXYZ = DirectCast(curMMF_Cone.getNominal(), IMGFeature).GetCenter()
                NominalVectorIJK = DirectCast(curMMF_Cone.getNominal(), IMGFeature).GetNormalDir().Value
                NominalPlaneIJK = DirectCast(curMMF_Cone.getNominal(), IMGFeature).GetXDir().Value
            End If
            If curMMF_RoundSlot IsNot Nothing Then
                CenterPointXYZ = DirectCast(curMMF_RoundSlot.getNominal(), IMGFeature).GetCenter()
                NominalVectorIJK = DirectCast(curMMF_RoundSlot.getNominal(), IMGFeature).GetNormalDir().Value
                NominalPlaneIJK = DirectCast(curMMF_RoundSlot.getNominal(), IMGFeature).GetXDir().Value
            End If
            If curMMF_SquareSlot IsNot Nothing Then
                CenterPointXYZ = DirectCast(curMMF_SquareSlot.getNominal(), IMGFeature).GetCenter()
                NominalVectorIJK = DirectCast(curMMF_SquareSlot.getNominal(), IMGFeature).GetNormalDir().Value
                NominalPlaneIJK = DirectCast(curMMF_SquareSlot.getNominal(), IMGFeature).GetXDir().Value
            End If
            If curMMF_SurfacePoint IsNot Nothing Then
                CenterPointXYZ = DirectCast(curMMF_SurfacePoint.getNominal(), IMGFeature).GetCenter()
                NominalVectorIJK = DirectCast(curMMF_SurfacePoint.getNominal(), IMGFeature).GetNormalDir().Value
                NominalPlaneIJK = DirectCast(curMMF_SurfacePoint.getNominal(), IMGFeature).GetXDir().Value
            End If
            If curMMF_Sphere IsNot Nothing Then
                CenterPointXYZ = DirectCast(curMMF_Sphere.getNominal(), IMGFeature).GetCenter()
                NominalVectorIJK = DirectCast(curMMF_Sphere.getNominal(), IMGFeature).GetNormalDir().Value
                NominalPlaneIJK = DirectCast(curMMF_Sphere.getNominal(), IMGFeature).GetXDir().Value
            End If

            ' Replaces the caller's instance. This is why the callers' own New ClsCSVFeature
            ' objects, and the Nothing passed by AA_ConvertToCSVFeature, end up as this object.
            CSVFeature = New ClsCSVFeature
            CSVFeature.CSVFeatureName = MM_Feature.GetName()
            CSVFeature.CSVFullFileName = BFCFileName

            ' Worked example: a center X of 12.34567 is written as "12.346", and a normal
            ' component of 0.5 as "0.5000000".
            CSVFeature.X = CenterPointXYZ.X.ToString("F3")
            CSVFeature.Y = CenterPointXYZ.Y.ToString("F3")
            CSVFeature.Z = CenterPointXYZ.Z.ToString("F3")
            CSVFeature.I = NominalVectorIJK.X.ToString(VECTORFORMAT)
            CSVFeature.J = NominalVectorIJK.Y.ToString(VECTORFORMAT)
            CSVFeature.K = NominalVectorIJK.Z.ToString(VECTORFORMAT)

            ' Only slots restore I1, J1, K1, although GA also reads those fields on export.
            If curMMF_RoundSlot IsNot Nothing OrElse curMMF_SquareSlot IsNot Nothing Then
                CSVFeature.I1 = NominalPlaneIJK.X.ToString(VECTORFORMAT)
                CSVFeature.J1 = NominalPlaneIJK.Y.ToString(VECTORFORMAT)
                CSVFeature.K1 = NominalPlaneIJK.Z.ToString(VECTORFORMAT)
            End If
            ' Circles get "CIR", polygons "HEX", slots "SLT" with Attr1 "ROUND" or "FLAT", and
            ' surface points "PT". Spheres, cylinders and cones get no type code here.
            If curMMF_Circle IsNot Nothing Then
                CSVFeature.CSVFeatureType = "CIR"
            End If
            If curMMF_RegularPolygon IsNot Nothing Then
                CSVFeature.CSVFeatureType = "HEX"
            End If
            If curMMF_RoundSlot IsNot Nothing OrElse curMMF_SquareSlot IsNot Nothing Then
                CSVFeature.CSVFeatureType = "SLT"
                If curMMF_RoundSlot IsNot Nothing Then
                    CSVFeature.Attr1 = "ROUND"
                End If
                If curMMF_SquareSlot IsNot Nothing Then
                    CSVFeature.Attr1 = "FLAT"
                End If
            End If
            If curMMF_SurfacePoint IsNot Nothing Then
                CSVFeature.CSVFeatureType = "PT"
            End If

            ' Runs after the type fields are set and before the settings copy below.
            CSVFeature.Parent.FindPCDTypeAndAssignAssociatedImage(CSVFeature)

            Fill_CSVFeature(MM_Feature, CSVFeature)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK - Fill_CSVFeatureFromMMFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function
#End Region

#Region " Extended Compound Points and Feature "
    ''' <summary>
    ''' Rebuilds a surface point as a CSV feature. The variable starts as Nothing because
    ''' Fill_CSVFeatureFromMMFeature creates the instance. Returns Nothing on error.
    ''' </summary>
    Private Function AA_ConvertToCSVFeature(ByVal curMMF_SurfacePoint As MMF_SurfacePoint) As ClsCSVFeature
        AA_ConvertToCSVFeature = Nothing
        Try
            Dim curMFSurfacePoint As New MFSurfacePoint
            curMFSurfacePoint = curMMF_SurfacePoint.getNominal()
            Dim TopLevelCSVFeature As ClsCSVFeature = Nothing
            Fill_CSVFeatureFromMMFeature(TopLevelCSVFeature, curMMF_SurfacePoint)

            Return TopLevelCSVFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  AA_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
#Region " Bx : TELRILIN_EDGE, SLOT, ..."
    ''' <summary>
    ''' Turns a Bx or Bk extended point back into a contour operation by reading a fixed list of
    ''' input slots in order; AddPointToOPR skips empty slots. Any other processing name returns
    ''' Nothing. The operation image is assigned once all points are in.
    ''' </summary>
    Private Function Bx_ConvertToCSVFeature(ByVal curMMF_ExtendedSurfacePoint As MMF_ExtendedSurfacePoint) As CSV_OPR
        Bx_ConvertToCSVFeature = Nothing
        Try
            Dim TopLevelOPR As New CSV_OPR
            ' Only the Bx and Bk processing types come back as contour operations. On import,
            ' "TELRILIN_BA" is stored as Bx and "TELRILIN_BK" as Bk.
            Dim sOperationType As MProcessingName = CType(curMMF_ExtendedSurfacePoint.GetFeatureType(), MProcessingName)
            Select Case sOperationType
                Case MProcessingName.VWMM_PNameVWGeneric_Bx ' This are Bx Contours : TELRILIN_EDGE, Slot
                    TopLevelOPR.OperationType = "TELRILIN_EDGE"
                    ' The slot order sets FeatureInExecutionOrder. P8_C is read before SCP_C
                    ' because AddPointToOPR makes the P8_C point the operation's main feature, and
                    ' then hangs the plane on that feature.
                    AddPointToOPR(curMMF_ExtendedSurfacePoint, TopLevelOPR, MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P1_C)
                    AddPointToOPR(curMMF_ExtendedSurfacePoint, TopLevelOPR, MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P2_C)
                    AddPointToOPR(curMMF_ExtendedSurfacePoint, TopLevelOPR, MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P8_C)
                    AddPointToOPR(curMMF_ExtendedSurfacePoint, TopLevelOPR, MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P9_C)
                    AddPointToOPR(curMMF_ExtendedSurfacePoint, TopLevelOPR, MSurfacePointTypeId.VWMM_SPTIdVWGeneric_SCP_C)

                ' Bk reads no SCP_C slot, so its operation gets no SectionCutPlane from this
                ' method.
                Case MProcessingName.VWMM_PNameVWGeneric_Bk
                    TopLevelOPR.OperationType = "TELRILIN_EDGE"
                    AddPointToOPR(curMMF_ExtendedSurfacePoint, TopLevelOPR, MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P1_C)
                    AddPointToOPR(curMMF_ExtendedSurfacePoint, TopLevelOPR, MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P7_C)
                    AddPointToOPR(curMMF_ExtendedSurfacePoint, TopLevelOPR, MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P8_C)
                    AddPointToOPR(curMMF_ExtendedSurfacePoint, TopLevelOPR, MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P17_C)
                Case Else
                    Return Nothing
            End Select
            TopLevelOPR.AssociateImageFromOPRType()
            Return TopLevelOPR
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  Bx_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Reads one input slot and returns Nothing when it is empty. Otherwise it rebuilds the point
    ''' as a CSV feature, appends it to the operation's execution order and returns it. The P8_C
    ''' point becomes the operation's main feature and supplies its name and file name; an SCP_C
    ''' point becomes that main feature's SectionCutPlane.
    ''' </summary>
    Public Function AddPointToOPR(ByVal curMMF_ExtendedSurfacePoint As MMF_ExtendedSurfacePoint, ByRef OPR As CSV_OPR, ByVal Role As MSurfacePointTypeId) As ClsCSVFeature
        AddPointToOPR = Nothing
        Try
            Dim curMMF_SurfacePoint As MMF_SurfacePoint = Nothing
            ' This instance is replaced by the one Fill_CSVFeatureFromMMFeature creates.
            Dim curMMD_ContourPoint As New ClsCSVFeature
            curMMF_SurfacePoint = curMMF_ExtendedSurfacePoint.GetInputData(Role)
            If curMMF_SurfacePoint Is Nothing Then
                Return Nothing
            End If
            Fill_CSVFeatureFromMMFeature(curMMD_ContourPoint, curMMF_SurfacePoint)
            ' Appended before the role check, so a plane point ends up both in the execution order
            ' and attached as SectionCutPlane.
            OPR.FeatureInExecutionOrder.Add(curMMD_ContourPoint)
            Select Case Role
                Case MSurfacePointTypeId.VWMM_SPTIdVWGeneric_P8_C
                    OPR.CSVFeature = curMMD_ContourPoint
                    OPR.Name = curMMD_ContourPoint.CSVFeatureName
                    OPR.CSVFullFileName = curMMD_ContourPoint.CSVFullFileName
                Case MSurfacePointTypeId.VWMM_SPTIdVWGeneric_SCP_C
                    OPR.CSVFeature.SectionCutPlane = curMMD_ContourPoint
            End Select

            Return curMMD_ContourPoint
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  AddPointToOPR()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

#End Region ' Bx : TELRILIN_EDGE, SLOT, ..."

#End Region ' Extended Compound Points and Feature 

#Region " Simple Points and Feature "
    ''' <summary>
    ''' Rebuilds a circle, with Var1 as the diameter from radius times two; radius 6.25 gives
    ''' "12.500", the value CA halves again on export.
    ''' </summary>
    Private Function CA_ConvertToCSVFeature(ByVal curMMF_Circle As MMF_Circle) As ClsCSVFeature
        CA_ConvertToCSVFeature = Nothing
        Try
            Dim curMFCircle As New MFCircle
            curMFCircle = curMMF_Circle.getNominal
            Dim TopLevelCSVFeature As New ClsCSVFeature
            Fill_CSVFeatureFromMMFeature(TopLevelCSVFeature, curMMF_Circle)
            TopLevelCSVFeature.Var1 = (curMFCircle.GetRadius() * 2).ToString("F3")
            Return TopLevelCSVFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  CA_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds a polygon, with Var1 taken from GetInnerDiameter to three decimals; GA passes Var1
    ''' back unhalved on export.
    ''' </summary>
    Private Function GA_ConvertToCSVFeature(ByVal curMMF_RegularPolygon As MMF_RegularPolygon) As ClsCSVFeature
        GA_ConvertToCSVFeature = Nothing
        Try
            Dim curMFRegularPolygon As New MFRegularPolygon
            curMFRegularPolygon = curMMF_RegularPolygon.getNominal()
            Dim TopLevelCSVFeature As New ClsCSVFeature
            Fill_CSVFeatureFromMMFeature(TopLevelCSVFeature, curMMF_RegularPolygon)
            TopLevelCSVFeature.Var1 = curMFRegularPolygon.GetInnerDiameter().ToString("F3")
            Return TopLevelCSVFeature

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  GA_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds a square slot with the width in Var1 and the length in Var2, the same roles EG
    ''' reads on export.
    ''' </summary>
    Private Function EG_ConvertToCSVFeature(ByVal curMMF_SquareSlot As MMF_SquareSlot) As ClsCSVFeature
        EG_ConvertToCSVFeature = Nothing
        Try
            Dim curMFSquareSlot As New MFSquareSlot
            curMFSquareSlot = curMMF_SquareSlot.getNominal()
            Dim TopLevelCSVFeature As New ClsCSVFeature
            Fill_CSVFeatureFromMMFeature(TopLevelCSVFeature, curMMF_SquareSlot)
            TopLevelCSVFeature.Var1 = curMFSquareSlot.GetWidth().ToString("F3")
            TopLevelCSVFeature.Var2 = curMFSquareSlot.GetLength().ToString("F3")
            Return TopLevelCSVFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  EG_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds a round slot with the width in Var1 and the length in Var2, the same roles DG reads
    ''' on export.
    ''' </summary>
    Private Function Dx_ConvertToCSVFeature(ByVal curMMF_RoundSlot As MMF_RoundSlot) As ClsCSVFeature
        Dx_ConvertToCSVFeature = Nothing
        Try
            Dim curMFRoundSlot As New MFRoundSlot
            curMFRoundSlot = curMMF_RoundSlot.getNominal()
            Dim TopLevelCSVFeature As New ClsCSVFeature
            Fill_CSVFeatureFromMMFeature(TopLevelCSVFeature, curMMF_RoundSlot)
            TopLevelCSVFeature.Var1 = curMFRoundSlot.GetWidth().ToString("F3")
            TopLevelCSVFeature.Var2 = curMFRoundSlot.GetLength().ToString("F3")
            Return TopLevelCSVFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  Dx_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds a sphere with Var1 as twice the radius; radius 6.25 gives "12.500", the value LC
    ''' halves again on export.
    ''' </summary>
    Private Function LC_ConvertToCSVFeature(ByVal curMMF_Sphere As MMF_Sphere) As ClsCSVFeature
        LC_ConvertToCSVFeature = Nothing
        Try
            Dim curMFSphere As New MFSphere
            curMFSphere = curMMF_Sphere.getNominal
            Dim TopLevelCSVFeature As New ClsCSVFeature
            Fill_CSVFeatureFromMMFeature(TopLevelCSVFeature, curMMF_Sphere)
            TopLevelCSVFeature.Var1 = (curMFSphere.GetRadius() * 2).ToString("F3")
            Return TopLevelCSVFeature

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  LC_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds a cone with position, direction and settings only; no Var field is written.
    ''' </summary>
    Private Function LA_ConvertToCSVFeature(ByVal curMMF_Cone As MMF_Cone) As ClsCSVFeature
        LA_ConvertToCSVFeature = Nothing
        Try
            Dim curMFCone As New MFCone
            curMFCone = curMMF_Cone.getNominal()
            Dim TopLevelCSVFeature As New ClsCSVFeature
            Fill_CSVFeatureFromMMFeature(TopLevelCSVFeature, curMMF_Cone)
            Return TopLevelCSVFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  LA_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function
    ''' <summary>
    ''' Rebuilds a cylinder with position, direction and settings only. Var1 and Var2, which LD
    ''' reads as diameter and length, are not written back.
    ''' </summary>
    Private Function LD_ConvertToCSVFeature(ByVal curMMF_Cylinder As MMF_Cylinder) As ClsCSVFeature
        LD_ConvertToCSVFeature = Nothing
        Try
            Dim curMFCylinder As New MFCylinder
            curMFCylinder = curMMF_Cylinder.getNominal()
            Dim TopLevelCSVFeature As New ClsCSVFeature
            Fill_CSVFeatureFromMMFeature(TopLevelCSVFeature, curMMF_Cylinder)
            Return TopLevelCSVFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ConvertToSDK -  LD_ConvertToCSVFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
#End Region ' Simple Points and Feature


#End Region
End Class
