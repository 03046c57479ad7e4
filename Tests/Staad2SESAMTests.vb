Imports System.IO
Imports Staad2SESAM
Imports Xunit

''' <summary>
''' frmMain's own code behind the licence check: the form is created and its fields set as its
''' Load handler would, then its private members are called as the program calls them.
''' </summary>
Public Class Staad2SESAMTests
    <Fact>
    Public Sub LicenceCheckAnswersNo()
        ' The licence handler's CheckOut returns 0 for every feature, so the check is expected to
        ' answer False.
        Using form As New frmMain
            Assert.False(CBool(CallPrivate(form, "CheckValidLicense")))
        End Using
    End Sub

    <Fact>
    Public Sub ConvertWritesLogAndScriptBesideTheModel()
        Dim file As String = WriteModel(FRAME)
        Using form As New frmMain
            ' The tolerance and model file are set the way the form's Load handler and the user
            ' would set them.
            Member(Of TextBox)(form, "txtGenieTolerance").Text = "0.001"
            Member(Of TextBox)(form, "txtStaadModelFile").Text = file
            ' The test expects one call to write the .lis log and the .js script next to the
            ' model, to print the summary, and to enable the sections button.
            CallPrivate(form, "Convert", form, EventArgs.Empty, True)
            Assert.True(IO.File.Exists(Path.ChangeExtension(file, ".lis")))
            Assert.Contains("Bm1 = Beam(", IO.File.ReadAllText(Path.ChangeExtension(file, ".js")))
            Dim summary As String = Member(Of RichTextBox)(form, "rtModelSummary").Text
            Assert.Contains("Coordinates: 6", summary)
            ' The summary's count of 2D elements is the three members of FRAME.
            Assert.Contains("There are 3 2D elements in the model.", summary)
            Assert.True(Member(Of Button)(form, "btnSections").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ConvertRefusesAToleranceThatIsNoNumber()
        Dim file As String = WriteModel(FRAME)
        Using form As New frmMain
            ' A tolerance that is not a number must stop the conversion before parsing. A message
            ' box is answered OK, and no log file may appear.
            Member(Of TextBox)(form, "txtGenieTolerance").Text = "abc"
            Member(Of TextBox)(form, "txtStaadModelFile").Text = file
            Dim timer As Timer = AnswerDialogs(form, DialogResult.OK)
            CallPrivate(form, "Convert", form, EventArgs.Empty, True)
            timer.Stop()
            Assert.False(IO.File.Exists(Path.ChangeExtension(file, ".lis")))
        End Using
    End Sub

    <Fact>
    Public Sub ConvertIsEnabledOnlyForAnExistingFileTypedOrDropped()
        Dim file As String = WriteModel(FRAME)
        Using form As New frmMain
            Dim box As TextBox = Member(Of TextBox)(form, "txtStaadModelFile")
            ' A path to a missing file keeps the parse button disabled.
            box.Text = file & ".missing"
            Assert.False(Member(Of Button)(form, "btnParse").Enabled)
            Dim drop As New DragEventArgs(New DataObject(DataFormats.FileDrop, {file}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
            ' Dragging an existing model file in offers Copy. Dropping it puts its path in the box
            ' and enables parsing. The sections button stays off until a conversion has run.
            CallPrivate(form, "txtStaadModelFile_DragEnter", box, drop)
            Assert.Equal(DragDropEffects.Copy, drop.Effect)
            CallPrivate(form, "txtStaadModelFile_DragDrop", box, drop)
            Assert.Equal(file, box.Text)
            Assert.True(Member(Of Button)(form, "btnParse").Enabled)
            Assert.False(Member(Of Button)(form, "btnSections").Enabled)
            ' A path ending in .txt, which is also no existing file, must be refused with None.
            Dim other As New DragEventArgs(New DataObject(DataFormats.FileDrop, {file & ".txt"}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
            CallPrivate(form, "txtStaadModelFile_DragEnter", box, other)
            Assert.Equal(DragDropEffects.None, other.Effect)
        End Using
    End Sub
End Class
