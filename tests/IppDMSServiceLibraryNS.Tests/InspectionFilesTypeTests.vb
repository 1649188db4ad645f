Imports Common.SerializableCommentClasses.IPP_DMS
Imports T = Common.SerializableCommentClasses.IPP_DMS.ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE

''' <summary>The type the comment writer stores, read back as the readers of 004 test it.</summary>
Public Class InspectionFilesTypeTests

    ''' <summary>
    ''' An IPP-DMS import stores IPPDMS; the DCA3+ export tests ESF_VIEW and the IPP-DMS export IPP_DMS,
    ''' and a BMW CSV import stores CSV_BMW, which the BMW IPP export's gate tests as BMWIppMeasuredFeatures.
    ''' </summary>
    <Fact>
    Public Sub WrittenTypes_MeetTheReadersBranches()
        Dim plan = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & "_plan.xml")
        File.WriteAllLines(plan, {"<InspectionPlan/>"})
        Dim comment = String.Join(vbLf, XmlHelper.ToList(New ClsInspectionFiles(T.IPPDMS, {plan}.ToList)))
        Dim back = XmlHelper.FromXml(Of ClsInspectionFiles)(comment)

        Assert.Contains("<InspectionFilesType>IPPDMS</InspectionFilesType>", comment)
        Assert.Equal(T.ESF_VIEW, back.InspectionFilesType)
        Assert.Equal(T.IPP_DMS, back.InspectionFilesType)
        Assert.Equal(T.BMWIppMeasuredFeatures, XmlHelper.FromXml(Of ClsInspectionFiles)(XmlHelper.ToPCDComment(New ClsInspectionFiles(T.CSV_BMW, {plan}.ToList))).InspectionFilesType)
        File.Delete(plan)
    End Sub

End Class
