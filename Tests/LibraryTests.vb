Imports System.IO
Imports Staad2SESAMlib
Imports Xunit

Public Class LibraryTests
    <Fact>
    Public Sub ParsesSampleModel()
        Dim file As String = WriteModel(FRAME)
        Dim model As New CModel
        Assert.True(model.Parse(file, file & ".lis", New CParser.ParseOptions))
        Console.WriteLine(IO.File.ReadAllText(file & ".lis"))
        Dim rt As New RichTextBox
        model.PrintSummary(rt, True)
        Console.WriteLine(rt.Text)
        model.WriteGenieFile(file & ".js", New CParser.ParseOptions, New CModel.GenieOptions With {.PointTolerance = 0.001F})
        Console.WriteLine(IO.File.ReadAllText(file & ".js"))
    End Sub
End Class
