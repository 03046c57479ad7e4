Imports System.IO
Imports TelreTia
Imports Xunit

''' <summary>
''' Number lists, validation, 3D geometry, transforms, the position-tracking line reader, the
''' version stamp and the file dialogs are each checked on small hand-worked cases.
''' </summary>
Public Class TelreTiaTests
    <Fact>
    Public Sub NumberListsExpandRangesAndDropRepeats()
        ' "3-5" expands to 3,4,5, the repeated 4 is dropped, and spaces around items are trimmed.
        ' Parentheses are removed and a space-separated list keeps its spaces. Text that is not a
        ' list gives Nothing.
        Assert.Equal("1,3,4,5,7", CUtilities.ResolveNumberList("1, 3-5,4 ,7"))
        Assert.Equal("1 2", CUtilities.ResolveNumberList("(1 2)"))
        Assert.Null(CUtilities.ResolveNumberList("N/A"))
        ' "1 5 2" reads as start 1, end 5, step 2, giving 1,3,5. A single number stands alone.
        ' Start-after-end in either form throws.
        Assert.Equal("1,3,5", CUtilities.ResolveNumberListSteps("1 5 2"))
        Assert.Equal("7", CUtilities.ResolveNumberListSteps("7"))
        Assert.Throws(Of Exception)(Function() CUtilities.ResolveNumberListSteps("5,1,1"))
        Assert.Throws(Of Exception)(Function() CUtilities.ResolveNumberList("5-3"))
    End Sub

    <Fact>
    Public Sub ValidationReadsNumbersAndRefusesText()
        Assert.Equal(2.5F, CUtilities.ValidateFloat("2.5"))
        Assert.Equal(3, CUtilities.ValidateInteger("3"))
        ' Text that is not a number must throw rather than give 0.
        Assert.Throws(Of Exception)(Function() CUtilities.ValidateInteger("three"))
    End Sub

    <Fact>
    Public Sub FilletRunsAlongTheArcFromFirstToSecondCut()
        Dim status As CLinAlg3D.FilletStatusCodes
        Dim origin As New Point3D(0, 0, 0)
        ' The two lines meet at the origin along X and Y. With radius 2 the arc touches them at
        ' (2,0,0) and (0,2,0) about the centre (2,2,0). Its 10 points split the quarter circle
        ' into 9 equal chords.
        Dim pts As List(Of Point3D) = CLinAlg3D.CalculateFilletPoints(origin, New Point3D(10, 0, 0), origin, New Point3D(0, 10, 0), 2, status)
        Assert.Equal(10, pts.Count)
        Assert.True(pts.First.Equals(New Point3D(2, 0, 0)))
        Assert.True(pts.Last.Equals(New Point3D(0, 2, 0)))
        Dim chord As Single = CLinAlg3D.DistancePointPoint(pts(0), pts(1))
        For i As Integer = 1 To pts.Count - 1
            Assert.Equal(2.0F, CLinAlg3D.DistancePointPoint(pts(i), New Point3D(2, 2, 0)), 3)
            Assert.Equal(chord, CLinAlg3D.DistancePointPoint(pts(i - 1), pts(i)), 3)
        Next
        ' The lines y=0 and y=1 are parallel, so no fillet exists. The result is Nothing and the
        ' status says why.
        Assert.Null(CLinAlg3D.CalculateFilletPoints(origin, New Point3D(1, 0, 0), New Point3D(0, 1, 0), New Point3D(1, 1, 0), 2, status))
        Assert.Equal(CLinAlg3D.FilletStatusCodes.LinesAreParallel, status)
    End Sub

    <Fact>
    Public Sub IntersectionOfCrossingAndParallelLines()
        Dim t1, t2 As Single
        ' The line (0,0)-(4,4) crosses (0,2)-(2,0) at (1,1). That is a quarter of the way along
        ' the first line and halfway along the second.
        Dim p As Point3D = CLinAlg3D.IntersectionLineLine(New Point3D(0, 0, 0), New Point3D(4, 4, 0), New Point3D(0, 2, 0), New Point3D(2, 0, 0), 0, True, t1, t2)
        Assert.True(p.Equals(New Point3D(1, 1, 0)))
        Assert.Equal(0.25F, t1, 4)
        Assert.Equal(0.5F, t2, 4)
        ' Parallel lines: no point is computed, and the caller's status says so
        Dim status As Integer = 0
        ' y=1 and y=3 are parallel, so the point is empty and status is set to 1. The crossing
        ' call that follows resets status to 0.
        p = CLinAlg3D.IntersectionLineLine(New Point3D(5, 1, 0), New Point3D(7, 1, 0), New Point3D(5, 3, 0), New Point3D(7, 3, 0), status)
        Assert.True(p.IsEmpty)
        Assert.Equal(1, status)
        CLinAlg3D.IntersectionLineLine(New Point3D(0, 0, 0), New Point3D(4, 4, 0), New Point3D(0, 2, 0), New Point3D(2, 0, 0), status)
        Assert.Equal(0, status)
        ' The X axis at z=0 and a line along Y at z=1 are skew, with a shortest distance of 1.
        Assert.Equal(1.0F, CLinAlg3D.DistanceLineLine(New Point3D(0, 0, 0), New Point3D(1, 0, 0), New Point3D(0, 0, 1), New Point3D(0, 1, 1)), 4)
    End Sub

    <Fact>
    Public Sub VectorAngleOfUnitVectorWithItselfAndItsOpposite()
        Dim u As New Vector3D(1, 0, 1)
        u.Normalize()
        Assert.Equal(0.0F, CLinAlg3D.VectorAngle(u, u))
        ' A unit vector makes 0 with itself and π with its opposite.
        Assert.Equal(CSng(Math.PI), CLinAlg3D.VectorAngle(u, u * -1))
        Dim w As New Vector3D(1, 2, 3)
        w.Normalize()
        Assert.True(CLinAlg3D.VectorsAreParallel(w, w, False))
    End Sub

    <Fact>
    Public Sub TransformationForwardAndBack()
        ' The second frame is the first turned a quarter turn about Z. Forward gives (1,2,3) in
        ' that frame: 2 along (0,1,0), -1 along (-1,0,0), 3 along Z. Backward returns the original
        ' point.
        Dim trafo As New CTrafoFromTo(New Vector3D(1, 0, 0), New Vector3D(0, 1, 0), New Vector3D(0, 0, 1), New Vector3D(0, 1, 0), New Vector3D(-1, 0, 0), New Vector3D(0, 0, 1))
        Dim moved As Point3D = trafo.TransformForward(New Point3D(1, 2, 3))
        Assert.True(moved.Equals(New Point3D(2, -1, 3)))
        Assert.True(trafo.TransformBackward(moved).Equals(New Point3D(1, 2, 3)))
    End Sub

    <Fact>
    Public Sub StreamReaderReadsLinesAndResets()
        ' File.WriteAllText writes UTF-8, so the third line holds multi-byte characters. "ab" plus
        ' CR LF is 4 bytes, so Position is 4 after the first line, and ResetPos(4) goes back to
        ' "cd".
        Dim file As String = WriteModel("ab" & vbCrLf & "cd" & vbCrLf & "αω€" & vbCrLf, "lines.txt")
        Using sr As New COSStreamReader(file)
            Assert.Equal("ab", sr.ReadLine)
            Assert.Equal(4, sr.Position)
            Assert.Equal("cd", sr.ReadLine)
            Assert.Equal("αω€", sr.ReadLine)
            Assert.True(sr.EndOfStream)
            sr.ResetPos(4)
            Assert.Equal("cd", sr.ReadLine)
        End Using
    End Sub

    <Fact>
    Public Sub VersionStampNamesProductAndVersion()
        ' The stamp must start with a non-space character and end in a space and three dotted
        ' numbers.
        Assert.Matches("^\S.* \d+\.\d+\.\d+$", CUtilities.AppVersionStamp)
    End Sub

    <Fact>
    Public Sub DialogsGiveEmptyOnCancel()
        ' A folder of its own: Mono's file dialog can hang when it is cancelled while it still lists a big folder.
        Dim folder As String = Path.GetDirectoryName(WriteModel(""))
        ' With main Nothing the timer cancels every open form. Each dialog gives "" on cancel,
        ' except GetInputFiles, which gives Nothing.
        Dim timer As Timer = AnswerDialogs(Nothing, DialogResult.Cancel)
        Assert.Equal("", CUtilities.GetInputFile(folder, "Pick"))
        Assert.Null(CUtilities.GetInputFiles(folder, "Pick"))
        Assert.Equal("", CUtilities.GetOutputFile(folder, "Save"))
        Assert.Equal("", CUtilities.GetFolder(folder))
        timer.Stop()
    End Sub
End Class
