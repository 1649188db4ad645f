Imports System.Globalization
Imports System.Threading
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh

''' <summary>Reading an I++ DMS inspection plan into the feature list (ClsImportIppDms).</summary>
Public Class IppDmsPlanReadingTests

    ''' <summary>
    ''' Sets the invariant culture, so the coordinates are formatted as "10.0" with "." whatever the
    ''' machine's culture is.
    ''' </summary>
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Wraps a uuid as a system ID. The plan keys its feature dictionary by this uuid, as the
    ''' lookup of "u1" below shows.
    ''' </summary>
    Private Shared Function Id(uuid As String) As ID4Objects
        Return New ID4Objects With {.uuid = uuid}
    End Function

    <Fact>
    Public Sub PlanElements_BecomeFeaturesOfTheirType_UnsupportedAndRepeatedOnesAreReported()
        ' The plan has five elements: a round hole, a surface point, a group, a line, and a plain
        ' point that repeats the name P1.
        Dim Plan As New IPlan With {.InspectionPlan = New InspectionPlan With {.IPE = {
            New IPE_RoundHole With {.name = "H1", .SystemID = Id("u1"), .Diameter = 8, .MaterialThickness = 1.5,
                                    .Origin = New Vector3D With {.x = 10, .y = -20, .z = 30}, .Orientation = New Vector3D With {.z = 1}},
            New IPE_SurfacePoint With {.name = "P1", .SystemID = Id("u2"),
                                       .Origin = New Vector3D With {.x = 1, .y = 2, .z = 3}, .TouchDirection = New Vector3D With {.y = -1}},
            New IPE_Group With {.name = "G1", .SystemID = Id("u3")},
            New IPE_Line With {.name = "L1", .SystemID = Id("u4")},
            New IPE_Point With {.name = "P1", .SystemID = Id("u5")}}}}
        ' The same collection is both the object called and the target passed in, as the import
        ' passes it.
        Dim All As New ClsCSVFeatures(New oCSVSettings) With {.IppDmsPlan = Plan}

        ' For this plan, which has one unsupported element and one repeated name, the read gives
        ' False.
        Assert.False(All.Einlesen_FromIppDmsPlan("C:\Plans\inspection_plan.xml", All, All.CSVSettings, ENUM_OPERATION.IMPORT_IPP_DMS))

        ' The line is left out as unsupported and the second P1 is dropped. The group is kept,
        ' with an empty type.
        Assert.Equal({"H1", "P1", "G1"}, All.AllCSVFeaturesAndOperations.Select(Function(x) x.ID))
        Dim Hole = All.FindCSVFeatureByName("H1")
        ' A round hole becomes CIR. Its K comes from the orientation z = 1, Var1 from the diameter
        ' 8 and Thick from the material thickness 1.5. Each value is written with one decimal.
        Assert.Equal({"CIR", "10.0", "-20.0", "30.0", "1.0", "8.0", "1.5"}, {Hole.CSVFeatureType, Hole.X, Hole.Y, Hole.Z, Hole.K, Hole.Var1, Hole.Thick})
        Assert.Same(Plan.IppDmsFeatureDict("u1"), Hole.IppDmsFeature)
        Assert.Equal(ENUM_IMPORT_FROM.INSPECT_FILE, Hole.ImportType)
        ' Without an orientation the touch direction is the vector of a point.
        Assert.Equal("-1.0", All.FindCSVFeatureByName("P1").J)
        Assert.Equal("", All.FindCSVFeatureByName("G1").CSVFeatureType)

        ' The statuses come in the order of the elements: first the unsupported line, then the
        ' repeated name P1.
        Assert.Equal(New ENUM_STATUS_TYPE() {ENUM_STATUS_TYPE.NotSupportedAsFeature, ENUM_STATUS_TYPE.DifferentFeaturesWithSameName},
                     All.StatusFeatures.Select(Function(s) s.Type).ToArray())
        Assert.Equal("IPE_Line", All.StatusFeatures(0).CSVFeature.IppDmsFeature.IPE.GetType().Name)
    End Sub

End Class
