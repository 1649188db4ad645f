Imports System.Globalization
Imports System.Threading
Imports Common.BasisKlassen.Messages
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile

''' <summary>The CSV file with also the left features (ClsCreateCSVFile).</summary>
Public Class LeftFeaturesFileTests

    ''' <summary>
    ''' Sets the invariant culture, so the numbers written into the mirrored lines use "." as the
    ''' decimal separator.
    ''' </summary>
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Writes the lines to a new temporary CSV file with a unique name and returns its path. The
    ''' file is not deleted afterwards.
    ''' </summary>
    Private Shared Function WriteCSV(ParamArray Lines As String()) As String
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, Lines)
        Return sFile
    End Function

    <Fact>
    Public Sub RightFeatures_GetTheirMirrorBehindThem_AndTheFileReadsBack()
        ' The SET line counts 2 features. Only HOLE_R_A carries _R_ in its name; MID lies on Y =
        ' 0.
        Dim sFile = WriteCSV("SET,S1,2",
                             "CIR,HOLE_R_A,10,250.5,3,0,1,0,,,,,,,8",
                             "PT,MID,1,0,2,0,0,1")
        Dim Features As New ClsCSVFeatures(New oCSVSettings)
        Dim Lines As New List(Of String)

        ' The mirror of HOLE_R_A is placed directly after it. _R_ becomes _L_, and Y and J change
        ' sign (250.5 to -250.5, 1 to -1). The SET count goes up from 2 to 3, and MID is copied
        ' unchanged.
        Assert.Equal(ENUM_IMPORT_ERRORS.Sucessfull_With_LeftFeatures, Features.CreateFile_WithAlsoTheLeftCSVFeatures(sFile, Lines, Nothing, Nothing))
        Assert.Equal({"SET,S1,3",
                      "CIR,HOLE_R_A,10,250.5,3,0,1,0,,,,,,,8",
                      "CIR,HOLE_L_A,10,-250.5,3,0,-1,0,,,,,,,8",
                      "PT,MID,1,0,2,0,0,1"}, Lines)

        ' The written lines read as a CSV file: the left feature lies on the left side (arm 2).
        Dim sOut = WriteCSV(Lines.ToArray())
        Dim All As New ClsCSVFeatures(New oCSVSettings)
        Assert.True(All.Einlesen_CSVDatei(sOut, All, All.CSVSettings, ENUM_OPERATION.SelectCSVDIALOGIPPFile, Nothing, CancellationToken.None))
        ' Read back, the mirrored feature at negative Y is assigned to the SLAVE arm.
        Assert.Equal(ENUM_ARMASSIGNMENT.SLAVE, ClsCSVFeatures.Get_ArmAssignment(All.FindCSVFeatureByName("HOLE_L_A")))
    End Sub

    <Fact>
    Public Sub FileWithLeftFeaturesAlready_OrWithoutRightOnes_AddsNothing()
        Dim Lines As New List(Of String)
        Dim Features As New ClsCSVFeatures(New oCSVSettings)
        ' When a file already has its left features, or has no right features at all, the result
        ' is Sucessfull and nothing is added. Lines stays empty across both calls.
        Assert.Equal(ENUM_IMPORT_ERRORS.Sucessfull, Features.CreateFile_WithAlsoTheLeftCSVFeatures(
                     WriteCSV("PT,P_R,0,5,0,0,1,0", "PT,P_L,0,-5,0,0,-1,0"), Lines, Nothing, Nothing))
        Assert.Equal(ENUM_IMPORT_ERRORS.Sucessfull, Features.CreateFile_WithAlsoTheLeftCSVFeatures(
                     WriteCSV("PT,MID,0,0,0,0,0,1"), Lines, Nothing, Nothing))
        Assert.Empty(Lines)
    End Sub

End Class
