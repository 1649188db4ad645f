Imports System.Globalization
Imports System.Threading
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.PCDWrapper
Imports PCDLRN

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' The lists the program keeps with the features read, the look-ups, and the checks of the
    ''' features read (Verify_All and Verify_ThatAllOPRAreDefinedCompletely).
    ''' </summary>
    Partial Public Class ClsCSVFeatures

        Public Sub New()
        End Sub

        Public Sub New(_CSVSettings As oCSVSettings, Optional _Localize As LocalizeCSV = Nothing)
            CSVSettings = _CSVSettings
            Localize = _Localize
        End Sub

#Region "Lists"
        Public Property Localize As LocalizeCSV
        ''' <summary>The files read, in the order they were read.</summary>
        Public Property CSVFileNames As String() = {}
        Public Property CSVFileType As New ClsCSVFileType
        ''' <summary>The inspection files whose content is read instead of files (Einlesen_VonStringList).</summary>
        Public Property InspectionFiles As Global.Common.SerializableCommentClasses.IPP_DMS.ClsInspectionFiles
        ''' <summary>Lines of the import file kept in the program, read instead of the file by the operation CreateFeaturePPFromImportFile.</summary>
        Public Property ImportLinesFromCSVFileList As List(Of String)
        ''' <summary>The result of reading a BMW CSV file; Nothing when no BMW CSV file was read.</summary>
        Public Property EinlesenBMWCSV As ClsEinlesenBMWCSV
        ''' <summary>A feature name read more than once, with the row that was left out.</summary>
        Public Property DuplicateFeaturesDictionary As New Dictionary(Of String, ClsCSVFeature)
        Public Property allALGCommands As New List(Of CSV_ALG)
        Public Property AllMeasuredFeatures As New ICSVFeatures
        Public Property AllCSVFeaturesAndOperationsInExecutionOrderOrderedBySets As New ICSVFeatures
        Public Property allCSVFeaturesThatDidNotImport As New ICSVFeatures
        Public Property allNotYetSupportedFeaturesAndOperations As New ICSVFeatures
        Public Property StatusFeatures As New StatusFeatures
        Public Property NumberOfMarkedFeatures As Integer
        Public Property XMLHealingList_Groups As New List(Of String)
        Public Property i_BenoetigteNormteile As New Normteile
        Public Property VorhandeneNormteile As New Normteile
        Public Property IPDDefaults As Global.Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults
        Public Property AvailableESFsOptical As AvailableESFsOptical
        Public Property IppDmsPlan As IppDMSServiceLibraryNS.IppDMSwh.IPlan
        ''' <summary>System ID of an I++ DMS feature, with the ID of its feature or operation.</summary>
        Public Property IPPDMSFeaturesDictionary As New Dictionary(Of String, String)
#End Region

#Region "Results of the checks"
        ''' <summary>Features whose MST has a parameter without value.</summary>
        Public Property IncompleteMSTCommands As New List(Of ClsCSVFeature)
        ''' <summary>Features whose MST names features (TELRILIN_MEASURE_REF, TELRILIN_ZZ) that are not in the list; see their MissingReferenceFeatures.</summary>
        Public Property MissingReferenceFeatures As New List(Of ClsCSVFeature)
        ''' <summary>Operations without a feature row of their own name.</summary>
        Public Property IncompleteOPRCommands As New List(Of CSV_OPR)
        ''' <summary>Operations that name features that are not in the list; see their MissingReferenceFeatures.</summary>
        Public Property MissingReferenceFeaturesInOPRCommands As New List(Of CSV_OPR)
        ''' <summary>Operations with a key dimension (output flag 1) of a tolerance type no dimension is written for.</summary>
        Public Property DimensionCommandsWithUnsupportedERules As New List(Of CSV_OPR)
        ''' <summary>Features whose start label is already in the program.</summary>
        Public Property FeaturesThatExistsAlreadyInPP As New List(Of ClsCSVFeature)

        ''' <summary>True when a feature name was read more than once.</summary>
        Public ReadOnly Property AreDuplicateFeaturesPresentInTheCSVFiles As Boolean
            Get
                Return DuplicateFeaturesDictionary.Count > 0
            End Get
        End Property
#End Region

#Region "Reading"
        ''' <summary>Reads the lines of an inspection file as the content of the file FI; progress as Value.</summary>
        Public Function Einlesen_VonStringList(FI As FileInfo, Lines As List(Of String), _CSVFeatures As ClsCSVFeatures, _Operation As ENUM_OPERATION,
                                               Optional _Progress As IProgress(Of ClsStatusBarInfo) = Nothing,
                                               Optional _CancellationToken As CancellationToken = Nothing) As Boolean
            _CSVFeatures.Operation = _Operation
            Return ReadLines(FI, Lines, _CSVFeatures,
                             Sub(iPercent, sMessage) ReportToProgress(_Progress, iPercent, sMessage),
                             Function()
                                 _CancellationToken.ThrowIfCancellationRequested()
                                 Return False
                             End Function)
        End Function

        ''' <summary>
        ''' The feature of the row in CSVFeature.CSVInputLine, read with the settings; the feature
        ''' itself when the line is no feature row.
        ''' </summary>
        Public Shared Function Einlesen_CSVZeile(CSVFeature As ClsCSVFeature, _CSVSettings As oCSVSettings, _Operation As ENUM_OPERATION, Optional _CSVFeatures As ClsCSVFeatures = Nothing) As ClsCSVFeature
            Dim Target As New ClsCSVFeatures(_CSVSettings) With {.Operation = _Operation}
            Dim Reader As New CSVFileReader(Target, CSVFeature.CSVFullFileName)
            Reader.ReadLine(CSVFeature.LineNumberInCSVFile, CSVFeature.CSVInputLine)
            Reader.Resolve()
            Dim Feature As ClsCSVFeature = Target.FeaturesDictionary.Values.FirstOrDefault()
            If Feature Is Nothing Then Return CSVFeature
            Feature.Parent = If(_CSVFeatures, CSVFeature.Parent)
            Return Feature
        End Function
#End Region

#Region "Look-ups"
        ''' <summary>The feature of the name; Nothing when there is none.</summary>
        Public Function FindCSVFeatureByName(sName As String) As ClsCSVFeature
            Dim Feature As ClsCSVFeature = Nothing
            If sName IsNot Nothing Then FeaturesDictionary.TryGetValue(sName, Feature)
            Return Feature
        End Function

        ''' <summary>The feature of the name in the list, also the own row of an operation of the name; Nothing when there is none.</summary>
        Public Shared Function FindCSVFeatureByName(sName As String, Items As IEnumerable(Of ICSVFeature)) As ClsCSVFeature
            If Items Is Nothing Then Return Nothing
            For Each Item In Items
                Dim Feature As ClsCSVFeature = TryCast(Item, ClsCSVFeature)
                If Feature IsNot Nothing AndAlso String.Equals(Feature.CSVFeatureName, sName) Then Return Feature
                Dim OPR As CSV_OPR = TryCast(Item, CSV_OPR)
                If OPR IsNot Nothing AndAlso String.Equals(OPR.Name, sName) Then Return OPR.CSVFeature
            Next
            Return Nothing
        End Function

        ''' <summary>The feature of the name in the list or among the features of its operations; Nothing when there is none.</summary>
        Public Function FindCSVFeatureOrOPRByName(sName As String, Items As IEnumerable(Of ICSVFeature)) As ClsCSVFeature
            Dim Feature = FindCSVFeatureByName(sName, Items)
            If Feature IsNot Nothing OrElse Items Is Nothing Then Return Feature
            Return Items.OfType(Of CSV_OPR).SelectMany(Function(x) x.FeatureInExecutionOrder).FirstOrDefault(Function(x) String.Equals(x.CSVFeatureName, sName))
        End Function

        ''' <summary>
        ''' The arm of a two-arm machine that measures the feature, by the side of the car it lies
        ''' on: the left side (Y of 0 or less) is measured by the left arm (arm 2, SLAVE), the right
        ''' side by the right arm (arm 1, MASTER).
        ''' </summary>
        Public Shared Function Get_ArmAssignment(Feature As ClsCSVFeature) As ENUM_ARMASSIGNMENT
            If Feature Is Nothing OrElse String.IsNullOrEmpty(Feature.Y) Then Return ENUM_ARMASSIGNMENT.UNDEFINED
            Return If(Feature.DY <= 0, ENUM_ARMASSIGNMENT.SLAVE, ENUM_ARMASSIGNMENT.MASTER)
        End Function

        ''' <summary>
        ''' The ID of the feature on the other side of the car: the last part of the ID (parts
        ''' separated by "_") that is the side letter L or R is swapped, e.g. "HOLE_L_CA" gives
        ''' "HOLE_R_CA". Nothing when the ID has no side letter.
        ''' </summary>
        Public Shared Function Get_MirroredFeatureID(sFeatureID As String) As String
            If String.IsNullOrEmpty(sFeatureID) Then Return Nothing
            Dim Parts As String() = sFeatureID.Split("_"c)
            For p As Integer = Parts.Length - 1 To 0 Step -1
                Select Case Parts(p)
                    Case "L" : Parts(p) = "R" : Return String.Join("_", Parts)
                    Case "R" : Parts(p) = "L" : Return String.Join("_", Parts)
                End Select
            Next
            Return Nothing
        End Function

        ''' <summary>The measured items of the list (see ClsCSVFeature.IsMeasuredFeature); they also become AllMeasuredFeatures.</summary>
        Public Function FilterTheMeasuredFeatures(Items As ICSVFeatures) As ICSVFeatures
            Dim Measured As New ICSVFeatures(Items.Where(Function(x) x.IsMeasuredFeature))
            AllMeasuredFeatures = New ICSVFeatures(Measured)
            Return Measured
        End Function
#End Region

#Region "Checks"
        ''' <summary>
        ''' True when every operation read is complete. The operations left out while reading (see
        ''' IncompleteOPRCommands and MissingReferenceFeaturesInOPRCommands) are traced.
        ''' </summary>
        Public Function Verify_ThatAllOPRAreDefinedCompletely(Optional _Progress As IProgress(Of ClsStatusBarInfo) = Nothing,
                                                              Optional _CancellationToken As CancellationToken = Nothing) As Boolean
            Dim Incomplete As List(Of CSV_OPR) = IncompleteOPRCommands.Concat(MissingReferenceFeaturesInOPRCommands).ToList()
            Dim iLastPercent As Integer = -1
            For i As Integer = 1 To Incomplete.Count
                _CancellationToken.ThrowIfCancellationRequested()
                Dim OPR = Incomplete(i - 1)
                Trace.WriteLine($"{OPR.CSVFileName}({OPR.LineNumberInCSVFile}): operation {OPR.Name} is incomplete: {OPR.CSVInputLine}")
                ReportStep(Sub(p, m) ReportToProgress(_Progress, p, m), iLastPercent, i, Incomplete.Count, "Verifying the operations")
            Next
            Return Incomplete.Count = 0
        End Function

        ''' <summary>
        ''' Checks the features and operations read and fills the lists of the checks
        ''' (IncompleteMSTCommands, MissingReferenceFeatures, DimensionCommandsWithUnsupportedERules
        ''' and, when the program's commands are given, FeaturesThatExistsAlreadyInPP). True when
        ''' every list, the incomplete operations included, is empty.
        ''' </summary>
        Public Function Verify_All(_Cmds As Commands, _Operation As ENUM_OPERATION,
                                   Optional _Progress As IProgress(Of ClsStatusBarInfo) = Nothing,
                                   Optional _CancellationToken As CancellationToken = Nothing) As Boolean
            IncompleteMSTCommands.Clear()
            MissingReferenceFeatures.Clear()
            DimensionCommandsWithUnsupportedERules.Clear()
            FeaturesThatExistsAlreadyInPP.Clear()
            Dim Features As List(Of ClsCSVFeature) = FeaturesDictionary.Values.ToList()
            Dim iLastPercent As Integer = -1
            For i As Integer = 1 To Features.Count
                _CancellationToken.ThrowIfCancellationRequested()
                Dim Feature = Features(i - 1)
                If Feature.MST IsNot Nothing AndAlso Feature.MST.ParamPairs.Any(Function(x) String.IsNullOrEmpty(x.ParamValue)) Then IncompleteMSTCommands.Add(Feature)
                Feature.MissingReferenceFeatures.Clear()
                For Each sRef In {Feature.GetTELRILIN_MEASURE_REF(), Feature.TELRILIN_ZZ}
                    If Not String.IsNullOrEmpty(sRef) AndAlso Not FeaturesDictionary.ContainsKey(sRef) Then Feature.MissingReferenceFeatures.Add(sRef)
                Next
                If Feature.MissingReferenceFeatures.Count > 0 Then MissingReferenceFeatures.Add(Feature)
                If _Cmds IsNot Nothing Then
                    Feature.IsAlreadyPresentInPP = _Cmds.Item(Feature.FeatureLabel.Label_S) IsNot Nothing
                    If Feature.IsAlreadyPresentInPP Then FeaturesThatExistsAlreadyInPP.Add(Feature)
                End If
                ReportStep(Sub(p, m) ReportToProgress(_Progress, p, m), iLastPercent, i, Features.Count, "Verifying the features")
            Next
            For Each OPR In AllCSVFeaturesAndOperations.OfType(Of CSV_OPR)()
                If OPR.CSVFeature?.TG IsNot Nothing AndAlso OPR.CSVFeature.TG.TolItems.Any(Function(t) t.OutputFlag = "1" AndAlso Not SupportedERuleTypes.Contains(t.Type)) Then
                    DimensionCommandsWithUnsupportedERules.Add(OPR)
                End If
            Next
            Return IncompleteMSTCommands.Count = 0 AndAlso MissingReferenceFeatures.Count = 0 AndAlso DimensionCommandsWithUnsupportedERules.Count = 0 AndAlso
                   FeaturesThatExistsAlreadyInPP.Count = 0 AndAlso IncompleteOPRCommands.Count = 0 AndAlso MissingReferenceFeaturesInOPRCommands.Count = 0
        End Function

        ''' <summary>Tolerance types a key dimension is written for: 10, 11, 12 (X, Y, Z), 2 (angle), 4 (diameter or width), 13 (length).</summary>
        Public Shared ReadOnly SupportedERuleTypes As String() = {"10", "11", "12", "2", "4", "13"}

        ''' <summary>
        ''' True when the program has the distance dimension of the operation (a command of the
        ''' operation's name); its ID goes into the operation's UidCollection.
        ''' </summary>
        Public Shared Function Verify_IfCorrectDistanceCommandsExistsInPP(_Cmds As Commands, OPR As CSV_OPR) As Boolean
            If _Cmds Is Nothing OrElse OPR Is Nothing Then Return False
            OPR.UidCollection.Clear()
            Dim Cmd As Command = _Cmds.Item(OPR.Name)
            If Cmd Is Nothing Then Return False
            OPR.UidCollection.Add(New ClsUID(Cmd, _Cmds))
            Return True
        End Function
#End Region

    End Class

    ''' <summary>The kind of file the features were read from.</summary>
    Public Class ClsCSVFileType
        Public Property InspectionFileType As ENUM_CSVFILE_TYPE
    End Class

End Namespace
