Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh

Namespace Common.ProcessINSFile.ProcessINSFile

    Partial Public Class ClsCSVFeatures

        ''' <summary>
        ''' Reads the elements of the I++ DMS inspection plan in _CSVFeatures.IppDmsPlan (read from
        ''' the file sFileName) into _CSVFeatures: one feature per element, in the order of the plan,
        ''' with the fields a CSV row would give it, the element (IppDmsFeature), the plan and the
        ''' import type INSPECT_FILE. The feature types:
        '''   point (surface, cut, curve, symmetric point)   PT
        '''   plane                                           PLN
        '''   round hole                                      CIR, Var1 the diameter
        '''   oblong / rectangular hole                      SLT, Var1 the width, Var2 the length,
        '''                                                   I1..K1 the main axis; Attr1 FLAT for a rectangle
        '''   other hole                                      CIR
        ''' X..Z are the origin, I..K the orientation (else the touch direction, else the main axis),
        ''' Thick the material thickness. Groups, distances and angles carry no geometry and get an
        ''' empty type. A geometric element of another kind (a line) is reported in StatusFeatures as
        ''' NotSupportedAsFeature and left out, as is a second element of a name (reported as
        ''' DifferentFeaturesWithSameName). Reports the element count read as Value of PGBMaximum.
        ''' Returns False when an element was reported or there is no plan.
        ''' </summary>
        Public Function Einlesen_FromIppDmsPlan(sFileName As String, _CSVFeatures As ClsCSVFeatures, _CSVSettings As oCSVSettings, _Operation As ENUM_OPERATION,
                                                Optional _Progress As IProgress(Of ClsStatusBarInfo) = Nothing) As Boolean
            _CSVFeatures.CSVSettings = _CSVSettings
            _CSVFeatures.Operation = _Operation
            Dim Plan As IPlan = _CSVFeatures.IppDmsPlan
            If Plan Is Nothing Then Return False
            Dim FI As New FileInfo(sFileName)
            If Not _CSVFeatures.CSVFileNames.Contains(FI.FullName) Then _CSVFeatures.CSVFileNames = _CSVFeatures.CSVFileNames.Concat({FI.FullName}).ToArray()

            Dim bAllRead As Boolean = True
            Dim iCount As Integer = Plan.IppDmsFeatureList.Count
            For iElement As Integer = 1 To iCount
                Dim IppFeature As IppDmsFeature = Plan.IppDmsFeatureList(iElement - 1)
                Dim sType As String = CSVFeatureTypeOfIPE(IppFeature.IPE)
                Dim Feature As ClsCSVFeature = ToCSVFeature(IppFeature, If(sType, String.Empty), iElement, FI.FullName, _CSVFeatures)
                Feature.IppDmsPlan = Plan

                If sType Is Nothing Then
                    _CSVFeatures.StatusFeatures.Add(New ClsStatusFeature(Feature, ENUM_STATUS.Error, ENUM_STATUS_TYPE.NotSupportedAsFeature, IppFeature.Type.Name))
                    bAllRead = False
                ElseIf _CSVFeatures.FeaturesDictionary.ContainsKey(Feature.CSVFeatureName) Then
                    _CSVFeatures.StatusFeatures.Add(New ClsStatusFeature(Feature, ENUM_STATUS.Error, ENUM_STATUS_TYPE.DifferentFeaturesWithSameName, $"The feature {Feature.CSVFeatureName} exists more than once"))
                    If Not _CSVFeatures.DuplicateFeaturesDictionary.ContainsKey(Feature.CSVFeatureName) Then _CSVFeatures.DuplicateFeaturesDictionary.Add(Feature.CSVFeatureName, Feature)
                    bAllRead = False
                Else
                    _CSVFeatures.FeaturesDictionary.Add(Feature.CSVFeatureName, Feature)
                    _CSVFeatures.AllCSVFeaturesAndOperations.Add(Feature)
                End If

                _Progress?.Report(New ClsStatusBarInfo(iCount, True) With {.Value = iElement, .Message = $"Reading {FI.Name}"})
            Next
            Return bAllRead
        End Function

        ''' <summary>The CSV type of the element (see Einlesen_FromIppDmsPlan); "" without geometry, Nothing for an unsupported geometric element.</summary>
        Private Shared Function CSVFeatureTypeOfIPE(IPE As IPE) As String
            If TypeOf IPE Is IPE_Point Then Return "PT"
            If TypeOf IPE Is IPE_Plane Then Return "PLN"
            If TypeOf IPE Is IPE_OblongHole OrElse TypeOf IPE Is IPE_RectangularHole Then Return "SLT"
            If TypeOf IPE Is IPE_Hole Then Return "CIR"
            If TypeOf IPE Is IPE_Geometric Then Return Nothing
            Return String.Empty
        End Function

        ''' <summary>The feature of the element with the fields of its CSV row; iElement is its position in the plan.</summary>
        Private Shared Function ToCSVFeature(IppFeature As IppDmsFeature, sType As String, iElement As Integer, sFullFileName As String, Target As ClsCSVFeatures) As ClsCSVFeature
            Dim IPE As IPE = IppFeature.IPE
            Dim sName As String = IPE.name
            If String.IsNullOrEmpty(sName) Then sName = If(IPE.DisplayID, {}).Select(Function(d) d?.text).FirstOrDefault(Function(t) Not String.IsNullOrEmpty(t))
            If String.IsNullOrEmpty(sName) Then sName = If(IPE.SystemID?.uuid, $"IPE{iElement}")

            Dim F As String() = Enumerable.Repeat(String.Empty, [Enum].GetValues(GetType(COL)).Length).ToArray()
            F(COL.Type) = sType
            F(COL.Name) = sName
            Dim Geometric = TryCast(IPE, IPE_Geometric)
            If Geometric IsNot Nothing Then
                SetVector(F, COL.X, If(Geometric.Origin, New Vector3D()))
                SetVector(F, COL.I, If(Geometric.Orientation, If(Geometric.TouchDirection, If(Geometric.MainAxis, New Vector3D()))))
                F(COL.Thick) = ToText(Geometric.MaterialThickness)
            End If
            Select Case True
                Case TypeOf IPE Is IPE_RoundHole
                    F(COL.Var1) = ToText(DirectCast(IPE, IPE_RoundHole).Diameter)
                Case TypeOf IPE Is IPE_OblongHole
                    Dim Hole = DirectCast(IPE, IPE_OblongHole)
                    F(COL.Var1) = ToText(Hole.Width) : F(COL.Var2) = ToText(Hole.Length)
                    If Hole.MainAxis IsNot Nothing Then SetVector(F, COL.I1, Hole.MainAxis)
                Case TypeOf IPE Is IPE_RectangularHole
                    Dim Hole = DirectCast(IPE, IPE_RectangularHole)
                    F(COL.Var1) = ToText(Hole.Width) : F(COL.Var2) = ToText(Hole.Length)
                    If Hole.MainAxis IsNot Nothing Then SetVector(F, COL.I1, Hole.MainAxis)
                    F(COL.Attr1) = "FLAT"
            End Select

            Dim sLine As String = String.Join(",", F).TrimEnd(","c)
            Dim Feature As New ClsCSVFeature With {
                .CSVFeatureType = sType, .CSVFeatureName = sName,
                .X = F(COL.X), .Y = F(COL.Y), .Z = F(COL.Z),
                .I = F(COL.I), .J = F(COL.J), .K = F(COL.K), .IUnflipped = F(COL.I), .JUnflipped = F(COL.J), .KUnflipped = F(COL.K),
                .I1 = F(COL.I1), .J1 = F(COL.J1), .K1 = F(COL.K1),
                .Var1 = F(COL.Var1), .Var2 = F(COL.Var2), .Thick = F(COL.Thick), .Attr1 = F(COL.Attr1),
                .CSVFullFileName = sFullFileName, .LineNumberInCSVFile = iElement, .CSVInputLine = sLine,
                .Parent = Target, .CSVSettings = Target.CSVSettings, .Operation = Target.Operation,
                .ImportType = ENUM_IMPORT_FROM.INSPECT_FILE, .IppDmsFeature = IppFeature}
            Feature.CSVInputLines.Add(sLine)
            For Each Column As COL In [Enum].GetValues(GetType(COL))
                Feature.ImportDictionary(Column.ToString()) = F(Column)
            Next
            Return Feature
        End Function

        ''' <summary>Puts the three components of the vector into the fields from First on.</summary>
        Private Shared Sub SetVector(F As String(), First As COL, V As Vector3D)
            F(First) = ToText(V.x) : F(First + 1) = ToText(V.y) : F(First + 2) = ToText(V.z)
        End Sub

    End Class

End Namespace
