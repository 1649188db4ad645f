Imports Common.ProcessINSFile.ProcessINSFile
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>The settings view keeps DefaultCSVSettings.xml in the application data folder (under Mono: XDG_CONFIG_HOME).</summary>
Public Class SettingsFileTests

    ''' <summary>
    ''' XDG_CONFIG_HOME is pointed at a new random folder so that each test starts without a
    ''' settings file. The old value is restored even if the test throws, and the folder is removed
    ''' only if something created it.
    ''' </summary>
    Private Shared Sub WithNewConfigFolder(test As Action)
        Dim oldHome = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        Dim home = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Try
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
            test()
        Finally
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", oldHome)
            If Directory.Exists(home) Then Directory.Delete(home, True)
        End Try
    End Sub

    <Fact>
    Public Sub FirstStart_ASettingChanged_IsWrittenToTheNewFile()
        WithNewConfigFolder(
            Sub()
                ' The first view on an empty folder creates the file. Setting a property is
                ' expected to write it at once, which a separate reader on FISettings confirms.
                Dim vm As New ViewModel_Settings(New oCSVSettings(), Nothing)
                vm.SearchWithLike = "M6"
                Dim Reader As New XMLSettingsReader With {.FilePath = vm.FISettings.FullName}
                Assert.Equal("M6", Reader.GetSettings().SearchWithLike)
            End Sub)
    End Sub

    <Fact>
    Public Sub DimensionSettings_AreWrittenWhenSet()
        WithNewConfigFolder(
            Sub()
                ' The first view creates the file, the second one finds it, as on a later start.
                Dim first As New ViewModel_Settings(New oCSVSettings(), Nothing)
                ' This second view finds the file the first one made, so the test covers writing
                ' into an existing file rather than creating one.
                Dim vm As New ViewModel_Settings(New oCSVSettings(), Nothing)
                vm.DimensionTolerance = 0.25
                vm.DimensionAxisForSurfaceVector = "Z"
                vm.CreateDimensions = False
                Dim Reader As New XMLSettingsReader With {.FilePath = vm.FISettings.FullName}
                Dim Read = Reader.GetSettings()
                ' The tolerance is formatted with the invariant culture so the comparison with
                ' "0.25" holds under a culture that uses a decimal comma.
                Assert.Equal({"0.25", "Z", "False"}, {Read.DimensionTolerance.ToString(Globalization.CultureInfo.InvariantCulture), Read.DimensionAxisForSurfaceVector, Read.CreateDimensions.ToString()})
            End Sub)
    End Sub

End Class
