Imports System.IO
Imports Staad2SESAMlib
Imports TelreTia
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic
Imports Xunit

''' <summary>
''' One test for each converter slip that was seen on valid STAAD input, grouped by the part it
''' rests on: parse, units, loads, the GeniE script and the README's library example.
''' </summary>
Public Class ConverterSlipTests
    ''' <summary>
    ''' Shared base model in meters and kN, used by every test. Joints 1 (0,0,0), 2 (4,0,0), 3
    ''' (4,0,4), 4 (0,0,4) and 5 (0,3,0). Member 1 runs from joint 1 to 2, member 2 from 1 to 5,
    ''' member 3 from 5 to 2 and member 4 from 2 to 3. Plate 20 lies in the Y=0 plane over joints 1
    ''' to 4, so its centroid is (2,0,2). The text has no FINISH line, so callers can append more
    ''' commands after it.
    ''' </summary>
    Private Const BASE As String =
"STAAD SPACE
UNIT METER KN
JOINT COORDINATES
1 0 0 0; 2 4 0 0; 3 4 0 4; 4 0 0 4; 5 0 3 0
MEMBER INCIDENCES
1 1 2; 2 1 5; 3 5 2; 4 2 3
ELEMENT INCIDENCES SHELL
20 1 2 3 4
ELEMENT PROPERTY
20 THICKNESS 0.1
"

    ''' <summary>Parses BASE and more, writes the script; returns the model, the script and the log.</summary>
    Private Shared Function Convert(more As String, ByRef js As String, ByRef log As String, Optional rotateZUp As Boolean = False) As CModel
        ' Filled in by ParseModel; the script path (.js) and the log path (.lis) are both built
        ' from it, so the log sits beside the input file.
        Dim file As String = Nothing
        Dim model As CModel = ParseModel(BASE & more & "FINISH" & vbLf, file)
        ' Writing the script also produces the .lis log read below, so the log text is only
        ' available after this call.
        model.WriteGenieFile(file & ".js", New CParser.ParseOptions, New CModel.GenieOptions With {.PointTolerance = 0.001F, .RotateZUp = rotateZUp})
        js = IO.File.ReadAllText(file & ".js")
        log = IO.File.ReadAllText(Path.ChangeExtension(file, ".lis"))
        Return model
    End Function

    ' ---- parse ----

    <Fact>
    Public Sub GroupNamesAreStoredAsTheyAreLookedUp()
        Dim js As String = Nothing, log As String = Nothing
        ' _LONG is written as "1 -" with 4 on the next line. TAB in the member 4 line has to
        ' resolve to the same table as TABLE. _COLS must resolve as a group name, although its
        ' entry is written before the MEMBER PROPERTY block.
        Dim model As CModel = Convert("START GROUP DEFINITION" & vbLf & "MEMBER" & vbLf & "_COLS 2 3" & vbLf & "_SLAB 1" & vbLf & "_LONG 1 -" & vbLf & "4" & vbLf & "END GROUP DEFINITION" & vbLf &
                                      "MEMBER PROPERTY AMERICAN" & vbLf & "_COLS TABLE ST W14X90" & vbLf & "4 TAB ST W12X26" & vbLf, js, log)
        Assert.True(model.Groups.HasGroup("_COLS"))
        Assert.True(model.Groups.HasGroup("_SLAB"))
        ' A group line continued with " -" holds the items of both lines
        Assert.Equal({1, 4}, model.Groups.Groups("_LONG").Items.Select(Function(item) item.Index))
        ' TAB is short for TABLE
        Assert.Equal("AMERICAN@TABLE@ST@W12X26", CType(model.Elements(4), CMember).Section.Name)
        ' Member 3 gets its section through the _COLS group. In the script, the table name is cut
        ' down to its first three letters.
        Assert.Equal("AMERICAN@TABLE@ST@W14X90", CType(model.Elements(3), CMember).Section.Name)
        ' Member 2 is also in _COLS, so its beam line must name the same shortened section.
        Assert.Contains("Bm2.section = AME_W14X90;", js)
    End Sub

    <Fact>
    Public Sub SupportsTakeJointGroups()
        Dim js As String = Nothing, log As String = Nothing
        ' Joints 1 and 2 are reached only through the joint group _BASE, so each gets a support at
        ' its own coordinates: (0,0,0) and (4,0,0).
        Convert("START GROUP DEFINITION" & vbLf & "JOINT" & vbLf & "_BASE 1 2" & vbLf & "END GROUP DEFINITION" & vbLf &
                "SUPPORTS" & vbLf & "_BASE FIXED" & vbLf, js, log)
        Assert.Contains("Bnd1 = SupportPoint(Point(0.00,0.00,0.00));", js)
        Assert.Contains("Bnd2 = SupportPoint(Point(4.00,0.00,0.00));", js)
    End Sub

    <Fact>
    Public Sub CableIsTensionOnly()
        Dim js As String = Nothing, log As String = Nothing
        ' Only member 2 is declared as a cable, so only Bm2 is checked for the tension-only beam
        ' type.
        Convert("MEMBER CABLE" & vbLf & "2" & vbLf, js, log)
        Assert.Contains("Bm2.beamType = TrussDefaultTension;", js)
    End Sub

    <Fact>
    Public Sub BetaForAllLeavesTheConstantsBlockOpen()
        Dim js As String = Nothing, log As String = Nothing
        ' BETA 90 ALL is followed by a second BETA for member 2 alone, and that later line
        ' overrides it. MATERIAL STEEL ALL has to reach plate 20 as well as the members, and the
        ' log must not flag any line of the block as unrecognized.
        Dim model As CModel = Convert("CONSTANTS" & vbLf & "BETA 90 ALL" & vbLf & "BETA 45 RANGLE MEMBER 2" & vbLf & "MATERIAL STEEL ALL" & vbLf, js, log)
        Assert.DoesNotContain("Not recognized", log)
        Assert.Equal(90.0F, CType(model.Elements(1), CMember).BetaAngle)
        Assert.Equal(45.0F, CType(model.Elements(2), CMember).BetaAngle)
        Assert.Equal("STEEL", model.Elements(20).MaterialName)
    End Sub

    <Fact>
    Public Sub LastLoadCaseBeforeFinishIsRead()
        Dim js As String = Nothing, log As String = Nothing
        ' LOAD 1 is the last case and is closed only by FINISH, not by another LOAD line. The log
        ' must still report it as read.
        Dim model As CModel = Convert("LOAD 1" & vbLf & "JOINT LOAD" & vbLf & "2 FX 10" & vbLf, js, log)
        Assert.DoesNotContain("ERR", log)
        Assert.Contains("OK: LOAD 1", log)
    End Sub

    <Fact>
    Public Sub GeneratedJointListHoldsTheJointsAlongTheSpan()
        Dim file As String = Nothing
        ' Appends joint 6 at (2,0,0), midway between joints 1 and 2. The GEN list from 1 to 2 must
        ' then yield joints 1, 2 and 6, in that order. LOAD 2 closes LOAD 1.
        Dim model As CModel = ParseModel(BASE & "JOINT COORDINATES" & vbLf & "6 2 0 0" & vbLf & "LOAD 1" & vbLf & "JOINT LOAD" & vbLf & "1 TO 2 GEN FX 10" & vbLf & "LOAD 2" & vbLf & "FINISH" & vbLf, file)
        Assert.Equal({1, 2, 6}, CType(model.LoadManager.LoadCases(1).LoadItems(0), CLoadItemJoint).TargetItems)
    End Sub

    <Fact>
    Public Sub OrthotropicMaterialKeepsItsDampingBesideFlexiSteel()
        Dim file As String = Nothing
        ' Member 2 uses STEEL with its own E, so it ends up with a material other than plain
        ' STEEL. ORTHO also carries a damping value.
        Dim model As CModel = ParseModel(BASE & "DEFINE MATERIAL START" & vbLf & "2DORTHOTROPIC ORTHO" & vbLf & "E 2E8 1E8" & vbLf & "POISSON 0.3" & vbLf & "DAMP 0.05" & vbLf & "DENSITY 78" & vbLf & "END DEFINE MATERIAL" & vbLf &
                                         "CONSTANTS" & vbLf & "MATERIAL ORTHO MEMBER 1" & vbLf & "MATERIAL STEEL MEMBER 2" & vbLf & "E 1E8 MEMBER 2" & vbLf & "FINISH" & vbLf, file)
        Dim ortho As CMaterialOrthotropic = CType(model.Materials.Materials("ORTHO"), CMaterialOrthotropic)
        Assert.Equal(0.05F, ortho.CDamp)
        ' Density 78 kN/m³ divided by g = 9.80665 m/s² gives 78000 / 9.80665 ≈ 7953.8 kg/m³. This
        ' rounds to 7954 at zero decimal places.
        Assert.Equal(7954.0F, ortho.Density, 0)
        Dim used As Dictionary(Of String, CMaterialBase) = model.Materials.GetReferencedMaterials(0)
        ' Both materials in use are returned, and ORTHO's key comes first.
        Assert.Equal({"ORTHO", model.Elements(2).MaterialName}, used.Keys)
    End Sub

    <Fact>
    Public Sub SectionsOfUserAndEuropeanTablesAreWrittenWhole()
        Dim js As String = Nothing, log As String = Nothing
        ' Member 1 takes its section from user table 1 and member 2 from the European table. Both
        ' sections must reach the script as full section definitions.
        Dim model As CModel = Convert("START USER TABLE" & vbLf & "TABLE 1" & vbLf & "ISECTION" & vbLf & "IS1" & vbLf & "0.4 0.01 0.4 0.2 0.02 0.2 0.02 0.004 0.004 0.0001" & vbLf & "END" & vbLf &
                                      "MEMBER PROPERTY AMERICAN" & vbLf & "1 UPTABLE 1 IS1" & vbLf & "MEMBER PROPERTY EUROPEAN" & vbLf & "2 TABLE ST SHS40X3" & vbLf, js, log)
        ' Four of the ten user-table values go into the ISection call: 0.4 and 0.01 from the first
        ' and second, 0.2 and 0.02 from the fifth and sixth.
        Assert.Contains(" = ISection(0.4, 0.2, 0.01, 0.02);", js)
        Assert.Contains(" = PipeSection(0.04, 0.003);", js)
    End Sub

    <Fact>
    Public Sub MemberAxesInYUpModelKeepLocalZHorizontal()
        Dim file As String = Nothing
        ' No UNIT line and no BASE here. Member 1 runs along −X. Member 2 also heads along −X but
        ' rises 0.001 in Y over 4 m.
        Dim model As CModel = ParseModel("STAAD SPACE" & vbLf & "JOINT COORDINATES" & vbLf & "1 4 0 0; 2 0 0 0; 3 0 0.001 0" & vbLf &
                                         "MEMBER INCIDENCES" & vbLf & "1 1 2; 2 1 3" & vbLf & "FINISH" & vbLf, file)
        Dim flat As CMember = CType(model.Elements(1), CMember), rising As CMember = CType(model.Elements(2), CMember)
        ' With local x = (−1,0,0) and local y = (0,1,0), the right-handed cross product x × y
        ' gives local z = (0,0,−1).
        Assert.True(flat.LocalZ.Equals(New Vector3D(0, 0, -1)))
        Assert.True(rising.LocalZ.Equals(New Vector3D(0, 0, -1)))
        ' Member 2 rises slightly, so its local y is only within 0.001 of global Y, while its
        ' local z stays exactly horizontal.
        Assert.True(rising.LocalY.Equals(New Vector3D(0, 1, 0), 0.001F))
    End Sub

    ' ---- units ----

    <Fact>
    Public Sub MomentIsForceTimesLength()
        Dim js As String = Nothing, log As String = Nothing
        Dim model As CModel = Convert("UNIT FEET KIP" & vbLf & "LOAD 1" & vbLf & "JOINT LOAD" & vbLf & "4 MZ 10" & vbLf & "LOAD 2" & vbLf, js, log)
        Dim item As CLoadItemJoint = CType(model.LoadManager.LoadCases(1).LoadItems(0), CLoadItemJoint)
        ' Joint 4 carries MZ = 10 kip·ft. That is 10 × 4448.22 N × 0.3048 m ≈ 13558.18 N·m, so the
        ' moment unit must be force times length.
        Assert.Equal(13558.18F, item.LoadValues(CLoadManager.LoadComponents.MomentZ), 0)
        ' MomentOut has to turn the stored SI value back into 10 in the input units.
        Assert.Equal(10.0F, model.UnitManager.MomentOut(13558.18F), 3)
    End Sub

    <Fact>
    Public Sub LinearAndTrapezoidalIntensitiesAreForcePerLength()
        Dim js As String = Nothing, log As String = Nothing
        Dim model As CModel = Convert("UNIT FEET KIP" & vbLf & "LOAD 1" & vbLf & "MEMBER LOAD" & vbLf & "1 LIN GY -1 -1" & vbLf & "1 TRAP GY -1 -1" & vbLf & "LOAD 2" & vbLf, js, log)
        Dim lin As CLoadItemMember = CType(model.LoadManager.LoadCases(1).LoadItems(0), CLoadItemMember)
        Dim trap As CLoadItemMember = CType(model.LoadManager.LoadCases(1).LoadItems(1), CLoadItemMember)
        For Each value As Single In {lin.F7, lin.F8, trap.F10, trap.F11}
            ' 1 kip/ft is 4448.22 N / 0.3048 m ≈ 14593.9 N/m. F7 and F8 are the LIN intensities
            ' checked here, and F10 and F11 the TRAP ones.
            Assert.Equal(-14593.9F, value, 0)
        Next
    End Sub

    ' ---- loads ----

    <Fact>
    Public Sub SelfWeightOnAListKeepsItsDirectionAndFactor()
        Dim js As String = Nothing, log As String = Nothing
        Convert("LOAD 1" & vbLf & "SELFWEIGHT X -2 LIST 1 2" & vbLf & "LOAD 2" & vbLf, js, log)
        ' The factor −2 along X times g = 9.80665 gives an acceleration of −19.6133. LIST 1 2 must
        ' not drop the direction or the factor.
        Assert.Contains("LCase1.setAcceleration(Vector3d(-19.6133, 0, 0));", js)
    End Sub

    <Fact>
    Public Sub PressureWithoutDirectionReadsItsValue()
        Dim js As String = Nothing, log As String = Nothing
        ' The first PR line has only a value. The second gives a direction, a value and the point
        ' (1,1) relative to the centroid. The joint load that follows must still be read as a
        ' third item.
        Dim model As CModel = Convert("LOAD 1" & vbLf & "ELEMENT LOAD" & vbLf & "20 PR -0.1" & vbLf & "20 PR Z -0.2 1 1" & vbLf & "JOINT LOAD" & vbLf & "2 FX 10" & vbLf & "LOAD 2" & vbLf, js, log)
        Dim items As List(Of CLoadItemBase) = model.LoadManager.LoadCases(1).LoadItems
        Assert.Equal(3, items.Count)
        ' −0.1 kN/m² is −100 N/m², and the concentrated −0.2 kN is −200 N.
        Assert.Equal(-100.0F, CType(items(0), CLoadItemElementOption2).Value, 2)
        Assert.Equal(-200.0F, CType(items(1), CLoadItemElementOption2).Value, 2)
        Assert.Equal(CLoadManager.ElementLoadTypes.Concentrated, CType(items(1), CLoadItemElementOption2).LoadType)
        ' A point load without a direction acts normal to the plate: its local z
        Assert.Contains("LLoad2 = PointLoad(LCase1, Point(3.00,0.00,3.00), 0, 0, -200, 0, 0, 0, Pl20.localSystem());", js)
    End Sub

    <Fact>
    Public Sub GlobalZMemberLoadsTurnWithTheModel()
        Dim js As String = Nothing, log As String = Nothing
        ' The last argument turns the model Z-up. STAAD's global Z then maps to −Y, so 1 kN/m
        ' becomes (0,−1000,0), and a LIN load from 1 to 2 runs from −1000 to −2000.
        Convert("LOAD 1" & vbLf & "MEMBER LOAD" & vbLf & "3 UNI GZ 1" & vbLf & "3 LIN GZ 1 2" & vbLf & "LOAD 2" & vbLf, js, log, True)
        Assert.Contains("Component1dLinear(Vector3d(0, -1000, 0), Vector3d(0, -1000, 0))", js)
        Assert.Contains("Component1dLinear(Vector3d(0, -1000, 0), Vector3d(0, -2000, 0))", js)
    End Sub

    <Fact>
    Public Sub TriangularPeakIsToldApartFromNoPeakAndTurnsWithTheModel()
        Dim js As String = Nothing, log As String = Nothing
        ' LIN with values 0 0 −3 has zero ends and a third value as its peak. The load is split at
        ' mid-span into a rise over 0.0–0.5 and a fall over 0.5–1.0. In the Z-up model, GY −3 maps
        ' to Z −3000 and GZ −3 maps to Y +3000.
        Convert("LOAD 1" & vbLf & "MEMBER LOAD" & vbLf & "3 LIN GY 0 0 -3" & vbLf & "3 LIN GZ 0 0 -3" & vbLf & "LOAD 2" & vbLf, js, log, True)
        Assert.Contains("LLoad1_tri1 = LineLoad(LCase1, FootprintBeam(Bm3, 0.0, 0.5), Component1dLinear(Vector3d(0, 0, 0), Vector3d(0, 0, -3000)));", js)
        Assert.Contains("LLoad1_tri2 = LineLoad(LCase1, FootprintBeam(Bm3, 0.5, 1.0), Component1dLinear(Vector3d(0, 0, -3000), Vector3d(0, 0, 0)));", js)
        Assert.Contains("LLoad2_tri1 = LineLoad(LCase1, FootprintBeam(Bm3, 0.0, 0.5), Component1dLinear(Vector3d(0, 0, 0), Vector3d(0, 3000, 0)));", js)
    End Sub

    <Fact>
    Public Sub ElementLoadPointsAreInTheInputLengthUnit()
        Dim js As String = Nothing, log As String = Nothing
        ' Plate 20: centroid (2,0,2), local x = global X, local y = global Z; 1 ft = 0.3048 m
        Convert("UNIT FEET KIP" & vbLf & "LOAD 1" & vbLf & "ELEMENT LOAD" & vbLf & "20 PR GY -0.1 1 1 -1 -1" & vbLf & "20 PR -1 1 -1" & vbLf & "LOAD 2" & vbLf, js, log)
        Assert.Contains("FootprintPolygon(Point(2.30,0.00,2.30),Point(2.30,0.00,1.70),Point(1.70,0.00,1.70),Point(1.70,0.00,2.30))", js)
        Assert.Contains("LLoad2 = PointLoad(LCase1, Point(2.30,0.00,1.70),", js)
    End Sub

    <Fact>
    Public Sub PartialAreaPressureCoversItsRectangle()
        Dim js As String = Nothing, log As String = Nothing
        ' Plate 20: centroid (2,0,2), local x = global X, local y = global Z
        Convert("LOAD 1" & vbLf & "ELEMENT LOAD" & vbLf & "20 PR GY -0.1 1 1 -0.5 -1" & vbLf & "20 PR Z -0.1 1 1 -0.5 -1" & vbLf & "LOAD 2" & vbLf, js, log)
        Dim rectangle As String = "FootprintPolygon(Point(3.00,0.00,3.00),Point(3.00,0.00,1.00),Point(1.50,0.00,1.00),Point(1.50,0.00,3.00))"
        Assert.Contains("LLoad1 = SurfaceLoad(LCase1, " & rectangle & ", Component2dConstant(0, -100, 0));", js)
        Assert.Contains("LLoad2 = SurfaceLoad(LCase1, " & rectangle & ", Component2dConstant(0, 0, -100), Pl20.localSystem());", js)
    End Sub

    ' ---- GeniE script ----

    <Fact>
    Public Sub EveryLineAndElementLoadHasItsOwnName()
        Dim js As String = Nothing, log As String = Nothing
        ' Numbering runs across member and element loads in input order, giving LLoad1 to LLoad4.
        ' PR without a direction covers the whole plate along local z. PR LX acts along local x
        ' over the plate's front face.
        Convert("LOAD 1" & vbLf & "MEMBER LOAD" & vbLf & "1 UNI GY -1" & vbLf & "ELEMENT LOAD" & vbLf & "20 PR GY -1" & vbLf & "20 PR -2" & vbLf & "20 PR LX 3" & vbLf & "LOAD 2" & vbLf, js, log)
        Assert.Contains("LLoad1 = LineLoad(LCase1, FootprintBeam(Bm1", js)
        Assert.Contains("LLoad2 = SurfaceLoad(LCase1, FootprintPolygon(", js)
        Assert.Contains("LLoad3 = SurfaceLoad(LCase1, FootprintPolygon(Point(0.00,0.00,0.00),Point(4.00,0.00,0.00),Point(4.00,0.00,4.00),Point(0.00,0.00,4.00)), Component2dConstant(0, 0, -2000), Pl20.localSystem());", js)
        Assert.Contains("LLoad4 = SurfaceLoad(LCase1, FootprintPlate(Pl20, psFront), Component2dConstant(3000, 0, 0), Pl20.localSystem());", js)
    End Sub

    <Fact>
    Public Sub MaterialIsDefinedUnderTheNameElementsUse()
        Dim js As String = Nothing, log As String = Nothing
        ' The material is defined in mixed case. Both its definition and the member's reference
        ' must appear in the script under the same upper-case name.
        Convert("DEFINE MATERIAL START" & vbLf & "ISOTROPIC MySteel" & vbLf & "E 2.05E+008" & vbLf & "POISSON 0.3" & vbLf & "END DEFINE MATERIAL" & vbLf &
                "CONSTANTS" & vbLf & "MATERIAL MySteel ALL" & vbLf, js, log)
        Assert.Contains("MYSTEEL = Material(", js)
        Assert.Contains("Bm1.material = MYSTEEL;", js)
    End Sub

    ' ---- README ----

    <Fact>
    Public Sub ReadmeLibraryExampleBuildsAndConvertsTheSampleModel()
        Dim readme As String = IO.File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "README.md"))
        ' The example source is the text between the first vb code fence and the next closing
        ' fence.
        Dim source As String = readme.Split({"```vb"}, StringSplitOptions.None)(1).Split({"```"}, StringSplitOptions.None)(0)
        ' The sample model is the first fenced block after the marker text, with its leading
        ' whitespace trimmed.
        Dim sample As String = readme.Split({"A small model to try:"}, StringSplitOptions.None)(1).Split({"```"}, StringSplitOptions.None)(1).TrimStart()
        ' The compilation references the core runtime, the Visual Basic runtime, and the
        ' assemblies holding CModel and Point3D.
        Dim references = {GetType(Object), GetType(Microsoft.VisualBasic.Constants), GetType(CModel), GetType(Point3D)}.Select(Function(t) MetadataReference.CreateFromFile(t.Assembly.Location))
        Dim compilation = VisualBasicCompilation.Create("Example", {VisualBasicSyntaxTree.ParseText(source)}, references, New VisualBasicCompilationOptions(OutputKind.ConsoleApplication))
        Dim image As New MemoryStream
        Dim result As Emit.EmitResult = compilation.Emit(image)
        ' Compiler diagnostics are joined into the failure message, so a broken example shows why
        ' it did not build.
        Assert.True(result.Success, String.Join(vbLf, result.Diagnostics))
        Dim folder As String = Path.GetDirectoryName(WriteModel(sample, "frame.std")), before As String = Environment.CurrentDirectory
        ' The example runs in the folder that holds frame.std, so relative file names in it
        ' resolve there. The Finally block restores the old directory even if the example throws.
        Environment.CurrentDirectory = folder
        Try
            Reflection.Assembly.Load(image.ToArray).EntryPoint.Invoke(Nothing, Nothing)
        Finally
            Environment.CurrentDirectory = before
        End Try
        ' The conversion must have written frame.js in that folder, with the W14X90 section
        ' defined under its shortened name.
        Assert.Contains("AME_W14X90 = ", IO.File.ReadAllText(Path.Combine(folder, "frame.js")))
    End Sub
End Class
