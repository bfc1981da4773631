''' <summary>
''' Each job of the program, run as its users start it.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub NoMapsPathFails()
        Dim folder As New WorkingFolder()
        ' Without the maps file the first check fails and sets processError, so DataProcess skips
        ' reading it and the run ends with the fail flag instead of an exception.
        Assert.DoesNotContain("Exception", folder.Run())
        Assert.Contains("- Map file path could not be found", folder.Log())
        Assert.Equal("False", folder.Text("Tatuk_Fail.txt"))
    End Sub

    <Fact>
    Public Sub UnknownProcessTypeRunsNothingAndPasses()
        ' The ten values fill the parameter lines in order: basin ID, process type, results,
        ' parent and child paths, the parent field, both child fields and the two screen centres.
        Dim folder As New WorkingFolder("0101", "NOPE", "", "", "", "", "", "", "0", "0")
        folder.Run()
        Assert.Equal({"*************************", "* TALLEVO Log File"}, folder.Log().Take(2))
        ' No process branch runs, so LogFileHeader is never called and the map-file check is the
        ' last line logged.
        Assert.Equal("+ Map file found", folder.Log().Last())
        Assert.Equal("True", folder.Text("Tatuk_Pass.txt"))
    End Sub

    <Fact>
    Public Sub SubBasinWritesEachPolygonsArea()
        Dim folder As New WorkingFolder("0101", "SUBBASIN", "", "basins.shp", "", "AREA", "", "", "0", "0")
        folder.WritePolygons("basins.shp", "BASINID", "0 0 10 10|0101", "10 0 13 7|0102", "0 10 1 11|0103")
        folder.Run()
        Assert.Equal({"0101", "0102", "0103"}, folder.Column("basins.shp", "BASINID"))
        ' Each area is width times height: 10 by 10 gives 100, 3 by 7 gives 21 and 1 by 1 gives 1,
        ' written into the added AREA field of the same file.
        Assert.Equal({"100", "21", "1"}, folder.Column("basins.shp", "AREA"))
        Assert.Contains("+ SubBasins Completed successfully", folder.Log())
        Assert.Equal("True", folder.Text("Tatuk_Pass.txt"))
    End Sub

    <Fact>
    Public Sub TcMapsEachParentOfTheBasinToTheFirstChildInsideIt()
        Dim folder As New WorkingFolder("0101", "TC", "", "tc.shp", "sub.shp", "TC", "TCV", "", "0", "0")
        folder.WritePolygons("tc.shp", "BASINID,TC", "0 0 10 10|0101,12", "20 0 30 10|0202,34")
        folder.WritePolygons("sub.shp", "SUBID", "1 1 3 4|A", "21 1 22 2|B", "40 40 41 41|C", "5 5 6 6|D")
        folder.Run()
        Assert.Equal({"A", "B", "C", "D"}, folder.Column("sub.shp", "SUBID"))
        ' A lies inside the 0101 parent and takes its TC value. B lies in the 0202 parent, which
        ' is skipped, and C lies in no parent. D stays empty because the inner loop stops at the
        ' first child found inside a parent.
        Assert.Equal({"12", Nothing, Nothing, Nothing}, folder.Column("sub.shp", "TCV"))
        Assert.Equal({"0101", Nothing, Nothing, Nothing}, folder.Column("sub.shp", "BASINID"))
        ' LENGTH is the perimeter of A: a 2 by 3 rectangle gives 2 × (2 + 3) = 10.
        Assert.Equal({"10", Nothing, Nothing, Nothing}, folder.Column("sub.shp", "LENGTH"))
        Assert.Equal("True", folder.Text("Tatuk_Pass.txt"))
    End Sub

    <Fact>
    Public Sub TcFailsOnAnEmptyParent()
        Dim folder As New WorkingFolder("0101", "TC", "", "tc.shp", "sub.shp", "TC", "TCV", "", "0", "0")
        folder.WritePolygons("tc.shp", "BASINID,TC")
        folder.WritePolygons("sub.shp", "SUBID", "1 1 3 4|A")
        folder.Run()
        ' The child passes its check and opens, so the run reaches the parent count, which finds
        ' no records.
        Assert.Contains("- No records found in parent [T4]", folder.Log())
        Assert.Equal("False", folder.Text("Tatuk_Fail.txt"))
    End Sub

    ''' <summary>
    ''' Runs twice in one folder: the second run deletes the first run's result before it builds
    ''' its own.
    ''' </summary>
    <Fact>
    Public Sub CookieCutIntersectsTheBasinsTargetsWithTheClipPolygons()
        Dim folder As New WorkingFolder("0101", "COOKYCUT", "result.dbf", "landuse.shp", "sub.shp", "AREA", "SUBID", "SOIL", "0", "0")
        folder.WritePolygons("landuse.shp", "BASINID,LU", "0 0 10 10|0101,FOREST", "10 0 20 10|0101,URBAN", "30 0 40 10|0202,CROP")
        folder.WritePolygons("sub.shp", "SUBID,SOIL", "5 5 15 15|S1,CLAY", "-5 -5 2 2.333|S2,SAND", "20 0 25 5|S3,LOAM", "35 5 36 6|S4,SILT")
        folder.Run()
        folder.Run()
        ' Only the two 0101 targets are cut. FOREST meets S1 in 5 by 5 and S2 in 2 by 2.333, and
        ' URBAN meets S1 in 5 by 5. S3 only touches URBAN along an edge, so it adds no shape.
        Assert.Equal({25, 4.666, 25}, folder.Areas("ClippedResult.shp"))
        Assert.Equal({"FOREST", "FOREST", "URBAN"}, folder.Column("ClippedResult.shp", "LU"))
        ' The two-decimal format rounds 4.666 to "4.67" and writes 25 with no decimals.
        Assert.Equal({"25", "4.67", "25"}, folder.Column("ClippedResult.shp", "AREA"))
        Assert.Equal({"S1", "S2", "S1"}, folder.Column("ClippedResult.shp", "SUBID"))
        Assert.Equal({"CLAY", "SAND", "CLAY"}, folder.Column("ClippedResult.shp", "SOIL"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(folder.Folder, "ClippedResult.dbf")), File.ReadAllBytes(Path.Combine(folder.Folder, "result.dbf")))
        Assert.Equal("True", folder.Text("Tatuk_Pass.txt"))
    End Sub

    <Theory>
    <InlineData("SUBBASIN", "- Parent file path could not be found", "- Parent could not be opened [B1]")>
    <InlineData("TC", "- Child file path could not be found", "- Child could be not opened [T1]")>
    <InlineData("COOKYCUT", "- Child file path could not be found", "- Cut could be not opened [C2]")>
    Public Sub MissingInputFileFails(processType As String, checkLine As String, openLine As String)
        ' A failed file check writes the fail flag but does not stop the job, so each type goes on
        ' to the open that fails and logs a second line.
        Dim folder As New WorkingFolder("0101", processType, "result.dbf", If(processType = "SUBBASIN", "nothere.shp", "parent.shp"), "nothere.shp", "AREA", "SUBID", "", "0", "0")
        folder.WritePolygons("parent.shp", "BASINID", "0 0 10 10|0101")
        folder.Run()
        Assert.Contains(checkLine, folder.Log())
        Assert.Contains(openLine, folder.Log())
        Assert.Equal("False", folder.Text("Tatuk_Fail.txt"))
    End Sub

End Class
