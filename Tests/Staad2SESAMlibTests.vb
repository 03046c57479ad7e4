Imports System.IO
Imports Staad2SESAMlib
Imports TelreTia
Imports Xunit

''' <summary>
''' Parsing, summary and export are tested on FRAME, with each expected number traced back to a line
''' of that model.
''' </summary>
Public Class Staad2SESAMlibTests
    <Fact>
    Public Sub ParseBuildsTheModelAndLogsEveryLine()
        Dim file As String = Nothing
        Dim model As CModel = ParseModel(FRAME, file)
        Assert.Equal(6, model.Coordinates.Count)
        ' FIXED at joint 1 holds all six degrees of freedom.
        Assert.Equal(CModel.DOFCodes.All, model.Coordinates(1).Boundary)
        Assert.Equal(3, model.GetBeamElements.Count)
        Assert.Equal(1, model.ElementCount(CElement.ElementTypes.AnyShells))
        ' A table section is named by its country, TABLE, the type and the profile, joined with
        ' "@".
        Assert.Equal("AMERICAN@TABLE@ST@W14X90", CType(model.Elements(1), CMember).Section.Name)
        Assert.Equal(0.02F, CType(model.Elements(10), CShell).Thickness)
        ' Three load cases are counted against one combination. This means LOAD COMBINATION 3 is
        ' counted among the cases as well as on its own.
        Assert.Equal(3, model.LoadManager.LoadCases.Count)
        Assert.Equal(1, model.LoadManager.LoadCombCount)
        Dim log As String = IO.File.ReadAllText(Path.ChangeExtension(file, ".lis"))
        ' Each input line goes to the log with its status. A command the parser does not know is
        ' logged as not recognized instead of failing the parse.
        Assert.Contains("OK! 00001  OK: STAAD SPACE SAMPLE FRAME", log)
        Assert.Contains("Not recognized: PERFORM ANALYSIS", log)
        Assert.Contains("EOF: FINISH", log)
        Assert.DoesNotContain("ERR", log)
    End Sub

    <Fact>
    Public Sub ParseFailsOnBadJointAndTellsTheLine()
        Dim file As String = WriteModel("STAAD SPACE" & vbLf & "UNIT METER KN" & vbLf & "JOINT COORDINATES" & vbLf & "1 0 0 X" & vbLf & "FINISH" & vbLf)
        Dim model As New CModel
        Assert.False(model.Parse(file, file & ".lis", New CParser.ParseOptions))
        Assert.Equal(4, model.Parser.InputLinesProcessed)
    End Sub

    <Fact>
    Public Sub SummaryListsDetailsOnlyWhenAsked()
        Dim file As String = Nothing
        Dim model As CModel = ParseModel(FRAME, file)
        Dim rt As New RichTextBox
        model.PrintSummary(rt)
        Assert.Contains("Coordinates: 6", rt.Text)
        Assert.Contains("Load combinations: 1", rt.Text)
        ' The short summary leaves out the element and combination details that the True flag
        ' adds.
        Assert.DoesNotContain("Element 1 type Beam2", rt.Text)
        rt.Clear()
        model.PrintSummary(rt, True)
        Assert.Contains("Element 1 type Beam2, sect=AMERICAN@TABLE@ST@W14X90", rt.Text)
        Assert.Contains("index = 2, factor = 1.6", rt.Text)
    End Sub

    <Fact>
    Public Sub GenieScriptHoldsGeometryPropertiesAndLoads()
        Dim file As String = Nothing
        ' PMEMBER parsing is switched on both for the parse and for the writer, so PMEMBER 1
        ' (members 1 and 2) turns into joinBeams.
        Dim model As CModel = ParseModel(FRAME, file, True)
        Dim js As String = Path.ChangeExtension(file, ".js")
        model.WriteGenieFile(js, New CParser.ParseOptions With {.ParsePMember = True}, New CModel.GenieOptions With {.PointTolerance = 0.01F, .UseTolerantModeling = True})
        Dim text As String = IO.File.ReadAllText(js)
        Assert.Contains("GenieRules.Tolerances.pointTolerance = 0.01;", text)
        Assert.Contains("GenieRules.Tolerances.useTolerantModelling = true;", text)
        Assert.Contains("STEEL = Material(", text)
        Assert.Contains("Bm1 = Beam(Point(0.00,0.00,0.00), Point(0.00,3.00,0.00), geAllowOverlap);", text)
        Assert.Contains("Bm1.material = STEEL;", text)
        Assert.Contains("Pl10.thickness = Thk20;", text)
        ' FIXED BUT FY MY leaves Y translation and Y rotation free, and the other four stay fixed.
        Assert.Contains("Bnd4.boundary = BoundaryCondition(Fixed,Free,Fixed,Fixed,Free,Fixed);", text)
        ' The 10 kN joint load is written as 10000 in the script's force unit.
        Assert.Contains("PLoad1 = PointLoad(LCase1, Point(0.00,3.00,0.00), 10000.000", text)
        Assert.Contains("LComb3.addCase(LCase2, 1.6);", text)
        Assert.Contains("Bm1.joinBeams(Bm2);", text)
        Assert.Contains("// PERFORM ANALYSIS", text)
    End Sub

    <Fact>
    Public Sub RotationToZUpMovesGeometrySupportsAndLoads()
        Dim file As String = Nothing
        Dim model As CModel = ParseModel(FRAME, file)
        Dim js As String = Path.ChangeExtension(file, ".js")
        ' Writing with RotateZUp turns the model in place as well as the script. The test reads
        ' the turned boundary back from model.Coordinates afterwards.
        model.WriteGenieFile(js, New CParser.ParseOptions, New CModel.GenieOptions With {.PointTolerance = 0.001F, .RotateZUp = True})
        Dim text As String = IO.File.ReadAllText(js)
        Assert.Contains("// Model has been rotated to Z-up", text)
        ' Joint 2 at (0,3,0) moves to (0,0,3) because the old Y axis becomes Z. Gravity likewise
        ' points along -Z.
        Assert.Contains("Bm1 = Beam(Point(0.00,0.00,0.00), Point(0.00,0.00,3.00), geAllowOverlap);", text)
        ' FIXED BUT FY MY: the free Y directions become the free Z directions
        Assert.Equal(CModel.DOFCodes.DofFX Or CModel.DOFCodes.DofFY Or CModel.DOFCodes.DofMX Or CModel.DOFCodes.DofMY, model.Coordinates(4).Boundary)
        Assert.Contains("LCase1.setAcceleration(Vector3d(0, 0, -9.80665));", text)
    End Sub

    <Fact>
    Public Sub PreFIXFileListsPointsLinesSurfacesAndSets()
        Dim file As String = Nothing
        ' A group definition is inserted before CONSTANTS so that the export has two sets: a
        ' member group and an element group.
        Dim model As CModel = ParseModel(FRAME.Replace("CONSTANTS", "START GROUP DEFINITION" & vbLf & "MEMBER" & vbLf & "_COLS 1 3" & vbLf & "ELEMENT" & vbLf & "_PLATE 10" & vbLf & "END GROUP DEFINITION" & vbLf & "CONSTANTS"), file)
        Dim fix As String = Path.ChangeExtension(file, ".txt")
        ' Numbers are written with a decimal point also where the machine's culture uses a comma
        Dim before As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE uses a comma as the decimal separator. The culture is restored in Finally so that
        ' later tests on this thread keep the original culture even when the write throws.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            model.WritePreFIXFile(fix)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = before
        End Try
        Dim lines As String() = IO.File.ReadAllLines(fix)
        Assert.Equal("[Format1]", lines(0))
        Assert.Equal("[Coordinates:6]", lines(1))
        ' P2 is the third line because P1 comes first. Joint 2's 3 m appears as 3.000000E+003, so
        ' coordinates are written in thousandths of the model's metres.
        Assert.Equal("P2,0.000000E+000,3.000000E+003,0.000000E+000", lines(3))
        ' Seven lines are the three members plus the four edges of the one plate.
        Assert.Contains("[Lines:7]", lines)
        Assert.Contains("S10,1,0.02,9,1", lines)
        ' The plate's segments name its edge lines L4 to L7, from node 2 (internal 2) on
        Assert.Contains("L4,2,1", lines)
        Assert.Contains("[Set #1:2]", lines)
        Assert.Equal({"[Set #2:1]", "_PLATE", "S10,4"}, lines.SkipWhile(Function(l) l <> "[Set #2:1]").Take(3))
        Assert.Equal("[eof]", lines.Last)
        ' A group that names a missing member fails the export instead of leaving a cut file
        model = ParseModel(FRAME.Replace("CONSTANTS", "START GROUP DEFINITION" & vbLf & "MEMBER" & vbLf & "_COLS 1 99" & vbLf & "END GROUP DEFINITION" & vbLf & "CONSTANTS"), file)
        ' Member 99 does not exist, so looking it up must throw while the set is being written.
        Assert.Throws(Of KeyNotFoundException)(Sub() model.WritePreFIXFile(fix))
    End Sub

    <Fact>
    Public Sub ShellAxesFollowTheNodeOrder()
        Dim file As String = Nothing
        Dim shell As CShell = CType(ParseModel(FRAME, file).Elements(10), CShell)
        ' Nodes 2 (0,3,0), 3 (4,3,0), 6 (4,3,4), 5 (0,3,4)
        Assert.True(shell.LocalX.Equals(New Vector3D(1, 0, 0)))
        ' Edge 2→3 is (4,0,0) and edge 2→5 is (0,0,4). X along (1,0,0) crossed with (0,0,1) gives
        ' Z = (0,-1,0), and Z × X gives Y = (0,0,1). The centroid is the mean of the four corners,
        ' (2,3,2).
        Assert.True(shell.LocalZ.Equals(New Vector3D(0, -1, 0)))
        Assert.True(shell.LocalY.Equals(New Vector3D(0, 0, 1)))
        Assert.True(shell.Centroid.Equals(New Point3D(2, 3, 2)))
    End Sub
End Class
