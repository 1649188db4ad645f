Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading
Imports Common.BasisKlassen
Imports Common.CommonEnumerations

Namespace Common.ProcessINSFile.ProcessINSFile

    ''' <summary>
    ''' The features and operations read from one or more CSV feature files, and their execution
    ''' order.
    '''
    ''' A CSV feature file holds one record per line; fields are separated by commas and trimmed,
    ''' blank lines are skipped, empty fields at the end of a line may be left out:
    '''   free text before the first record      the file header, kept in CSVFileHeader
    '''   VER,format,version,program,version     the writer of the file
    '''   SET,name,rows                          the features after it belong to this set
    '''   type,name,X,Y,Z,I,J,K,I1,J1,K1,I2,J2,K2,Var1,Var2,Layer,Thick,Attr1,Orient,RoleName,MST,TXT,TG
    '''                                          a feature row; type PT, PLN, SEC, CIR, SLT, HEX, SPH, CYL
    '''                                          or CON; X to K are numbers, and so are the other vector
    '''                                          and size fields where given; MST, TXT and TG name
    '''                                          definitions of the same file
    '''   OPR,name,type,n,feature 1,...,feature n             an operation over n features, or with
    '''   OPR,name,type,n,role 1,feature 1,...,role n,feature n   the role of each feature; the
    '''                                          feature row of the operation's own name is its CSVFeature
    '''   TOL,name,type,lower,upper,output flag  a tolerance; the flag is 0 (default) or 1
    '''   TG,name,tolerance name,...             a tolerance group
    '''   TXT,name,comment line,...
    '''   MST,name,parameter,value,...           strategy parameters; the MST of a feature takes the
    '''                                          feature's measuring principle as its strategy
    '''   ALG,name,type,reference system,number of reference features,iterations,terminating condition
    '''                                          an iterative alignment
    '''   RFT,alignment name,feature,parameter,...   a reference feature of the alignment; the first
    '''                                          parameter is the direction it aligns (X, Y or Z)
    ''' A line that breaks these rules, or a name that refers to nothing, is reported in
    ''' StatusCSVImport and in the trace, and its record is left out. A feature name read twice is
    ''' also kept in DuplicateFeaturesDictionary; an operation left out for a missing feature or
    ''' feature row is kept in MissingReferenceFeaturesInOPRCommands or IncompleteOPRCommands.
    '''
    ''' An IPP-formatted file (a BMW IPP file) names its fields in its first line, separated by ";"
    ''' or by "," (whichever the first line uses), among them IPE.Name, IPE.Type, IPE.Origin.X/Y/Z,
    ''' IPE.MainAxis.X/Y/Z, IPE.AdditionalAxis.1/2/3, IPE.Characteristic.n, IPE.Comment.Text, the
    ''' tolerances TolAxisPosX.LowerToleranceValue and so on, and QC.GeoObjectDetail. Each further line is a
    ''' feature of ImportType BMWIPP whose ImportDictionary holds the line's values under those
    ''' names; name, position (X, Y, Z), vector (I, J, K) and additional axis (I1, J1, K1) come from
    ''' the IPE fields and are checked as those of a feature row, and the feature type is the element
    ''' type IPE.Type as the file gives it (KPT, KRE, ABS …). The diameter D (Var1) of a hole KRE or slot
    ''' LLO/RLO is IPE.Characteristic.1, the length L (Var2) of a slot IPE.Characteristic.2.
    ''' EinlesenBMWCSV keeps the names read twice.
    ''' </summary>
    Partial Public Class ClsCSVFeatures

        ''' <summary>Fields of a feature row.</summary>
        Private Enum COL
            Type
            Name
            X
            Y
            Z
            I
            J
            K
            I1
            J1
            K1
            I2
            J2
            K2
            Var1
            Var2
            Layer
            Thick
            Attr1
            Orient
            RoleName
            MST
            TXT
            TG
        End Enum

        Private Shared ReadOnly FeatureTypes As String() = {"PT", "PLN", "SEC", "CIR", "SLT", "HEX", "SPH", "CYL", "CON"}
        Private Shared ReadOnly NumberColumns As COL() = {COL.X, COL.Y, COL.Z, COL.I, COL.J, COL.K, COL.I1, COL.J1, COL.K1, COL.I2, COL.J2, COL.K2, COL.Var1, COL.Var2, COL.Thick}
        ''' <summary>Largest distance, in mm, of a point that lies in its section-cut plane.</summary>
        Public Const MaxDistanceToSectionCutPlane As Double = 0.01

        Public Property CSVSettings As oCSVSettings
        Public Property Operation As ENUM_OPERATION
        Public Property LastCSVFileDir As String
        Public Property CSVFileHeader As New ClsCSVFileHeader
        ''' <summary>Features and operations in the order of their lines, file after file.</summary>
        Public Property AllCSVFeaturesAndOperations As New ICSVFeatures
        Public Property FeaturesDictionary As New Dictionary(Of String, ClsCSVFeature)
        Public Property StatusCSVImport As New List(Of ClsStatusFeature)
        ''' <summary>Filled by Create_TheExecutionOrderedLists.</summary>
        Public Property AllCSVFeaturesAndOperationsInExecutionOrder As New ICSVFeatures
        ''' <summary>Planes that belong to no operation, by name; filled by Create_TheExecutionOrderedLists.</summary>
        Public Property PlaneFeatureDictionary As New Dictionary(Of String, ClsCSVFeature)
        ''' <summary>When set, Create_TheExecutionOrderedLists writes the distances of the points of each operation to its section-cut plane here.</summary>
        Public Property StreamWriter_DistancesToSectionCutPlanes As StreamWriter

#Region "Einlesen"
        ''' <summary>
        ''' Reads a CSV feature file into _CSVFeatures, reporting the percentage read as progress
        ''' 10000 + percent. Returns False when a line was reported or the worker was cancelled.
        ''' </summary>
        Public Function Einlesen_CSVDatei(sCSVFile As String, _CSVFeatures As ClsCSVFeatures, _CSVSettings As oCSVSettings, _Operation As ENUM_OPERATION,
                                          _AsyncWorker As BackgroundWorker, _e As DoWorkEventArgs) As Boolean
            Return Einlesen(sCSVFile, _CSVFeatures, _CSVSettings, _Operation,
                            Sub(iPercent, sMessage) ReportToWorker(_AsyncWorker, 10000, iPercent, sMessage),
                            Function() IsWorkerCancelled(_AsyncWorker, _e))
        End Function

        ''' <summary>
        ''' Reads a CSV feature file into _CSVFeatures, reporting the percentage read as Value.
        ''' Returns False when a line was reported; a cancellation throws.
        ''' </summary>
        Public Function Einlesen_CSVDatei(sCSVFile As String, _CSVFeatures As ClsCSVFeatures, _CSVSettings As oCSVSettings, _Operation As ENUM_OPERATION,
                                          Optional _Progress As IProgress(Of ClsStatusBarInfo) = Nothing,
                                          Optional _CancellationToken As CancellationToken = Nothing) As Boolean
            Return Einlesen(sCSVFile, _CSVFeatures, _CSVSettings, _Operation,
                            Sub(iPercent, sMessage) ReportToProgress(_Progress, iPercent, sMessage),
                            Function()
                                _CancellationToken.ThrowIfCancellationRequested()
                                Return False
                            End Function)
        End Function

        Private Shared Function Einlesen(sCSVFile As String, Target As ClsCSVFeatures, _CSVSettings As oCSVSettings, _Operation As ENUM_OPERATION,
                                         Report As Action(Of Integer, String), IsCancelled As Func(Of Boolean)) As Boolean
            Target.CSVSettings = _CSVSettings
            Target.Operation = _Operation
            Dim FI As New FileInfo(sCSVFile)
            Dim Lines As String()
            If _Operation = ENUM_OPERATION.CreateFeaturePPFromImportFile AndAlso Target.ImportLinesFromCSVFileList IsNot Nothing Then
                ' The lines of the import file kept in the program's comment stand for the file.
                Lines = Target.ImportLinesFromCSVFileList.ToArray()
            Else
                ' Without a byte order mark the file is read in the system's code page.
                Lines = File.ReadAllLines(FI.FullName, System.Text.Encoding.Default)
            End If
            Return ReadLines(FI, Lines, Target, Report, IsCancelled)
        End Function

        ''' <summary>Reads the lines as the content of the file FI into Target; False when a line was reported or the reading was cancelled.</summary>
        Private Shared Function ReadLines(FI As FileInfo, Lines As IList(Of String), Target As ClsCSVFeatures,
                                          Report As Action(Of Integer, String), IsCancelled As Func(Of Boolean)) As Boolean
            If Not Target.CSVFileNames.Contains(FI.FullName) Then Target.CSVFileNames = Target.CSVFileNames.Concat({FI.FullName}).ToArray()
            Dim Reader As New CSVFileReader(Target, FI.FullName)
            Dim iLastPercent As Integer = -1
            For iLine As Integer = 1 To Lines.Count
                If IsCancelled() Then Return False
                Reader.ReadLine(iLine, Lines(iLine - 1))
                ReportStep(Report, iLastPercent, iLine, Lines.Count, $"Reading {FI.Name}")
            Next
            Reader.Resolve()
            Return Reader.ErrorCount = 0
        End Function
#End Region

#Region "Execution order"
        ''' <summary>Orders the features and operations read, reporting progress 20000 + percent.</summary>
        Public Sub Create_TheExecutionOrderedLists(_AsyncWorker As BackgroundWorker, _e As DoWorkEventArgs)
            Create_ExecutionOrder(Sub(iPercent, sMessage) ReportToWorker(_AsyncWorker, 20000, iPercent, sMessage),
                                  Function() IsWorkerCancelled(_AsyncWorker, _e))
        End Sub

        Public Sub Create_TheExecutionOrderedLists(Optional _CancellationToken As CancellationToken = Nothing, Optional _Progress As IProgress(Of ClsStatusBarInfo) = Nothing)
            Create_ExecutionOrder(Sub(iPercent, sMessage) ReportToProgress(_Progress, iPercent, sMessage),
                                  Function()
                                      _CancellationToken.ThrowIfCancellationRequested()
                                      Return False
                                  End Function)
        End Sub

        ''' <summary>
        ''' Links each feature to the plane its Orient names and to the ZZ features that refer to
        ''' it (TELRILIN_ZZ), then lists the features and operations in file order: a feature of an
        ''' operation goes with the operation, and a plane outside any operation goes to
        ''' PlaneFeatureDictionary instead.
        ''' </summary>
        Private Sub Create_ExecutionOrder(Report As Action(Of Integer, String), IsCancelled As Func(Of Boolean))
            AllCSVFeaturesAndOperationsInExecutionOrder.Clear()
            PlaneFeatureDictionary.Clear()
            For Each Feature In FeaturesDictionary.Values
                Feature.ReferencedZZCSVFeatures.Clear()
            Next
            For Each Feature In FeaturesDictionary.Values
                Dim Plane As ClsCSVFeature = Nothing
                If Not String.IsNullOrEmpty(Feature.Orient) AndAlso FeaturesDictionary.TryGetValue(Feature.Orient, Plane) AndAlso String.Equals(Plane.CSVFeatureType, "PLN") Then
                    Feature.SectionCutPlane = Plane
                End If
                Dim Referenced As ClsCSVFeature = Nothing
                If Not String.IsNullOrEmpty(Feature.TELRILIN_ZZ) AndAlso FeaturesDictionary.TryGetValue(Feature.TELRILIN_ZZ, Referenced) Then
                    Referenced.ReferencedZZCSVFeatures.Add(Feature)
                End If
            Next
            Dim FeaturesInOperations As New HashSet(Of ClsCSVFeature)
            For Each OPR In AllCSVFeaturesAndOperations.OfType(Of CSV_OPR)()
                FeaturesInOperations.Add(OPR.CSVFeature)
                FeaturesInOperations.UnionWith(OPR.FeatureInExecutionOrder)
            Next
            Dim iLastPercent As Integer = -1
            For iItem As Integer = 1 To AllCSVFeaturesAndOperations.Count
                If IsCancelled() Then Return
                ReportStep(Report, iLastPercent, iItem, AllCSVFeaturesAndOperations.Count, "Creating the execution order")
                Dim Item As ICSVFeature = AllCSVFeaturesAndOperations(iItem - 1)
                Dim Feature As ClsCSVFeature = TryCast(Item, ClsCSVFeature)
                If Feature IsNot Nothing Then
                    If FeaturesInOperations.Contains(Feature) Then Continue For
                    If String.Equals(Feature.CSVFeatureType, "PLN") Then
                        PlaneFeatureDictionary(Feature.CSVFeatureName) = Feature
                        Continue For
                    End If
                End If
                Dim OPR As CSV_OPR = TryCast(Item, CSV_OPR)
                If OPR IsNot Nothing AndAlso OPR.CSVFeature.SectionCutPlane IsNot Nothing AndAlso StreamWriter_DistancesToSectionCutPlanes IsNot Nothing Then
                    Verify_ThatAllPointsLayInSectionCutPlane(OPR.CSVFeature.SectionCutPlane, OPR.FeatureInExecutionOrder, StreamWriter_DistancesToSectionCutPlanes)
                End If
                AllCSVFeaturesAndOperationsInExecutionOrder.Add(Item)
            Next
        End Sub

        ''' <summary>
        ''' Writes "plane;point;distance" for each point and tells whether every point lies within
        ''' MaxDistanceToSectionCutPlane of the plane. Writer may be Nothing.
        ''' </summary>
        Public Function Verify_ThatAllPointsLayInSectionCutPlane(Plane As ClsCSVFeature, Points As List(Of ClsCSVFeature), Writer As StreamWriter) As Boolean
            Dim N As Double() = {CDbl(Plane.I), CDbl(Plane.J), CDbl(Plane.K)}
            Dim dLength As Double = System.Math.Sqrt(N(0) * N(0) + N(1) * N(1) + N(2) * N(2))
            Dim bAllInPlane As Boolean = True
            For Each Point In Points
                Dim dDistance As Double = ((CDbl(Point.X) - CDbl(Plane.X)) * N(0) + (CDbl(Point.Y) - CDbl(Plane.Y)) * N(1) + (CDbl(Point.Z) - CDbl(Plane.Z)) * N(2)) / dLength
                If System.Math.Abs(dDistance) > MaxDistanceToSectionCutPlane Then bAllInPlane = False
                Writer?.WriteLine($"{Plane.CSVFeatureName};{Point.CSVFeatureName};{dDistance:F3}")
            Next
            Return bAllInPlane
        End Function

        ''' <summary>The image of the feature type, from the application's Images folder.</summary>
        Public Sub FindPCDTypeAndAssignAssociatedImage(Feature As ClsCSVFeature)
            Feature.PCDFeatureBitmapSourceUri = New Uri($"pack://application:,,,/Images/{Feature.CSVFeatureType}.png")
        End Sub
#End Region

#Region "Progress"
        Private Shared Sub ReportStep(Report As Action(Of Integer, String), ByRef iLastPercent As Integer, i As Integer, iMax As Integer, sMessage As String)
            Dim iPercent As Integer = i * 100 \ iMax
            If iPercent = iLastPercent Then Return
            iLastPercent = iPercent
            Report(iPercent, sMessage)
        End Sub

        ''' <summary>Reports iOffset + iPercent; the offset tells the receiver which phase the percentage belongs to.</summary>
        Private Shared Sub ReportToWorker(Worker As BackgroundWorker, iOffset As Integer, iPercent As Integer, sMessage As String)
            If Worker IsNot Nothing AndAlso Worker.WorkerReportsProgress Then
                Worker.ReportProgress(iOffset + iPercent, New ClsStatusBarInfo(100) With {.Message = sMessage, .Value = iPercent})
            End If
        End Sub

        Private Shared Function IsWorkerCancelled(Worker As BackgroundWorker, e As DoWorkEventArgs) As Boolean
            If Worker Is Nothing OrElse Not Worker.CancellationPending Then Return False
            If e IsNot Nothing Then e.Cancel = True
            Return True
        End Function

        Private Shared Sub ReportToProgress(Progress As IProgress(Of ClsStatusBarInfo), iPercent As Integer, sMessage As String)
            If Progress IsNot Nothing Then Progress.Report(New ClsStatusBarInfo(100) With {.Message = sMessage, .Value = iPercent})
        End Sub
#End Region

        ''' <summary>Reads the lines of one file and, at its end, resolves the names they refer to.</summary>
        Private Class CSVFileReader
            Private ReadOnly Target As ClsCSVFeatures
            Private ReadOnly FileName As String
            ''' <summary>TOL, TG, TXT and MST lines by "keyword,name".</summary>
            Private ReadOnly Definitions As New Dictionary(Of String, String())
            Private ReadOnly DefinitionLines As New Dictionary(Of String, Integer)
            Private ReadOnly Alignments As New Dictionary(Of String, CSV_ALG)
            Private ReadOnly FeatureRows As New List(Of KeyValuePair(Of ClsCSVFeature, String()))
            Private ReadOnly Operations As New List(Of KeyValuePair(Of CSV_OPR, String()))
            Private CurrentSet As CSV_SET
            Private IsHeader As Boolean = True
            ''' <summary>The field names of an IPP-formatted file, from its first line; Nothing for a file of records.</summary>
            Private IppFieldNames As String()
            Private IppSeparator As Char
            Friend ErrorCount As Integer

            Friend Sub New(_Target As ClsCSVFeatures, _FileName As String)
                Target = _Target
                FileName = _FileName
            End Sub

            Friend Sub ReadLine(iLine As Integer, sLine As String)
                If String.IsNullOrWhiteSpace(sLine) Then Return
                If iLine = 1 AndAlso sLine.Contains("IPE.Name") Then
                    IppSeparator = If(sLine.Contains(";"), ";"c, ","c)
                    IppFieldNames = sLine.Split(IppSeparator).Select(Function(x) x.Trim()).ToArray()
                    Target.EinlesenBMWCSV = If(Target.EinlesenBMWCSV, New ClsEinlesenBMWCSV)
                    Return
                End If
                If IppFieldNames IsNot Nothing Then
                    ReadIppFeature(iLine, sLine)
                    Return
                End If
                Dim F As String() = sLine.Split(","c).Select(Function(x) x.Trim()).Reverse().SkipWhile(Function(x) x.Length = 0).Reverse().ToArray()
                Dim sKey As String = Field(F, 0).ToUpperInvariant()
                Dim IsFeatureRow As Boolean = FeatureTypes.Contains(sKey)
                If Not IsFeatureRow AndAlso Not {"VER", "SET", "OPR", "TOL", "TG", "TXT", "MST", "ALG", "RFT"}.Contains(sKey) Then
                    If IsHeader Then
                        Target.CSVFileHeader.Add(sLine)
                    Else
                        ReportError(iLine, sLine, Field(F, 1), $"Unknown record ""{Field(F, 0)}""")
                    End If
                    Return
                End If
                IsHeader = False
                If IsFeatureRow Then
                    ReadFeature(iLine, sLine, F, sKey)
                    Return
                End If
                Select Case sKey
                    Case "VER"
                        Target.CSVFileHeader.FileFormat = CInt(Val(Field(F, 1)))
                    Case "SET"
                        CurrentSet = New CSV_SET With {.Name = Field(F, 1)}
                    Case "OPR"
                        ReadOperation(iLine, sLine, F)
                    Case "TOL", "TG", "TXT", "MST"
                        ReadDefinition(iLine, sLine, F, sKey)
                    Case "ALG"
                        ReadAlignment(iLine, sLine, F)
                    Case "RFT"
                        ReadReferenceFeature(iLine, sLine, F)
                End Select
            End Sub

            ''' <summary>The feature of the row, added to the features read; Nothing when the row is reported.</summary>
            Private Function ReadFeature(iLine As Integer, sLine As String, F As String(), sType As String) As ClsCSVFeature
                Dim sName As String = Field(F, COL.Name)
                If F.Length <= COL.K OrElse sName.Length = 0 Then
                    ReportError(iLine, sLine, sName, "A feature row needs type, name, X, Y, Z, I, J and K")
                    Return Nothing
                End If
                For Each Column In NumberColumns
                    Dim d As Double
                    Dim sValue As String = Field(F, Column)
                    If (sValue.Length > 0 OrElse Column <= COL.K) AndAlso Not Double.TryParse(sValue, NumberStyles.Float, CultureInfo.CurrentCulture, d) Then
                        ReportError(iLine, sLine, sName, $"{Column} ""{sValue}"" is no number")
                        Return Nothing
                    End If
                Next
                If Target.FeaturesDictionary.ContainsKey(sName) Then
                    ReportError(iLine, sLine, sName, $"The feature {sName} exists more than once")
                    If Not Target.DuplicateFeaturesDictionary.ContainsKey(sName) Then
                        Target.DuplicateFeaturesDictionary.Add(sName, New ClsCSVFeature With {.CSVFeatureName = sName, .CSVFullFileName = FileName, .LineNumberInCSVFile = iLine, .CSVInputLine = sLine})
                    End If
                    Target.EinlesenBMWCSV?.DuplicateFeaturesList.Add(Target.DuplicateFeaturesDictionary(sName))
                    Return Nothing
                End If
                Dim Feature As New ClsCSVFeature With {
                    .CSVFeatureType = sType, .CSVFeatureName = sName,
                    .X = F(COL.X), .Y = F(COL.Y), .Z = F(COL.Z),
                    .I = F(COL.I), .J = F(COL.J), .K = F(COL.K), .IUnflipped = F(COL.I), .JUnflipped = F(COL.J), .KUnflipped = F(COL.K),
                    .I1 = Field(F, COL.I1), .J1 = Field(F, COL.J1), .K1 = Field(F, COL.K1),
                    .I2 = Field(F, COL.I2), .J2 = Field(F, COL.J2), .K2 = Field(F, COL.K2),
                    .Var1 = Field(F, COL.Var1), .Var2 = Field(F, COL.Var2), .Thick = Field(F, COL.Thick), .Attr1 = Field(F, COL.Attr1),
                    .Orient = Field(F, COL.Orient), .RoleName = Field(F, COL.RoleName), .Layer = Field(F, COL.Layer),
                    .CSVFullFileName = FileName, .LineNumberInCSVFile = iLine, .CSVInputLine = sLine,
                    .Parent = Target, .ParentCSV_SET = CurrentSet, .CSVSettings = Target.CSVSettings, .Operation = Target.Operation}
                Feature.CSVInputLines.Add(sLine)
                For Each Column As COL In [Enum].GetValues(GetType(COL))
                    Feature.ImportDictionary(Column.ToString()) = Field(F, Column)
                Next
                Target.FeaturesDictionary.Add(sName, Feature)
                Target.AllCSVFeaturesAndOperations.Add(Feature)
                FeatureRows.Add(New KeyValuePair(Of ClsCSVFeature, String())(Feature, F))
                Return Feature
            End Function

            ''' <summary>A line of an IPP-formatted file: the feature row its IPE fields give, with the line's values under the field names.</summary>
            Private Sub ReadIppFeature(iLine As Integer, sLine As String)
                Dim Values As String() = sLine.Split(IppSeparator).Select(Function(x) x.Trim()).ToArray()
                Dim Fields As New Dictionary(Of String, String)
                For c As Integer = 0 To IppFieldNames.Length - 1
                    Fields(IppFieldNames(c)) = Field(Values, c)
                Next
                Dim F As String() = {"IPE.Type", "IPE.Name", "IPE.Origin.X", "IPE.Origin.Y", "IPE.Origin.Z", "IPE.MainAxis.X", "IPE.MainAxis.Y", "IPE.MainAxis.Z",
                                     "IPE.AdditionalAxis.1", "IPE.AdditionalAxis.2", "IPE.AdditionalAxis.3"}.Select(Function(k) If(Fields.ContainsKey(k), Fields(k), String.Empty)).ToArray()
                Dim Feature As ClsCSVFeature = ReadFeature(iLine, sLine, F, F(COL.Type))
                If Feature Is Nothing Then Return
                Feature.ImportDictionary = Fields
                Feature.ImportType = ENUM_IMPORT_FROM.BMWIPP
                If {"KRE", "LLO", "RLO"}.Contains(Feature.CSVFeatureType) Then Feature.Var1 = Feature.Get_ValueFromDictionaryIfKeyExist("IPE.Characteristic.1")
                If {"LLO", "RLO"}.Contains(Feature.CSVFeatureType) Then Feature.Var2 = Feature.Get_ValueFromDictionaryIfKeyExist("IPE.Characteristic.2")
            End Sub

            Private Sub ReadOperation(iLine As Integer, sLine As String, F As String())
                Dim iCount As Integer
                Dim References As String() = F.Skip(4).ToArray()
                If Field(F, 1).Length = 0 OrElse Field(F, 2).Length = 0 OrElse Not Integer.TryParse(Field(F, 3), iCount) OrElse iCount < 1 Then
                    ReportError(iLine, sLine, Field(F, 1), "An operation needs name, type and the number of its features")
                ElseIf References.Length <> iCount AndAlso References.Length <> 2 * iCount Then
                    ReportError(iLine, sLine, F(1), $"The operation names {References.Length} fields for {iCount} features")
                Else
                    Dim OPR As New CSV_OPR With {.Name = F(1), .OperationType = F(2), .CSVFullFileName = FileName, .LineNumberInCSVFile = iLine, .CSVInputLine = sLine,
                                                 .CSVFeatures = Target, .Operation = Target.Operation}
                    Target.AllCSVFeaturesAndOperations.Add(OPR)
                    ' Kept as role, feature pairs; without roles each role is empty.
                    If References.Length = iCount Then References = References.SelectMany(Function(x) {"", x}).ToArray()
                    Operations.Add(New KeyValuePair(Of CSV_OPR, String())(OPR, References))
                End If
            End Sub

            Private Sub ReadDefinition(iLine As Integer, sLine As String, F As String(), sKey As String)
                Dim sName As String = Field(F, 1)
                Dim d As Double
                If sName.Length = 0 Then
                    ReportError(iLine, sLine, sName, $"A {sKey} line needs a name")
                ElseIf sKey = "TOL" AndAlso (Field(F, 2).Length = 0 OrElse Not Double.TryParse(Field(F, 3), NumberStyles.Float, CultureInfo.CurrentCulture, d) OrElse
                                              Not Double.TryParse(Field(F, 4), NumberStyles.Float, CultureInfo.CurrentCulture, d) OrElse Not {"", "0", "1"}.Contains(Field(F, 5))) Then
                    ReportError(iLine, sLine, sName, "A tolerance needs type, lower and upper limit, and an output flag of 0 or 1")
                ElseIf sKey = "MST" AndAlso F.Length Mod 2 <> 0 Then
                    ReportError(iLine, sLine, sName, "Strategy parameters come in pairs of name and value")
                ElseIf Definitions.ContainsKey(sKey & "," & sName) Then
                    ReportError(iLine, sLine, sName, $"{sKey} {sName} is defined more than once")
                Else
                    Definitions.Add(sKey & "," & sName, F)
                    DefinitionLines.Add(sKey & "," & sName, iLine)
                End If
            End Sub

            Private Sub ReadAlignment(iLine As Integer, sLine As String, F As String())
                Dim sName As String = Field(F, 1)
                If sName.Length = 0 Then
                    ReportError(iLine, sLine, sName, "An ALG line needs a name")
                ElseIf Alignments.ContainsKey(sName) Then
                    ReportError(iLine, sLine, sName, $"ALG {sName} is defined more than once")
                Else
                    Dim ALG As New CSV_ALG With {.Name = sName, .Type = Field(F, 2), .ReferenceSystenName = Field(F, 3), .NumberOfReferenceFeatures = Field(F, 4),
                                                 .NumberOfIterations = Field(F, 5), .TerminatingConditions = Field(F, 6), .CSVInputLine = sLine, .LineNumberInCSVFile = iLine}
                    Alignments.Add(sName, ALG)
                    Target.allALGCommands.Add(ALG)
                End If
            End Sub

            Private Sub ReadReferenceFeature(iLine As Integer, sLine As String, F As String())
                Dim ALG As CSV_ALG = Nothing
                If Field(F, 2).Length = 0 Then
                    ReportError(iLine, sLine, Field(F, 1), "An RFT line needs the alignment and the feature")
                ElseIf Not Alignments.TryGetValue(Field(F, 1), ALG) Then
                    ReportError(iLine, sLine, Field(F, 1), $"The RFT line names no ALG line before it")
                Else
                    ALG.RFTFeatureCommandList.Add(New CSV_RFT With {.ReferenceFeature = F(2), .Parameters = F.Skip(3).ToList(), .CSVInputLine = sLine})
                End If
            End Sub

            ''' <summary>
            ''' Gives each feature its own MST, TXT and TG objects built from the definitions it names,
            ''' and each operation its features; an operation with a missing feature is left out.
            ''' </summary>
            Friend Sub Resolve()
                For Each Row In FeatureRows
                    Dim Feature As ClsCSVFeature = Row.Key
                    Dim D As String() = Definition(Feature, "MST", Field(Row.Value, COL.MST))
                    If D IsNot Nothing Then
                        Feature.MST = New oCSV_MST With {.MSTName = D(1), .StrategyName = Feature.GetOriginalMessStrategyName(), .IndexOfLineInCSVFile = DefinitionLines("MST," & D(1))}
                        For p As Integer = 2 To D.Length - 2 Step 2
                            Feature.MST.ParamPairs.Add(New oParamPair(D(p), D(p + 1)))
                        Next
                    End If
                    D = Definition(Feature, "TXT", Field(Row.Value, COL.TXT))
                    If D IsNot Nothing Then
                        Feature.TXT = New CSV_TXT With {.Name = D(1)}
                        Feature.TXT.Items.AddRange(D.Skip(2))
                    End If
                    D = Definition(Feature, "TG", Field(Row.Value, COL.TG))
                    If D IsNot Nothing Then
                        Feature.TG = New CSV_TG With {.Name = D(1)}
                        For Each sTolName In D.Skip(2)
                            Dim T As String() = Definition(Feature, "TOL", sTolName)
                            If T Is Nothing Then Continue For
                            Dim Tol As New CSV_TOL With {.Name = T(1), .Type = T(2), .Lower = T(3), .Upper = T(4), .OutputFlag = If(Field(T, 5).Length = 0, "0", T(5)), .AxisLetter = AxisLetter(T(2), T(1))}
                            Feature.TG.TolItems.Add(Tol)
                            If Feature.TOL Is Nothing Then Feature.TOL = Tol
                            If Tol.OutputFlag = "1" Then SetOutputFlag(Feature.OutputFlags, Tol.Type)
                        Next
                    End If
                Next
                For Each Entry In Operations
                    Dim OPR As CSV_OPR = Entry.Key
                    Dim References As String() = Entry.Value
                    Dim IsComplete As Boolean = Target.FeaturesDictionary.TryGetValue(OPR.Name, OPR.CSVFeature)
                    If Not IsComplete Then
                        ReportError(OPR.LineNumberInCSVFile, OPR.CSVInputLine, OPR.Name, $"The operation {OPR.Name} has no feature row of its name")
                    End If
                    For r As Integer = 0 To References.Length - 2 Step 2
                        Dim sFeatureName As String = References(r + 1)
                        OPR.Features.Add(sFeatureName)
                        Dim Feature As ClsCSVFeature = Nothing
                        If Not Target.FeaturesDictionary.TryGetValue(sFeatureName, Feature) Then
                            ReportError(OPR.LineNumberInCSVFile, OPR.CSVInputLine, OPR.Name, $"The feature {sFeatureName} of operation {OPR.Name} is not found")
                            OPR.MissingReferenceFeatures.Add(sFeatureName)
                            IsComplete = False
                            Continue For
                        End If
                        If References(r).Length > 0 Then Feature.RoleName = References(r)
                        OPR.FeatureInExecutionOrder.Add(Feature)
                        OPR.Pairs.Add(New oPair With {.RoleName = Feature.RoleName, .FeatureName = sFeatureName, .CSVFeature = Feature})
                    Next
                    If IsComplete Then
                        ' The features of a complete operation, and its own row, know it.
                        OPR.CSVFeature.OPR = OPR
                        OPR.FeatureInExecutionOrder.ForEach(Sub(x) x.OPR = OPR)
                    Else
                        Target.AllCSVFeaturesAndOperations.Remove(OPR)
                        If OPR.MissingReferenceFeatures.Count > 0 Then
                            Target.MissingReferenceFeaturesInOPRCommands.Add(OPR)
                        Else
                            Target.IncompleteOPRCommands.Add(OPR)
                        End If
                    End If
                Next
            End Sub

            ''' <summary>The fields of the named definition; Nothing, reported, when it is missing, and without report when no name is given.</summary>
            Private Function Definition(Feature As ClsCSVFeature, sKey As String, sName As String) As String()
                If String.IsNullOrEmpty(sName) Then Return Nothing
                Dim D As String() = Nothing
                If Not Definitions.TryGetValue(sKey & "," & sName, D) Then
                    ReportError(Feature.LineNumberInCSVFile, Feature.CSVInputLine, Feature.CSVFeatureName, $"{sKey} {sName} of feature {Feature.CSVFeatureName} is not defined")
                End If
                Return D
            End Function

            Private Sub ReportError(iLine As Integer, sLine As String, sName As String, sDescription As String)
                ErrorCount += 1
                Dim Feature As New ClsCSVFeature With {.CSVFeatureName = sName, .CSVFullFileName = FileName, .LineNumberInCSVFile = iLine, .CSVInputLine = sLine}
                Target.StatusCSVImport.Add(New ClsStatusFeature(Feature, ENUM_STATUS.Error, ENUM_STATUS_TYPE.SelectedFileDoesNotMatchGenericSpecifications, sDescription))
                Trace.WriteLine($"{Feature.CSVFileName}({iLine}): {sDescription}: {sLine}")
            End Sub

            Private Shared Function Field(F As String(), iIndex As Integer) As String
                Return If(iIndex < F.Length, F(iIndex), String.Empty)
            End Function

            ''' <summary>X, Y, Z for the types 10, 11, 12, A for angles (2), D for diameter or width (4), L for length (13); otherwise the end of the tolerance name after its last "_".</summary>
            Private Shared Function AxisLetter(sType As String, sTolName As String) As String
                Select Case sType
                    Case "10" : Return "X"
                    Case "11" : Return "Y"
                    Case "12" : Return "Z"
                    Case "2" : Return "A"
                    Case "4" : Return "D"
                    Case "13" : Return "L"
                    Case Else : Return sTolName.Substring(sTolName.LastIndexOf("_"c) + 1)
                End Select
            End Function

            ''' <summary>Marks the tolerance item of the type as key dimension: 10, 11, 12 are items 1 to 3, 4 is item 4 and 13 item 5.</summary>
            Private Shared Sub SetOutputFlag(Flags As ClsOutputFlags, sType As String)
                Select Case sType
                    Case "10" : Flags.Is_TolItem_1_ERuleDimension = True
                    Case "11" : Flags.Is_TolItem_2_ERuleDimension = True
                    Case "12" : Flags.Is_TolItem_3_ERuleDimension = True
                    Case "4" : Flags.Is_TolItem_4_ERuleDimension = True
                    Case "13" : Flags.Is_TolItem_5_ERuleDimension = True
                End Select
            End Sub
        End Class

    End Class

    ''' <summary>
    ''' The free text before the first record of a CSV file, line by line, and the format number of its VER record
    ''' ("VER,format,version,program,version"; 0 when the file has none).
    ''' </summary>
    Public Class ClsCSVFileHeader
        Inherits List(Of String)

        ''' <summary>The format the converter writes itself.</summary>
        Public Const CurrentFileFormat As Integer = 4

        Public Property FileFormat As Integer

        ''' <summary>The file was written in an older format than the converter writes, or has no VER record.</summary>
        Public ReadOnly Property LanromexIsOldAssembly As Boolean
            Get
                Return FileFormat < CurrentFileFormat
            End Get
        End Property
    End Class

End Namespace
