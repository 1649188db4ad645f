Imports System.Windows.Media.Imaging

Namespace Common.ProcessINSFile.ProcessINSFile

    Partial Public Class ClsCSVFeature
        Implements ICloneable

        Public Sub New()
        End Sub

        ''' <summary>A feature of the list, with its settings.</summary>
        Public Sub New(_Parent As ClsCSVFeatures)
            Parent = _Parent
            CSVSettings = _Parent?.CSVSettings
        End Sub

        ''' <summary>A copy of the feature that shares its linked objects (MST, TG, operation …) but no event handlers.</summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim Copy = DirectCast(MemberwiseClone(), ClsCSVFeature)
            Copy.EventTrackIsAlreadyPresentEvent = Nothing
            Return Copy
        End Function

        ''' <summary>True while the feature is a candidate to be updated in the program.</summary>
        Public Property IsUpdateCandidate As Boolean

        ''' <summary>A hole measured relative to a plane: its TELRILIN_MEASURE_REF names a plane of the list.</summary>
        Public ReadOnly Property IsVWHoleAsMEASFeatureThatReferencesAPlane As Boolean
            Get
                If Not IsHole OrElse Parent Is Nothing Then Return False
                Dim Ref = Parent.FindCSVFeatureByName(GetTELRILIN_MEASURE_REF())
                Return Ref IsNot Nothing AndAlso String.Equals(Ref.CSVFeatureType, "PLN")
            End Get
        End Property

        ''' <summary>The image of the name, from the application's Images folder; _Default when there is none.</summary>
        Public Shared Function GetImageFromName(sName As String, Optional _Default As BitmapSource = Nothing) As BitmapSource
            Try
                Return New BitmapImage(New Uri($"pack://application:,,,/Images/{sName}.png"))
            Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UriFormatException OrElse TypeOf ex Is NotSupportedException
                Return _Default
            End Try
        End Function

        ''' <summary>
        ''' Makes tolerance items of the tolerances an IXVIVAN inspection plan gives in
        ''' ImportDictionary: TolAxisPosX/Y/Z (types 10, 11, 12, nominal from IPE.Origin) and
        ''' TolCharacteristic1 to 6 (nominal from IPE.Characteristic). Items already in TG are kept.
        ''' </summary>
        Public Sub ProcessTOLItemIXVIVAN()
            If TG Is Nothing Then TG = New CSV_TG With {.Name = CSVFeatureName}
            For Each Axis In {"X", "Y", "Z", "1", "2", "3", "4", "5", "6"}
                Dim IsPosition As Boolean = "XYZ".Contains(Axis)
                Dim sKey As String = If(IsPosition, "TolAxisPos", "TolCharacteristic") & Axis
                Dim sLower = Get_ValueFromDictionaryIfKeyExist(sKey & ".LowerToleranceValue")
                Dim sUpper = Get_ValueFromDictionaryIfKeyExist(sKey & ".UpperToleranceValue")
                If sLower.Length = 0 AndAlso sUpper.Length = 0 Then Continue For
                If TG.TolItems.Any(Function(x) String.Equals(x.Name, sKey)) Then Continue For
                TG.TolItems.Add(New CSV_TOL With {
                    .Name = sKey, .AxisLetter = Axis, .Lower = sLower, .Upper = sUpper,
                    .Type = If(IsPosition, CStr(10 + "XYZ".IndexOf(Axis)), String.Empty),
                    .Nominal = Get_ValueFromDictionaryIfKeyExist(If(IsPosition, "IPE.Origin.", "IPE.Characteristic.") & Axis)})
            Next
            If TOL Is Nothing Then TOL = TG.TolItems.FirstOrDefault()
        End Sub

#Region "IP export"
        ''' <summary>The IP definition of the feature type ("POINT/{name},x,y,z,i,j,k"), or Nothing for a type the IP file has no feature for.</summary>
        Friend Function IPDefinition() As String
            Dim sXYZIJK As String = String.Join(",", X, Y, Z, I, J, K)
            Select Case CSVFeatureType
                Case "PT" : Return $"POINT/{{{CSVFeatureName}}},{sXYZIJK}"
                Case "PLN" : Return $"PLANE/{{{CSVFeatureName}}},{sXYZIJK}"
                Case "CIR" : Return $"CIRCLE/{{{CSVFeatureName}}},{sXYZIJK},{Var1}"
                Case "SLT" : Return $"{If(String.Equals(Attr1, "FLAT"), "SQSLOT", "RDSLOT")}/{{{CSVFeatureName}}},{sXYZIJK},{I1},{J1},{K1},{Var1},{Var2}"
                Case "HEX" : Return $"POLYGON/{{{CSVFeatureName}}},{sXYZIJK},{I1},{J1},{K1},{Var1},6"
                Case "SPH" : Return $"SPHERE/{{{CSVFeatureName}}},{sXYZIJK},{Var1}"
                Case "CYL" : Return $"CYLINDER/{{{CSVFeatureName}}},{sXYZIJK},{Var1},{Var2}"
                Case "CON" : Return $"CONE/{{{CSVFeatureName}}},{sXYZIJK},{Var1},{Var2}"
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Writes the feature to an IP file: its definition with the material thickness, and a
        ''' location dimension "&lt;LocationDimensionID&gt;_&lt;name&gt;" over the tolerance items
        ''' of types 10, 11, 12, 2 and 4 (axis, upper, lower), followed by the measure number when
        ''' one is given. Returns False, writing nothing, for a type the IP file has no feature for.
        ''' </summary>
        Public Function ExportToIP(sw As IO.StreamWriter, oIPExportSettings As Global.Common.ProcessINSFile.Class_IPExport_Defaults, strVMGMeasureNumber As String) As Boolean
            Dim sDefinition As String = IPDefinition()
            If sDefinition Is Nothing Then Return False
            sw.WriteLine($"{sDefinition},{If(String.IsNullOrEmpty(Thick), "0", Thick)};")
            If TG IsNot Nothing Then
                Dim Axes = TG.TolItems.Where(Function(t) {"10", "11", "12", "2", "4"}.Contains(t.Type)).Select(Function(t) $"{t.AxisLetter},{t.Upper},{t.Lower}").ToList()
                If Axes.Count > 0 Then
                    Dim sID As String = If(String.IsNullOrEmpty(oIPExportSettings?.LocationDimensionID), CSVFeatureName, oIPExportSettings.LocationDimensionID & "_" & CSVFeatureName)
                    Dim sMeasure As String = If(String.IsNullOrEmpty(strVMGMeasureNumber), "", "," & strVMGMeasureNumber)
                    sw.WriteLine($"LOCATION/{{{sID}}},{{{CSVFeatureName}}},{String.Join(",", Axes)}{sMeasure};")
                End If
            End If
            Return True
        End Function
#End Region

    End Class

    Partial Public Class CSV_OPR

        ''' <summary>True while the operation is a candidate to be updated in the program.</summary>
        Public Property IsUpdateCandidate As Boolean
        Public Property IsDeletionCandidate As Boolean
        Public Property IsFoundInPPButNotPresentInCSVList As Boolean
        Public Property PCDFeatureTypePicture As System.Drawing.Bitmap

        ''' <summary>
        ''' Writes the features of the operation to an IP file, each with its dimension (see
        ''' ClsCSVFeature.ExportToIP). Returns False, writing nothing, when a feature has no IP
        ''' definition.
        ''' </summary>
        Public Function ExportToIP(sw As IO.StreamWriter, oIPExportSettings As Global.Common.ProcessINSFile.Class_IPExport_Defaults, strVMGMeasureNumber As String) As Boolean
            If FeatureInExecutionOrder.Count = 0 OrElse FeatureInExecutionOrder.Any(Function(x) x.IPDefinition() Is Nothing) Then Return False
            For Each Feature In FeatureInExecutionOrder
                Feature.ExportToIP(sw, oIPExportSettings, strVMGMeasureNumber)
            Next
            Return True
        End Function

    End Class

End Namespace
