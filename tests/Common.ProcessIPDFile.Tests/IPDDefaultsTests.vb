Imports Common.ProcessIPDFile.ProcessIPDFile
Imports ENUM_IPDFILE = Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults.ENUM_IPDFILE

''' <summary>
''' Reads IPD files through IPDDefaults and checks the condition reported for each kind of file, as
''' well as the defaults it produces.
''' </summary>
Public Class IPDDefaultsTests

    ''' <summary>
    ''' The defaults are passed ByRef, so the import can replace the caller's instance or keep it.
    ''' </summary>
    Private Shared Function Import(ByRef defaults As IPDDefaults, fileName As String) As ENUM_IPDFILE
        Return IPDDefaults.ImportIPDFileAndManageAllConditions(defaults, fileName, "test")
    End Function

    ''' <summary>
    ''' Writes the text to a new temporary .ipd file with a unique name. The file is not deleted
    ''' afterwards.
    ''' </summary>
    Private Shared Function WriteIPD(text As String) As String
        Dim f = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".ipd")
        File.WriteAllText(f, text)
        Return f
    End Function

    ''' <summary>A valid file gives AVAILABLE, and its defaults are written into a command.</summary>
    <Fact>
    Public Sub ValidFile_IsAvailableAndWritesItsDefaults()
        ' A version-1 file with one Defaults element for AutoVectorPoint. One field is set by the
        ' type name FT_X with an index and a text; the other is set by a numeric type with a
        ' toggle value.
        Dim f = WriteIPD("<IPD Version='1'><Defaults Feature='AutoVectorPoint'>" &
                         "<Field Type='FT_X' Index='1' Text='NO'/><Field Type='2005' Toggle='3'/></Defaults></IPD>")
        Dim defaults As IPDDefaults = Nothing
        Assert.Equal(ENUM_IPDFILE.AVAILABLE, Import(defaults, f))

        Dim pp = New PCDLRN.Application().PartPrograms.Add("ipd")
        Dim cmd = pp.Commands.Add(PCDLRN.OBTYPE.OBTYPE_COMMENT, True)
        ' The file has no Defaults element for LaserSurfacePoint. The values asserted afterwards
        ' are the ones from the AutoVectorPoint element.
        defaults.DefAutoVectorPoint.Write_Defaults(cmd)
        defaults.DefLaserSurfacePoint.Write_Defaults(cmd)
        Assert.Equal("NO", cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_X, 1))
        Assert.Equal(3, cmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.efValue, 0))

        ' The same unchanged file keeps the defaults already read.
        Dim before = defaults
        ' Importing the same unchanged file again keeps the same instance rather than reading it
        ' again.
        Assert.Equal(ENUM_IPDFILE.AVAILABLE, Import(defaults, f))
        Assert.Same(before, defaults)
    End Sub

    <Fact>
    Public Sub OtherConditions_AreReportedAndLeaveNoDefaults()
        Dim defaults As IPDDefaults = Nothing
        ' An empty name gives NONE and a missing file gives NoIPDFile. Text that is not XML,
        ' version 2, or an unknown field type each give INCOMPATIBLEIPDFILE. A file without
        ' Defaults gives NOTDEFINED. After all of these, the defaults stay Nothing.
        Assert.Equal(ENUM_IPDFILE.NONE, Import(defaults, ""))
        Assert.Equal(ENUM_IPDFILE.NoIPDFile, Import(defaults, Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".ipd")))
        Assert.Equal(ENUM_IPDFILE.INCOMPATIBLEIPDFILE, Import(defaults, WriteIPD("ID;X;Y;Z")))
        Assert.Equal(ENUM_IPDFILE.INCOMPATIBLEIPDFILE, Import(defaults, WriteIPD("<IPD Version='2'><Defaults Feature='AutoVectorPoint'/></IPD>")))
        Assert.Equal(ENUM_IPDFILE.INCOMPATIBLEIPDFILE, Import(defaults, WriteIPD("<IPD Version='1'><Defaults Feature='AutoVectorPoint'><Field Type='NO_SUCH_FIELD' Text='1'/></Defaults></IPD>")))
        Assert.Equal(ENUM_IPDFILE.NOTDEFINED, Import(defaults, WriteIPD("<IPD Version='1'/>")))
        Assert.Null(defaults)

        ' Feature names are compared without regard to case, so these two elements count as more
        ' than one. Even so, the defaults are set.
        Assert.Equal(ENUM_IPDFILE.MORETHANONE, Import(defaults, WriteIPD("<IPD Version='1'><Defaults Feature='AutoVectorPoint'/><Defaults Feature='autovectorpoint'/></IPD>")))
        Assert.NotNull(defaults)
    End Sub

End Class
