Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports CSVConverter.DataAccessFromXMLFile

''' <summary>The settings of the import as the settings view writes them and the reader reads them back.</summary>
Public Class CSVSettingsReaderTests

    <Fact>
    Public Sub MissingOrEmptyFile_GivesTheDefaults_AWrittenFileIsReadBack()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), $"DefaultCSVSettings_{Guid.NewGuid():N}.xml")
        Try
            ' The reader is made as the program makes it, then pointed at a file of the test.
            Dim Reader As New XMLSettingsReader With {.FilePath = sFile}
            Dim Defaults As oCSVSettings = Reader.GetSettings()
            Assert.Equal(ENUM_COMPANIES.Generic, Defaults.Firma)
            Assert.True(Defaults.IsPCDVisible)

            ' The settings view creates the file empty before it saves anything.
            File.WriteAllText(sFile, "")
            Assert.Equal(ENUM_COMPANIES.Generic, Reader.GetSettings().Firma)

            Dim Settings As New oCSVSettings With {
                .Firma = ENUM_COMPANIES.LANROMEX, .InsertAtMode = oCSVSettings.ENUM_INSERTATMODE.AfterPPLabel, .InsertAtLabel = "START",
                .IsPCDVisible = False, .SelectedLanguage = "de", .XMLPostFix = "_",
                .OffsetArmPoint_T2A0B0 = New Common.Math.WAI.Point(1, 2, 3)}
            Settings.ImportedCSVFileList.Add("a.csv")
            Settings.XMLSerialize(sFile)

            Dim Read As oCSVSettings = Reader.GetSettings()
            Assert.Equal({"LANROMEX", "AfterPPLabel", "START", "False", "de", "a.csv", "(1, 2, 3)"},
                         {Read.Firma.ToString(), Read.InsertAtMode.ToString(), Read.InsertAtLabel, Read.IsPCDVisible.ToString(), Read.SelectedCulture.TwoLetterISOLanguageName,
                          String.Join(";", Read.ImportedCSVFileList), Read.OffsetArmPoint_T2A0B0.ToString()})
            ' The postfix comes from the command line of each run and is not kept.
            Assert.Equal("", Read.XMLPostFix)
        Finally
            File.Delete(sFile)
        End Try
    End Sub

End Class
