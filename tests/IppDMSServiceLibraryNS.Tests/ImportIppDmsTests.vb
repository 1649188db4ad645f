Imports Common.SerializableCommentClasses.IPP_DMS
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh

Public Class ImportIppDmsTests

    ''' <summary>
    ''' H1 leaves out z and MoveByMaterialThickness. S1 is calculated from P1 and H1 through one
    ''' operand with an Index and one without. The QC refers to P1.
    ''' </summary>
    Private Const Plan As String =
"<InspectionPlan>
  <IPE_SurfacePoint name='P1' MaterialThickness='1.5' MoveByMaterialThickness='true'>
    <SystemID uuid='u-p1'/><DisplayID language='de'>P1</DisplayID>
    <Origin x='10' y='20' z='30'/><MainAxis x='0' y='0' z='1'/>
  </IPE_SurfacePoint>
  <IPE_RoundHole name='H1' Diameter='8' MaterialThickness='2'>
    <SystemID uuid='u-h1'/><Origin x='1' y='2'/>
  </IPE_RoundHole>
  <IPE_SymmetricPoint name='S1' CalculatedElement='true'>
    <SystemID uuid='u-s1'/>
    <Calculation_NominalElement name='N1' Operation='IPP_SYMMETRY'>
      <Operand Index='1' Role='first'><IPE_Geometric_ref uuid='u-p1'/></Operand>
      <Operand Role='second'><IPE_Geometric_ref uuid='u-h1'/></Operand>
    </Calculation_NominalElement>
  </IPE_SymmetricPoint>
  <IPE_Group name='G1' Description='both'><SystemID uuid='u-g1'/><IPE_ref uuid='u-p1'/><IPE_ref uuid='u-h1'/></IPE_Group>
  <QC_Single name='Q1'><SystemID uuid='P1_POINT_X'/><IPE_ref uuid='u-p1'/><Tol_AxisPos_X LowerTolerance='-0.5' UpperTolerance='0.5'/></QC_Single>
</InspectionPlan>"

    ''' <summary>
    ''' A single part with one feature, and an assembly with two variants and a mirrored positioned
    ''' part that refers to that part.
    ''' </summary>
    Private Const Structure_ As String =
"<ProductStructure Version='2.0'>
  <Part_Single name='Door' PDMstructureIndicator='A'><SystemID uuid='part-1'/><Feature><SystemID uuid='u-p1'/></Feature></Part_Single>
  <Part_Assembly name='Asm' AllComponents='true'><SystemID uuid='asm-1'/><PDMvariant>V1</PDMvariant><PDMvariant>V2</PDMvariant>
    <PositionedPart name='pp1' AssemblyIndex='2' IsMirrored='true'><SystemID uuid='pos-1'/><Part_ref uuid='part-1'/></PositionedPart>
  </Part_Assembly>
</ProductStructure>"

    ''' <summary>Plan and structure embedded as inspection files, read back as the import does (content lines joined, then deserialized).</summary>
    <Fact>
    Public Sub ImportFromInspectionFiles_FillsPlanDictionariesAndStructure()
        Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString))
        Dim planFile = Path.Combine(dir.FullName, "door_inspection_plan.xml")
        Dim psFile = Path.Combine(dir.FullName, "door_product_structure.xml")
        File.WriteAllText(planFile, Plan)
        File.WriteAllText(psFile, Structure_)

        ' The files first go through the comment form and back, so their content is read from the
        ' deserialized object.
        Dim files = XmlHelper.FromXml(Of ClsInspectionFiles)(XmlHelper.ToPCDComment(New ClsInspectionFiles(ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IPPDMS, {planFile, psFile}.ToList)))
        Dim iPlan As New IPlan
        For Each f In files.InspectionFileList
            ' Content holds the file's lines, which are joined again before the XML is
            ' deserialized.
            Dim content = String.Join(Environment.NewLine, f.Content)
            Select Case f.GetFileTyp
                Case ClsInspectionFile.ENUM_FILETYP.IPP_DMS_PLAN : iPlan.InspectionPlan = InspectionPlan.Deserialize(content)
                Case ClsInspectionFile.ENUM_FILETYP.FROM_IPP_DMS_PRODUCT_STRUCTURE_XML_FILE : iPlan.ProductStructure = ProductStructure.Deserialize(content)
            End Select
        Next

        ' The feature list keeps document order and holds the group but not the QC.
        Assert.Equal({"P1", "H1", "S1", "G1"}, iPlan.IppDmsFeatureList.Select(Function(x) x.name))
        Dim p1 = iPlan.IppDmsFeatureDict("u-p1"), h1 = iPlan.IppDmsFeatureDict("u-h1"), s1 = iPlan.IppDmsFeatureDict("u-s1")
        Assert.Equal("IPE_SurfacePoint", p1.Type.Name)
        Assert.NotNull(p1.IPEPoint) : Assert.Null(p1.IPEHole)
        Assert.Equal("P1", p1.DisplayID(0).text)
        ' X is read from the origin, giving 10, and D from the diameter, giving 8.
        Assert.Equal(10.0, p1.GetNominalFromAxisLetter("X"))
        Assert.Equal(8.0, h1.GetNominalFromAxisLetter("D"))
        ' The attributes missing on H1 read as not specified.
        Assert.True(p1.IPEGeometric.MoveByMaterialThicknessSpecified)
        Assert.False(h1.IPEGeometric.MoveByMaterialThicknessSpecified)
        Assert.False(h1.IPEGeometric.Origin.zSpecified)
        Assert.True(s1.IsIPESymmetricPoint AndAlso s1.IPESingle.CalculatedElement)
        Dim operands = s1.IPESingle.Calculation_NominalElement(0).Operand
        Assert.True(operands(0).IndexSpecified) : Assert.False(operands(1).IndexSpecified)
        ' The dependencies are keyed by uuid in operand order. P1 depends on nothing and gets
        ' Nothing.
        Assert.Equal({"u-p1", "u-h1"}, s1.DependentIppFeatureInExecOrderDictionary.Keys)
        Assert.Null(p1.DependentIppFeatureInExecOrderDictionary)

        ' The geometric dictionary holds P1, H1 and S1 but not the group.
        Assert.Equal({"u-p1", "u-h1", "u-s1"}, iPlan.IPEGeometricDict.Keys)
        Assert.True(iPlan.IPEGroupDict("u-g1").ID4ReferencingDict.ContainsKey("u-h1"))
        ' QCSingleDict is keyed by the QC's SystemID uuid.
        Dim qc As New QCSingle(iPlan.QCSingleDict("P1_POINT_X"), iPlan)
        Assert.Equal("Tol_AxisPos_X", qc.ToleranceType.Name)
        Assert.Equal(-0.5, qc.LowerTolerance)

        Dim ps = iPlan.ProductStructure
        Assert.Equal("2.0", ps.Version)
        Assert.IsType(Of Part_Single)(ps.Part(0))
        Dim asm = DirectCast(ps.Part(1), Part_Assembly)
        Assert.Equal({"V1", "V2"}, asm.PDMvariant)
        ' Part_ref is cast to SuperID to reach its uuid.
        Assert.Equal("part-1", DirectCast(asm.PositionedPart(0).Part_ref, SuperID).uuid)
        Assert.True(asm.PositionedPart(0).IsMirrored)
        ' The structure file can also be read directly from disk.
        Assert.Equal("u-p1", ProductStructure.LoadFromFile(psFile).Part(0).Feature(0).SystemID.uuid)
    End Sub

    ''' <summary>Inspection files go into a comment as XML lines joined by LF and come back unchanged.</summary>
    <Fact>
    Public Sub InspectionFilesComment_ReadsBackUnchanged()
        Dim csv = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".csv")
        ' The lines include padding, XML special characters, empty and blank-only lines and
        ' non-ASCII letters. Every line must come back unchanged.
        Dim lines = {"ID;X;Y;Z", "  P1 ; 1,5 ; <2> & ""3"" ", "", "   ", "Maß;ä;ö;ü"}
        File.WriteAllLines(csv, lines)
        Dim files As New ClsInspectionFiles(ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_BMW, {csv}.ToList)

        ' The XML lines are joined with LF, as in a program comment.
        Dim comment = String.Join(vbLf, XmlHelper.ToList(files))
        Dim back = XmlHelper.FromXml(Of ClsInspectionFiles)(comment)

        Assert.Equal(ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.CSV_BMW, back.InspectionFilesType)
        Assert.Equal({csv}, back.InspectionFileNameList)
        Assert.Equal(lines, back.InspectionFileList(0).Content)
        Assert.Equal(ClsInspectionFile.ENUM_FILETYP.CSV, back.InspectionFileList(0).GetFileTyp)

        ' H1 has neither a system ID nor a uid. The assert below expects its high uid to read back
        ' as -1.
        Dim table As New ClsIPEMappenItems({New ClsIPEMappenItem("u-p1", "P1") With {.PCDUidHi = 7, .PCDUidLo = 9}, New ClsIPEMappenItem(Nothing, "H1")}.ToList)
        Dim tableBack = ClsIPEMappenItems.ReadFromComment(XmlHelper.ToPCDComment(table))
        Assert.Equal({"P1", "H1"}, tableBack.IPEMappedItemList.Select(Function(x) x.ID))
        Assert.Equal({7, -1}, tableBack.IPEMappedItemList.Select(Function(x) x.PCDUidHi))
        Assert.Equal("u-p1", tableBack.IPEMappedItemList(0).IPESystemID)
    End Sub

End Class
